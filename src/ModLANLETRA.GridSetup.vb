' Keeps the patient values in one MyDeli-delimited string, lays out the Amsler grid as straight
' Bezier segments, and manages a table of elliptical scotomas. chgCurrentPatValues rewrites one
' slot of currentPatValues, and getCurrentPatValues reads one slot back. initAmslerFieldDim or
' initAmslerScreen must run before initAmslerBezier, because they set AFeldDim, AnzFelder and
' AFeldBreite, which it reads. Each scotoma row holds centre x, centre y, width, height and angle.
' A row with width and height of 1 counts as free, which GetScotoma1stFree, GetCurScotoma and
' PosInsideEllipse all depend on.
Imports System.Drawing.Drawing2D
Partial Module ModLANLETRA

    ' crRectangle = Nemeth
    '   crEllipsis_old = danach
    ' crEllipsis = Jetzt

    ' Metamorphosis is : 4.0
    '3 = usedirection
    '4 = angle

    'subID,feldID..   nach laden ans Programm weitergeben...

    Public Sub chgCurrentPatValues(ByVal nr As Integer, ByVal txt As String)
        ' Replaces slot nr of currentPatValues with txt and leaves every other slot as it was.
        ' Slot 0 goes with ScotomGemessenLA, slot 1 with ScotomGemessenRA, and slot 2 is passed
        ' through formatNameText.
        Dim Ar() As String
        Dim i As Integer
        Dim retS As String
        Dim defaultValues As String
        Dim defaultValuesN As String
        'refresh userdefined phrases

        Try
            retS = ""
            i = 0

            ' defaultValues is the all-zero value text; defaultValuesN has the same labels but
            ' ngemDelim in place of each number. The swap happens only while the matching eye's
            ' ScotomGemessen flag is still "-".
            defaultValues = St(121) + " 0" + deciDelim + "000" + dDelim _
                + St(211) + ": 0" + deciDelim + "00" + dDelim _
                + St(212) + ": 0" + deciDelim + "00"

            defaultValuesN = St(121) + ngemDelim + dDelim _
                + St(211) + ":" + ngemDelim + dDelim _
                + St(212) + ":" + ngemDelim

            'defaultvalues werden dann eingetragen, wenn noch kein Scotom gemessen ist
            If nr = 0 AndAlso ScotomGemessenLA = "-" Then
                txt = Replace(txt, defaultValues, defaultValuesN)
            End If
            If nr = 1 AndAlso ScotomGemessenRA = "-" Then
                txt = Replace(txt, defaultValues, defaultValuesN)
            End If

            If nr = 2 Then
                txt = formatNameText(txt, 0)
            End If

            Ar = Split(currentPatValues, MyDeli)

            ' A string with exactly five fields keeps them; any other count is padded or cut to
            ' four slots (0..3). For example, "a|b" becomes four slots whose last two are Nothing,
            ' and the loop turns those into "". Slot 4 can therefore only be written when five
            ' fields already exist.
            If UBound(Ar) <> 4 Then
                ReDim Preserve Ar(3)
            End If

            ' If nr is outside the slot range, no slot matches, and the string is rebuilt
            ' unchanged apart from the later vbLf replacement.
            For i = 0 To UBound(Ar)
                If IsNothing(Ar(i)) Then Ar(i) = ""

                If nr <> i Then
                    retS = retS + Ar(i) + MyDeli
                Else

