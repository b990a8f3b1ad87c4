' Fills a TreeView with one root node per patient and one child node per measurement file, and
' keeps patient master data in the INI file StammDatenFile. Add2Treeview first calls
' findTagInTreeview to skip files already tagged in the tree, then resolves the patient's number
' through getMasterDataKdNr and hangs measurement and remark nodes under the patient via
' AddTreeviewChild. A number is found through a hash of the trimmed names (GetNamesHash), stored
' as a key in the [Keys] section. SaveMasterData issues new numbers from the [Numbers] KdNo
' counter and writes each field into a section named by the number. RSAAttached scans a byte
' buffer for a marker run and records the kind found in the shared EncFrom.
Option Strict Off
Option Explicit On

Partial Module ModLANLETRA

    ''' <summary>
    ''' Returns False when GetRemarks is empty, when the file is already in the tree, or when its
    ''' nodes were added. It returns True only when the first remark part equals St(42),
    ''' ShowAllFiles is off and CheckForUnreadableFiles is set. Because the handler at L0 ends in
    ''' Resume Next, a failing statement is logged and skipped, and control still reaches the
    ''' pointer reset and return at the end.
    ''' </summary>
    Public Function Add2Treeview(ByRef frm As Form1, ByRef tv As TreeView, ByVal GetRemarks As String, ByVal FiNa As String,
                                       Optional ByVal CheckForUnreadableFiles As Boolean = True, Optional ByVal immedSort As Boolean = False) As Boolean

        ScreenMousePointer(frm, MousePointer.hourglass)

        Dim TimeLW As Date  ' Date & Time of Measurement from FileSystemInfo
        Dim TimeDT As String = ""   ' Date & time of measurement string from File itself
        Dim TeilStr() As String = Nothing
        Dim PatNaiKdNr As String = ""
        Dim i As Integer
        Dim X As Boolean = False       ' check if Patient exists in Treeview
        Dim PatNameNode As TreeNode = Nothing
        Dim MessungsNode As TreeNode = Nothing
        Dim iRes As Integer = 1   ' Where to insert measurement (first or last position)
        Dim ret As Boolean = False  ' Return -Value making the difference between different measurements
        Dim sDta As StammPatDataStrk
        Dim Kpl As String = ""
        sDta = initStammPatData()
        On Error GoTo L0
        ' Check if Timestamp is already existent in TV
        If findTagInTreeview(frm, tv, GetFileName(FiNa, True, "\", False, 0)) Then
            LastLoadFiNa = ""
            ScreenMousePointer(frm, MousePointer.normal)
            Return False   ' File exists already regarding it's Timestamp
        End If

        If Len(GetRemarks) > 0 Then
            ' The parts at indexes 0, 1, 2 and 4 are read below, and part 2 holds the patient
            ' name.
            TeilStr = Split(GetRemarks, MyDeli)
            Application.DoEvents()
            ' TimeLW later becomes the measurement node's text, because AddTreeviewChild takes it
            ' as its String argument.
            TimeLW = IO.File.GetLastWriteTime(FiNa)

            ' Only names containing an underscore carry a date part. TimeDT is narrowed at a
            ' further underscore and then at a space before the comparison below.
            If InStr(GetFileName(FiNa, False, "\", False, 0), "_") > 0 Then

                TimeDT = GetPartStr(GetFileName(FiNa, False, "\", False, 0), "_", stdFileExt, True, False, False, False, 1, False, False, False)

                If InStr(TimeDT, "_") > 0 Then
                    TimeDT = Span(TimeDT, "_", vbBinaryCompare, 0, False, True, 1)
                End If

                If InStr(TimeDT, " ") > 0 Then
                    TimeDT = Span(TimeDT, " ", vbBinaryCompare, 0, False, True, 1)
                End If

                ' The first 10 characters of the last-write time's string form are compared with
                ' the date taken from the file name.
                If CDate(Left_(TimeLW, 10)) <> CDate(TimeDT) Then
                    If IsDate(TimeDT) Then
                    End If
                End If

            End If
            ' Kpl is the display text used only when a new patient node is created. It is masked
            ' like MaskThePatients does, and is replaced by the number when UseKdNrInTree is set.
            If MaskPatName Then
                Kpl = MaskAText(TeilStr(2), 2, -1, "*")
            Else
                Kpl = TeilStr(2)
            End If

            If Not TeilStr(0) = St(42) Or ShowAllFiles Then
                If UBound(TeilStr) > 1 Then

                    X = False
                    ' getMasterDataKdNr only reads the [Keys] section, so a name that was never
                    ' saved yields an empty PatNaiKdNr.
                    sDta = splitName(TeilStr(2), True)
                    PatNaiKdNr = getMasterDataKdNr(sDta.NachName, sDta.Vorname)
                    If UseKdNrInTree Then
                        Kpl = sDta.KdNr
                    End If
                    ' The first root whose tag equals the number, or whose text equals the raw
                    ' name part, becomes the patient node. Its tooltip is filled only if it is
                    ' still empty.
                    For i = 0 To tv.Nodes.Count - 1
                        ' Check if whole text or just the name part is already existing
                        If IsNothing(tv.Nodes(i).Tag) Then tv.Nodes(i).Tag = ""

                        If tv.Nodes(i).Tag.ToString() = PatNaiKdNr Or tv.Nodes(i).Text = TeilStr(2) Then
                            X = True

                            PatNameNode = tv.Nodes(i)
                            If PatNameNode.ToolTipText.ToString() = "" Then PatNameNode.ToolTipText = St(250) & ": " & PatNaiKdNr
                            Exit For
                        End If
                    Next
                    ' Despite the declared purpose, iRes ends up as the image index of the
                    ' measurement node: 1 when the second remark part is empty, otherwise 0.
                    If Len(TeilStr(1)) = 0 Then
                        iRes = 1
                    Else
                        iRes = 0
                    End If


                    ' A new patient node uses image 0, carries the number as its tag, and marks
                    ' the tree as changed.
                    If Not X Then
                        ' If it's not existing insert a new node for the name
                        PatNameNode = New TreeNode(Kpl, 0, 0)
                        PatNameNode.Tag = PatNaiKdNr
                        PatNameNode.ToolTipText = St(250) & ": " & PatNaiKdNr
                        tv.Nodes.Add(PatNameNode)
                        TreeviewHasChanged = True
                    End If
                    ' Add the measurement node
                    MessungsNode = AddTreeviewChild(PatNameNode, TimeLW, iRes, Replace(FiNa, MyDocFolder, ""))
                    If UBound(TeilStr) > 2 Then
                        MessungsNode.ToolTipText = GetFileName(FiNa, False, "\", False, 0)
                    End If

                    ' The text from the first "Password", in any case, to the end of the remarks
                    ' becomes its own child node.
                    If InStr(GetRemarks, "Password", vbTextCompare) > 0 Then
                        AddTreeviewChild(MessungsNode, Mid(GetRemarks, InStr(GetRemarks, "Password", vbTextCompare)), 0)
                    End If

                    ' if first element doesn't have the USER tag, Patient and User tags must be exchanged
                    If InStr(GetRemarks, St(39), vbTextCompare) = 0 And InStr(GetRemarks, St(42), vbTextCompare) = 0 Then

                        TeilStr(0) = Replace(TeilStr(0), St(20), St(47) & ":", 1, -1, vbTextCompare)
                        TeilStr(0) = Replace(TeilStr(0), vbCrLf, " " & St(47) & " " & St(120), 1, 1)
                        TeilStr(0) = Replace(TeilStr(0), vbCrLf, " " & St(121), 1, 1)
                        TeilStr(0) = St(47) & dDelim & TeilStr(0)

                        Call AddTreeviewChild(MessungsNode, Replace(TeilStr(0), vbCrLf, " / "), 0)

                        TeilStr(1) = Replace(TeilStr(1), St(21), St(46) & ":", 1, -1, vbTextCompare)
                        TeilStr(1) = Replace(TeilStr(1), vbCrLf, " " & St(46) & " " & St(120), 1, 1)
                        TeilStr(1) = Replace(TeilStr(1), vbCrLf, " " & St(121), 1, 1)
                        TeilStr(1) = St(46) & dDelim & TeilStr(1)

                        Call AddTreeviewChild(MessungsNode, Replace(TeilStr(1), vbCrLf, " / "), 0)
                    Else
                        Call AddTreeviewChild(MessungsNode, Replace(TeilStr(0), vbCrLf, " / "), 0)
                        ' The "-" prefix keeps this text non-empty, so AddTreeviewChild always
                        ' creates the node.
                        Call AddTreeviewChild(MessungsNode, Replace("-" & TeilStr(4), vbCrLf, " / "), 0)
                    End If

                    ' Only the children of this one measurement node are sorted, not the whole
                    ' tree.
                    If immedSort Then SortNodes(MessungsNode.Nodes, True, True, Sortop.unsorted, frm.ToolStripProgressBar1, True)

                End If
            Else
                If CheckForUnreadableFiles Then ret = True
            End If
        End If

        ScreenMousePointer(frm, MousePointer.normal)
        Return ret

L0:
        WriteLog("ModLANLETRA.Add2Treeview: " & Err().Description, logmode, Err().Number, 0, True)
        Resume Next

    End Function

    ''' <summary>
    ''' The search runs only while the form is visible and returns False otherwise or on any error.
    ''' A root with no tag first gets its own Text as tag. Each root's tag is tested before its
    ''' descendants, which findTagInTreeviewChild searches.
    ''' </summary>
    Public Function findTagInTreeview(ByRef frm As Form1, ByRef tv As TreeView, ByVal SuchTagTxt As String) As Boolean

        On Error GoTo L0
        WriteLog("Do ModLANLETRA.findTagInTreeview SuchTagTxt: " & SuchTagTxt, 1100, 0, 0, True)

        Dim i As Integer
        Dim k As Integer = 0
        findTagInTreeview = False

        ' The tree is collapsed before searching unless it is meant to stay expanded
        ' (ShowTreeviewPerm) and tidyTreeView is off.
        If Not ShowTreeviewPerm Or tidyTreeView Then tv.CollapseAll()

        If frm.Visible Then
            i = 0
            Do While i <= tv.Nodes.Count - 1 And k = 0
                If IsNothing(tv.Nodes(i).Tag) Then tv.Nodes(i).Tag = tv.Nodes(i).Text
                k = InStr(1, tv.Nodes(i).Tag.ToString, SuchTagTxt, vbTextCompare)
                If k = 0 And tv.Nodes(i).Nodes.Count > 0 Then
                    findTagInTreeview = findTagInTreeviewChild(tv.Nodes(i), SuchTagTxt)
                End If
                i = i + 1
                ' A match found among a root's descendants ends the loop the same way as a match
                ' on the root itself.
                If findTagInTreeview Then k = 1
            Loop
            ' Tag found
            If k > 0 Then
                ' i was already advanced past the matching root, so i - 1 selects it. For example,
                ' a match at root 2 leaves i at 3.
                tv.SelectedNode = tv.Nodes(i - 1)
                tv.SelectedNode.ExpandAll()
                tv.Refresh()
                findTagInTreeview = True

            End If
        End If
        WriteLog("Do ModLANLETRA.findTagInTreeview return: " & cvtNothingStr(findTagInTreeview), 700, 0, 0, True)
        Exit Function
