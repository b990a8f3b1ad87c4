' Holds shared helpers for forms, tree sorting, eye optics and report logging. SetWinSizePos
' restores a form's saved position and size from the local ini file, and GetControlsContent walks
' a control tree into a flat string array. writeReportRecord appends AES-encrypted records to a
' report file in which each line carries the SHA-256 hash of the line before it, and
' checkReportBlockchain recomputes those hashes to detect a changed file. The writer and the
' checker must agree on how lines are split and hashed. Several helpers catch exceptions, log them
' through WriteLog and return a fallback value instead of throwing.
Imports System.Threading
Imports System.Math

Partial Module ModLANLETRA

    Public Function SetWinSizePos(frm As System.Windows.Forms.Form, Header As String, item As String, def As String, Optional reset As Boolean = False) As Boolean
        Try
            Dim i As Integer = 0

            ' The ini value is read as comma-separated "top,left,width,height".
            Dim s As String = ReadFromIniFile(localinifile, Header, item, def, IniRetVal.Text, "", 0)
            Dim sarr() As String = Split(s, ",")
            For i = 0 To UBound(sarr)
                ' Any value below 100 but 0 (not set) is raised to 100 before use.
                If Val_(sarr(i), True, True, False) < 100.0 And Val_(sarr(i), True, True, False) <> 0 Then sarr(i) = 100
            Next
            ' If top and left are both 0, or reset is set, the form is centred on the primary
            ' screen instead. A value with only one field throws when sarr(1) is read; the catch
            ' logs it and the function returns False.
            If reset Or ((Val_(sarr(0), True, True, False) = 0) And Val_(sarr(1), True, True, False) = 0) Then
                frm.Top = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 2 - frm.Height / 2
                frm.Left = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 2 - frm.Width / 2
            Else
                If UBound(sarr) >= 0 Then frm.Top = Val_(sarr(0), True, True, False)
                If UBound(sarr) >= 1 Then frm.Left = Val_(sarr(1), True, True, False)
                ' Width and height pass through MussGTInt with 200 before they are applied.
                If UBound(sarr) >= 2 Then frm.Width = MussGTInt(Val_(sarr(2), True, True, False), 200)
                If UBound(sarr) >= 3 Then frm.Height = MussGTInt(Val_(sarr(3), True, True, False), 200)
                ' Pulls a form that lies beyond the visible area back in. For example, with a
                ' screen height of 1080 a saved top of 1070 exceeds 1060 and becomes 1040.
                If frm.Top > (ScreenSize(frm).Y - 20) Then frm.Top = ScreenSize(frm).Y - 40
                If frm.Left > (ScreenSize(frm).X - 20) Then frm.Left = ScreenSize(frm).X - 40
            End If
            Pause2(100)
            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.SetWinSizePos: " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Argument order for the constructor is left, top, right, bottom.
    ''' </summary>
    Public Structure PrinterMarginsS
        Public MarginLeft As Single
        Public MarginTop As Single
        Public MarginRight As Single
        Public MarginBottom As Single
        Public Sub New(mLeft As Single, mTop As Single, mRight As Single, mBottom As Single)
            MarginLeft = mLeft
            MarginTop = mTop
            MarginRight = mRight
            MarginBottom = mBottom
        End Sub
    End Structure

    Public Class OccurrencesComparer
        Implements IComparer(Of TreeViewRecord)
        ''' <summary>
        ''' Orders records only by PatKey, using PatKey's own CompareTo.
        ''' </summary>
        Public Function Compare(ByVal x As TreeViewRecord, ByVal y As TreeViewRecord) As Integer Implements IComparer(Of TreeViewRecord).Compare
            Return x.PatKey.CompareTo(y.PatKey)
        End Function
    End Class

    Public Class NodeSorter
        Implements IComparer
        ''' <summary>
        ''' Builds a sort key for each node and compares the keys first, falling back to plain text
        ''' only when the keys are equal.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim sx, sy As String
            Dim tx As TreeNode = CType(x, TreeNode)
            Dim ty As TreeNode = CType(y, TreeNode)
            sx = ""
            sy = ""
            ' A date text laid out as dd.MM.yyyy hh:mm:ss is rewritten as yyyy.MM.dd hh:mm:ss, so
            ' that ordinary string comparison sorts it chronologically.
            If IsDate(tx.Text) Then
                sx = Mid(tx.Text, 7, 4) & "." & Mid(tx.Text, 4, 2) & "." & Mid(tx.Text, 1, 2) & " " & Mid(tx.Text, 12, 8)
            End If
            If IsDate(ty.Text) Then
                sy = Mid(ty.Text, 7, 4) & "." & Mid(ty.Text, 4, 2) & "." & Mid(ty.Text, 1, 2) & " " & Mid(ty.Text, 12, 8)
            End If
            ' These prefix checks run after the date check, so a node that starts with St(46) or
            ' St(47) followed by dDelim gets key "1" or "2" even if its text also parses as a
            ' date.
            If Left_(tx.Text, Len(ModLANLETRA.St(46) & dDelim)) = ModLANLETRA.St(46) & dDelim Then sx = "1"
            If Left_(ty.Text, Len(ModLANLETRA.St(46) & dDelim)) = ModLANLETRA.St(46) & dDelim Then sy = "1"
            If Left_(tx.Text, Len(ModLANLETRA.St(47) & dDelim)) = ModLANLETRA.St(47) & dDelim Then sx = "2"
            If Left_(ty.Text, Len(ModLANLETRA.St(47) & dDelim)) = ModLANLETRA.St(47) & dDelim Then sy = "2"
            If sx <> sy Then
                Return String.Compare(sx, sy)
            End If
            Return String.Compare(tx.Text, ty.Text)
        End Function
    End Class

    Public Sub startNotepadThread(NotePadUse As Integer, FiNa As String)
        Try
            ' The notepad form runs on a new thread with its own message loop from
            ' Application.Run. The thread is not a background thread, so the process keeps running
            ' while that window is open.
            Dim goShowNotepad As New Thread(New ThreadStart( _
                  Sub()
                      Dim NP As frmNotepad = New frmNotepad()
                      NP.NotepadUse = NotePadUse
                      NP.npFileName = FiNa
                      NP.NotepadTitleText = FiNa
                      System.Windows.Forms.Application.Run(NP)
                  End Sub))
            ' Windows Forms needs a single-threaded apartment, and the apartment must be set
            ' before Start.
            goShowNotepad.SetApartmentState(ApartmentState.STA)
            goShowNotepad.Start()
        Catch ex As Exception
            WriteLog("StartNotepadThread: " & ex.Message)
        End Try
    End Sub

    Public Enum IComeFromCtrl
        Null = 0
        Form1 = 1
        PicB1 = 2
    End Enum
    ''' <summary>
    ''' The values are explicit and not in ascending order, so stored or compared numbers depend on
    ''' them and must not be renumbered.
    ''' </summary>
    Public Enum SmoothModes
        invalid = 0
        HighQuality = 9
        AntiAlias = 5
        HighSpeed = 3
        none = 2
    End Enum
    Public Enum loginas
        login
        chgPwd
        newPwd
        chgDatafolder
    End Enum
    Public Enum EncFromOS
        none = 0
        Java = 1
        Windows = 2
    End Enum

    Public Enum DInterval
        sekunden = 4
        minuten = 5
        stunde = 6
        tag = 7
        monat = 8
        jahr = 9
    End Enum

    Public Delegate Sub MeinEventEventHandler(irgendwas As String)

    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

    Public Structure StammPatDataStrk
        Dim KdNr As String
        Dim Salutation As String
        Dim Title As String
        Dim Vorname As String
        Dim NachName As String
        Dim BDay As String
        Dim Sex As String
        Dim Strasse As String
        Dim Plz As String
        Dim Ort As String
        Dim EMail As String
        Dim Tel As String
        Dim Mobile As String
        Dim deleted As Boolean
        Dim reminderlevel As Integer
    End Structure


    Public Enum NotePadUses
        ReminderTemplate = 1
        TrendTemplate = 2
        InvitationTemplate = 3
        EMailTemplate = 4
        EncryptedFiles = 5
        SMSTemplate = 6
        OutputBox = 10
        InputBox = 99
    End Enum
    Public Structure LANLETRAIndicies
        Dim SumIndexRA As Double
        Dim dIndexRA As Double
        Dim eIndexRA As Double
        Dim aIndexRA As Double
        Dim scotomaIndexRA As Double
        Dim SumIndexLA As Double
        Dim dIndexLA As Double
        Dim eIndexLA As Double
        Dim aIndexLA As Double
        Dim scotomaIndexLA As Double
    End Structure

    Public Function cnvDiop2mm(diop As Double) As Double
        ' A zero power would divide by zero, so it returns the large sentinel 99999999 instead.
        If diop = 0 Then Return 99999999.0
        ' Converts dioptres to a focal length in millimetres, for example 2 dpt gives 1 / 2 * 1000
        ' = 500.
        Return 1 / diop * 1000
    End Function

    Public Function calcRetinaDistance(dioptrien As Double, EyeLengthDpt As Double) As Double
        Dim distAuge As Double = 0
        Dim Afeld As Double = (AFeldBreite / ppix) * ZoomFaktorAmsler
        Dim EyeDIstDpt As Double = (Afeld / tanXdeg)
        Dim EyeLength As Double = cnvDiop2mm(EyeLengthDpt + dioptrien)
        ' The result depends only on the combined power EyeLengthDpt + dioptrien and on
        ' AmslerDegree * tanXdeg, which Tan takes as radians. A combined power of 0 carries the
        ' 99999999 sentinel into the result.
        distAuge = EyeLength * Tan(AmslerDegree * tanXdeg) * 1000
        Return distAuge
    End Function

    ''' <summary>
    ''' Returns one slot per input value in the order of the Controls collection. Content from child
    ''' containers is merged in with StrArrayAppend after each child is visited.
    ''' </summary>
    Public Function GetControlsContent(ByVal pControls As Control) As String()
        Dim l As Integer = pControls.Controls.Count
        Dim ctrlcontent(l - 1) As String
        Dim s1() As String
        Dim i, j As Integer
        Dim k As Integer
        Try
            For i = 0 To UBound(ctrlcontent)
                ctrlcontent(i) = ""
            Next
            i = 0
            j = 0
            For Each ctrl As Control In pControls.Controls
                ' A Label starts a slot with its text and dataDelim, and the next MaskedTextBox
                ' appends its text and moves to the next slot, giving "label<dataDelim>value". The
                ' pairing relies on the label coming before its box in Controls.
                If TypeOf ctrl Is Label Then
                    ctrlcontent(i) = ctrl.Text & dataDelim
                End If
                If TypeOf ctrl Is MaskedTextBox Then
                    ctrlcontent(i) &= ctrl.Text
                    i += 1
                End If
                If TypeOf ctrl Is ListView Then
                    k = DirectCast(ctrl, ListView).Items.Count
                    ' Each ListView item takes its own slot as "text, dataDelim, true/false". The
                    ' array grows one empty slot at a time while items overflow it.
                    For j = 0 To k - 1
                        ctrlcontent(i + j) = DirectCast(ctrl, ListView).Items(j).Text
                        If DirectCast(ctrl, ListView).Items(j).Checked Then
                            ctrlcontent(i + j) &= dataDelim & "true"
                        Else
                            ctrlcontent(i + j) &= dataDelim & "false"
                        End If
                        If (i + j + 1) > UBound(ctrlcontent) Then
                            ReDim Preserve ctrlcontent(UBound(ctrlcontent) + 1)
                            ctrlcontent(UBound(ctrlcontent)) = ""
                        End If
                    Next
                    i += k
                End If
                If TypeOf ctrl Is PictureBox Then
                    ' A PictureBox contributes its Tag in its own slot. A PictureBox whose Tag is
                    ' Nothing throws, and the catch returns the slots filled so far.
                    ctrlcontent(i) = ctrlcontent(i) & ctrl.Tag.ToString
                    i += 1
                End If
                If ctrl.HasChildren Then
                    s1 = GetControlsContent(ctrl)
                    ctrlcontent = StrArrayAppend(ctrlcontent, s1)
                End If
            Next
        Catch ex As Exception
            WriteLog("modLANLETRA.GetControlsContent: " & ex.Message, logmode, 0, 0, True)
        Finally
            Dim ix As Integer = 0
            ' This scans to the first Nothing slot and cuts the array there. Every slot is
            ' filled, so nothing is cut.
            While (ctrlcontent(ix) IsNot Nothing) And ix < UBound(ctrlcontent)
                ix += 1
            End While

            If ctrlcontent(ix) Is Nothing Then
                ReDim Preserve ctrlcontent(ix - 1)
            End If
        End Try
        Return ctrlcontent
    End Function

    ''' <summary>
    ''' ti is passed ByRef, and the timer instance the caller holds is enabled or disabled directly.
    ''' </summary>
    Public Sub StartStopGemessenTimer(ByVal frm As System.Windows.Forms.Form, ByRef ti As System.Windows.Forms.Timer, ByVal sollStarten As Boolean, ByVal ScotomChecked As Boolean, ByVal RAAugeChecked As Boolean)
        Dim doIt As MsgBoxResult
        ' Starting only enables the timer when scotoma is checked, notChangeable is off and the
        ' chosen eye is still marked "-". Starting with scotoma unchecked disables the timer
        ' instead.
        If sollStarten Then
            If ScotomChecked Then
                If Not notChangeable Then
                    If RAAugeChecked Then
                        If ScotomGemessenRA = "-" Then ti.Enabled = True
                    Else
                        If ScotomGemessenLA = "-" Then ti.Enabled = True
                    End If
                End If
            Else
                ti.Enabled = False
            End If
        Else
            ' Stopping asks the St(352) question. No marks the chosen eye "+" and Yes marks it
            ' "-". The timer is switched off whatever the answer.
            If ScotomChecked Then
                doIt = MsgBox_(app4eyesFont, ModLANLETRA.St(352), frm, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question)
                If doIt = MsgBoxResult.No Then
                    If RAAugeChecked Then ScotomGemessenRA = "+" Else ScotomGemessenLA = "+"
                End If
                If doIt = MsgBoxResult.Yes Then
                    If RAAugeChecked Then ScotomGemessenRA = "-" Else ScotomGemessenLA = "-"
                End If
            End If
            ti.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True on every path, including when ProtocolEnabled is off or an exception is caught
    ''' and logged, so the result does not show whether a line was written.
    ''' </summary>
    Public Function writeReportRecord(ByVal FiNa As String, ByVal Record As String, Optional ByVal EncryptKey As String = "", Optional ByVal encNo As Integer = 0) As Boolean
        Dim rs As String
        Dim record_no As Integer
        Dim rsSplit() As String
        Dim enc_txt As Byte()
        writeReportRecord = False
        rs = ""
        ' The timestamp is the current UTC file-time count as digits, so it holds no colon to
        ' upset the field split.
        Dim tstamp As String = DateTime.Now.ToFileTimeUtc.ToString
        Dim hash0 As String = ""
        Dim enc_content As String = ""
        record_no = 0
        Dim rnd As Long
        If ProtocolEnabled Then
            Try
                ' encNo 0 encrypts the record's default code-page bytes and encNo 8 its UTF-8
                ' bytes, both with a 256-bit AES call and hex output. Any other encNo leaves
                ' enc_content empty but still writes the line.
                If encNo = 0 Then
                    enc_txt = clsCrypto.EncryptAES(TextString2ByteArray(Record, CodePages._Default), TextString2ByteArray(EncryptKey, CodePages.UTF8), 256)
                    enc_content = clsCrypto.txt2hex(ByteArray2TextString(enc_txt, 1, CodePages._Default))
                ElseIf encNo = 8 Then
                    enc_txt = clsCrypto.EncryptAES(TextString2ByteArray(Record, CodePages.UTF8), TextString2ByteArray(EncryptKey, CodePages.UTF8), 256)
                    enc_content = clsCrypto.txt2hex(ByteArray2TextString(enc_txt, 1, CodePages.UTF8))
                End If
                If FileEx(FiNa) Then
                    rs = GetTextFile(FiNa, CodePages._Default, True, vbLf)
                    rsSplit = Split(rs, vbLf)
                    rs = cvtNothingStr(rsSplit(UBound(rsSplit)))
                    ' The new line's third field is the Base64 SHA-256 of the last line's UTF-8
                    ' text, which is the field checkReportBlockchain compares against.
                    hash0 = Byte2Base64(clsCrypto.CreateSHA256Hash(TextString2ByteArray(rs, CodePages.UTF8)))
                    record_no = Val_(rs, True, True, False)
                    ' Val_ reads the leading record number, and the next number is padded to nine
                    ' digits, so a last line starting "000000041:" leads to "000000042:".
                    rs = Format(record_no + 1, "000000000") & ":" & tstamp & ":" & hash0 & ":" & enc_content & vbLf
                Else
                    rnd = GetTickCount() + Val(clsCrypto.GenRandomInt(GetTickCount(), GetTickCount() * 5))
                    rs = tstamp
                    '--- header line
                    ReDim rsSplit(1)
                    ' A new file starts with a header line whose hash comes from a
                    ' tick-count-based number, so no earlier line feeds into it.
                    hash0 = Byte2Base64(clsCrypto.CreateSHA256Hash(TextString2ByteArray(rnd.ToString, CodePages.UTF8)))
                    rsSplit(0) = "_origin0_:" & tstamp & ":" & hash0
                    ' The header line is written first and the first record chains to the hash
                    ' of its text, as the check reads it back.
                    hash0 = Byte2Base64(clsCrypto.CreateSHA256Hash(TextString2ByteArray(rsSplit(0), CodePages.UTF8)))
                    rs = rsSplit(0) & vbLf & "000000001:" & tstamp & ":" & hash0 & ":" & enc_content & vbLf
                End If
                If rs.Length > 0 Then
                    PutTextFile(FiNa, rs, True, 0, False)
                End If
            Catch ex As Exception
                WriteLog("ModLANLETRA.writeReportRecord: " & ex.Message, logmode, 0, 0, True)
            End Try
        End If
        Return True
    End Function
    Public Function checkReportBlockchain(ByVal FiNa As String) As Boolean
        Dim rsSplit(), rs() As String
        Dim i As Integer
        Dim sha As String
        Dim check0 As String
        checkReportBlockchain = False
        ' Returns True when the chain is broken, meaning any line's third colon field differs from
        ' the hash of the line above it, and False when every link matches.
        rs = GetTextFile2Array(FiNa, CodePages._Default)
        Try
            i = 0
            sha = ""
            check0 = ""
            ' The loop starts at the second line, so the header's own hash field is never checked.
            ' A file with only the header line returns False.
            For i = 1 To UBound(rs)
                sha = Byte2Base64(clsCrypto.CreateSHA256Hash(TextString2ByteArray(rs(i - 1), CodePages.UTF8)))
                rsSplit = Split(rs(i), ":")
                ' A line with fewer than three colon fields throws here, and the catch reports the
                ' file as broken.
                If sha <> rsSplit(2) Then checkReportBlockchain = True
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.checkReportBlockchain: " & ex.Message, logmode, 0, 0, True)
            checkReportBlockchain = True
        End Try
        Return checkReportBlockchain
    End Function

End Module
