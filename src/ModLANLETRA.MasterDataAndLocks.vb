' Reads, lists and edits patient master records kept as numbered sections in the encrypted
' master-data INI file, and stores each patient's RTF history as an AES-encrypted file. It also
' coordinates several workstations on the network. The shared tree view is guarded by a lock file
' that holds the owner's machine name, and measurement files are guarded by entries in the network
' INI file. GetMasterData is the single record reader that GetAllMasterdata and GetStammDataNames
' call for each customer number they find. Every network lock routine short-circuits when
' ignoreNetwork is set.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Partial Module ModLANLETRA

    '###################################################################################################################


    Public Function GetMasterData(ByVal KdNr As String, ByVal sNachname As String, ByVal sVorname As String) As StammPatDataStrk
        ' Errors are logged and execution resumes at the next statement, so a failing field read
        ' leaves that field at its initialized value instead of aborting the whole record.
        On Error GoTo L0
        Dim saG As Boolean = False
        GetMasterData = initStammPatData()
        KdNr = Trim(cvtNothingStr(KdNr))
        sNachname = Trim(cvtNothingStr(sNachname))
        sVorname = Trim(cvtNothingStr(sVorname))
        ' When any name is given, the name lookup decides the customer number and the KdNr
        ' argument is ignored; if the lookup finds nothing, the function returns the initialized
        ' record with no number set.
        If sNachname.Length + sVorname.Length > 0 Then
            KdNr = getMasterDataKdNr(sNachname, sVorname, True)
        Else
            ' Neither names nor a number were given, so an empty record is returned without
            ' touching the file.
            If KdNr.Length = 0 Then
                GetMasterData.KdNr = ""
                GetMasterData.NachName = ""
                GetMasterData.Vorname = ""
                Return GetMasterData
            End If
        End If
        If KdNr.Length > 0 Then
            ' gefunden
            GetMasterData.KdNr = KdNr
            ' Each field is read from the section named after the customer number, with the key
            ' converted to text and passed on every read; a missing entry yields the empty
            ' default.
            GetMasterData.deleted = CBool(ReadFromIniFile(StammDatenFile, KdNr, "deleted", "", IniRetVal.Logisch, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.NachName = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Name", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.Vorname = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Prename", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.BDay = CStr(ReadFromIniFile(StammDatenFile, KdNr, "BDay", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.Sex = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Sex", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))

            GetMasterData.Strasse = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Strasse", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.Plz = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Plz", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.Ort = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Ort", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.Salutation = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Salut", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.title = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Title", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))

            GetMasterData.EMail = CStr(ReadFromIniFile(StammDatenFile, KdNr, "EMail", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.Mobile = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Mobile", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
            GetMasterData.Tel = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Tel", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))

            GetMasterData.reminderlevel = CInt(ReadFromIniFile(StammDatenFile, KdNr, "remlevel", "", IniRetVal.ZahlInt, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))

            ' Names supplied by the caller fill in only fields that are empty in the file, and
            ' then the record is written back once. For example, a stored record with no first
            ' name, looked up as ("Meier", "Anna"), gets "Anna" stored.
            If GetMasterData.NachName.Length = 0 And sNachname.Length > 0 Then
                GetMasterData.NachName = sNachname
                saG = True
            End If
            If GetMasterData.Vorname.Length = 0 And sVorname.Length > 0 Then
                GetMasterData.Vorname = sVorname
                saG = True
            End If

            If saG Then
                SaveMasterData(GetMasterData, False)
            End If
        End If
        Return GetMasterData
L0:
        WriteLog("modLANLETRA.GetMasterdata: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function


    ''' <summary>
    ''' Walks every section of the master-data file and returns the non-deleted records in file
    ''' order. The returned array always ends with one extra element after the last real record, and
    ''' it is Nothing if any exception occurs.
    ''' </summary>
    Public Function GetAllMasterdata(ByVal maxNumber As Integer, Optional ByVal background As Boolean = False) As StammPatDataStrk()
        Dim records(0) As StammPatDataStrk
        Dim line As String
        Try


            Dim x As StammPatDataStrk = initStammPatData()
            line = GetTextFile(StammDatenFile, CodePages._Default, True, vbCrLf)
            ' If the file could not be read, a single initialized record is returned.
            If IsNothing(line) Then
                records(0) = x
                Return records
            End If

            Dim ss As String
            Dim idx As Integer = 0
            ' Positions the text at the first section header that follows a line feed, so that the
            ' loop starts on a section.
            line = Mid_(line, InStr(line, vbLf & "["), 0)
            ss = ""
            Dim sr1 As String = ""

            If Not background Then
                Form1.ToolStripProgressBar1.Minimum = 0
                Form1.ToolStripProgressBar1.Maximum = maxNumber
            End If
            ' Each pass consumes exactly one section, header and body, so the loop ends once no
            ' line starting with "[" remains.
            Do While (InStr(line, vbLf & "[") > 0) And (line.Length > 0)
                ss = GetPartStr(line, "[", "]", True, False, False, False, 1, False, False, False)
                ' Only sections whose name evaluates to a positive number count as customers;
                ' named sections such as [Keys] are skipped.
                If Val_(ss, True, True, False) > 0 Then
                    x = GetMasterData(ss, "", "")
                    If Not x.deleted Then
                        ' Re-reads the record by its own number, so a customer whose names are
                        ' shared or not in the key list is listed as itself.
                        x = GetMasterData(ss, "", "")
                        records(idx) = x
                        idx += 1
                        ReDim Preserve records(idx)
                    End If
                    If Not background Then
                        ' The progress bar shows half the record count, rounded by CInt, so 3
                        ' records show 2. Its maximum is raised by 10 whenever that value would
                        ' exceed it, because maxNumber is only an estimate.
                        If CInt(idx / 2) > Form1.ToolStripProgressBar1.Maximum Then
                            Form1.ToolStripProgressBar1.Maximum = CInt(idx / 2) + 10
                        End If
                        Form1.ToolStripProgressBar1.Value = CInt(idx / 2)
                    End If
                End If
                ' Rebuilds the exact header-plus-body text and removes only its first occurrence,
                ' with case-insensitive comparison, so the next section moves to the front.
                sr1 = "[" & ss & "]"
                sr1 = sr1 & GetPartStr(line, "]", "[", True, False, False, False, 1, False, False, False)
                line = Replace(line, sr1, "", 1, 1, CompareMethod.Text)
            Loop
        Catch ex As Exception
            records = Nothing
        End Try
        Return records
    End Function

    ''' <summary>
    ''' Returns one display name per line of the [Keys] section, in line order. Blank lines give
    ''' empty strings, so indexes stay aligned with the lines.
    ''' </summary>
    Public Function GetStammDataNames(ByVal pb As ToolStripProgressBar) As String()
        Dim line As String
        Dim sp() As String
        Dim txt As String
        Dim ret(0) As String
        Dim cnt As Integer

        line = GetTextFile(StammDatenFile, CodePages._Default, True, vbCrLf)
        line = GetPartStr(line, "[Keys]", "[", True, False, False, True, 1, False, False, False)
        txt = vbCrLf
        ' The line separator is chosen as CRLF, then CR, then LF. If none occurs, the section
        ' holds at most one line and a single empty entry is returned.
        If InStr(line, txt) = 0 Then
            txt = vbCr
            If InStr(line, txt) = 0 Then
                txt = vbLf
                If InStr(line, txt) = 0 Then
                    Return ret
                End If
            End If
        End If

        sp = Split(line, txt)
        cnt = 0
        ReDim ret(UBound(sp))
        For i As Integer = 0 To UBound(sp)
            ret(i) = ""
            ' Each key line holds the customer number after its first "=". A line without "=" is
            ' used as the number unchanged.
            If InStr(sp(i), "=") > 0 Then
                sp(i) = Mid_(sp(i), InStr(sp(i), "=") + 1, 0)
            End If
            Application.DoEvents()
        Next
        pb.Minimum = 0
        pb.Maximum = UBound(sp)
        Dim x As StammPatDataStrk
        For i As Integer = 0 To UBound(sp)
            pb.Value = i
            If sp(i).Length > 0 Then
                x = GetMasterData(sp(i), "", "")
                ret(i) = getName(x.NachName, x.Vorname)
            End If
            Application.DoEvents()
        Next
        pb.Value = 0
        Return ret
    End Function

    ''' <summary>
    ''' Sets one record field by its lower-cased item name; unknown names are ignored.
    ''' </summary>
    Public Sub StammPatSetValue(ByRef ret As StammPatDataStrk, ByVal itm As String, ByVal wert As String, Optional ByVal writeIfEmpty As Boolean = False)
        itm = LCase(itm)
        Select Case itm
            Case "deleted"
                ret.deleted = False
                ' Only the text "true", in any casing, marks a record deleted; any other value
                ' clears the flag.
                If LCase(wert) = "true" Then ret.deleted = True
            Case "kdnr", "key"
                ' And binds tighter than Or here, so the field is overwritten whenever
                ' writeIfEmpty is False, and otherwise only when the field is empty or Nothing.
                ' With writeIfEmpty True and NachName "Meier", a new name is dropped.
                If writeIfEmpty And cvtNothingStr(ret.KdNr) = "" Or Not writeIfEmpty Then
                    ret.KdNr = wert
                End If
            Case "nachname"
                If writeIfEmpty And cvtNothingStr(ret.NachName) = "" Or Not writeIfEmpty Then
                    ret.NachName = wert
                End If
            Case "vorname"
                If writeIfEmpty And cvtNothingStr(ret.Vorname) = "" Or Not writeIfEmpty Then
                    ret.Vorname = wert
                End If
            Case "bday"
                If writeIfEmpty And cvtNothingStr(ret.BDay) = "" Or Not writeIfEmpty Then
                    ret.BDay = wert
                End If
            Case "sex"
                If writeIfEmpty And cvtNothingStr(ret.Sex) = "" Or Not writeIfEmpty Then
                    ret.Sex = wert
                End If
            Case "strasse"
                If writeIfEmpty And cvtNothingStr(ret.Strasse) = "" Or Not writeIfEmpty Then
                    ret.Strasse = wert
                End If
            Case "plz"
                If writeIfEmpty And cvtNothingStr(ret.Plz) = "" Or Not writeIfEmpty Then
                    ret.Plz = wert
                End If
            Case "ort"
                If writeIfEmpty And cvtNothingStr(ret.Ort) = "" Or Not writeIfEmpty Then
                    ret.Ort = wert
                End If
            Case "salut"
                If writeIfEmpty And cvtNothingStr(ret.Salutation) = "" Or Not writeIfEmpty Then
                    ret.Salutation = wert
                End If
            Case "title"
                If writeIfEmpty And cvtNothingStr(ret.title) = "" Or Not writeIfEmpty Then
                    ret.title = wert
                End If
            Case "email"
                If writeIfEmpty And cvtNothingStr(ret.EMail) = "" Or Not writeIfEmpty Then
                    ret.EMail = wert
                End If
            Case "mobile"
                If writeIfEmpty And cvtNothingStr(ret.Mobile) = "" Or Not writeIfEmpty Then
                    ret.Mobile = wert
                End If
            Case "tel"
                If writeIfEmpty And cvtNothingStr(ret.Tel) = "" Or Not writeIfEmpty Then
                    ret.Tel = wert
                End If
            Case "remlevel"
                ' The reminder level is always overwritten regardless of writeIfEmpty, and CInt
                ' throws if the value is not numeric.
                If writeIfEmpty Or Not writeIfEmpty Then
                    ret.reminderlevel = CInt(wert)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Encrypts the RTF text and writes it to &lt;HistoryFolder&gt;&lt;Kdnr&gt;.rtf. HistoryFolder
    ''' is concatenated directly, so it must end with a path separator.
    ''' </summary>
    Public Function saveRTBHistory(Kdnr As String, TextRTF As String) As Boolean
        Dim data As String
        Dim ret As Boolean = False

        ' Empty text counts as success without writing, so an existing history file is kept
        ' unchanged.
        If TextRTF.Length = 0 Then Return True
        Try

            data = clsCrypto.EncryptAESString2String(TextRTF, aesKey)

            If Not FolderEx(HistoryFolder) Then CreateDir(HistoryFolder)

            ret = PutFileBinary(HistoryFolder & Kdnr & ".rtf", TextString2ByteArray(data, CodePages.UTF8), True)
            Return ret

        Catch ex As Exception
            WriteLog("ModLANLETRA.saveRTBHistory: " & Err.Description, 0, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reverses saveRTBHistory: it reads the bytes, turns them into UTF-8 text and decrypts them. A
    ''' missing file, unreadable data or any exception yields an empty string.
    ''' </summary>
    Public Function loadRTBHistory(Kdnr As String) As String
        Dim data As String = ""
        Dim histfile As String

        If Kdnr.Length = 0 Then Return ""

        histfile = HistoryFolder & Kdnr & ".rtf"

        Try
            If FileEx(histfile) Then
                Dim _data As Byte() = GetFileBinary(histfile)
                If Not IsNothing(_data) Then
                    data = clsCrypto.DecryptAESString2String(ByteArray2TextString(_data, 1, CodePages.UTF8), aesKey)
                End If
            End If
            Return data
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Reports whether this workstation holds the tree-view lock; when networking is ignored, it
    ''' always claims ownership.
    ''' </summary>
    Public Function lockNetTreeviewIsMe() As Boolean
        Try
            If ignoreNetwork Then Return True

            Dim s As String
            s = GetTextFile(TreeViewLockFile, CodePages._Default, True, vbCrLf)
            ' Ownership is an exact match of the lock file text against the workstation name that
            ' lockNetTreeview writes.
            Return s = Environment.MachineName

        Catch ex As Exception
            WriteLog("ModLANLETRA.lockNettreeviewIsMe: " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Acquires the shared tree-view lock and returns True on success. A workstation that already
    ''' owns the lock gets True without reloading the tree.
    ''' </summary>
    Public Function lockNetTreeview(ByRef tv As System.Windows.Forms.TreeView,
                ByRef il As ImageList,
                Optional ByVal Versuche As Integer = 20) As Boolean

        Dim n As Integer = 0
        If ignoreNetwork Then Return True
        Try

            ' The flag is set before waiting. unlockNetTreeview clears it only when a release
            ' fails.
            dontunlockTVlock = True
            If ignoreNetwork Then Return True

            If lockNetTreeviewIsMe() Then Return True

            ' Polls about once per second while another workstation holds the lock. With the
            ' default of 20 attempts, it gives up after roughly 20 seconds.
            Do While FileEx(TreeViewLockFile)
                Pause2(1003)
                n += 1
                If n = Versuche Then Return False
            Loop

            ' The tree is reloaded from the shared backup before the lock is written, so the lock
            ' holder starts from the latest saved state.
            TreeviewLoad(tv, TreeViewBackupFile, aesKey, il)
            PutTextFile(TreeViewLockFile, Environment.MachineName, False, 0, False)

            Return True

        Catch ex As Exception
            WriteLog("ModLANLETRA.lockNetTreeview: (Versuche): " & n & vbCrLf & " " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Releases the tree-view lock, trying up to Versuche times. A missing lock file counts as
    ''' released.
    ''' </summary>
    Public Function unlockNetTreeview(ByRef tv As System.Windows.Forms.TreeView, ByRef il As ImageList, Optional ByVal Versuche As Integer = 20) As Boolean

        On Error GoTo L0
        Dim i As Integer = 0
        unlockNetTreeview = False

        If ignoreNetwork Then Return True

        For i = 1 To Versuche
            If FileEx(TreeViewLockFile) Then
                ' Only the owner saves the tree to the shared backup and deletes the lock, and the
                ' save comes first so the next holder loads the current tree. A lock owned by
                ' another machine is never removed, so that case ends in False after all attempts.
                If lockNetTreeviewIsMe() Then
                    TreeviewSave(tv, TreeViewBackupFile, aesKey, il)
                    Pause2(100)
                    If Kill_(TreeViewLockFile, 10) Then
                        unlockNetTreeview = True
                    Else
                        unlockNetTreeview = False
                    End If
                End If
                Pause2(200)
            Else
                unlockNetTreeview = True
            End If
            If unlockNetTreeview Then Exit For
        Next
        ' When release fails, the flag set by lockNetTreeview is cleared.
        If Not unlockNetTreeview Then
            dontunlockTVlock = False
        End If
        Exit Function
L0:
        WriteLog("ModLANLETRA.unlockNetTreeview: " & Err.Description, 0, 0, 0, True)
        Resume Next
    End Function

    Public Function lockMeasureFile(FiNa As String) As Boolean
        lockMeasureFile = False
        Try
            ' When networking is ignored, this returns False, unlike the tree-view lock routines,
            ' which return True in that case.
            If ignoreNetwork Then Exit Function

            ' Only files last written today are locked; older files return True without any lock
            ' entry.
            If isSameDay(IO.File.GetLastWriteTime(FiNa), Now.Date) Then
                lockMeasureFile = WriteToIniFile(NETini, "Files",
                                                 GetFileName(FiNa, True, "\", False, 0),
                                                 cvtBase642Hex(SerialHash), 3, False, "", 0)
                If lockMeasureFile Then
                    ' The result of the lock-time write is replaced by that of the locked-by
                    ' write, so the returned value depends on the Files write and then the
                    ' locked-by write.
                    lockMeasureFile = WriteToIniFile(NETini, "Lock Time",
                        GetFileName(FiNa, True, "\", False, 0), Now, 3, False, "", 0)
                    lockMeasureFile = WriteToIniFile(NETini, "Locked by",
                        GetFileName(FiNa, True, "\", False, 0), Environment.UserDomainName.ToString & "\" & Environment.UserName.ToString, 3, False, "", 0)
                    If lockMeasureFile Then
                        clsNetwork.fileLock(FiNa)
                    End If
                End If
            Else
                lockMeasureFile = True
            End If
        Catch ex As Exception
            lockMeasureFile = False
        End Try
    End Function


    ''' <summary>
    ''' Clears the three INI entries that lockMeasureFile wrote and then calls
    ''' clsNetwork.fileUnLock. Each step runs only if the previous write succeeded, and the final
    ''' result comes from fileUnLock.
    ''' </summary>
    Public Function unlockMeasureFile(ByVal FiNa As String) As Boolean
        Dim _FiNa As String
        unlockMeasureFile = False
        _FiNa = GetFileName(FiNa, True, "\", False, 0)
        Try
            If ignoreNetwork Then Exit Function

            ' "none" marks a file as unlocked in the Files and Locked by sections, and the lock
            ' time is reset to a fixed value.
            unlockMeasureFile = WriteToIniFile(NETini, "Files", _FiNa, "none", 3, False, "", 0)
            If unlockMeasureFile Then
                unlockMeasureFile = False
                If WriteToIniFile(NETini, "Lock Time", _FiNa, "01.01.1900", 3, False, "", 0) Then
                    If WriteToIniFile(NETini, "Locked by", _FiNa, "none", 3, False, "", 0) Then
                        unlockMeasureFile = clsNetwork.fileUnLock(FiNa)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.unlockMeasureFile: " & ex.Message, logmode, 0, 0, True)
            unlockMeasureFile = False
        End Try
    End Function

End Module