L0:
        Return False
    End Function


    ''' <summary>
    ''' Performs a depth-first, case-insensitive substring search over tags. A child with no tag is
    ''' skipped together with its whole subtree. A child's descendants are searched only when the
    ''' child's own tag does not match.
    ''' </summary>
    Function findTagInTreeviewChild(ByVal tn As TreeNode, ByVal SuchTagTxt As String) As Boolean
        On Error GoTo L0
        Dim j As Integer
        findTagInTreeviewChild = False
        Dim i As Integer = 0
        For j = 0 To tn.Nodes.Count - 1
            If Not IsNothing(tn.Nodes(j).Tag) Then

                i = InStr(1, tn.Nodes(j).Tag.ToString, SuchTagTxt, vbTextCompare)
                If i = 0 And tn.Nodes(j).Nodes.Count > 0 Then
                    findTagInTreeviewChild = findTagInTreeviewChild(tn.Nodes(j), SuchTagTxt)
                ElseIf i > 0 Then
                    findTagInTreeviewChild = True
                    Exit For
                End If

            End If
        Next

        Exit Function
L0:
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing for empty text. The key is built from the parent's level and index, for
    ''' example "0/3" for root 3, so all children of one parent share a key. Text containing "(c" in
    ''' any case is coloured oMcol, and a tag is set only when TagText is non-empty.
    ''' </summary>
    Function AddTreeviewChild(ByVal Parent As TreeNode, ByVal Text As String, ByVal ImageIndex As Integer, Optional ByVal TagText As String = "") As TreeNode
        On Error GoTo L0
        Dim childImage As TreeNode
        WriteLog("Do AddTreeViewChild", 1100, 0, 0, True)
        AddTreeviewChild = Nothing
        If Len(Text) > 0 Then
            childImage = New TreeNode(Text, ImageIndex, ImageIndex)
            AddTreeviewChild = Parent.Nodes.Add(Parent.Level & "/" & Parent.Index, Text, ImageIndex, ImageIndex)

            If InStr(Text, "(c", vbTextCompare) > 0 Then AddTreeviewChild.BackColor = oMcol

            If TagText.Length > 0 Then
                AddTreeviewChild.Tag = TagText
            End If
        End If
        Exit Function
