' Keeps an in-memory list of tree-view records (TView, with TViewLastrec entries in use) and
' writes it, sorted and field by field AES-encrypted, to PatDBFile. Records are added or replaced
' by matching only the fields the caller has filled in. Other helpers build the data-file paths
' under MyDocFolder and MyDocFolderLocal, recolour tree nodes, compare file dates by calendar day,
' read lock state for measurement files from NETini, and convert between combined and split name
' strings. ScreenSize also stores display DPI and pixel density in module-level fields as a side
' effect. PutTViewData writes to PatDBFile, which setFilesNFolder assigns.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security
Imports System.Runtime.InteropServices

Partial Module ModLANLETRA

    ''' <summary>
    ''' Sorts TView with sortDataStructure(…, 7) and then rewrites the whole file. For each record
    ''' that has both FileName and PatKey, it writes seven encrypted strings in a fixed order:
    ''' PatKey, MessDate, the Eye..Spacing block, FileName, Remark, PatName and PatVorname. Records
    ''' without either field are left out of the file. BinaryWriter.Write(String) adds a length
    ''' prefix to each string, so a reader must read the same seven strings in the same order.
    ''' </summary>
    Public Sub PutTViewData(pgb As ToolStripProgressBar)
        ' On any error the handler logs it and resumes at the statement after the one that failed,
        ' so the loop keeps going.
        On Error GoTo ErrExit
        Dim i As Integer = 0
        Dim tmpstr As String = ""
        Dim encstr As String = ""

        Dim mycrypt As New clsCrypto

        Call sortDataStructure(TView, 7)
        ' FileMode.Create truncates an existing file, so each call replaces the previous contents
        ' completely.
        TViewFS = New FileStream(PatDBFile, FileMode.Create, FileAccess.Write)
        TViewBW = New BinaryWriter(TViewFS)
        TViewBW.BaseStream.Seek(0, SeekOrigin.Begin)
        If Not IsNothing(pgb) Then
            pgb.Minimum = 0
            ' Maximum is the last record index, so pgb.Value reaches it exactly on the final
            ' record.
            pgb.Maximum = TViewLastrec - 1
        End If
        For i = 0 To TViewLastrec - 1
            If Not IsNothing(pgb) Then
                pgb.Value = i
            End If
            With TView(i)
                ' FileName and PatKey are passed through cvtNothingStr and written back into the
                ' array before their Length is read.
                .FileName = cvtNothingStr(.FileName)
                .PatKey = cvtNothingStr(.PatKey)
                If .FileName.Length > 0 And .PatKey.Length > 0 Then
                    With TViewBW
                        .Write(clsCrypto.EncryptAESString2String(TView(i).PatKey, aesKey))
                        ' CStr on a Date formats it with the current culture, so the stored date
                        ' text depends on the machine's locale.
                        encstr = clsCrypto.EncryptAESString2String(CStr(TView(i).MessDate), aesKey)
                        .Write(encstr)
                        ' Seven values are joined with dataDelim, e.g. Eye 1, MetaGes 0.5 and the
                        ' rest 0 give "1", "0.5", "0", ... separated by dataDelim. The Double
                        ' values also use culture-dependent formatting.
                        tmpstr = TView(i).Eye & dataDelim & TView(i).MetaGes & dataDelim & TView(i).MetaD &
                            dataDelim & TView(i).MetaE & dataDelim & TView(i).MetaA & dataDelim &
                            TView(i).Scotom & dataDelim & TView(i).Spacing
                        encstr = clsCrypto.EncryptAESString2String(tmpstr, aesKey)
                        .Write(encstr)

                        encstr = clsCrypto.EncryptAESString2String(TView(i).FileName, aesKey)
                        .Write(encstr)
                        encstr = clsCrypto.EncryptAESString2String(TView(i).Remark, aesKey)
                        .Write(encstr)
                        encstr = clsCrypto.EncryptAESString2String(TView(i).PatName, aesKey)
                        .Write(encstr)
                        encstr = clsCrypto.EncryptAESString2String(TView(i).PatVorname, aesKey)
                        .Write(encstr)

                    End With
                End If
            End With
        Next
        Call TViewBW.Close()
        Call TViewFS.Close()
Ende:
        Exit Sub
ErrExit:
        Call WriteLog("ModLANLETRA.PutTViewData: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Clears every node of TV. UBound(tRecs) needs tRecs to be an allocated array.
    ''' </summary>
    Public Sub AddTViewData2Treeview(tRecs() As TreeViewRecord, TV As TreeView)
        Dim i As Integer = 0
        TV.Nodes.Clear()

        For i = 0 To UBound(tRecs)

        Next

    End Sub
    ''' <summary>
    ''' Works as an upsert: it replaces the match found by FindTViewData, otherwise it appends.
    ''' Because matching uses only the fields set in TVDBRec, a sparsely filled record overwrites
    ''' the first stored record that agrees on those fields.
    ''' </summary>
    Public Sub AddTViewData(TVDBRec As TreeViewRecord)
        On Error GoTo ErrExit
        Dim h As TreeViewRecord = initTViewData("", "01.01.1900", 0, 0, 0, 0, 0, 0, 0, "", "", "", "")
        Dim Index As Integer = FindTViewData(TVDBRec)
        If Index < TViewLastrec And Index >= 0 Then
            TView(Index) = TVDBRec
            Exit Sub
        End If
        ' Growth trace: with UBound 9 and TViewLastrec 9, the count becomes 10, 9 < 10 so the
        ' array grows to UBound 10, and the record goes to index 9. After every append,
        ' UBound(TView) >= TViewLastrec.
        TViewLastrec = TViewLastrec + 1
        If UBound(TView) < TViewLastrec Then
            ReDim Preserve TView(UBound(TView) + 1)
        End If
        TView(TViewLastrec - 1) = TVDBRec
Ende:
        Exit Sub
ErrExit:
        Call WriteLog("ModLANLETRA.AddTViewData: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns the index of the first record in TView(0..TViewLastrec-1) that equals Tr on every
    ''' field Tr has set, otherwise -1. Remark is never compared. A field counts as set when a
    ''' string is non-empty, MessDate is after 01.01.1900, or a number is greater than 0. If TView
    ''' is Nothing or empty, the result is -1.
    ''' </summary>
    Public Function FindTViewData(Tr As TreeViewRecord) As Integer
        On Error GoTo ErrExit
        Dim i As Integer = 0
        Dim checkDat As Integer = 0
        Dim j As Integer = 0
        Dim foundIt As Boolean

        If Not IsNothing(TView) Then
            If Tr.PatKey.Length > 0 Then
                ' checkDat gets one bit per set field, from bit 0 (PatKey) to bit 11 (PatVorname).
                ' Example: only PatKey and FileName set gives 1 + 512 = 513.
                checkDat += 2 ^ 0
            End If
            ' The literal is parsed by CDate under the current culture.
            If Tr.MessDate > CDate("01.01.1900") Then
                checkDat += 2 ^ 1
            End If
            If Tr.Eye > 0 Then
                checkDat += 2 ^ 2
            End If
            If Tr.MetaGes > 0 Then
                checkDat += 2 ^ 3
            End If
            If Tr.MetaD > 0 Then
                checkDat += 2 ^ 4
            End If
            If Tr.MetaE > 0 Then
                checkDat += 2 ^ 5
            End If
            If Tr.MetaA > 0 Then
                checkDat += 2 ^ 6
            End If
            If Tr.Scotom > 0 Then
                checkDat += 2 ^ 7
            End If
            If Tr.Spacing > 0 Then
                checkDat += 2 ^ 8
            End If
            If Tr.FileName.Length > 0 Then
                checkDat += 2 ^ 9
            End If
            If Tr.PatName.Length > 0 Then
                checkDat += 2 ^ 10
            End If
            If Tr.PatVorname.Length > 0 Then
                checkDat += 2 ^ 11
            End If

            foundIt = False
            For i = 0 To TViewLastrec - 1
                ' j collects the bits of fields that are set in Tr and equal in TView(i). VB's And
                ' does not short-circuit, so each comparison runs even when its bit is clear.
                j = 0
                If (checkDat And 1) > 0 And Tr.PatKey = TView(i).PatKey Then
                    j = j + 1
                End If
                If (checkDat And 2) > 0 And Tr.MessDate = TView(i).MessDate Then
                    j = j + 2 ^ 1
                End If
                If (checkDat And 4) > 0 And Tr.Eye = TView(i).Eye Then
                    j = j + 2 ^ 2
                End If
                If (checkDat And 8) > 0 And Tr.MetaGes = TView(i).MetaGes Then
                    j = j + 2 ^ 3
                End If
                If (checkDat And 16) > 0 And Tr.MetaD = TView(i).MetaD Then
                    j = j + 2 ^ 4
                End If
                If (checkDat And 32) > 0 And Tr.MetaE = TView(i).MetaE Then
                    j = j + 2 ^ 5
                End If
                If (checkDat And 64) > 0 And Tr.MetaA = TView(i).MetaA Then
                    j = j + 2 ^ 6
                End If
                If (checkDat And 128) > 0 And Tr.Scotom = TView(i).Scotom Then
                    j = j + 2 ^ 7
                End If
                If (checkDat And 256) > 0 And Tr.Spacing = TView(i).Spacing Then
                    j = j + 2 ^ 8
                End If
                If (checkDat And 512) > 0 And Tr.FileName = TView(i).FileName Then
                    j = j + 2 ^ 9
                End If
                If (checkDat And 1024) > 0 And Tr.PatName = TView(i).PatName Then
                    j = j + 2 ^ 10
                End If
                If (checkDat And 2048) > 0 And Tr.PatVorname = TView(i).PatVorname Then
                    j = j + 2 ^ 11
                End If
                ' Match when every set bit also matched. In the 513 example, a record with the
                ' same PatKey and FileName matches whatever its other fields hold. When Tr has no
                ' set fields, checkDat is 0 and the first record matches.
                If checkDat = j Then
                    foundIt = True
                    Exit For
                End If
            Next
            If Not foundIt Then
                Return -1
            End If

        Else
            Return -1
        End If
        ' i still holds the index where Exit For left the loop.
        FindTViewData = i
Ende:
        Exit Function
ErrExit:
        Call WriteLog("ModLANLETRA.FindTViewData: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
        Exit Function
    End Function

    ''' <summary>
    ''' Builds a TreeViewRecord from optional arguments. The defaults are exactly the unset values
    ''' FindTViewData skips. oMessdate is converted with CDate under the current culture. CShort
    ''' throws OverflowException when oEye is outside the Short range.
    ''' </summary>
    Public Function initTViewData(Optional ByVal oPatKey As String = "", Optional ByVal oMessdate As String = "01.01.1900", Optional ByVal oEye As Integer = 0, Optional ByVal oMetaGes As Double = 0.0#, Optional ByVal oMetaD As Double = 0.0#, Optional ByVal oMetaE As Double = 0.0#, Optional ByVal oMetaA As Double = 0.0#, Optional ByVal oScotom As Double = 0.0#, Optional ByVal oSpacing As Double = 0.0#, Optional ByVal oFileName As String = "", Optional ByVal oRemark As String = "", Optional ByVal oName As String = "", Optional ByVal oVorname As String = "") As TreeViewRecord
        Dim treeData As TreeViewRecord
        treeData.PatKey = oPatKey
        treeData.MessDate = CDate(oMessdate)
        treeData.Eye = CShort(oEye)
        treeData.MetaGes = oMetaGes
        treeData.MetaD = oMetaD
        treeData.MetaE = oMetaE
        treeData.MetaA = oMetaA
        treeData.Scotom = oScotom
        treeData.Spacing = oSpacing
        treeData.FileName = oFileName
        treeData.Remark = oRemark
        treeData.PatName = oName
        treeData.PatVorname = oVorname
        Return treeData
    End Function

    ''' <summary>
    ''' Builds each path by plain concatenation, so MyDocFolder and MyDocFolderLocal must end in a
    ''' path separator. AutoLogin and the key files go under the local folder, everything else under
    ''' MyDocFolder. Returns False if any step throws.
    ''' </summary>
    Public Function setFilesNFolder() As Boolean
        Try

            iniNetFile = MyDocFolder & "LANLETRANet.ini"
            OCTini = MyDocFolder & "OCT.ini"
            NETini = MyDocFolder & "Net.ini"
            Treeini = MyDocFolder & "Tree.ini"
            Hideini = MyDocFolder & "Hide.ini"
            AccFile = MyDocFolder & "Account.txt"
            PatDBFile = MyDocFolder & "LANLETRAData.db"
            TreeViewBackupFile = MyDocFolder & "Tree.db"
            TreeViewLockFile = MyDocFolder & "Tree.db.lck"
            TreeViewStammBackupFile = MyDocFolder & "TreeStamm.db"
            TreeViewStammLockFile = MyDocFolder & "TreeStamm.db.lck"
            MyAESTresor = MyDocFolder & "Tresor.aes"
            StammDatenFile = MyDocFolder & "MasterData.txt"
            AutoLoginFile = MyDocFolderLocal & "AutoLogin.aes"

            PrivateKeyFile = MyDocFolderLocal & "private.key"
            PublicKeyFile = MyDocFolderLocal & "public.key"
            HistoryFolder = MyDocFolder & "History\"
            AutoMailImportActive = MyDocFolder & "AutoMailImport.lck"
            ' Deletes the AutoMailImport lock only when its text equals CurrentUser. A lock
            ' written by another user is left in place.
            If FileEx(AutoMailImportActive) Then
                If GetTextFile(AutoMailImportActive, CodePages._Default, True, vbCrLf) = CurrentUser Then

                    Kill_(AutoMailImportActive, 3)
                End If
            End If
            tmpCodeFile = MyDocFolder & "tmpCode.txt"
            myPubKeyFile = MyDocFolder & "PubKeys.ini"
            PatNamesFile = MyDocFolder & "PatNames.txt"
            myPartnerMailAddrFiNa = MyDocFolder & "PartnerMailAddr.txt"
            ProtocolFile = MyDocFolder & "ProtocolBlockchain.txt"
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shows the hourglass cursor, then walks every top-level node. Each node's descendants are
    ''' recoloured through NodeRecursive before the node itself. Any node whose BackColor equals
    ''' FindCol gets SetCol.
    ''' </summary>
    Public Sub SetTreeBackColRecursive(ByRef frm As Form1, aTreeView As TreeView, ii As Integer, ByVal FindCol As Color, ByVal SetCol As Color)
        Call ScreenMousePointer(frm, MousePointer.hourglass)
        For Each n As TreeNode In aTreeView.Nodes
            NodeRecursive(n, ii, FindCol, SetCol)
            If n.BackColor = FindCol Then

                n.BackColor = SetCol
            End If
        Next
        Call ScreenMousePointer(frm, MousePointer.normal)
    End Sub

    ''' <summary>
    ''' Returns False when the file is missing. Otherwise it compares the file's last write time, in
    ''' local time, with d2 by calendar day.
    ''' </summary>
    Public Function isSameDayFile(FiNa As String, d2 As DateTime) As Boolean
        Dim res As Boolean = False
        If FileEx(FiNa) Then
            Dim d1 As DateTime = System.IO.File.GetLastWriteTime(FiNa)
            res = isSameDay(d1, d2)
        Else
            res = False
        End If
        Return res
    End Function
    Public Function isSameDay(d1 As DateTime, d2 As DateTime) As Boolean
        Dim res As Boolean = False
        ' DateDiff with DateInterval.Day counts day boundaries crossed and ignores the time of
        ' day. For example, 23:59 and 00:01 on the next day give 1, so they are not the same day.
        If DateDiff(DateInterval.Day, d1, d2) = 0 Then
            If d1.Day = d2.Day Then
                res = True
            End If
        End If
        Return res
    End Function
    ''' <summary>
    ''' Returns "" when the file counts as free, otherwise lock text. If the [Files] entry for the
    ''' file name is missing ("none"), the result is "". If the entry exists, the result is the
    ''' [Locked by] text for that file, which is "" when that key is absent. When the stored entry
    ''' equals cvtBase642Hex(SerialHash), clsNetwork.fileUnLock decides between "" and "locked". Any
    ''' exception is logged and gives "".
    ''' </summary>
    Public Function isMeasureFileLocked(FiNa As String) As String
        Dim retval As String = "locked"
        Try
            Dim fileDate As DateTime = System.IO.File.GetLastWriteTime(FiNa)
            Dim measurefileswithLockNdate As String = ReadFromIniFile(NETini, "Files", GetFileName(FiNa, True, "\", False, 0), "none", IniRetVal.Text, "", 0)
            If measurefileswithLockNdate <> "none" Then
                retval = ReadFromIniFile(NETini, "Locked by", GetFileName(FiNa, True, "\", False, 0), "", IniRetVal.Text, "", 0)
                If measurefileswithLockNdate = cvtBase642Hex(SerialHash) Then 'file is locked by the present machine/user
                    If clsNetwork.fileUnLock(FiNa) Then
                        retval = ""
                    Else
                        retval = "locked"
                    End If
                End If
            Else
                retval = ""
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.isMEasureFileLocked: " & ex.Message, logmode, 0, 0, True)
            retval = ""
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Depth-first walk that recolours children before their parent. Recursion depth equals the
    ''' depth of the tree.
    ''' </summary>
    Public Sub NodeRecursive(n As TreeNode, ii As Integer, FindCol As Color, SetCol As Color)
        For Each tn As TreeNode In n.Nodes
            NodeRecursive(tn, ii, FindCol, SetCol)
            If tn.BackColor = FindCol Then
                tn.BackColor = SetCol
            End If
        Next
    End Sub

    ''' <summary>
    ''' Structure string fields start as Nothing. Setting them to "" lets callers read Length and
    ''' concatenate them without a Nothing check.
    ''' </summary>
    Public Function initStammPatData() As StammPatDataStrk
        Dim tmp As StammPatDataStrk
        tmp.NachName = ""
        tmp.Vorname = ""
        tmp.KdNr = ""
        tmp.BDay = ""
        tmp.EMail = ""
        tmp.Mobile = ""
        tmp.Tel = ""
        tmp.Ort = ""
        tmp.Plz = ""
        tmp.Salutation = ""
        tmp.Sex = ""
        tmp.Strasse = ""
        tmp.Title = ""
        tmp.Mobile = ""
        tmp.Tel = ""
        tmp.deleted = False
        tmp.reminderlevel = 0
        Return tmp
    End Function
    ''' <summary>
    ''' Splits NameCmpl on KommaDelim. One part gives only NachName, two parts give NachName and
    ''' Vorname, both trimmed. Three or more parts leave both names empty. Example: "A" &amp;
    ''' KommaDelim &amp; "B" gives NachName "A" and Vorname "B".
    ''' </summary>
    Public Function splitName(NameCmpl As String, Optional ByVal getKdNr As Boolean = True) As StammPatDataStrk

        Dim arr() As String = Split(NameCmpl, KommaDelim)
        Dim i As Integer
        Dim Stamm As StammPatDataStrk = initStammPatData()
        i = 0
        If UBound(arr) = 0 Then
            Stamm.NachName = Trim(cvtNothingStr(arr(0)))
            Stamm.Vorname = ""
        ElseIf UBound(arr) = 1 Then
            Stamm.NachName = Trim(cvtNothingStr(arr(0)))
            Stamm.Vorname = Trim(cvtNothingStr(arr(1)))
        End If
        If getKdNr Then
            ' When getKdNr is True, the whole result is replaced by GetMasterData's record, looked
            ' up with an empty KdNr and the parsed names.
            Stamm = GetMasterData(Stamm.KdNr, Stamm.NachName, Stamm.Vorname)
        End If
        Return Stamm
    End Function

    ''' <summary>
    ''' Does the reverse of splitName. It first drops a trailing KommaDelim, compared over the last
    ''' two characters, then a single trailing comma. It then joins the parts: both present gives
    ''' Nachname &amp; KommaDelim &amp; Vorname, only a first name gives a leading KommaDelim, and
    ''' both empty gives "". Exceptions are logged and return "".
    ''' </summary>
    Public Function getName(Nachname As String, Vorname As String) As String
        Dim retval As String = ""
        Try
            If Right_(Nachname, 2) = KommaDelim Then
                Nachname = Left_(Nachname, Nachname.Length - 2)
            End If
            If Right_(Nachname, 1) = "," Then
                Nachname = Left_(Nachname, Nachname.Length - 1)
            End If
            If Nachname.Length > 0 And Vorname.Length > 0 Then
                retval = Nachname & KommaDelim & Vorname
            ElseIf Nachname.Length > 0 And Vorname.Length = 0 Then
                retval = Nachname
            ElseIf Nachname.Length = 0 And Vorname.Length > 0 Then
                retval = KommaDelim & Vorname
            End If

        Catch ex As Exception
            WriteLog("modLANLETRA.GetNames: " & ex.Message, logmode, 0, 0, True)
            retval = ""
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' As a side effect, stores logical DPI in iXdpi/iYdpi and physical pixel density in ppix/ppiy.
    ''' The return value is a combined size for all screens: X is the sum of their widths and Y the
    ''' largest height. If an exception occurs, it is logged and the return value keeps whatever was
    ''' assigned before the failure.
    ''' </summary>
    Public Function ScreenSize(c As Control) As Point
        Try
            Using graphics = c.CreateGraphics()
                iXdpi = graphics.DpiX
                iYdpi = graphics.DpiY
                ' GetDeviceCaps needs a raw device context, so the HDC is taken from the Graphics
                ' object for the duration of the queries.
                Dim hdcRef As New HandleRef(graphics, graphics.GetHdc())
                Dim screen_hDC As IntPtr = hdcRef.Handle
                ' Get monitor resolution in pixels (HORZRES and VERTRES)
                Dim conversion As Single = 25.4
                Dim monitorWidth As Single = Convert.ToSingle(GetDeviceCaps(screen_hDC, HORZRES))
                Dim monitorHeight As Single = Convert.ToSingle(GetDeviceCaps(screen_hDC, VERTRES))

                ' Convert millimeters to inches (1 inch is 25.4 mm)
                Dim monitorWidthInch As Single = Convert.ToSingle(GetDeviceCaps(screen_hDC, HORZSIZE)) / conversion
                Dim monitorHeightInch As Single = Convert.ToSingle(GetDeviceCaps(screen_hDC, VERTSIZE)) / conversion
                ' The Graphics object cannot be used until the HDC is released, so ReleaseHdc must
                ' come before the Using block disposes it.
                graphics.ReleaseHdc(screen_hDC)

                ' Density is pixel resolution divided by physical size. Example: 1920 px over 527
                ' mm gives 527 / 25.4 = 20.75 in, so about 92.5 ppi.
                ppix = monitorWidth / monitorWidthInch ' pixels per inch, horizontal
                ppiy = monitorHeight / monitorHeightInch ' pixels per inch, vertical
            End Using
            ScreenSize = Screen.FromControl(c).Bounds.Size
            ScreenSize.X = 0
            ScreenSize.Y = 0
            ' Example: screens of 1920x1080 and 1280x1024 give X = 3200 and Y = 1080.
            For i As Integer = 0 To Screen.AllScreens.Count - 1
                ScreenSize.X += Screen.AllScreens(i).Bounds.Width
                If ScreenSize.Y < Screen.AllScreens(i).Bounds.Height Then ScreenSize.Y = Screen.AllScreens(i).Bounds.Height
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.ScreenSize: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Function
End Module
