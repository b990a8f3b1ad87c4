' Edits and displays a grid of Bezier lines, and also sizes the main window, cuts and transforms
' images, and checks for updates. A key press goes through CtrlKeyWheel, which uses GetMouseLine
' to turn the cursor position into line indices. ChgAmslerFeldWerteSub then calls
' ChgAmslerFeldWerte, which moves control points in AmslerBezierFeldV or AmslerBezierFeldH and
' repaints PicB1. Module state such as AFeldBreite, AnzFelder, LineCalibX/Y, LastX/LastY and
' HasChanged is shared across these calls. calcMainFormSize sets WorkScreenHeight and AFeldDim,
' which GetAFeldDim and chgPicSize read afterwards. PicCut uses Ellipsen_Punkte and Color_Matrix
' to clip the image and change its brightness.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Module ModLANLETRA

    Public Sub DrawBezierCurve(mygr As Graphics, P As System.Drawing.Point(), Steps As Integer, Optional thickness As Single = 0.5F)
        ' Any error is logged, and execution resumes at the statement after the one that failed,
        ' so a single failed step does not stop the drawing.
        On Error GoTo ErrHandler
        WriteLog("Do DrawBezierCurve", 1100, 0, 0, True)
        ' Only the first four entries of P are copied, so the caller must supply at least four
        ' points: start, two control points, end.
        Dim Points As System.Drawing.Point() = New System.Drawing.Point(3) {}
        myBezPen = New Pen(focol, thickness)
        myBezPenFat = New Pen(focol, SelLineThick)
        Points(0).X = P(0).X
        Points(0).Y = P(0).Y
        Points(1).X = P(1).X
        Points(1).Y = P(1).Y
        Points(2).X = P(2).X
        Points(2).Y = P(2).Y
        Points(3).X = P(3).X
        Points(3).Y = P(3).Y
        mygr.SmoothingMode = SmoothMode
        ' A thickness of exactly 0.5 selects the thin pen. Any other value selects the pen built
        ' with SelLineThick, so the thickness argument only decides which of the two pens is used.
        If thickness = 0.5 Then
            mygr.DrawBezier(myBezPen, Points(0), Points(1), Points(2), Points(3))
        Else
            mygr.DrawBezier(myBezPenFat, Points(0), Points(1), Points(2), Points(3))
        End If
        Exit Sub