L0:
        WriteLog("ModLANLETRA.AddTreeViewChild: " & Err().Description, logmode, Err().Number, 0, True)
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the node's tag as text, which for measurement nodes is the relative file path set by
    ''' Add2Treeview.
    ''' </summary>
    Function getFileNameFromTreeView(ByVal TV As TreeNode) As String
        Dim RetName As String = ""

        If TV.Tag.ToString().Length > 0 Then
            RetName = TV.Tag.ToString()
        Else
            RetName = ""

        End If
        getFileNameFromTreeView = RetName
    End Function

    ''' <summary>
    ''' The result comes from GetSaveFileName alone.
    ''' </summary>
    Public Function findMeasurementByPatName(ByVal PatName As String) As String
        Dim retVal As String = ""
        retVal = GetSaveFileName()
        findMeasurementByPatName = retVal
    End Function
    ''' <summary>
    ''' Splits the input at the first comma. NachName comes from Span on the comma, and Vorname is
    ''' the trimmed rest; for example, "Muster, Anna" gives Vorname "Anna". Text without a comma is
    ''' taken as NachName only. An unknown name is saved at once. SaveMasterData takes the structure
    ''' ByRef, so the returned value carries the newly assigned number.
    ''' </summary>
    Public Function GetNamesFromStamm(ByVal s As String) As StammPatDataStrk
        Dim sDta As StammPatDataStrk
        sDta = initStammPatData()
        Try
            If InStr(s, ",") <> 0 Then
                sDta.NachName = Span(s, ",", vbBinaryCompare, 0, False, True, 1)
                sDta.Vorname = Mid_(s, InStr(s, ",") + 1, 0)
                sDta.Vorname = Trim(sDta.Vorname)
            Else
                sDta.NachName = s
                sDta.Vorname = ""
            End If
            sDta.KdNr = getMasterDataKdNr(sDta.NachName, sDta.Vorname)
            If sDta.KdNr = "" Then
                SaveMasterData(sDta, False)
                StammPat.DatahasChanged = True
            End If

        Catch ex As Exception
            WriteLog("ModLANLETRA.GetNamesFromStamm: " & ex.Message, logmode, 0, 0, True)
        End Try

        Return sDta
    End Function
    ''' <summary>
    ''' Marks the record as deleted and rewrites it rather than removing it. The [Keys] mapping
    ''' stays, and removeMasterDataKdNrRef handles that.
    ''' </summary>
    Public Function RemoveMasterData(ByVal KdNr As String) As Boolean
        Dim retval As Boolean = False
        Dim sDta As StammPatDataStrk = initStammPatData()
        Try
            sDta = GetMasterData(KdNr, "", "")
            ' An unknown number has no record to flag.
            If sDta.NachName & sDta.Vorname = "" Then Return False
            sDta.deleted = True
            retval = SaveMasterData(sDta)
        Catch ex As Exception
            WriteLog("ModLANLETRA.RemoveMasterData: " & ex.Message, logmode, 0, 0, True)
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Returns the index just past the first marker run and sets EncFrom to 1 or 2 for the kind
    ''' found, or returns -1 with EncFrom 0. The first kind is five repeats of a three-byte group,
    ''' so a run starting at 100 returns 115. The bound i &lt; m - 15 keeps i + 14 inside the
    ''' buffer.
    ''' </summary>
    Public Function RSAAttached(ByVal binFina() As Byte) As Integer
        On Error GoTo L0
        WriteLog("Do ModLANLETRA.RSAAttached", 1100, 0, 0, True)
        Dim i, m As Integer
        Dim pos As Integer = -1

        m = binFina.Length - 1
        i = 0
        EncFrom = 0

        For i = 0 To m
            If binFina(i) = 239 And i < m - 15 Then
                If binFina(i + 1) = 191 And binFina(i + 2) = 186 And binFina(i + 3) = 239 And binFina(i + 4) = 191 And binFina(i + 5) = 186 Then
                    If binFina(i + 6) = 239 And binFina(i + 7) = 191 And binFina(i + 8) = 186 Then
                        If binFina(i + 9) = 239 And binFina(i + 10) = 191 And binFina(i + 11) = 186 Then
                            If binFina(i + 12) = 239 And binFina(i + 13) = 191 And binFina(i + 14) = 186 Then
                                pos = i + 15
                                EncFrom = 1
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next

        If pos = -1 Then  ' This must now obviously be a folder DB-entry encoded via Rijndael  :(
            For i = 0 To m
                If binFina(i) = 195 And i < m - 10 Then
                    ' If pass is found, AES was used. If not found it might be RSA
                    If binFina(i + 1) = 186 And binFina(i + 2) = 195 And binFina(i + 3) = 186 And binFina(i + 4) = 195 And binFina(i + 5) = 186 And binFina(i + 6) = 195 And binFina(i + 7) = 186 Then
                        ' The second kind checks four repeats of a two-byte group at i through i +
                        ' 7, but the returned position skips ten bytes from i.
                        pos = i + 10
                        EncFrom = 2
                        Exit For
                    End If

                End If
            Next
        End If

        Return pos
L0:
        WriteLog("ModLANLETRA.RSAAttached: " & Err().Description, logmode, Err().Number, 0, True)
        Resume Next

    End Function
    ''' <summary>
    ''' Always attempts every field write and returns False if any of them fails or an exception
    ''' occurs.
    ''' </summary>
    Public Function SaveMasterData(ByRef SDta As StammPatDataStrk, Optional ByVal writeKey As Boolean = False) As Boolean
        ' Starting Numbers of clientnumbers 1000, 1001, ...
        ' writeKey -> write NamesHash and KdNr to [Keys] Section

        Dim retVal As Boolean = False
        Dim noProb As Boolean = True
        Dim Kd As Long = ReadFromIniFile(StammDatenFile, "Numbers", "KdNo", "1000", IniRetVal.ZahlLong, "", 0)
        Dim c As String  'Client = Name of the Patient from Masterdata
        Dim nHash As String

        c = Trim(SDta.NachName) & "," & Trim(SDta.Vorname)
        nHash = ""

        ' c is empty apart from the comma only when both trimmed names are blank. Such a record is
        ' refused unless it is flagged as deleted.
        If Len(Replace(c, ",", "")) = 0 And Not SDta.deleted Then Return False
        Try
            SDta.NachName = Trim(SDta.NachName)
            SDta.Vorname = Trim(SDta.Vorname)
            nHash = GetNamesHash(SDta.NachName, SDta.Vorname)


            If IsNothing(SDta.KdNr) Then SDta.KdNr = ""
            ' Without a number, the name hash is looked up in [Keys] with "0" as the default. A
            ' result of 0 means the name is new: it takes the current KdNo counter, which defaults
            ' to 1000, as its number. The counter is stored incremented, and the hash-to-number
            ' mapping is written. For example, a counter of 1004 gives the patient "1004" and
            ' stores 1005.
            If SDta.KdNr.Length = 0 Then
                SDta.KdNr = cvtNothingStr(ReadFromIniFile(StammDatenFile, "Keys", nHash, "0", IniRetVal.Text, "", 0))
                Kd = Val_(SDta.KdNr, True, True, False)
                If Kd = 0 Then
                    ' This is a new name
                    SDta.KdNr = cvtNothingStr(ReadFromIniFile(StammDatenFile, "Numbers", "KdNo", "1000", IniRetVal.Text, "", 0))
                    Kd = Val_(SDta.KdNr, True, True, False)

                    retVal = WriteToIniFile(StammDatenFile, "Numbers", "KdNo", CStr(Kd + 1), 8, False, "", 0)
                    retVal = WriteToIniFile(StammDatenFile, "Keys", nHash, cvtNothingStr(SDta.KdNr), 3, False, "", 0)
                End If
            Else
                ' A caller-supplied number is written to [Keys] only on request, so an existing
                ' mapping is otherwise left unchanged.
                If writeKey Then
                    retVal = WriteToIniFile(StammDatenFile, "Keys", nHash, cvtNothingStr(SDta.KdNr), 3, False, "", 0)
                End If
            End If
            If SDta.KdNr.Length = 0 Then
                Return False
            End If

            If Val(SDta.KdNr) = 0 Then retVal = retVal

            c = SDta.KdNr

            ' Every field goes into a section named after the number, for example [1004]. Each
            ' write passes aesKey converted to UTF-8 text.
            retVal = WriteToIniFile(StammDatenFile, c, "Key", SDta.NachName & "," & SDta.Vorname, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Name", SDta.NachName, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "PreName", SDta.Vorname, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "BDay", SDta.BDay, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Sex", SDta.Sex, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Strasse", SDta.Strasse, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Plz", SDta.Plz, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Ort", SDta.Ort, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Salut", SDta.Salutation, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Title", SDta.Title, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "EMail", SDta.EMail, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Mobile", SDta.Mobile, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "Tel", SDta.Tel, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            ' new v1.2.2.4
            retVal = WriteToIniFile(StammDatenFile, c, "deleted", cvtNothingStr(CStr(SDta.deleted)), 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False
            retVal = WriteToIniFile(StammDatenFile, c, "remlevel", cvtNothingStr(CStr(SDta.reminderlevel)), 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If Not retVal Then noProb = False


        Catch ex As Exception
            noProb = False
        End Try
        Return noProb
    End Function

    ''' <summary>
    ''' Masks only the root (patient) node texts. Masking is applied again to text that is already
    ''' masked. Returns False only if an exception occurs.
    ''' </summary>
    Public Function MaskThePatients(ByVal TV As TreeView) As Boolean
        Dim retVal As Boolean = False
        Dim j As Integer = 0
        Dim Patstr As String = ""
        Try
            For j = 0 To TV.Nodes.Count - 1
                Patstr = TV.Nodes(j).Text
                Patstr = MaskAText(Patstr, 2, -1, "*")
                TV.Nodes(j).Text = Patstr
            Next
            retVal = True

        Catch ex As Exception
            WriteLog("ModLANLETRA.MaskThePatients: " & Err().Description, logmode, 0, 0, True)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' The whole structure is replaced by the lookup result, and Nothing fields are normalized to
    ''' empty strings. True requires a number and at least one name.
    ''' </summary>
    Public Function MasterDataEx(ByRef sDTA As StammPatDataStrk) As Boolean
        ' Parameters: KdNr -> Lookup sDTA by KdNr
        '             nachname, Vorname -> Lookup sDTA by Names inputted
        ' Return-Value: True: Master data returned - False: any nescessary field not filled 
        sDTA = GetMasterData(cvtNothingStr(sDTA.KdNr), cvtNothingStr(sDTA.NachName), cvtNothingStr(sDTA.Vorname))
        sDTA.Vorname = cvtNothingStr(sDTA.Vorname)
        sDTA.NachName = cvtNothingStr(sDTA.NachName)
        sDTA.KdNr = cvtNothingStr(sDTA.KdNr)

        If (sDTA.Vorname.Length = 0 And sDTA.NachName.Length = 0) Or sDTA.KdNr.Length = 0 Then
            Return False
        End If
        Return True
    End Function
    Function removeMasterDataKdNrRef(ByVal KdNr As String) As Boolean
        Dim retval As Boolean = False
        ' An empty number has no reference to remove and counts as success.
        If cvtNothingStr(KdNr) = "" Then Return True
        Try
            Dim fC As String = GetTextFile(StammDatenFile, CodePages._Default, True, vbCrLf)
            Dim KeySec As String
            Dim SplArray() As String
            Dim i As Integer
            Dim found As Boolean
            ' The [Keys] section is taken as the text between its header line and the next line
            ' starting with "[".
            KeySec = GetPartStr(fC, "[Keys]" & vbCrLf, vbCrLf & "[", False, False, False, True, 1, False, False, False)

            SplArray = Split(KeySec, vbCrLf)
            i = 0
            found = False
            ' Takes the first [Keys] line ending in "=" and the number, case-insensitively, and
            ' deletes that key.
            Do While Not found And i <= UBound(SplArray)
                ' Appending a line break to each line anchors the match at the line end. For
                ' example, "1004" matches "hash=1004" but not "hash=10045".
                If InStr(SplArray(i) & vbCrLf, "=" & KdNr & vbCrLf, vbTextCompare) > 0 Then
                    found = True
                Else

                    i = i + 1
                End If
            Loop

            ' KdNr gefunden. Lösche Zeile und Key
            If found Then
                ' The key is the text before "=". It is written with an empty value and the True
                ' flag, and the result is returned; the result is False when no line matched.
                Dim Temp As String = Span(SplArray(i), "=", vbBinaryCompare, 0, False, True, 1)

                retval = WriteToIniFile(StammDatenFile, "Keys", Temp, "", 3, True, "", 0)
            End If
            Return retval

        Catch ex As Exception
            WriteLog("ModLANLETRA.removeMasterDataKdNrRef: " & ex.Message, logmode, 0, 0, True)
            Return False
        Finally
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' The names are combined by getName, encoded as UTF-8 and hashed with SHA-512. The digest
    ''' bytes are turned back into UTF-8 text and then into hex, giving the key used in [Keys].
    ''' </summary>
    Public Function GetNamesHash(ByVal NName As String, ByVal VName As String) As String
        Dim sName As String = getName(NName, VName)

        Dim sbaNamen() As Byte
        sbaNamen = clsCrypto.CreateSHA512Hash(TextString2ByteArray(sName, CodePages.UTF8))
        GetNamesHash = TextString2Hex(ByteArray2TextString(sbaNamen, 1, CodePages.UTF8))
    End Function
    Public Function getMasterDataKdNr(ByVal sNachname As String, ByVal sVorname As String, Optional ByVal createKdNr As Boolean = True) As String
    ' Parameters: Patient names and indicator for new Kd.Nr can be created or not
    ' Return value: Kd.Nr if user sNachname sVorname matches, otherwise empty string
        Dim s As String = ""
        Try
            Dim f As String = ""
            sNachname = Trim(sNachname)
            sVorname = Trim(sVorname)
            ' Names are trimmed before hashing, as in SaveMasterData, so " Anna " and "Anna" map
            ' to the same key. If both names are blank, the result is empty.
            If Len(sNachname & sVorname) > 0 Then
                ' Look if Name is present in M-Database "Stammdaten.ini - Section "Keys"
                f = GetNamesHash(sNachname, sVorname)

                '   Once found return the Value (Kd.-Nr.) associated with the Key/Name - Hash (sorted by Key)
                s = cvtNothingStr(ReadFromIniFile(StammDatenFile, "Keys", f, "", IniRetVal.Text, "", 0))
            End If

        Catch ex As Exception
            WriteLog("modLANLETRA.GetMasterDataKdNr: " & ex.Message, logmode, 0, 0, True)
            s = ""
        End Try

        Return s
    End Function
End Module