REM Hier muß entschieden werden, was in die Patientendaten geschrieben wird !

                    If txt = "%INIT%" AndAlso (i = 0 Or i = 1) Then
                        'NEMETH + DANACH
                        txt = St(26) + ": " + St(120) + " 0" + deciDelim + "000" + dDelim _
                        + St(210) + ": 0" + deciDelim + "00" + dDelim _
                        + St(211) + ": 0" + deciDelim + "00" + dDelim _
                        + St(212) + ": 0" + deciDelim + "00" + dDelim _
                        + St(121) + " 0" + deciDelim + "000"
                    End If
                    ' When txt is "%INIT%" for slot 0 or 1, it has been expanded to the full zero
                    ' template; other slots store "%INIT%" literally.
                    retS = retS + txt + MyDeli
                End If
            Next
            ' Removes the last character, which is meant to be the MyDeli added after the final
            ' slot.
            retS = Left_(retS, retS.Length - 1)
            'Kleiner Bugfix (111009...)
            retS = Replace(retS, vbLf + St(121), dDelim + St(121))

            ' currentPatValues is assigned only here, so an exception earlier in the method leaves
            ' it untouched.
            currentPatValues = retS

        Catch ex As Exception
            WriteLog("ModLANLETRA.chgCurrentPatValues: " + ex.Message, logmode, 0, 0, True)
        End Try

    End Sub


    ''' <summary>
    ''' Returns one slot of currentPatValues. If nr is outside 0..3, the index throws, the error is
    ''' logged, and "" is returned.
    ''' </summary>
    Public Function getCurrentPatValues(ByVal nr As Integer) As String

        'Liefert die Patientendaten bzw Scotome zurück

        Try
            Dim Ar() As String
            Dim i As Integer
            Dim retS As String

            retS = ""
            i = 0
            Ar = Split(currentPatValues, MyDeli)

            ' Here every string is forced to four slots, so a fifth field that chgCurrentPatValues
            ' can keep is never readable through this function.
            If UBound(Ar) <> 3 Then
                ReDim Preserve Ar(3)
            End If
            retS = Ar(nr)
            ' Slots added by padding are Nothing, so they are returned as "".
            If IsNothing(retS) Then retS = ""

            getCurrentPatValues = retS

        Catch ex As Exception
            WriteLog("ModLANLETRA.getCurrentPatValues: " + ex.Message, logmode, 0, 0, True)
            getCurrentPatValues = ""
        End Try

    End Function

    ''' <summary>
    ''' Builds a delimited string from the selected tree node: child 1 text, then child 0 text, then
    ''' the ancestor's text, then RTB1's RTF. A level-2 node reads its parent's children and its
    ''' grandparent; a level-1 node reads its own children and its parent. A level-0 selection
    ''' yields only the RTF, and no selection yields "".
    ''' </summary>
    Public Function getSelectedPatValues(ByRef frm As Form1, ByRef tv As TreeView) As String

        'Liefert die Patientendaten oder Scotome zurück
        Try
            Dim retS As String
            retS = ""

            '1. Patid Nachname Vorname Geburtsdatum ggf Schlüssel, SexSeitenkürzel, Email, Tel
            '2. StA, StU
            '3. Auswahl in Tabelle

            If IsNothing(tv.SelectedNode) = False Then
                If tv.SelectedNode.Level = 2 Then
                    '3 0 Auswahl in Tabelle

                    retS = tv.SelectedNode.Parent.Nodes(1).Text + MyDeli
                    retS = retS + tv.SelectedNode.Parent.Nodes(0).Text + MyDeli
                    retS = retS + tv.SelectedNode.Parent.Parent.Text + MyDeli
                End If

                If tv.SelectedNode.Level = 1 Then
                    '2 0 StA, StU
                    retS = tv.SelectedNode.Nodes(1).Text + MyDeli
                    retS = retS + tv.SelectedNode.Nodes(0).Text + MyDeli
                    retS = retS + tv.SelectedNode.Parent.Text + MyDeli
                End If

                ' Strips the St(46) and St(47) label prefixes, together with their dDelim, from
                ' the node texts.
                retS = Replace(retS, St(46) + dDelim, "")
                retS = Replace(retS, St(47) + dDelim, "")

                retS = retS + frm.RTB1.Rtf + MyDeli
            End If

            getSelectedPatValues = retS

        Catch ex As Exception
            WriteLog("ModLANLETRA.getSelectedPatValues: " + ex.Message, logmode, 0, 0, True)
            getSelectedPatValues = ""
        End Try

    End Function

    ''' <summary>
    ''' Maps a SmoothingMode member name to the enum value by comparing against the ToString names,
    ''' so the match is case-sensitive. Empty or unknown text gives None; HighQuality is returned
    ''' only if the comparison throws.
    ''' </summary>
    Public Function getAliasingMode(ByVal mode As String) As SmoothingMode

        Try
            Select Case mode
                Case SmoothingMode.HighQuality.ToString
                    getAliasingMode = SmoothingMode.HighQuality
                Case SmoothingMode.AntiAlias.ToString
                    getAliasingMode = SmoothingMode.AntiAlias
                Case SmoothingMode.HighSpeed.ToString
                    getAliasingMode = SmoothingMode.HighSpeed
                Case SmoothingMode.Invalid.ToString
                    getAliasingMode = SmoothingMode.Invalid
                Case Else
                    getAliasingMode = SmoothingMode.None
            End Select
        Catch ex As Exception
            WriteLog("ModLANLETRA.getAliasingMode: " + ex.Message, logmode, 0, 0, True)
            getAliasingMode = SmoothingMode.HighQuality
        End Try

    End Function

    ''' <summary>
    ''' Online, downloads strUrl, overwrites the cached copy in MyDocFolderLocal under the name
    ''' after the last "/", and returns that local path. Offline, it returns the cached path if the
    ''' file exists; otherwise it shows an error box and returns strUrl unchanged.
    ''' </summary>
    Public Function getcorURL(ByVal strUrl As String, MsgBoxO As Form) As String
        'getcorURL liefert die korrigierte URL zurück, wenn 2. internet aktiv, sonst die alte oder die bak URL
        Dim txt As String = strUrl
        Dim fn As String = GetFileName(strUrl, True, "/", False, 0) 'druch slash getrennt !
        Dim path As String = MyDocFolderLocal + fn

        If clsNetwork.AvailInternetSync(False) Then
            Dim newtxt As String = clsNetwork.GetHttpFile(strUrl, True, "", 30000, "")
            If FileEx(path) Then Kill_(path, 3)
            PutTextFile(path, newtxt, False, 0, False)
            txt = path
        Else
            If FileEx(path) Then
                txt = path
            Else
                'kann ich eigentlich nicht laden...
                MsgBox_(app4eyesFont, St(217), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Error)
            End If
        End If
        Return txt
    End Function

    ''' <summary>
    ''' Every grid cell (i, j) gets one horizontal and one vertical cubic Bezier segment of four
    ''' points. Both inner control points sit at the segment's midpoint, so each line starts
    ''' straight. With AFeldBreite 50, i=2, j=0, the horizontal points are (100,50), (125,50),
    ''' (125,50), (150,50).
    ''' </summary>
    Public Sub initAmslerBezier(ByRef frm As Form1, Optional ByVal SetSpalte0 As Integer = -1, Optional ByVal SetZeile0 As Integer = -1, Optional ByVal WelchesAuge As Integer = 0)
        '0 beide, 1 links, 2 rechts

        'AmslerBezier wird bei Start, Amslerdimensionen ändern, Scotom ändern Markierung aufgehoben aufgerufen
        'Inits der Amslergitter und des Scotoms !

        If AnzFelder > MaxAnzFelder Then AnzFelder = MaxAnzFelder

        Dim i, j As Integer
        Try

            For j = 0 To AnzFelder - 1
                For i = 0 To AnzFelder - 1
                    ' SetZeile0 limits the reset to the horizontal line with index j; SetSpalte0
                    ' limits it to the vertical line at x=(j+1)*AFeldBreite. Both at -1 resets the
                    ' whole grid.
                    If SetZeile0 = -1 Or j = SetZeile0 Then
                        AmslerBezierFeldH(i, j, 0).X = i * AFeldBreite
                        AmslerBezierFeldH(i, j, 0).Y = (j + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 1).X = i * AFeldBreite + (AFeldBreite / 2)
                        AmslerBezierFeldH(i, j, 1).Y = (j + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 2).X = i * AFeldBreite + (AFeldBreite / 2)
                        AmslerBezierFeldH(i, j, 2).Y = (j + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 3).X = (i + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 3).Y = (j + 1) * AFeldBreite
                    End If
                    If SetSpalte0 = -1 Or SetSpalte0 = j Then
                        AmslerBezierFeldV(i, j, 0).Y = i * AFeldBreite
                        AmslerBezierFeldV(i, j, 0).X = (j + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 1).Y = i * AFeldBreite + (AFeldBreite / 2)
                        AmslerBezierFeldV(i, j, 1).X = (j + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 2).Y = i * AFeldBreite + (AFeldBreite / 2)
                        AmslerBezierFeldV(i, j, 2).X = (j + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 3).Y = (i + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 3).X = (j + 1) * AFeldBreite
                    End If
                Next i
            Next j

            ' Scotomas are reset on a full reinit, or on a partial one when CheckBox1 is checked.
            If frm.CheckBox1.Checked Or (SetSpalte0 = -1 And SetZeile0 = -1) Then

                InitScotomaField(frm, scotoma_Meta)
                InitScotomaField(frm, scotoma)
            End If

            If SetSpalte0 = -1 And SetZeile0 = -1 Then
                HasChanged = False
            End If

            frm.cmdSave.Enabled = HasChanged

            ' The final enabled state depends only on AutoSave: the button is disabled when
            ' AutoSave is on and enabled otherwise.
            If AutoSave = True Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = True
            End If

            ' Only a full reinit with DontChangeAFeldDim False copies the working arrays into the
            ' per-eye arrays. WelchesAuge 0 fills both eyes, 1 the left (lA) and 2 the right (rA).
            If DontChangeAFeldDim = False Then
                If SetSpalte0 = -1 And SetZeile0 = -1 Then
                    If WelchesAuge = 0 Or WelchesAuge = 1 Then 'links oder beide
                        ' The element count (n+1)*(n+1)*4 treats the Bezier arrays as square with
                        ' four points per cell; Array.Copy walks them in flat row-major order.
                        Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
                        Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)
                        Array.Copy(scotoma, scotomaLA, scotoma.Length)
                        Array.Copy(scotoma_Meta, scotomaLA_Meta, scotoma_Meta.Length)
                    End If
                    If WelchesAuge = 0 Or WelchesAuge = 2 Then 'rechts oder beide
                        Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
                        Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)

                        Array.Copy(scotoma, scotomaRA, scotoma.Length)

                        Array.Copy(scotoma_Meta, scotomaRA_Meta, scotoma_Meta.Length)
                    End If
                End If
            End If

        Catch ex As Exception
            WriteLog("error in Amsler.initAmslerBezier: " + ex.Message, logmode, 0, 0, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sets AFeldDim to 85% of the biggest screen's height, rounded down to hundreds; for example,
    ''' 1080 becomes 918, which becomes 900. It then picks the line count either automatically or
    ''' from the ini file.
    ''' </summary>
    Public Sub initAmslerFieldDim(ByVal automatisch As Boolean)
        'Die Maße beziehen sich auf AFeldDim
        Try
            'there is no odd numbers
            If MaxAnzFelder Mod 2 = 1 Then MaxAnzFelder = MaxAnzFelder + 1
            ' Clearing initAnzFelder makes the next initAmslerScreen call recompute the count.
            initAnzFelder = 0
            'breite = höhe des Amsler 99% = ... 87% ganzes Bild, dann 85% Ausschnitt
            AFeldDim = Int(System.Windows.Forms.Screen.AllScreens(BiggestScreen).Bounds.Height * 0.85 / 100) * 100

            If automatisch = True Then
                MinLineAbstand = ReadFromIniFile(iniFile, "View", "MinLineDist", minimalerLinienAbstand, IniRetVal.ZahlDouble, "", 0)

                ' Starting at MaxAnzFelder+2 and stepping down by 2 keeps the count even. With
                ' AFeldDim 900 and MaxAnzFelder 20, it tries 20 (cell 45), then 18 (cell 50), and
                ' so on, until the cell width scaled by ppix and cm1Zoll exceeds MinLineAbstand.
                AnzFelder = MaxAnzFelder + 2

                Do
                    AnzFelder = AnzFelder - 2
                    AFeldBreite = AFeldDim / AnzFelder
                Loop Until AFeldBreite / ppix * cm1Zoll > MinLineAbstand

                'gleich AnzFelderMax setzen
                MaxAnzFelder = AnzFelder
                ' The chosen count becomes the new MaxAnzFelder and is stored as AmslerLines, so
                ' manual mode later starts from it.
                WriteToIniFile(iniFile, "View", "AmslerLines", AnzFelder, 3L, False, "", 0)

            Else
                If MaxAnzFelder Mod 2 = 1 Then MaxAnzFelder = MaxAnzFelder + 1
                AnzFelder = ReadFromIniFile(iniFile, "View", "AmslerLines", "10", IniRetVal.ZahlInt, "", 0)
                ' The stored count, defaulting to 10, is passed through MussLTInt with
                ' maximalesGesichtsfeld and MussGTInt with minimalesGesichtsfeld.
                AnzFelder = MussGTInt(MussLTInt(AnzFelder, maximalesGesichtsfeld), minimalesGesichtsfeld)
                AFeldBreite = AFeldDim / AnzFelder

            End If

            ' The arrays are redimensioned only after the final AnzFelder is known.
            redimAmslerField(AnzFelder)
            MyAFeldDim = AFeldDim

        Catch ex As Exception
            WriteLog("ModLANLETRA.initAmslerFieldDim: " + ex.Message, logmode, 0, 0, True)
        End Try

    End Sub

    ''' <summary>
    ''' Uses On Error with Resume Next: a failing statement is logged and execution continues at the
    ''' next one.
    ''' </summary>
    Public Sub initAmslerScreen(ByRef frm As Form1)
        ' set ScreenSize
        On Error GoTo L0

        WriteLog("Do ModLANLETRA.initAmslerScreen", 1100, 0, 0, True)

        iCaptionHeight = GetTitleHeight()
        ' Dimensions and count are recomputed only while initAnzFelder is 0; later calls recompute
        ' just AFeldBreite.
        If initAnzFelder = 0 Then
            ScSize = ScreenSize(frm)

            If ScSize.X > ScSize.Y Then
                ' A landscape screen uses GetAFeldDim; a portrait screen uses its full width.
                AFeldDim = GetAFeldDim(frm)
            Else
                AFeldDim = ScSize.X
            End If
            minAFeldDim = minAFeldDimV * ppix
            ' If MaxAnzFelder cells of minAFeldDim pixels would not fit, the count is cut to what
            ' fits and rounded down to even. For example, AFeldDim 600 with minAFeldDim 40 and
            ' MaxAnzFelder 20 gives Int(15)=15, which becomes 14; a result below 2 or above the
            ' maximum falls back to MaxAnzFelder.
            If AFeldDim < minAFeldDim * MaxAnzFelder Then
                AnzFelder = Int(AFeldDim / minAFeldDim)
                If AnzFelder > MaxAnzFelder Or AnzFelder < (2) Then AnzFelder = MaxAnzFelder
                If AnzFelder Mod 2 = 1 Then
                    AnzFelder = AnzFelder - 1
                End If
            End If
            initAnzFelder = AnzFelder
        End If

        AFeldBreite = AFeldDim / AnzFelder

        Exit Sub
L0:
        WriteLog("ModLANLETRA.initAmslerScreen: " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next

    End Sub

    ''' <summary>
    ''' Logs the call and returns 0.
    ''' </summary>
    Public Function GetTitleHeight() As Integer

        On Error GoTo L0
        WriteLog("Do Form1_GetTitleHeight", 1100, 0, 0, True)

        GetTitleHeight = 0

        Exit Function
L0:
        WriteLog("Form1.GetTitleHeight: " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next

    End Function

    ''' <summary>
    ''' Returns the index of the scotoma under the mouse, preferring the nearest centre, or -1 if
    ''' there is none. Free slots (width + height of 2 or less) are skipped.
    ''' </summary>
    Public Function GetCurScotoma(ByRef frm As Form1, ByVal scotoma(,) As Integer, ByVal MouseX As Integer, ByVal MouseY As Integer) As Integer
        'return scotom-Nr, die unter Mousex und MouseY liegt
        Dim Ws As Integer = -1
        Dim fz_wdh As Integer = 9999999
        Dim fz As Integer = 0
        Dim i As Integer = 0
        Try

            For i = 0 To scotomaMax - 1
                If scotoma(i, 2) + scotoma(i, 3) > 2 Then
                    ' fz is an Integer, so the Euclidean distance is rounded; for example, offsets
                    ' of 3 and 4 give 5.
                    fz = Math.Sqrt(Math.Abs(scotoma(i, 0) - MouseX) * Math.Abs(scotoma(i, 0) - MouseX) + Math.Abs(scotoma(i, 1) - MouseY) * Math.Abs(scotoma(i, 1) - MouseY))
                    If fz < fz_wdh Then
                        If PosInsideEllipse(MouseX, MouseY, scotoma(i, 0), scotoma(i, 1), scotoma(i, 2), scotoma(i, 3), scotoma(i, 4)) Then
                            Ws = i
                            fz_wdh = fz
                        Else
                            Ws = -1
                        End If
                    End If
                End If
            Next i

        Catch ex As Exception
            WriteLog("ModLanleTra.GetCurScotoma: " + ex.Message, logmode, 0, 0, True)
        End Try

        GetCurScotoma = Ws
    End Function

    ''' <summary>
    ''' Returns the first slot whose width and height are both 1 or less, or -1 when every slot is
    ''' used.
    ''' </summary>
    Public Function GetScotoma1stFree(ByVal scotoma(,) As Integer) As Integer
        'liefert die erste freie Scotom-Nr
        Dim Ws As Integer = -1
        Dim i As Integer
        For i = 0 To scotomaMax - 1 Step 1
            If scotoma(i, 3) <= 1 And scotoma(i, 2) <= 1 Then
                Ws = i
                Exit For
            End If
        Next i
        GetScotoma1stFree = Ws
    End Function

    ''' <summary>
    ''' With welches -1, every slot is reset to the grid centre with size 1 and angle 0. A single
    ''' slot gets angle 1 instead, and an index of scotomaMax or more returns False. PicB1 is then
    ''' redrawn.
    ''' </summary>
    Public Function InitScotomaField(ByRef frm As Form1, ByRef scotoma(,) As Integer, Optional ByVal welches As Integer = -1) As Boolean
        Dim i As Integer = 0
        Try
            If welches = -1 Then
                For i = 0 To scotomaMax - 1
                    scotoma(i, 0) = AFeldDim / 2
                    scotoma(i, 1) = AFeldDim / 2
                    scotoma(i, 2) = 1
                    scotoma(i, 3) = 1
                    scotoma(i, 4) = 0
                Next
            Else
                If welches < scotomaMax Then
                    scotoma(welches, 0) = AFeldDim / 2
                    scotoma(welches, 1) = AFeldDim / 2
                    scotoma(welches, 2) = 1
                    scotoma(welches, 3) = 1
                    scotoma(welches, 4) = 1
                Else
                    Return False
                End If
            End If
            frm.PicB1.Refresh()
            Return True
        Catch ex As Exception
            ' An exception with this HResult still counts as success and is not logged.
            If ex.HResult = -2146233079 Then Return True
            WriteLog("ModLanleTra.InitScotomaField: " + ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' hx and hy are full axis lengths, so they are halved. The point's offset is rotated by angle
    ''' degrees into the ellipse's frame, and the point is inside when the normalised sum is 1 or
    ''' less. With centre (100,100), hx 40, hy 20, angle 0: point (115,100) gives 225/400 = 0.5625,
    ''' which is inside; (100,115) gives 225/100 = 2.25, which is outside.
    ''' </summary>
    Public Function PosInsideEllipse(ByVal px As Integer, ByVal py As Integer, ByVal ex As Integer, ByVal ey As Integer, ByVal hx As Integer, ByVal hy As Integer, ByVal angle As Integer) As Boolean

        ' Axes below 2 never contain a point, so free slots of size 1 are never hit.
        If hx < 2 Then Return False
        If hy < 2 Then Return False

        Dim a As Single
        Dim b As Single
        Dim c As Single
        Dim rad As Single

        rad = angle * Math.PI / 180

        a = ((Math.Cos(rad) * (px - ex)) + (Math.Sin(rad) * (py - ey))) ^ 2 / (hx / 2) ^ 2
        b = ((Math.Sin(rad) * (px - ex)) - (Math.Cos(rad) * (py - ey))) ^ 2 / (hy / 2) ^ 2
        c = a + b
        If c <= 1 Then
            PosInsideEllipse = True
        Else
            PosInsideEllipse = False

        End If

    End Function

End Module
