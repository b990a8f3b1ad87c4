Partial Module ModLANLETRA
    'Viewer

    Sub PicB1__MouseClick(ByRef frm As Form1, ByVal e As System.Windows.Forms.MouseEventArgs)
        WriteLog("Do ModLANLETRA.PicB1__MouseClick from:" & e.ToString _
                 & vbNewLine & "  notChangeable: " & notChangeable, 1100, 0, 0, True)
        ' This check runs before the error handler is armed, so only the code below it is covered
        ' by errhand.
        If notChangeable Then Exit Sub

        ' With Resume Next in errhand, a failing statement is logged and execution continues with
        ' the following statement instead of leaving the handler.
        On Error GoTo errhand
        If Not bRedrawActiv Then
            Dim P1 As Point, FeldRange As Boolean
            Dim mausx As Integer = 0
            Dim mausy As Integer = 0
            Dim c As Integer
            Dim P2 As Point
            Dim xPix As Integer
            Dim yPix As Integer
            Dim MinX As Integer
            Dim MaxX As Integer
            Dim MinY As Integer
            Dim MaxY As Integer
            xPix = 0
            yPix = 0
            c = 0
            Dim LD1 As Integer = 0
            Dim LD2 As Integer = 0
            MaxX = 0
            MaxY = 0
            MinX = 0
            MinY = 0
            FeldRange = False

            Dim ibreite As Integer
            ibreite = (600 / AFeldDim) * 50  ' 1 mm Raster

            WriteLog("MouseClick ChgIsFree: " & ChgIsFree, 999, 0, 0, True)
            ' Grid values may only change while ChgIsFree is True.
            If Not ChgIsFree Then Exit Sub
            WriteLog("MouseClick bDrawScotom: " & bDrawScotom, 999, 0, 0, True)
            ' A manual outline started in PicB1__MouseDown is still open, and PicB1__MouseUp
            ' finishes it, so the click that ends the drag must not also bend a line or move a
            ' scotoma.
            If bDrawScotom Then Exit Sub

            WriteLog("MouseClick CheckBox1.Checked, cbHori.Checked, cbVert.Checked: " _
                     & frm.CheckBox1.Checked & KommaDelim & frm.cbHori.Checked _
                     & KommaDelim & frm.cbVert.Checked, 999, 0, 0, True)

            If CalibrationMode Or allowDoubleMode Then
                Exit Sub
            End If

            ' With vertical lines only and a Windows below the threshold, x is shifted by half a
            ' field width, e.g. AFeldBreite 20 adds 10 pixels. Off Windows (lWinOs 0) the click
            ' point stays, so the nearest vertical line is the one bent.
            If lWinOs > 0 And lWinOs < lWinOSThres And frm.cbVert.Checked Then
                xPix = e.X + (AFeldBreite / 2)
            Else
                xPix = e.X
            End If
            yPix = e.Y

            Dim Poff As Point
            If frm.CheckBox1.Checked Then
                P1.X = scotoma_Meta(scotomaCur_Meta, 0) ' Scotom-Center
                P1.Y = scotoma_Meta(scotomaCur_Meta, 1)
                P2.X = (scotoma_Meta(scotomaCur_Meta, 2) / 2) * 0.75
                P2.Y = (scotoma_Meta(scotomaCur_Meta, 3) / 2) * 0.75
            Else
                P1.X = scotoma(scotomaCur, 0) ' Scotom-Center
                P1.Y = scotoma(scotomaCur, 1)
                P2.X = (scotoma(scotomaCur, 2) / 2) * 0.75
                P2.Y = (scotoma(scotomaCur, 3) / 2) * 0.75
            End If

            ' Only the left button continues; HasChanged and the save button below are touched
            ' only after this check.
            If Not (e.Button = MouseButtons.Left) Then
                Exit Sub
            End If

            ' With AutoSave the save button stays disabled after a change; otherwise it follows
            ' HasChanged.
            HasChanged = True
            If AutoSave Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = HasChanged
            End If

            mausx = xPix
            mausy = yPix

            Poff.X = xPix
            Poff.Y = yPix

            If CalibrationMode Then     'MouseClick
                Dim mausxC As Integer
                Dim mausyC As Integer
                mausxC = e.X - CalibPointD / 2
                mausyC = e.Y - CalibPointD / 2
                CalibReferenzPunkt.X = frm.PicB1.Height / 2
                CalibReferenzPunkt.Y = CalibReferenzPunkt.X

                MouseCalibX = ((mausxC - CalibReferenzPunkt.X) + CalibPointD / 2) * -1
                MouseCalibY = ((mausyC - CalibReferenzPunkt.Y) + CalibPointD / 2) * 1

                CalibP2.X = mausxC
                CalibP2.Y = mausyC
                Exit Sub
            Else
                ' Mouse-Click, scotoma wurde nicht verschoben
                If frm.CheckBox1.Checked = False Then
                    ' From here on mausx and mausy are used as grid indices: mausx * AFeldBreite
                    ' is taken as the pixel position of the line, and mausy and mausx - 1 are
                    ' passed as field coordinates.
                    c = GetMouseLine(frm, mausx, mausy)
                    Dim dd As Boolean
                    If (frm.cbVert.Checked = True And frm.cbHori.Checked = False) _
                      Or allowDoubleMode Then  'DRAW VERTICAL LINE

                        ' The change value is the click's pixel offset from the line, scaled by (1
                        ' - ClickSensitivity) and rounded to Integer. Example: xPix 130, mausx 6,
                        ' AFeldBreite 20 gives 10, and ClickSensitivity 0.5 makes it 5. A result
                        ' of 0 is replaced by 1 for a positive offset and by -1 otherwise, so
                        ' every click changes something. An offset of exactly 0 gives -1.
                        c = xPix - (mausx - 0) * AFeldBreite
                        If c > 0 Then dd = True
                        c = c * (1 - ClickSensitivity)
                        If c = 0 Then
                            If dd Then c = 1 Else c = -1
                        End If
                        WriteLog("MouseClick chgVal: " & c, 999, 0, 0, True)
                        ' The vertical and horizontal calls differ only in the last three numeric
                        ' arguments: 1,0,0 here and 1,1,1 in the horizontal case.
                        ChgAmslerFeldWerte(frm, c, mausy, mausx - 1, 1, 0, 0, False)
                    End If
                    If (frm.cbHori.Checked = True And frm.cbVert.Checked = False) _
                      Or allowDoubleMode Then  'DRAW HORIZONTAL LINE

                        ' The same scaling and zero-to-plus-or-minus-one rule as in the vertical
                        ' case applies to this offset.
                        c = yPix - mausx * AFeldBreite
                        If c > 0 Then dd = True
                        c = c * (1 - ClickSensitivity)
                        If c = 0 Then
                            If dd Then c = 1 Else c = -1
                        End If
                        WriteLog("MouseClick chgVal: " & c, 999, 0, 0, True)
                        ChgAmslerFeldWerte(frm, c, mausy, mausx - 1, 1, 1, 1, False)
                    End If
                    ' With both boxes checked, the click acts on the metamorphosis scotoma array.
                    ' PicB1__MouseDown copies scotomaCur_Meta into scotomaOld_Meta before
                    ' selecting the scotoma under the cursor. The two are therefore equal only
                    ' when the press did not switch to another scotoma, and only then is the
                    ' scotoma moved. A press that selects a different scotoma just records that
                    ' selection.
                    If frm.cbHori.Checked = True And frm.cbVert.Checked = True Then
                        If scotomaCur_Meta = scotomaOld_Meta Then 'Move Scotom
                            ' Taking StartMouseY into mausx and StartMouseX into mausy, and then
                            ' storing mausy at index 0 and mausx at index 1, puts the press X at
                            ' index 0 and the press Y at index 1. The centre thus lands where the
                            ' button went down, not where it was released.
                            If (StartMouseX <> -1) And StartMouseY <> -1 Then
                                mausx = StartMouseY
                                mausy = StartMouseX
                            End If
                            scotoma_Meta(scotomaCur_Meta, 0) = mausy
                            FeldRange = True
                            scotoma_Meta(scotomaCur_Meta, 1) = mausx
                            If (Not FeldRange) Then
                                If mausy > MinX - LD1 And mausy < MaxX + LD1 Then
                                    scotoma_Meta(scotomaCur_Meta, 2) = (mausy - scotoma_Meta(scotomaCur_Meta, 0)) * 2
                                    If scotoma_Meta(scotomaCur_Meta, 2) < 0 Then scotoma_Meta(scotomaCur_Meta, 2) = scotoma_Meta(scotomaCur_Meta, 2) * -1
                                End If
                                If mausx > MinY - LD2 And mausx < MaxY + LD2 Then
                                    scotoma_Meta(scotomaCur_Meta, 3) = (mausx - scotoma_Meta(scotomaCur_Meta, 1)) * 2
                                    If scotoma_Meta(scotomaCur_Meta, 3) < 0 Then scotoma_Meta(scotomaCur_Meta, 3) = scotoma_Meta(scotomaCur_Meta, 3) * -1
                                End If
                            End If
                            frm.Refresh()
                            ' Resetting to -1 makes a later click without a fresh MouseDown fall
                            ' back to the click position.
                            StartMouseX = -1
                            StartMouseY = -1
                        Else
                            'Click left
                            scotomaOld_Meta = scotomaCur_Meta
                        End If
                    End If
                    Pause(MouseDelay)
                Else
                    ' Move or resize Ellipse /Click left/
                    If scotomaCur = scotomaOld Then 'Move Scotom
                        If (StartMouseX <> -1) And StartMouseY <> -1 Then
                            mausx = StartMouseY
                            mausy = StartMouseX
                        End If
                        scotoma(scotomaCur, 0) = mausy
                        FeldRange = True
                        scotoma(scotomaCur, 1) = mausx
                        If (Not FeldRange) Then
                            If mausy > MinX - LD1 And mausy < MaxX + LD1 Then
                                scotoma(scotomaCur, 2) = (mausy - scotoma(scotomaCur, 0)) * 2
                                If scotoma(scotomaCur, 2) < 0 Then scotoma(scotomaCur, 2) = scotoma(scotomaCur, 2) * -1
                            End If
                            If mausx > MinY - LD2 And mausx < MaxY + LD2 Then
                                scotoma(scotomaCur, 3) = (mausx - scotoma(scotomaCur, 1)) * 2
                                If scotoma(scotomaCur, 3) < 0 Then scotoma(scotomaCur, 3) = scotoma(scotomaCur, 3) * -1
                            End If
                        End If
                        frm.Refresh()
                        StartMouseX = -1
                        StartMouseY = -1
                    Else
                        'Click left
                        scotomaOld = scotomaCur
                    End If
                    Pause(MouseDelay)
                End If
            End If
        End If

        Exit Sub
' Logs the error with its number and resumes at the statement after the one that failed.
errhand:
        WriteLog("Form1.PicB1_MouseClick: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Records the press point in StartMouseX and StartMouseY for the following click. In
    ''' visual-field mode, or when both line boxes are checked, it selects the scotoma under the
    ''' cursor with GetCurScotoma. If none is hit (-1), it starts a manual outline: scotmanuell is
    ''' cleared, bDrawScotom is set, and the press point is stored as point 0. PicB1__MouseMove
    ''' extends that outline and PicB1__MouseUp closes it.
    ''' </summary>
    Sub PicB1__MouseDown(ByRef frm As Form1, ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        WriteLog("Do ModLANLETRA.PicB1_MouseDown from:" & sender.ToString _
                 & vbNewLine & "  notChangeable: " & notChangeable, 1100, 0, 0, True)
        If notChangeable Then Exit Sub
        If Not bRedrawActiv Then
            Dim iScot As Integer
            On Error GoTo errhand
            Dim ln As Integer = 0
            If bRedrawActiv Then Exit Sub
            If e.Button = MouseButtons.Left Then
                StartMouseX = e.X
                StartMouseY = e.Y
                If frm.CheckBox1.Checked Then
                    ' Saving the previous index first lets PicB1__MouseClick tell whether this
                    ' press hit the scotoma that was already current.
                    scotomaOld = scotomaCur
                    iScot = GetCurScotoma(frm, scotoma, StartMouseX, StartMouseY)
                    If iScot > -1 Then scotomaCur = iScot
                    DrawAmsler(frm, frm.PicB1, frm.cbHori.Checked, frm.cbVert.Checked, frm.CheckBox1.Checked,
                        frm.TreeView1, False)
                    If iScot = -1 Then
                        'Wurde kein Scotom gefunden, initiiere manuell zeichnen
                        For ln = 0 To UBound(scotmanuell) - 1
                            scotmanuell(ln).X = 0
                            scotmanuell(ln).Y = 0
                        Next
                        bDrawScotom = True
                        iDrawScotomCount = 0
                        scotmanuell(iDrawScotomCount).X = e.X
                        scotmanuell(iDrawScotomCount).Y = e.Y
                    End If
                ElseIf frm.cbHori.Checked And frm.cbVert.Checked Then
                    ' Metamorphose
                    scotomaOld_Meta = scotomaCur_Meta
                    ' In metamorphosis mode the same hit test runs against scotoma_Meta, and the
                    ' result updates scotomaCur_Meta.
                    iScot = GetCurScotoma(frm, scotoma_Meta, StartMouseX, StartMouseY)
                    If iScot > -1 Then scotomaCur_Meta = iScot
                    DrawAmsler(frm, frm.PicB1, frm.cbHori.Checked, frm.cbVert.Checked, frm.CheckBox1.Checked,
                        frm.TreeView1, False)
                    If iScot = -1 Then
                        'Wurde kein Scotom gefunden, initiiere manuell zeichnen
                        For ln = 0 To UBound(scotmanuell) - 1
                            scotmanuell(ln).X = 0
                            scotmanuell(ln).Y = 0
                        Next
                        bDrawScotom = True
                        iDrawScotomCount = 0
                        scotmanuell(iDrawScotomCount).X = e.X
                        scotmanuell(iDrawScotomCount).Y = e.Y
                    End If
                End If
            End If
        End If
        Exit Sub
errhand:
        WriteLog("ModLANLETRA.PicB1_MouseDown: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' While a manual outline is being drawn with the left button, it adds cursor positions to
    ''' scotmanuell and redraws. Without the left button, the event is passed to the form's own
    ''' MouseMove handler.
    ''' </summary>
    Sub PicB1__MouseMove(ByRef frm As Form1, ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error GoTo errhand
        WriteLog("Do ModLANLETRA.PicB1_MouseDown from:" & sender.ToString _
                 & vbNewLine & "  notChangeable: " & notChangeable, 1100, 0, 0, True)
        If notChangeable Then Exit Sub
        If bRedrawActiv Then Exit Sub
        If e.Button = MouseButtons.Left Then
            If bDrawScotom Then
                ' A new point is opened only when the cursor has moved more than 5 pixels in
                ' summed X and Y distance from the last stored point; otherwise the last point is
                ' overwritten. Example: last (100,100), now (103,104) gives 7, so iDrawScotomCount
                ' advances. Once iscotomdrawMax is reached, the count stops and the final point
                ' keeps being overwritten.
                If iDrawScotomCount < iscotomdrawMax Then
                    scotdelta = Math.Abs(scotmanuell(iDrawScotomCount).X - e.X) + _
                                Math.Abs(scotmanuell(iDrawScotomCount).Y - e.Y)
                    If scotdelta > 5 Then iDrawScotomCount = iDrawScotomCount + 1
                End If
                WriteLog("Do Form1_PicB1_MouseMove, scotdelta=" & scotdelta, 900, 0, 0, True)
                scotmanuell(iDrawScotomCount).X = e.X
                scotmanuell(iDrawScotomCount).Y = e.Y
                DrawAmsler(frm, frm.PicB1, frm.cbHori.Checked, frm.cbVert.Checked, frm.CheckBox1.Checked,
                    frm.TreeView1, True)
            End If
            If Not ChgIsFree Then Exit Sub
        Else
            frm.Form1_MouseMove(sender, e)
        End If
        Exit Sub
errhand:
        WriteLog("Form1.PicB1_MouseMove: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' On left release it closes a manual outline. It takes the first free scotoma slot of the
    ''' active array, draws the outline in red back to its first point, and ends drawing mode. It
    ''' then fits an ellipse, or just sets the centre, and on every left release it redraws the grid
    ''' and updates the save button.
    ''' </summary>
    Sub PicB1__MouseUp(ByRef frm As Form1, ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error GoTo errhand
        WriteLog("Do ModLANLETRA_PicB1_MouseUp from: " & sender.ToString, 1100, 0, 0, True)
        Dim iScot As Integer
        iScot = 0
        If e.Button = MouseButtons.Left Then
            If bDrawScotom Then
                If frm.CheckBox1.Checked Then
                    ' Mode is chosen here by CheckBox1 alone, so an outline started with both line
                    ' boxes checked is stored in scotoma_Meta.
                    scotomaCur = GetScotoma1stFree(scotoma)
                Else
                    scotomaCur_Meta = GetScotoma1stFree(scotoma_Meta)
                End If
                Dim redPen As New Pen(Color.Red, 1)
                ' Each segment joins point iScot - 1 to point iScot, so iDrawScotomCount segments
                ' are drawn for iDrawScotomCount + 1 points.
                For iScot = 1 To iDrawScotomCount
                    mygraphics.DrawLine(redPen, scotmanuell(iScot - 1), scotmanuell(iScot))
                Next
                ' und eine Verbindung von letztem zum 1.Punkt
                mygraphics.DrawLine(redPen, scotmanuell(iDrawScotomCount), scotmanuell(0))
                ' manuelles Zeichnen beenden
                bDrawScotom = False
                ' Ellipse berechnen und darstellen
                If iDrawScotomCount > 3 Then
                    ' calcEllipse runs only when iDrawScotomCount is at least 4, that is, when
                    ' there are five or more stored points. With iDrawScotomCount 3 (four points),
                    ' only the centre is set from point 0.
                    If frm.CheckBox1.Checked Then
                        calcEllipse(scotoma, scotomaCur)
                    Else
                        calcEllipse(scotoma_Meta, scotomaCur_Meta)
                    End If
                Else
                    'Sind nicht mehr als 3 Punkte bekannt, dann nur den Referenzpunkt setzen
                    If Not frm.CheckBox1.Checked Then
                        scotoma_Meta(scotomaCur_Meta, 0) = scotmanuell(0).X
                        scotoma_Meta(scotomaCur_Meta, 1) = scotmanuell(0).Y
                    Else
                        scotoma(scotomaCur, 0) = scotmanuell(0).X
                        scotoma(scotomaCur, 1) = scotmanuell(0).Y
                    End If
                End If
                ' A finished outline counts as a change and enables cmdNull.
                HasChanged = True
                frm.cmdNull.Enabled = True
            End If
            DrawAmsler(frm, frm.PicB1, frm.cbHori.Checked, frm.cbVert.Checked, frm.CheckBox1.Checked,
                frm.TreeView1, True)
            If AutoSave Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = HasChanged
            End If
        End If
        Exit Sub
errhand:
        WriteLog("ModLANLETRA.PicB1_MouseUp: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Acts only when UserVersion is "P". It restores the controls if TreeView1 has been pushed
    ''' outside the form, and widens it to the form edge when it is 10 pixels wide or less. When the
    ''' tree is not shown permanently, it appears only while the cursor is over its bounds and
    ''' WinKey(True) reports "CTRL", and it hides once the cursor leaves. When shown permanently, it
    ''' reappears unless TreeviewManualHide is set.
    ''' </summary>
    Sub Form1__MouseMove(ByRef frm As Form1, ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error GoTo errhand
        WriteLog("Do Form1_MouseMove", 1100, 0, 0, True)
        If UserVersion = "P" Then
            If frm.TreeView1.Left > frm.Width Or frm.TreeView1.Top > frm.Height Then
                frm.redrawControls()
            End If
            If frm.TreeView1.Width <= 10 Then
                frm.TreeView1.Width = frm.Width - frm.TreeView1.Left - winPadding
            End If
            If ShowTreeviewPerm = False Then
                If e.X > frm.TreeView1.Left And e.X < frm.TreeView1.Left + frm.TreeView1.Width And
                       e.Y > frm.TreeView1.Top And e.Y < frm.TreeView1.Top + frm.TreeView1.Height Then
                    Dim k As String = WinKey(True)
                    If k = "CTRL" Then
                        frm.TreeView1.Visible = True
                        frm.TreeView1.Width = frm.Width - frm.TreeView1.Left - winPadding
                    End If
                Else
                    frm.TreeView1.Visible = False
                End If
            Else
                If Not frm.TreeView1.Visible Then
                    If Not TreeviewManualHide Then frm.TreeView1.Visible = True
                End If
            End If
        End If
        Exit Sub
errhand:
        WriteLog("Form1.MouseMove: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Handles key release for the main form: arrow and page keys over the picture box, Delete to
    ''' reset a scotoma, Ctrl+F and F3 for search, Ctrl+A to cover the whole field, Escape, and page
    ''' keys in flicker mode. mausXY is compared with the form's Left and Top plus the picture box's
    ''' position, so it must use the same coordinate origin as frm.Left and frm.Top.
    ''' </summary>
    Sub Form1__KeyUp(ByRef frm As Form1, ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs,
                     ByVal mausXY As Point, ByVal MsgBoxO As Form)
        Dim iFound As Integer = 0
        Dim bRTB1 As Boolean = False
        ' The sender's ToString text containing "Richtextbox" (case-insensitive) routes searches
        ' to RTB1 instead of TreeView1.
        If InStr(CType(sender, Control).ToString, "Richtextbox", CompareMethod.Text) > 0 Then
            bRTB1 = True
        End If
        ' In visual-field mode the line-direction boxes are locked, since they only matter for
        ' metamorphosis.
        If frm.CheckBox1.Checked Then
            frm.cbHori.Enabled = False
            frm.cbVert.Enabled = False
        Else
            frm.cbHori.Enabled = True
            frm.cbVert.Enabled = True
        End If
        'Nur, wenn der Thread mit den Anzeigen eines neuen Bildes den Flicker-Modus verlassen hat,
        'dann die Tastatureingaben zulassen
        If (Not FlickerMode) Then
            Dim xp, yp As Integer
            xp = mausXY.X
            yp = mausXY.Y
            ' Inside the picture box, navigation keys go to CtrlKeyWheel. Outside it, PageUp,
            ' PageDown, Up and Down are marked handled and suppressed.
            If (xp > frm.Left + frm.PicB1.Left And xp < frm.Left + frm.PicB1.Width + frm.PicB1.Left And
                    yp > frm.Top + frm.PicB1.Top And
                    yp < frm.Top + frm.PicB1.Height + frm.PicB1.Top) Then
                ' These are equality tests on the whole modifier set, so the exit happens only
                ' when exactly Alt or exactly Shift is held; combinations such as Ctrl+Shift still
                ' reach CtrlKeyWheel.
                If e.Modifiers = Keys.Menu Or e.Modifiers = Keys.Alt Or e.Modifiers = Keys.ShiftKey Or e.Modifiers = Keys.Shift Then
                    Exit Sub
                End If
                If e.KeyCode = kPageDown Or e.KeyCode = kPageUp Or e.KeyCode = kRight Or e.KeyCode = kLeft Or
                       e.KeyCode = kUp Or e.KeyCode = kDown Then
                    CtrlKeyWheel(frm, e.KeyCode, mausXY, e)
                End If
            Else
                If e.KeyCode = kPageUp Or e.KeyCode = kPageDown Or e.KeyCode = kUp Or e.KeyCode = kDown Then
                    e.SuppressKeyPress = True
                    e.Handled = True
                End If
            End If
        End If

        ' Delete resets the current scotoma in the array chosen by CheckBox1.
        If e.KeyCode = Keys.Delete Then
            If Not frm.CheckBox1.Checked Then
                ' Metamorphose
                InitScotomaField(frm, scotoma_Meta, scotomaCur_Meta)
            Else
                InitScotomaField(frm, scotoma, scotomaCur)
            End If
        End If

        If e.Modifiers = Keys.ControlKey Or e.Modifiers = Keys.Control Then
            If e.KeyCode = Keys.F Then    'mit CTRL-F Suche aufrufen
                searchStr = InputBox("Find: ", "Find", searchStr)

                If bRTB1 Then
                    ' The search starts one character past the current selection start, passed
                    ' through MussLTInt with the text length. If nothing is found from there, it
                    ' searches again from 0, so the search wraps around.
                    iFound = MussLTInt(frm.RTB1.SelectionStart + 1, frm.RTB1.TextLength)
                    If frm.RTB1.Find(searchStr, iFound, RichTextBoxFinds.None) < 0 Then
                        frm.RTB1.Find(searchStr, 0, RichTextBoxFinds.None)
                    End If
                Else
                    ' The tree search starts at the node after the selected one; when
                    ' FindnSelectNode reports no match, a message shows the search string.
                    iFound = GetTViewSelectedIndex(frm.TreeView1) + 1

                    If Not FindnSelectNode(frm.TreeView1, searchStr, False, CompareMethod.Text, iFound, False) Then
                        MsgBox_(app4eyesFont, """" & searchStr & """" & vbLf & St(12), MsgBoxO,
                                vbOKOnly, "", vbInformation)
                    End If
                End If
                Application.DoEvents()
            End If

            ' Ctrl+A centres the current scotoma on the field and sets its width and height to
            ' AFeldDim. Example: AFeldDim 20 gives centre (10,10) and size 20 by 20.
            If e.KeyCode = Keys.A Then
                If Not frm.CheckBox1.Checked Then
                    scotoma_Meta(scotomaCur_Meta, 0) = (AFeldDim / 2) ' Scotom-Center
                    scotoma_Meta(scotomaCur_Meta, 1) = (AFeldDim / 2)
                    scotoma_Meta(scotomaCur_Meta, 2) = AFeldDim
                    scotoma_Meta(scotomaCur_Meta, 3) = AFeldDim
                    frm.Refresh()
                Else
                    scotoma(scotomaCur, 0) = (AFeldDim / 2) ' Scotom-Center
                    scotoma(scotomaCur, 1) = (AFeldDim / 2)
                    scotoma(scotomaCur, 2) = AFeldDim
                    scotoma(scotomaCur, 3) = AFeldDim
                    frm.Refresh()
                End If
            End If
        End If
        ' F3 repeats the last search. If none exists, it takes the text of Text2, and if that is
        ' empty too, it asks for a string; an empty result skips the search.
        If e.KeyCode = Keys.F3 Then
            If searchStr.Length = 0 And frm.Text2.Text.Length > 0 Then
                searchStr = frm.Text2.Text
            End If
            If searchStr.Length = 0 Then
                searchStr = InputBox("Find: ", "Find", searchStr)
            End If
            If searchStr.Length > 0 Then
                If bRTB1 Then
                    iFound = MussLTInt(frm.RTB1.SelectionStart + 1, frm.RTB1.TextLength)
                    If frm.RTB1.Find(searchStr, iFound, RichTextBoxFinds.None) < 0 Then
                        frm.RTB1.Find(searchStr, 0, RichTextBoxFinds.None)
                    End If
                Else
                    iFound = GetTViewSelectedIndex(frm.TreeView1) + 1
                    If Not FindnSelectNode(frm.TreeView1, searchStr, False, CompareMethod.Text, iFound, False) Then
                        MsgBox_(app4eyesFont, """" & searchStr & """" & vbLf & St(12), MsgBoxO,
                                vbOKOnly, "", vbInformation)
                    End If
                End If
                Application.DoEvents()
            End If
        End If
        ' Only escKey is set here; nothing in this handler reads it.
        If e.KeyCode = Keys.Escape Then
            escKey = True
        End If

        ' In flicker mode, PageDown and PageUp step through TreeView2's nodes with wraparound.
        ' Example: with 5 nodes, PageDown from 4 gives 0 and PageUp from 0 gives 4.
        If FlickerMode AndAlso (e.KeyCode = Keys.Next Or e.KeyCode = Keys.Prior) Then
            If e.KeyCode = Keys.Next Then
                flickerPointer = flickerPointer + 1
            ElseIf e.KeyCode = Keys.Prior Then
                flickerPointer = flickerPointer - 1
            End If
            e.Handled = True
            If flickerPointer < 0 Then flickerPointer = frm.TreeView2.Nodes.Count - 1
            If flickerPointer >= frm.TreeView2.Nodes.Count Then flickerPointer = 0
            frm.ShowFlickerFile()
        End If
    End Sub

    ''' <summary>
    ''' Builds wiki-style help text for a known key, converts it with cvtWiki2html, wraps it in an
    ''' HTML page and shows it in a modal dialog. An unknown key yields a page containing only the
    ''' header.
    ''' </summary>
    Public Sub showHelp(ByVal was As String)
        Dim w As String = ""
        Dim HelpO As frmWebHelp
        Select Case was
            'lblinfo
            Case "lblinfo"
                w = "======Anzeige des Auges und des Modus======" & vbLf &
                    "Hier wird Ihnen angezeigt, welches Auge Sie zur Messung eingestellt haben und" &
                    " ob Sie sich im Verzerrungs- oder Gesichtsfeldmodus befinden." & vbLf
            Case Else
        End Select
        w = cvtWiki2html(w)
        HelpO = New frmWebHelp
        ' The HTML is assigned through the type name frmWebHelp rather than through HelpO, and
        ' this is done before ShowDialog.
        frmWebHelp.WebHtmlCode = "<html><body><header>app4eyes</header>" & w & "</body></html>"
        HelpO.ShowDialog()
    End Sub
    ''' <summary>
    ''' Reads a comma-separated window rectangle from the local ini file. Fields map in the order
    ''' top, left, width, height, so "-5,-5,1230,810" gives Y -5, X -5, Width 1230 and Height 810.
    ''' Missing trailing fields stay 0. A field that fails to convert is logged, and the fields read
    ''' before it are kept.
    ''' </summary>
    Public Function GetWinSizePos(ByVal Header As String, ByVal item As String, ByVal def As String) As Rectangle
        'app4eyes.ini: 
        'winBed=-5,-5,1230,810
        '                  (top,left,width,heigth)
        Dim s As String
        Dim s2() As String
        GetWinSizePos = New Rectangle(0, 0, 0, 0)
        Try
            s = ReadFromIniFile(localinifile, Header, item, def, IniRetVal.Text, "", 0)
            s2 = Split(s, ",")
            If UBound(s2, 1) >= 0 Then GetWinSizePos.Y = CType(s2(0), Integer)
            If UBound(s2, 1) >= 1 Then GetWinSizePos.X = CType(s2(1), Integer)
            If UBound(s2, 1) >= 2 Then GetWinSizePos.Width = CType(s2(2), Integer)
            If UBound(s2, 1) >= 3 Then GetWinSizePos.Height = CType(s2(3), Integer)
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetWinSizePos: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Function
End Module