ErrHandler:
        WriteLog("modLANLETRA.DrawBezierCurve: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub


    ''' <summary>
    ''' v and h arrive already reduced by one in CtrlKeyWheel; h is reduced once more here. Every
    ''' call passes z = 1, so the first control point of the segment is the one that moves.
    ''' </summary>
    Public Sub ChgAmslerFeldWerteSub(ByRef frm As Form1, add As Integer, v As Integer, h As Integer)
        WriteLog("ModLANLETRA.PicB1_MouseWheel, add=" & add, 999, 0, 0, True)
        If Not CalibrationMode Then
            ' With cbHori the Y coordinates (xy=1) of the H array (vh=1) change; with cbVert the X
            ' coordinates (xy=0) of the V array (vh=0) change.
            If frm.cbHori.Checked Then
                ChgAmslerFeldWerte(frm, add, v + 0, h - 1, 1, 1, 1) 'senkr
            End If

            If frm.cbVert.Checked Then
                ChgAmslerFeldWerte(frm, add, v + 0, h - 1, 1, 0, 0) 'waager
            End If
        Else
            ChgAmslerFeldWerte(frm, add, v + 0, h - 1, 1, 1, 1) 'senkr
            ChgAmslerFeldWerte(frm, add, v + 0, h - 1, 1, 0, 0) 'waager
        End If
    End Sub

    Public Sub CtrlKeyWheel(ByRef frm As Form1, k As Keys, MausPos As System.Drawing.Point, ByRef e As KeyEventArgs)
        Dim KeyProcessed As Boolean = False
        Dim Mausx As Integer = MausPos.X
        Dim Mausy As Integer = MausPos.Y
        Dim zellnummer As Integer = 0
        ' The position relative to the form goes into GetMouseLine. That call overwrites both
        ' values with line indices (see its swap), and they are then made zero-based.
        Dim Vertikale As Integer = MausPos.Y - (frm.Top)
        Dim Horizontale As Integer = MausPos.X - (frm.Left)
        GetMouseLine(frm, Horizontale, Vertikale)
        Horizontale -= 1
        Vertikale -= 1

        If frm.cbVert.Checked Then 'senkrechte Zeile
            ' Rounds to the nearest cell. With AFeldBreite = 40 and the mouse 95 px right of the
            ' picture's left edge: Int((95 + 20) / 40) = 2. The cursor X then becomes 2*40 + 20 +
            ' frm.Left = 100 + frm.Left.
            zellnummer = Int(((Mausx - (frm.Left + frm.PicB1.Left)) + AFeldBreite / 2) / AFeldBreite)
            Mausx = zellnummer * AFeldBreite + (AFeldBreite / 2) + frm.Left
            Select Case k
                Case ModLANLETRA.kPageUp
                    ChgAmslerFeldWerteSub(frm, -1, Vertikale, Horizontale)
                    KeyProcessed = True
                Case ModLANLETRA.kPageDown
                    ChgAmslerFeldWerteSub(frm, 1, Vertikale, Horizontale)
                    KeyProcessed = True
                Case ModLANLETRA.kLeft
                    KeyProcessed = True
                    ' Left and Right jump one whole cell. Up and Down move by the smaller step
                    ' MussGTInt computes from ClickSensitivity, so the pointer slides along the
                    ' selected vertical line.
                    Mausx -= AFeldBreite
                Case ModLANLETRA.kRight
                    KeyProcessed = True
                    Mausx += AFeldBreite
                Case ModLANLETRA.kUp
                    KeyProcessed = True
                    Mausy = Mausy - (MussGTInt(10 * ClickSensitivity, 1))
                Case ModLANLETRA.kDown
                    KeyProcessed = True
                    Mausy = Mausy + (MussGTInt(10 * ClickSensitivity, 1))
            End Select

        Else 'waagrechte Zeile
            ' Truncates instead of rounding. With AFeldBreite = 40 and an offset of 95, cell 2 is
            ' chosen, and the cursor Y becomes 3*40 + 10 + frm.Top = 130 + frm.Top.
            zellnummer = Int(((Mausy - (frm.Top + frm.PicB1.Top)) / AFeldBreite))
            Mausy = (zellnummer + 1) * AFeldBreite + (AFeldBreite / 4) + frm.Top
            Select Case k
                Case ModLANLETRA.kPageDown
                    KeyProcessed = True
                    ChgAmslerFeldWerteSub(frm, 1, Vertikale, Horizontale)
                Case ModLANLETRA.kPageUp
                    KeyProcessed = True
                    ChgAmslerFeldWerteSub(frm, -1, Vertikale, Horizontale)
                Case ModLANLETRA.kRight
                    KeyProcessed = True
                    Mausx = Mausx + (MussGTInt(10 * ClickSensitivity, 1))
                Case ModLANLETRA.kLeft
                    KeyProcessed = True
                    Mausx = Mausx - (MussGTInt(10 * ClickSensitivity, 1))
                Case ModLANLETRA.kUp
                    KeyProcessed = True
                    Mausy -= AFeldBreite
                Case ModLANLETRA.kDown
                    KeyProcessed = True
                    Mausy += AFeldBreite
            End Select
        End If

        ' The cursor is moved and the key swallowed only for the six handled keys; all other keys
        ' reach the form as usual.
        If KeyProcessed Then
            SetCursorPos(Mausx, Mausy)
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Maps pixel offsets to line numbers. Value v gets index X when v lies in (AFeldBreite*X -
    ''' AFeldBreite/2, AFeldBreite*X + AFeldBreite/2]. For example, AFeldBreite = 40 and v = 95
    ''' gives X = 2. The return value is always 0; results come back through the ByRef arguments.
    ''' </summary>
    Public Function GetMouseLine(ByRef frm As Form1, ByRef Hori As Integer, ByRef Verti As Integer) As Integer
        On Error GoTo ErrHandler
        WriteLog("Do ModLANLETRA.GetMouseLine", 1100, 0, 0, True)
        Dim X As Integer = 0
        Dim Horizontale As Integer = 0
        Dim Vertikale As Integer = 0
        GetMouseLine = 0


        If Hori < (AFeldBreite / 2) Then
            Horizontale = 1
        End If
        If Verti < (AFeldBreite / 2) Then
            Vertikale = 1
        End If

        For X = 1 To AnzFelder
            If Verti > (AFeldBreite * X) - (AFeldBreite / 2) And Verti <= (AFeldBreite * X) + (AFeldBreite / 2) Then
                Vertikale = X
            End If

            If Hori > (AFeldBreite * X) - (AFeldBreite / 2) And Hori <= (AFeldBreite * X) + (AFeldBreite / 2) Then
                Horizontale = X
            End If
        Next
        ' In vertical mode the two indices change places, and the calibration offsets are added
        ' crosswise. Hori serves only as a temporary here, since it is overwritten below.
        If frm.cbVert.Checked Then
            Hori = Vertikale - 1
            Vertikale = Horizontale + LineCalibX
            Horizontale = Hori + LineCalibY
        End If

        ' If both checkboxes are checked, this calibration is applied on top of the swap above.
        If frm.cbHori.Checked Then
            Vertikale = Vertikale - 0 + LineCalibY
            Horizontale = Horizontale + LineCalibX
        End If

        ' The outputs are crossed on return: Hori receives the vertical index and Verti the
        ' horizontal one. LastY/LastX keep the same values for later use.
        Hori = Vertikale
        Verti = Horizontale
        LastY = Hori
        LastX = Verti

        Exit Function
ErrHandler:
        WriteLog("ModLANLETRA.GetMouseLine: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function

    Public Sub ChgAmslerFeldWerte(ByRef frm As Form1, chgVal As Integer, x As Integer, y As Integer, z As Integer, xy As Integer, vh As Integer, Optional ChgValAbsolute As Boolean = False)
        On Error GoTo ErrHandler
        WriteLog("Do ModLANLETRA_ChgAmslerFeldWerte", 1100, 0, 0, True)
        ' vh=0 addresses the V array and needs cbVert; vh=1 addresses the H array and needs
        ' cbHori. A zero change or an index outside the chosen array's bounds is ignored without
        ' any message.
        If vh = 0 And Not frm.cbVert.Checked Then
            Exit Sub 'senkrechte
        End If
        If vh = 1 And Not frm.cbHori.Checked Then
            Exit Sub 'waagrechte
        End If

        If chgVal = 0 Then Exit Sub
        If x < 0 Then Exit Sub
        If y < 0 Then Exit Sub
        If z < 0 Then Exit Sub

        If vh = 0 Then
            If x > UBound(AmslerBezierFeldV, 1) Then Exit Sub
            If y > UBound(AmslerBezierFeldV, 2) Then Exit Sub
            If z > UBound(AmslerBezierFeldV, 3) Then Exit Sub
        Else
            If x > UBound(AmslerBezierFeldH, 1) Then Exit Sub
            If y > UBound(AmslerBezierFeldH, 2) Then Exit Sub
            If z > UBound(AmslerBezierFeldH, 3) Then Exit Sub
        End If

        ' Relative steps of ±1 are doubled to ±2 pixels. Other relative values are used as they
        ' are.
        If Not ChgValAbsolute Then
            If chgVal = -1 Then chgVal = -2
            If chgVal = 1 Then chgVal = 2
        End If
        If xy = 0 Then
            LastEditLine = y
            If vh = 0 Then
                ' In absolute mode chgVal is a target offset from the line's rest position
                ' (y+1)*AFeldBreite. For example, AFeldBreite = 40, y = 2, current X = 125 and
                ' target 3 give chgVal = (125 - 120 - 3) * -1 = -2, so X ends at 123.
                If ChgValAbsolute Then chgVal = (AmslerBezierFeldV(x, y, z).X - ((y + 1) * AFeldBreite) - (chgVal)) * -1
                AmslerBezierFeldV(x, y, z).X += chgVal
                ' Both end points of the segment, and the shared end points of the neighbouring
                ' segments, move by half the change. This keeps the segments of one line joined.
                ' The second control point then copies the first.
                AmslerBezierFeldV(x, y, 0).X += chgVal / 2
                AmslerBezierFeldV(x, y, 3).X += chgVal / 2
                If x > 0 Then AmslerBezierFeldV(x - 1, y, 3).X += chgVal / 2
                If x < AnzFelder - 1 Then AmslerBezierFeldV(x + 1, y, 0).X += chgVal / 2
                AmslerBezierFeldV(x, y, 2).X = AmslerBezierFeldV(x, y, 1).X
            Else
                AmslerBezierFeldH(x, y, z).X += chgVal
            End If
            ' Stores the edited point's offset from its rest position for display. This line reads
            ' from the V array in both the V and H cases.
            LastEdLineVValue = AmslerBezierFeldV(x, y, z).X - ((LastEditLine + 1) * AFeldBreite)
            HasChanged = True
            ' With AutoSave on, the Save button stays disabled; otherwise it is enabled after any
            ' change.
            If AutoSave Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = HasChanged
            End If
        End If

        If xy = 1 Then
            LastEditLine = y
            If vh = 0 Then
                AmslerBezierFeldV(x, y, z).Y += chgVal
            Else
                ' Same absolute conversion and end-point smoothing as the V/X branch above,
                ' mirrored for the Y coordinates of the H array. A V/Y edit applies only the raw
                ' change to the one point.
                If ChgValAbsolute Then chgVal = (AmslerBezierFeldH(x, y, z).Y - ((y + 1) * AFeldBreite) - (chgVal)) * -1
                AmslerBezierFeldH(x, y, z).Y += chgVal
                AmslerBezierFeldH(x, y, 0).Y += chgVal / 2
                AmslerBezierFeldH(x, y, 3).Y += chgVal / 2
                If x > 0 Then AmslerBezierFeldH(x - 1, y, 3).Y += chgVal / 2
                If x < AnzFelder - 1 Then AmslerBezierFeldH(x + 1, y, 0).Y += chgVal / 2
                AmslerBezierFeldH(x, y, 2).Y = AmslerBezierFeldH(x, y, 1).Y
            End If
            ' Stored with its sign inverted, so that upward moves (smaller Y) count as positive.
            LastEdLineHValue = (AmslerBezierFeldH(x, y, z).Y - ((LastEditLine + 1) * AFeldBreite)) * -1
            HasChanged = True
            If AutoSave Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = HasChanged
            End If
        End If
        ' Refresh triggers a repaint, so the moved points are drawn at once.
        frm.PicB1.Refresh()
        Exit Sub
ErrHandler:
        WriteLog("ModLANLETRA.ChgAmslerFeldWerte: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns False when the source is missing, when Adjust_Rect or Zoom_Rect rejects the
    ''' rectangles, when Ellipsen_Punkte fails, or when any exception occurs. With no destination,
    ''' the source bitmap itself is drawn on.
    ''' </summary>
    Function PicCut(source_bitmap As Bitmap, source_rect As rectangle, ByRef destination_bitmap As Bitmap, destination_rect As rectangle,
   Optional corners As Integer = 4, Optional angle As Integer = 0, Optional start As Integer = 0, Optional darkness As Double = 0) As Boolean

        Try
            If IsNothing(source_bitmap) Then Return False
            If IsNothing(destination_bitmap) Then destination_bitmap = source_bitmap
            If Not Adjust_Rect(source_bitmap, source_rect) Then Return False
            If Not Zoom_Rect(source_rect, destination_rect) Then Return False

            ' --- symm. teilen
            Dim new_bitmap = New Bitmap(source_rect.Width, source_rect.Height, destination_bitmap.PixelFormat)
            ' The source area is first copied into its own bitmap, so drawing into the destination
            ' still works when the destination is the source bitmap.
            Dim g = Graphics.FromImage(new_bitmap)
            g.DrawImage(source_bitmap, 0, 0, source_rect, GraphicsUnit.Pixel)
            g.Dispose()

            g = Graphics.FromImage(destination_bitmap)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

            ' --- Drehen
            Dim ma As System.Drawing.Imaging.ImageAttributes
            Dim rotate As New Matrix
            Dim center As New Point(destination_rect.Left + destination_rect.Width \ 2,
                                destination_rect.Top + destination_rect.Height \ 2)
            ' Rotates by angle degrees about the centre of the destination rectangle.
            rotate.RotateAt(angle, center)
            g.Transform = rotate

            ' corners = 4 draws an unclipped rectangle, corners = 0 clips to the inscribed
            ' ellipse, and any other count clips to a regular polygon (3 to 20 corners).
            If corners <> 4 Then
                ' --- Polygon erzeugen
                Dim clip As New GraphicsPath
                If corners = 0 Then
                    clip.AddEllipse(destination_rect)
                Else
                    If Not Ellipsen_Punkte(destination_rect, corners, start, clip) Then Return False
                End If
                g.SetClip(clip)
                clip.Dispose()
            End If

            '--- Graustufen
            ma = New ImageAttributes
            ' darkness is clamped to -0.5 to 0.5, and Color_Matrix turns it into an offset added
            ' to red, green and blue. Negative values darken and positive values lighten.
            If darkness <> 0 Then
                If darkness < -0.5 Then darkness = -0.5
                If darkness > 0.5 Then darkness = 0.5
                Dim cm(0)() As Single

                Color_Matrix(darkness, cm)
                Dim my_CM As ColorMatrix
                my_CM = New ColorMatrix(cm)
                ma.SetColorMatrix(my_CM, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
            End If
            If darkness = 0 Then
                g.DrawImage(new_bitmap, destination_rect)
            Else
                g.DrawImage(new_bitmap, destination_rect, 0, 0, new_bitmap.Width, new_bitmap.Height, GraphicsUnit.Pixel, ma)
            End If
            rotate.Dispose()
            g.Dispose()
            new_bitmap.Dispose()
            ma.Dispose()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Places Anzahl vertices at equal angle steps, starting at StartWinkel degrees. The circle's
    ''' radius is Width/2, and Y is scaled by Height/Width. For example, with 4 corners, start 0 and
    ''' a 100x50 rect at the origin, the first two vertices are (100,25) and (50,50).
    ''' </summary>
    Private Function Ellipsen_Punkte(rect As rectangle, Anzahl As Integer, StartWinkel As Integer, ByRef clip As GraphicsPath) As Boolean
        Try
            clip.ClearMarkers()
            If Anzahl < 3 Or Anzahl > 20 Then Return False
            ' The array holds one extra slot, which receives a copy of the first vertex to close
            ' the outline.
            Dim p(Anzahl) As Point
            Dim z, x As Double
            Dim xo, yo, iz, i As Integer

            iz = -1
            x = (360 / Anzahl) * Math.PI / 180
            z = (StartWinkel * Math.PI / 180) - x
            xo = rect.Left + rect.Width \ 2
            yo = rect.Top + rect.Height \ 2
            For i = 1 To Anzahl
                iz += 1
                z += x
                p(iz).X = xo + CInt(rect.Width / 2 * Math.Cos(z))
                ' The integer division runs after the multiplication. A zero-width rectangle
                ' therefore throws here, which makes the function return False.
                p(iz).Y = yo + CInt(rect.Width / 2 * Math.Sin(z)) * rect.Height \ rect.Width
            Next
            p(Anzahl) = p(0)
            clip.AddPolygon(p)
            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.Ellipsen_Punkte: " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' UpdateInProgress blocks reentrant calls. The early Exit Sub leaves the flag as the running
    ''' call set it, because it skips the reset at the end.
    ''' </summary>
    Public Sub UpdateHandling(MsgBoxO As Form)
        Try
            If UpdateInProgress Then
                Exit Sub
            Else
                UpdateInProgress = True
                ' Automatic checks run only when the last recorded search is 30 or more days old,
                ' or lies in the future. The 1980 default makes the first run check.
                If autoUpdate Then 'prüfung updatesearch ist älter als x tage
                    Dim dte As String = CStr(ReadFromIniFile(iniFile, "System", "UpdateSearch", "01.01.1980", IniRetVal.Text, "", 0))
                    Dim d As Date = CDate(dte)
                    If DateDiff(DateInterval.Day, d, Date.Now) < 0 OrElse DateDiff(DateInterval.Day, d, Date.Now) >= 30 Then 'Prüfen auf Programmupdate ca 1x in 30 Tage
                    Else
                        UpdateInProgress = False
                        Exit Sub
                    End If
                End If
                Dim Comment As String

                setupExe = ""
                Comment = ""
                ' After GetUpdate, the value in Comment is passed to DownloadFile as the source of
                ' the release-notes text that the dialog shows.
                If clsUpdate.GetUpdate(setupExe, Comment) Then
                    Dim txtComment As String = TempDir & "version.txt"
                    txtComment = clsNetwork.DownloadFile(Comment, txtComment)
                    Dim response As MsgBoxResult = MsgBox_(mellanoFont, St(214) & vbLf & vbLf & GetTextFile(txtComment, CodePages._Default, True, vbCrLf), MsgBoxO, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Information)
                    If response = MsgBoxResult.Yes Then
                        frmDownloadFile.DownloadFileURL = setupExe
                        frmDownloadFile.Show()
                    End If
                Else
                    ' A manual check without an update reports the installed version. The search
                    ' date is saved only in this no-update branch.
                    If Not autoUpdate Then
                        MsgBox_(mellanoFont, St(215) & vbLf & "Version: " & clsUpdate.GetAssemblyVersion(), MsgBoxO, MessageBoxButtons.OK, " ", MessageBoxIcon.Information)
                    End If

                    WriteToIniFile(iniFile, "System", "UpdateSearch", CStr(Date.Now), 3, False, "", 0)
                End If
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.UpdateHandling: " & ex.Message, logmode, 0, 0, True)
        End Try
        UpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Builds a 5x5 identity matrix whose translation row adds fak to red, green and blue, leaving
    ''' alpha unchanged.
    ''' </summary>
    Private Sub Color_Matrix(fak As Single, ByRef cm As Single()())
        Try
            ReDim cm(4)
            For i = 0 To 4
                ReDim cm(i)(4)
                cm(i)(i) = 1
            Next i
            cm(4)(0) = fak
            cm(4)(1) = fak
            cm(4)(2) = fak
        Catch ex As Exception
            WriteLog("ModLANLETRA.Color_Matrix: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Public Sub chgPicSize(ByRef frm As Form1)
        Try
            ' WorkScreenHeight is taken at 90% and rounded down to hundreds. For example, 1000
            ' gives 900; if AFeldDim exceeds that, CalcAmslerZoom runs before sizing.
            If Int(WorkScreenHeight * 0.9 / 100) * 100 < AFeldDim Then
                CalcAmslerZoom(frm)
            End If
            ' The extra pixel keeps the outermost grid line, at coordinate
            ' AFeldDim*ZoomFaktorAmsler, inside the picture, whose pixels run from 0 to size-1.
            frm.PicB1.Width = AFeldDim * ZoomFaktorAmsler + 1
            frm.PicB1.Height = AFeldDim * ZoomFaktorAmsler + 1
        Catch ex As Exception
            WriteLog("ModLANLETRA.chgPicSize: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Public Sub calcMainFormSize(ByRef frm As Form1, resize As Boolean)
        On Error GoTo ErrHandler

        BiggestScreen = GetBiggestScreen(-2, -1)
        WriteLog("ModLANLETRA.calcMainFormSize.New BiggestScreen: " & BiggestScreen, 900, 0, 0, True)
        Dim r As Rectangle = GetWinSizePos("MainWin", "WinSize", "0,0,0,0")
        ' A saved rectangle with non-positive position, zero size, an X beyond the screen width or
        ' a height above the screen height forces a fresh layout.
        If Not resize Then
            If r.X <= 0 Or r.Y <= 0 Or r.Height = 0 Or r.Width = 0 Or r.X > System.Windows.Forms.Screen.AllScreens(BiggestScreen).Bounds.Width Or r.Height > System.Windows.Forms.Screen.AllScreens(BiggestScreen).Bounds.Height Then resize = True
        End If
        Dim monRect As Rectangle
        monRect.X = 0
        monRect.Y = 0
        monRect.Width = System.Windows.Forms.Screen.AllScreens(BiggestScreen).Bounds.Width
        monRect.Height = System.Windows.Forms.Screen.AllScreens(BiggestScreen).Bounds.Height
        Dim pf As Boolean = False
        Dim barsHeight As Integer = frm.StatusStrip1.Height + frm.MenuStrip1.Height + frm.lblValues.Height
        Dim f As Double = System.Windows.Forms.Screen.AllScreens(BiggestScreen).Bounds.Height / System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        ' This is the primary screen height scaled to the biggest screen's height, minus the
        ' bars. A 1920x1080 biggest screen with a 1080 px primary screen gives 1080 - barsHeight.
        WorkScreenHeight = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * f) - barsHeight
        ' barsHeight is subtracted a second time here, because WorkScreenHeight already excludes
        ' it. GetAFeldDim computes the same way.
        AFeldDim = WorkScreenHeight - barsHeight
        WriteLog("ModLANLETRA.calcMainFormSize.New AFeldDim: " & AFeldDim, 900, 0, 0, True)
        If resize Then
            WriteLog("ModLANLETRA.calcMainFormSize.New Me.Height: " & frm.Height, 900, 0, 0, True)
            ' Saved sizes under 200 px fall back to 95% of the screen width, or to the work height
            ' plus the bars. Centring uses monRect, whose origin is 0,0.
            If r.Width < 200 Then
                frm.Width = monRect.Width * 0.95
                pf = True
            Else
                frm.Width = r.Width
                pf = True
            End If
            WriteLog("ModLANLETRA.calcMainFormSize.New Me.Width: " & frm.Width, 900, 0, 0, True)
            If r.Height < 200 Then
                frm.Height = WorkScreenHeight + barsHeight
                pf = True
            Else
                frm.Height = r.Height
                pf = True
            End If
            If r.Top = 0 Then
                frm.Top = (monRect.Height - frm.Height) / 2
            Else
                frm.Top = r.Top
                pf = True
            End If
            WriteLog("ModLANLETRA.calcMainFormSize.New Me.Top: " & frm.Top, 900, 0, 0, True)
            If r.Left < 1 Then
                frm.Left = (monRect.Width - frm.Width) / 2
            Else
                frm.Left = r.Left
            End If
        End If
        ' pf is set in every resize path. AFeldDim is then recomputed from the current strip
        ' heights after the form has been resized.
        If pf Then
            AFeldDim = GetAFeldDim(frm)
            WriteLog("ModLANLETRA.calcMainFormSize.New AFeldDim: " & AFeldDim, 900, 0, 0, True)
        End If
        Exit Sub
ErrHandler:
        WriteLog("ModLANLETRA.calcMainFormSize: " & Err.Description, logmode, Err.Number, 0, True)
        ' After an error the saved rectangle is treated as empty. The remaining steps then fall
        ' back to default sizes and centring.
        r.X = 0
        r.Y = 0
        r.Width = 0
        r.Height = 0
        Resume Next
    End Sub
    ''' <summary>
    ''' Depends on WorkScreenHeight, so calcMainFormSize must have run first.
    ''' </summary>
    Public Function GetAFeldDim(frm As Form1) As Integer
        Dim barsHeight As Integer = frm.StatusStrip1.Height + frm.MenuStrip1.Height + frm.lblValues.Height
        Return WorkScreenHeight - barsHeight
    End Function

End Module
