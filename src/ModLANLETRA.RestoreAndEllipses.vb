' Restores user data from the newest matching zip archives and restarts the program, and holds
' helpers for the eye-test screens: fitting an ellipse to a hand-drawn scotoma outline, deriving
' the Amsler zoom factor and viewing distance, reading labelled measurement values, and adding a
' measurement to the patient tree. Most routines read and write module-level state such as
' scotmanuell, ZoomFaktorAmsler, strAbstand and currentPatValues rather than passing values.
' CalcAmslerZoom must run before calcDistance, because the distance scales with ZoomFaktorAmsler.
' Most routines log errors through WriteLog and carry on with Resume Next, so a failing step
' leaves its outputs unchanged instead of stopping the caller.
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Imaging
Imports System.IO

Partial Module ModLANLETRA


    Public Sub restoreItAll(ByRef frm As Form1, PutPath As String)
        Dim myret As Integer = 0
        Dim FiA() As String
        Dim DDatum, AktDateiZeit, Jetzt As Date
        Dim i As Integer
        Dim FlA(1) As String
        Dim iniFile As String
        Try
            ScreenMousePointer(frm, MousePointer.hourglass)
            ' The rest of the restore requires UBound above zero, so fewer than two entries (or an
            ' empty folder) ends with result code 1.
            FiA = GetSubFiles(PutPath, "*.*", FilesOrDirs.Files, True)
            If UBound(FiA) > 0 Then
                Jetzt = Now
                i = 0
                DDatum = CDate("01.01.1990")
                AktDateiZeit = DDatum
                FlA(0) = ""
                FlA(1) = ""
                ' Picks the newest archive whose name contains _DATA_ as the data archive in
                ' FlA(1); DateDiff in minutes means a file must be at least one minute boundary
                ' later to replace the current choice, e.g. 10:00:30 and 10:00:50 count as equal
                ' and the first found is kept.
                For i = 0 To UBound(FiA) Step 1
                    If InStr(FiA(i), "_DATA_", CompareMethod.Text) > 0 Then
                        AktDateiZeit = File.GetLastWriteTime(FiA(i))
                        If DateDiff(DateInterval.Minute, DDatum, AktDateiZeit) > 0 Then
                            DDatum = AktDateiZeit
                            FlA(1) = FiA(i)
                        End If
                    End If
                Next
                DDatum = CDate("01.01.1990")
                ' Same search for the per-user archive in FlA(0), matching a token that Span takes
                ' from CurrentUserAndHost, wrapped in underscores.
                For i = 0 To UBound(FiA) Step 1
                    If InStr(FiA(i), "_" & Span(CurrentUserAndHost, "\", CompareMethod.Binary, 0, False, True, 1) & "_", CompareMethod.Text) > 0 Then
                        AktDateiZeit = File.GetLastWriteTime(FiA(i))
                        If DateDiff(DateInterval.Minute, DDatum, AktDateiZeit) > 0 Then
                            DDatum = AktDateiZeit
                            FlA(0) = FiA(i)
                        End If
                    End If
                Next
                ' Result codes: 1 = no user zip, 4 = user zip failed to extract, 2 = no data zip
                ' or no DocFolder setting, 3 = data zip failed to extract, 0 = success.
                If LCase(GetExt(FlA(0), True)) = ".zip" Then
                    If getFilesFromArchiv(FlA(0), MyDocFolderLocal, frm.ToolStripProgressBar1, frm, True) Then
                        ' The user archive is extracted first because the DocFolder setting is
                        ' read from the ini file it restores; iniFile first holds that ini path
                        ' and then the folder value read from it.
                        iniFile = AddSlash(EigeneDateienPfad & Trim(Replace(MyShortTitle, "(professional)", "", 1, , CompareMethod.Text)) & "-Dateien", False, "\", True)
                        ' If UserVersion is neither S nor P, no file name is appended and the
                        ' folder path itself is read as the ini file.
                        If UserVersion = "S" Then
                            iniFile = iniFile & "LANLETRA-User.ini"
                        ElseIf UserVersion = "P" Then
                            iniFile = iniFile & "LANLETRA.ini"
                        End If
                        iniFile = AddSlash(CStr(ReadFromIniFile(iniFile, "System", "DocFolder", "", IniRetVal.Text, "", 0)), False, "\", True)
                        If LCase(GetExt(FlA(1), True)) = ".zip" And iniFile.Length > 0 Then
                            If getFilesFromArchiv(FlA(1), iniFile, frm.ToolStripProgressBar1, frm, True) = False Then myret = 3
                        Else
                            myret = 2
                        End If
                    Else
                        myret = 4
                    End If
                Else
                    myret = 1
                End If
            Else
                myret = 1
            End If
            frm.ToolStripProgressBar1.Visible = False
            ScreenMousePointer(frm, MousePointer.normal)
            ' Only a full success restarts the application; forcePrgEnd is set first so the
            ' shutdown path knows the exit is intended.
            If myret = 0 Then
                MsgBox_(mellanoFont, St(346), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Information)
                forcePrgEnd = True
                Application.Restart()
            Else
                MsgBox_(mellanoFont, St(347), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.backItUp: " & ex.Message, logmode, 0, 0, True)
        Finally
            ScreenMousePointer(frm, MousePointer.normal)
        End Try
    End Sub

    ''' <summary>
    ''' Increments iDrawScotomCount and copies point 0 to the new last index, closing the outline,
    ''' so scotmanuell must have room for one more point than were drawn.
    ''' </summary>
    Public Sub calcEllipse(ByRef scotoma(,) As Integer, ByVal ScotomaCur As Integer)
        Dim RadiusArray() As Integer
        Dim i, allcount, hilf, tpunkt As Integer
        Dim scoRadius, scoMittelWinkel, minY, minX, maxX, maxY, MaxKathAdja, MaxKathOppo, MinKath, hilf2 As Integer
        Dim ptMinX, ptMinY, ptMaxX, ptMaxY, ptMaxXMinX As Point
        On Error GoTo ErrorHandler
        WriteLog("Do calcEllipse", 1100, 0, 0, True)
        i = 0
        iDrawScotomCount += 1
        ReDim RadiusArray(iDrawScotomCount)
        allcount = Math.Round(iDrawScotomCount / 2, 0)
        tpunkt = 0
        minX = 99999
        maxX = 0
        minY = 99999
        maxY = 0
        MaxKathAdja = 99999
        MaxKathOppo = 99999
        scoRadius = 0
        scoMittelWinkel = 0
        MinKath = 99999
        ptMaxXMinX.X = 0
        ptMaxXMinX.Y = 0
        hilf = 0
        hilf2 = 0
        scotmanuell(iDrawScotomCount).X = scotmanuell(0).X
        scotmanuell(iDrawScotomCount).Y = scotmanuell(0).Y
        ' Collects the extreme points on each axis; a coordinate equal to 0 is skipped for that
        ' axis only, so it never becomes a minimum or maximum.
        For i = 0 To iDrawScotomCount Step 1
            If scotmanuell(i).X < minX And scotmanuell(i).X <> 0 Then
                minX = scotmanuell(i).X
                ptMinX.X = scotmanuell(i).X
                ptMinX.Y = scotmanuell(i).Y
            End If
            If scotmanuell(i).Y < minY And scotmanuell(i).Y <> 0 Then
                minY = scotmanuell(i).Y
                ptMinY.X = scotmanuell(i).X
                ptMinY.Y = scotmanuell(i).Y
            End If
            If scotmanuell(i).X > maxX And scotmanuell(i).X <> 0 Then
                maxX = scotmanuell(i).X
                ptMaxX.X = scotmanuell(i).X
                ptMaxX.Y = scotmanuell(i).Y
            End If
            If scotmanuell(i).Y > maxY And scotmanuell(i).Y <> 0 Then
                maxY = scotmanuell(i).Y
                ptMaxY.X = scotmanuell(i).X
                ptMaxY.Y = scotmanuell(i).Y
            End If
            RadiusArray(i) = Math.Sqrt(scotmanuell(i).X * scotmanuell(i).X + scotmanuell(i).Y * scotmanuell(i).Y)
        Next
        ' Tilt in degrees of the line from the leftmost to the rightmost point; hilf2 does the
        ' same for the topmost to bottommost line using run over rise, so both measure rotation
        ' from their own axis. If the two extremes share an X, the quotient is infinite and Atan
        ' gives 90.
        hilf = 180 / Math.PI * Math.Atan((ptMaxX.Y - ptMinX.Y) / (ptMaxX.X - ptMinX.X))
        hilf2 = 180 / Math.PI * Math.Atan((ptMaxY.X - ptMinY.X) / (ptMaxY.Y - ptMinY.Y))
        ' Columns 0 to 4 of the scotoma row hold centre X, centre Y, width, height and angle.
        ' Example: leftmost (10,20), rightmost (30,24) give 11 degrees; topmost (20,10),
        ' bottommost (22,30) give 6; the mean 8.5 is stored in the Integer array as 8.
        scotoma(ScotomaCur, 4) = (hilf + hilf2) / 2
        scotoma(ScotomaCur, 0) = minX + (maxX - minX) / 2
        scotoma(ScotomaCur, 1) = minY + (maxY - minY) / 2
        scotoma(ScotomaCur, 2) = maxX - minX
        scotoma(ScotomaCur, 3) = maxY - minY
        ' The bounding-box width and height are scaled by the cosine of the mean angle, e.g. a
        ' width of 20 at 8 degrees becomes 19.8 and is stored as 20.
        scotoma(ScotomaCur, 2) = Math.Cos((scotoma(ScotomaCur, 4) * Math.PI / 180)) * scotoma(ScotomaCur, 2)
        scotoma(ScotomaCur, 3) = Math.Cos((scotoma(ScotomaCur, 4) * Math.PI / 180)) * scotoma(ScotomaCur, 3)
        HasChanged = True
        Exit Sub

ErrorHandler:
        WriteLog("modLANLETRA.calcEllipse: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' When the zoom factor is not 1, the editing controls are locked and both grid-line check
    ''' boxes are forced on; at factor 1 the controls are unlocked again.
    ''' </summary>
    Public Sub CalcAmslerZoom(ByRef frm As Form1)
        On Error GoTo ErrorHandler
        WriteLog("Do ModLANLETRA.ZoomAmsler", 1100, 0, 0, True)
        CalcAmslerZoomAll()
        If ZoomFaktorAmsler <> 1 Then
            SetChangeControls(frm, False)
            If frm.cbHori.CheckState = CheckState.Unchecked Then frm.cbHori.Checked = True
            If frm.cbVert.CheckState = CheckState.Unchecked Then frm.cbVert.Checked = True
        Else
            SetChangeControls(frm, True)
        End If
        Exit Sub

ErrorHandler:
        WriteLog("ModLANLETRA.ZoomAmsler: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Public Sub SetChangeControls(ByRef frm As Form1, was As Boolean)
        ' Enabling is refused while notChangeable is set, but disabling always goes through.
        If was And notChangeable Then Exit Sub
        frm.cbHori.Enabled = was
        frm.cbVert.Enabled = was
        frm.cmdNull.Enabled = was
        frm.CheckBox2.Enabled = was
        ' In the P version the rich text box's ReadOnly takes the same value as was.
        If UserVersion = "P" Then frm.RTB1.ReadOnly = was
    End Sub

    Public Sub CalcAmslerZoomAll()
        On Error GoTo ErrorHandler
        WriteLog("Do ModLANLETRA.ZoomAmslerAll", 1100, 0, 0, True)
        ' A zoom factor above 1 means the local field dimension is larger than the reference
        ' dimension.
        ZoomFaktorAmsler = MyAFeldDim / AFeldDim
        Exit Sub

ErrorHandler:
        WriteLog("ModLANLETRA.ZoomAmslerAll: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Public Function calcDistance(Optional temp As Boolean = False) As String
        Dim ret, res As String
        Dim focalLength, focalLengthInch, myDistance As Integer
        Dim feldSize As Double
        On Error GoTo ErrorHandler
        ret = ""
        WriteLog("Do ModLANLETRA.calcDistance", 1100, 0, 0, True)
        ' The field size in units comes from the pixel width divided by pixels per unit and
        ' zoomed; dividing by tanXdeg gives the distance at which the field spans the test angle.
        ' Example: 400 px at 40 px per unit and zoom 1 give 10; with tanXdeg 0.1 the distance is
        ' 100.
        feldSize = AFeldBreite / ppix * ZoomFaktorAmsler
        focalLength = feldSize / tanXdeg
        focalLengthInch = focalLength * cm1Zoll
        myDistance = focalLengthInch
        res = GetLocalCountry()
        ' The listed country codes take the unconverted value with unit St(147) and clear
        ' bDistincm; all others take the value multiplied by cm1Zoll with unit St(139) and set
        ' bDistincm.
        Select Case res
            Case "US", "GB", "CA", "IE", "NE", "MY", "AU", "NZ"
                myDistance = focalLength
                curEinheit = St(147)
                bDistincm = False
            Case Else
                myDistance = focalLengthInch
                curEinheit = St(139)
                bDistincm = True
        End Select
        ' In normal mode the result goes into strAbstand and an empty string is returned; in temp
        ' mode strAbstand is left alone and the text adds the field width at that distance. Str
        ' puts a leading space before a non-negative number.
        If Not temp Then
            strAbstand = Str(myDistance) & " " & curEinheit
        Else
            ret = Str(myDistance) & " " & curEinheit & " / " & Format(Math.Round(myDistance * tanXdeg, 2), "0.00") & " " & curEinheit
        End If
        calcDistance = ret
        Exit Function

ErrorHandler:
        WriteLog("ModLANLETRA.calcDistance: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function

    Public Function checkFlickerCount() As Integer
        Dim count, i As Integer
        count = 0 : i = 0
        For i = 0 To UBound(flickerFina) Step 1
            ' Replaces Nothing entries with empty strings in place, so the array is altered as a
            ' side effect of counting.
            If flickerFina(i) Is Nothing Then flickerFina(i) = ""
            If cvtNothingStr(flickerFina(i)).Length > 0 Then
                count += 1
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' EcoPrint always forces the invert box on; otherwise the stored state of whichever eye is
    ''' selected is shown, and with neither eye selected the box is left unchanged.
    ''' </summary>
    Public Sub setInversStatus(ByRef frm As Form1, ByVal curPage As Integer)
        If EcoPrint Then
            frm.CheckBox2.Checked = True
        ElseIf frm.RA.Checked Then
            frm.CheckBox2.Checked = CurrentInversStateRA
        ElseIf frm.LA.Checked Then
            frm.CheckBox2.Checked = CurrentInversStateLA
        End If
    End Sub

    Public Function Check4oldMeasurements() As Integer
        Dim nFiles As String()
        Dim Rets As Integer
        Rets = 0
        ' Counts only .akf files directly in MyDocFolder, not in subfolders; there is no error
        ' handler, so a missing folder raises an exception to the caller.
        nFiles = Directory.GetFiles(MyDocFolder, "*.akf")
        Rets = nFiles.Count
        Check4oldMeasurements = Rets
    End Function

    ''' <summary>
    ''' was selects the label: 0 = St(120), 1 = St(210), 2 = St(211), 3 = St(212), 4 = St(121). The
    ''' value is read from the first occurrence of the label, starting one character past its end to
    ''' skip the separator; a missing label or any other was returns 0.
    ''' </summary>
    Public Function GetMessWert(ByVal StrD As String, ByVal was As Integer) As Double
        Dim StrPos As Integer
        Dim StrMesswert As String
        Dim Messw As Double
        StrMesswert = ""
        StrPos = 0
        Messw = 0
        Select Case was
            Case 0
                StrPos = InStr(StrD, St(120))
                If StrPos > 0 Then
                    StrMesswert = Mid_(StrD, StrPos + Len(St(120)) + 1, 0)
                    Messw = Val_(StrMesswert, True, True, False)
                End If
            Case 1
                StrPos = InStr(StrD, St(210))
                If StrPos > 0 Then
                    StrMesswert = Mid_(StrD, StrPos + Len(St(210)) + 1, 0)
                    Messw = Val_(StrMesswert, True, True, False)
                End If
            Case 2
                StrPos = InStr(StrD, St(211))
                If StrPos > 0 Then
                    StrMesswert = Mid_(StrD, StrPos + Len(St(211)) + 1, 0)
                    Messw = Val_(StrMesswert, True, True, False)
                End If
            Case 3
                StrPos = InStr(StrD, St(212))
                If StrPos > 0 Then
                    StrMesswert = Mid_(StrD, StrPos + Len(St(212)) + 1, 0)
                    Messw = Val_(StrMesswert, True, True, False)
                End If
            Case 4
                StrPos = InStr(StrD, St(121))
                If StrPos > 0 Then
                    StrMesswert = Mid_(StrD, StrPos + Len(St(121)) + 1, 0)
                    Messw = Val_(StrMesswert, True, True, False)
                End If
        End Select
        Return Messw
    End Function

    Public Function GetNetTime() As Date
        Dim T As Date
        Dim useFi As String = ""
        T = clsNTP.GetTime()
        ' Date.MinValue signals that the network time could not be fetched; a temporary file is
        ' then written and its last-write time used as the local clock before the file is deleted.
        If T = Date.MinValue Then
            useFi = MyDocFolder & cvtBase642Hex(SerialHash) & ".txt"
            PutTextFile(useFi, "Test", False, 0, False)
            T = File.GetLastWriteTime(useFi)
            Kill_(useFi, 3)
        End If
        GetNetTime = T
    End Function

    ''' <summary>
    ''' Starts the fetch on a background thread and returns at once; the thread is neither joined
    ''' nor stored, so any result has to be handled inside clsNTPThread.
    ''' </summary>
    Public Sub GetNetTimeAsync()
        Dim myobj As New clsNTPThread
        Dim newTh As New Threading.Thread(AddressOf myobj.nthreadGetTime) ' Initialisiert eine neue Instanz der Thread-Klasse.
        ' Startet einen Thread
        newTh.Start()
    End Sub

    Public Sub readImpMsgThread()
        Dim newTh As New Threading.Thread(AddressOf readImpMsg) ' Initialisiert eine neue Instanz der Thread-Klasse.
        ' Startet einen Thread
        newTh.Start()
    End Sub

    Public Sub AddTVData2Treeview(TVRecs As Windows.Forms.TreeView, tv As Windows.Forms.TreeView)
    End Sub

    Public Sub AddInfo2Treeview(ByRef frm As Form1, ByRef TV As System.Windows.Forms.TreeView, FiNa As String, NameVorname As String)
        Dim curDate As String
        Dim cnt, entryPos As Integer
        Dim exNode As System.Windows.Forms.TreeNode
        Dim LADaten As String
        Dim index As Integer
        Dim RetPf() As String

        'Tag = ID, Name im tooltiptext
        On Error GoTo ErrorHandler
        ScreenMousePointer(frm, MousePointer.hourglass)
        entryPos = 0
        cnt = 0
        curDate = Now.Date
        Dim foundDatePatEntry As Boolean
        Dim x As StammPatDataStrk
        x = splitName(NameVorname, True)
        ' Looks for the top-level patient node whose Tag equals the customer number parsed from
        ' NameVorname.
        While cnt <= TV.Nodes.Count - 1 And Not foundDatePatEntry
            If TV.Nodes(cnt).Tag.ToString = x.KdNr Then
                foundDatePatEntry = True
                exNode = TV.Nodes(cnt)
            Else
                cnt += 1
            End If
        End While
        ' patient existiert
        If Not IsNothing(exNode) Then
            If UseKdNrInTree Then
                exNode.Text = x.KdNr
            End If
            ' Finds an existing child for the same file, so a measurement saved again replaces its
            ' entry instead of appearing twice.
            While entryPos < exNode.Nodes.Count
                If Not exNode.Nodes(entryPos) Is Nothing Then
                    If GetFileName(FiNa, True, "\", False, 0) = exNode.Nodes(entryPos).Tag.ToString Then Exit While
                    entryPos = entryPos + 1
                End If
            End While

            If entryPos < exNode.Nodes.Count Then exNode.Nodes(entryPos).Remove()
            entryPos = exNode.Nodes.Count
            ' The new entry is always appended last, labelled with the file's last-write time and
            ' tagged with the path relative to MyDocFolder; the code below relies on it being at
            ' Count - 1.
            exNode.Nodes.Add(File.GetLastWriteTime(FiNa).ToString)
            exNode.Nodes(entryPos).Tag = Replace(FiNa, MyDocFolder, "")
            exNode.Nodes(entryPos).ToolTipText = GetFileName(FiNa, False, "\", False, 0)
            foundDatePatEntry = False
            LADaten = ""
            index = 0
            ' Ensures the slot for the selected eye has a value: %INIT% for the left eye, or for
            ' the right eye a template with every measurement at zero that uses the same labels
            ' GetMessWert looks for.
            If frm.LA.Checked Then
                If getCurrentPatValues(1) = "" Then chgCurrentPatValues(1, "%INIT%")
            Else
                If getCurrentPatValues(0) = "" Then chgCurrentPatValues(0, St(26) & ": " & St(120) & " 0" & deciDelim & "000" & dDelim & St(210) & ": 0" & deciDelim & "00" & dDelim & St(211) & ": 0" & deciDelim & "00" & dDelim & St(212) & ": 0" & deciDelim & "00" & dDelim & St(121) & " 0" & deciDelim & "000")
            End If
            LADaten = currentPatValues
            If Len(LADaten) > 0 Then
                ' currentPatValues must split into at least three parts: 0 and 1 hold the two
                ' eyes' values, and 2 holds the name stored under Names.
                RetPf = Split(LADaten, MyDeli)
                ' Only data without St(39) is summarised; otherwise foundDatePatEntry stays False,
                ' so the entry added above remains but the tree is not sorted, nothing is selected
                ' and TreeviewHasChanged is not set.
                If InStr(LADaten, St(39), CompareMethod.Text) = 0 Then
                    RetPf(1) = Replace(RetPf(1), St(21), St(46) & ":", 1, , CompareMethod.Text)
                    ' Replace with a count of 1 turns the first line break into the St(120) label
                    ' and the next into St(121); any remaining breaks become " / " when the child
                    ' node is added.
                    RetPf(1) = Replace(RetPf(1), vbCrLf, " " & St(46) & " " & St(120), 1, 1)
                    RetPf(1) = Replace(RetPf(1), vbCrLf, " " & St(121), 1, 1)
                    RetPf(1) = St(46) & dDelim & RetPf(1)
                    exNode.Nodes(exNode.Nodes.Count - 1).Nodes.Add(Replace$(RetPf(1), vbCrLf, " / "))
                    RetPf(0) = Replace(RetPf(0), St(20), St(47) & ":", 1, , CompareMethod.Text)
                    RetPf(0) = Replace(RetPf(0), vbCrLf, " " & St(47) & " " & St(120), 1, 1)
                    RetPf(0) = Replace(RetPf(0), vbCrLf, " " & St(121), 1, 1)
                    RetPf(0) = St(47) & dDelim & RetPf(0)
                    exNode.Nodes(exNode.Nodes.Count - 1).Nodes.Add(Replace$(RetPf(0), vbCrLf, " / "))
                    ' All three ini entries are keyed by the file name; only the Values entry is
                    ' written with aesKey converted to text as an extra argument.
                    WriteToIniFile(Treeini, "Values", GetFileName(FiNa, True, "\", False, 0), LADaten, IniWriteTyp.unicod, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
                    WriteToIniFile(Treeini, "Names", GetFileName(FiNa, True, "\", False, 0), RetPf(2), IniWriteTyp.unicod, False, "", 0)
                    WriteToIniFile(Treeini, "TimeStamp", GetFileName(FiNa, True, "\", False, 0), File.GetLastWriteTime(FiNa), IniWriteTyp.unicod, False, "", 0)
                    foundDatePatEntry = True
                End If
            End If
        Else
            ' An unknown patient is added as a new top-level node by Add2Treeview, and no child is
            ' selected afterwards because exNode stays Nothing.
            Add2Treeview(frm, TV, currentPatValues, FiNa, True, False)
            foundDatePatEntry = True
        End If
        If foundDatePatEntry Then
            SortNodes(TV.Nodes, True, True, 2, frm.ToolStripProgressBar1, True)
            If Not IsNothing(exNode) Then
                exNode.Expand()
                ' Selects the child built from part 1 when RA is checked and the one built from
                ' part 0 otherwise.
                If frm.RA.Checked Then
                    TV.SelectedNode = exNode.Nodes(exNode.Nodes.Count - 1).Nodes.Item(0)
                Else
                    TV.SelectedNode = exNode.Nodes(exNode.Nodes.Count - 1).Nodes.Item(1)
                End If
            End If
            TreeviewHasChanged = True
        End If

        ScreenMousePointer(frm, MousePointer.normal)
        Exit Sub

' Resume Next continues after a failing step, so the mouse pointer is still reset at the end.
ErrorHandler:
        WriteLog("ModLANLETRA.AddInfo2Treeview: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

End Module
