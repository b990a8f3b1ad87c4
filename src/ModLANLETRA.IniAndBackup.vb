' Loads the program's settings from two INI files into module-level variables and runs the
' user-triggered backup of the document folders into zip archives. ReadIniValues reads the shared
' iniFile and the per-machine localinifile, applies defaults and range limits, and lets local
' calibration entries override shared ones. checkLastBackup compares the stored last backup time
' with the current time and may offer BackupAll. BackupAll asks for a target folder and passes it
' to backItUp. backItUp writes the archives and stores the new backup time, which the next
' checkLastBackup call reads.
Imports System.Drawing.Drawing2D

Partial Module ModLANLETRA

    Private Const VERTRES As Integer = 10


    ''' <summary>
    ''' Each setting is read with a default, so a missing key yields that default. Some keys come
    ''' from the shared iniFile and others from localinifile, so the two files hold different parts
    ''' of the configuration.
    ''' </summary>
    Public Sub ReadIniValues()
        ' With this handler any failing read is logged and Resume Next carries on with the
        ' following statement, so one bad key does not stop the rest from loading.
        On Error GoTo Fehler

        ShowTreeviewPerm = ReadFromIniFile(localinifile, "View", "PermTreeView", False.ToString, IniRetVal.Logisch)

        tidyTreeView = ReadFromIniFile(localinifile, "View", "tidyTreeView", "True", IniRetVal.Logisch)

        EcoPrint = ReadFromIniFile(localinifile, "View", "EcoPrint", "False", IniRetVal.Logisch)

        MyMailAddress = cvtNothingStr(ReadFromIniFile(iniFile, "System", "MyMail", "", IniRetVal.eMailString))
        MyMailHost = cvtNothingStr(ReadFromIniFile(iniFile, "System", "MyMailHost", "", IniRetVal.Text))

        MyMailPort = ReadFromIniFile(iniFile, "System", "MyMailPort", "25", IniRetVal.ZahlInt)
        MyIMAPHost = cvtNothingStr(ReadFromIniFile(iniFile, "System", "MyIMAPHost", "", IniRetVal.Text))
        MyIMAPPort = ReadFromIniFile(iniFile, "System", "MyIMAPPort", "993", IniRetVal.ZahlInt)
        MyMailUser = cvtNothingStr(ReadFromIniFile(iniFile, "System", "MyMailUser", "", IniRetVal.Text))
        MyMailPwd = cvtNothingStr(ReadFromIniFile(iniFile, "System", "MyMailPwd", "", IniRetVal.Text, ByteArray2TextString(aesKey)))
        MyMailSSL = ReadFromIniFile(iniFile, "System", "MyMailSSL", True.ToString, IniRetVal.Logisch)

        MyIMAPSSL = ReadFromIniFile(iniFile, "System", "MyIMAPSSL", True.ToString, IniRetVal.Logisch)
        MyIMAPTlsSSLVers = ReadFromIniFile(iniFile, "System", "MyIMAPSSLVers", "1", IniRetVal.ZahlInt)

        SelPrinter = cvtNothingStr(ReadFromIniFile(localinifile, "System", "Printer", "", IniRetVal.Text))
        ' With no printer stored locally, the system default printer is used.
        If SelPrinter.Length = 0 Then
            SelPrinter = GetDefaultPrinter()
        End If

        AutoSave = ReadFromIniFile(localinifile, "System", "AutoSave", "False", IniRetVal.Logisch)
        AutoBackup = ReadFromIniFile(localinifile, "System", "AutoBackup", "false", IniRetVal.Logisch)

        inclsub = ReadFromIniFile(iniFile, "View", "InclSub", "False", IniRetVal.Logisch)

        ShowGesIndex = ReadFromIniFile(localinifile, "View", "GesIndex", "False", IniRetVal.Logisch)
        ShowAllFiles = ReadFromIniFile(iniFile, "View", "ShowAllinTree", "False", IniRetVal.Logisch)
        SelLineBehave = ReadFromIniFile(localinifile, "View", "SelectALine", "False", IniRetVal.Logisch)
        SelLineThick = ReadFromIniFile(localinifile, "View", "SelectLineThickness", "1", IniRetVal.ZahlInt)
        autoUpdate = ReadFromIniFile(localinifile, "System", "AutoUpdate", "True", IniRetVal.Logisch)
        ' The stored value is a percentage, so the default "100" becomes a factor of 1.
        ClickSensitivity = ReadFromIniFile(localinifile, "System", "ClickSensitivity", "100", IniRetVal.ZahlInt) / 100

        bWatchDistance = ReadFromIniFile(localinifile, "Spacing", "Watch", "False", IniRetVal.Logisch)
        bAutoSpacing = ReadFromIniFile(localinifile, "Spacing", "Automatic", "False", IniRetVal.Logisch)
        SpacingTolYellow = ReadFromIniFile(localinifile, "Spacing", "SpacingYellow", "30", IniRetVal.ZahlInt)
        SpacingTolRed = ReadFromIniFile(localinifile, "Spacing", "SpacingRed", "50", IniRetVal.ZahlInt)
        SpacingKorr = ReadFromIniFile(localinifile, "Spacing", "SpacingCorr", "0", IniRetVal.ZahlInt)

        AmslerDegree = ReadFromIniFile(iniFile, "View", "AmslerDegree", "1", IniRetVal.ZahlDouble)
        ' A stored 0 is replaced by 0.5, so the tangent below is never taken of zero degrees.
        Select Case AmslerDegree
            Case 0
                AmslerDegree = 0.5
        End Select
        ' Degrees are turned into radians with pi/180 before the tangent is taken; the default 1
        ' degree gives about 0.01746.
        tanXdeg = Math.Tan(AmslerDegree * pi / 180)

        Dim i As Integer

        ' The Format pattern "000#" pads the index to four digits, so index 7 reads the keys
        ' Field0007 and Type0007. Empty entries are stored as "".
        For i = 0 To maxAddFields - 1
            Dim a As String = cvtNothingStr(ReadFromIniFile(iniFile, "Data", "Field" & Format(i, "000#"), "", IniRetVal.Text))
            If a.Length > 0 Then
                addData1(i) = a
            Else
                addData1(i) = ""
            End If

            a = cvtNothingStr(ReadFromIniFile(iniFile, "Data", "Type" & Format(i, "000#"), "", IniRetVal.Text))
            If a.Length > 0 Then
                addData2(i) = a
            Else
                addData2(i) = ""
            End If
        Next

        ' SmoothMode
        Dim cng As SmoothingMode = SmoothingMode.HighQuality
        Dim c As String
        c = cvtNothingStr(ReadFromIniFile(localinifile, "View", "SmoothMode", cng.ToString, IniRetVal.Text))
        SmoothMode = getAliasingMode(c)

        randomLineType = ReadFromIniFile(iniFile, "Studies", "cbRandomLine", "1", IniRetVal.Logisch)

        CalcMethod = ReadFromIniFile(iniFile, "System", "CalcMethod", "2", IniRetVal.ZahlInt)
        ' The method number is limited with mussINInt to the bounds 0 and 2.
        CalcMethod = mussINInt(CalcMethod, 0, 2)

        ignoreNetwork = ReadFromIniFile(localinifile, "NetWork", "ignoreNet", ignoreNetworkDefault, IniRetVal.Logisch)

        LastInversStat = ReadFromIniFile(localinifile, "View", "LastInversStat", "0", IniRetVal.ZahlInt)

        autoMailImport = ReadFromIniFile(localinifile, "System", "autoMailImport", "False", IniRetVal.Logisch)

        showtooltipps = ReadFromIniFile(localinifile, "View", "Tooltipp", "True", IniRetVal.Logisch)
        WinOpacity = ReadFromIniFile(localinifile, "View", "Opacity", "98", IniRetVal.ZahlDouble)
        ' The stored value is a percentage: MussGTInt is applied with 10, then mussINInt with the
        ' bounds 10 and 100, and the result is divided by 100, so the default 98 becomes 0.98.
        WinOpacity = mussINInt(MussGTInt(WinOpacity, 10), 10, 100) / 100
        seperateName = ReadFromIniFile(localinifile, "System", "sepNames", "False", IniRetVal.Logisch)
        keepMetaDraw = ReadFromIniFile(localinifile, "System", "keepMetaOnDraw", "false", IniRetVal.Logisch)

        Dim lastMouseCalib As String = ""
        Dim calibs() As String = Split(lastMouseCalib, ",")

        ' Both calibration values start at 0, so they remain 0 when neither file holds the key.
        MouseCalibX = 0
        MouseCalibY = 0

        ' The shared file is read only when it is a different file from the local one, and the
        ' local entry read next replaces its values. A value "3,-2" has two parts and sets X=3 and
        ' Y=-2, while "5" sets X=5 and Y=0.
        If iniFile <> localinifile Then
            lastMouseCalib = cvtNothingStr(ReadFromIniFile(iniFile, "System", "MouseCalibration", "", IniRetVal.Text))
            If lastMouseCalib.Length > 0 Then
                calibs = Split(lastMouseCalib, ",")
                If UBound(calibs) = 0 Then
                    MouseCalibX = Val_(calibs(0))
                    MouseCalibY = 0
                ElseIf UBound(calibs) > 0 Then
                    MouseCalibX = Val_(calibs(0))
                    MouseCalibY = Val_(calibs(1))
                End If
            End If
        End If
        lastMouseCalib = cvtNothingStr(ReadFromIniFile(localinifile, "System", "MouseCalibration", "", IniRetVal.Text))
        If lastMouseCalib.Length > 0 Then
            calibs = Split(lastMouseCalib, ",")
            If UBound(calibs) = 0 Then
                MouseCalibX = Val_(calibs(0))
                MouseCalibY = 0
            ElseIf UBound(calibs) > 0 Then
                MouseCalibX = Val_(calibs(0))
                MouseCalibY = Val_(calibs(1))
            End If
        End If

        ' The line calibration follows the same order and parsing as the mouse calibration above:
        ' shared values first, then local values replace them.
        Dim lastLineCalib As String = ""
        LineCalibX = 0
        LineCalibY = 0

        If iniFile <> localinifile Then
            lastLineCalib = cvtNothingStr(ReadFromIniFile(iniFile, "System", "LineCalibration", "", IniRetVal.Text))
            If lastLineCalib.Length > 0 Then
                calibs = Split(lastLineCalib, ",")
                If UBound(calibs) = 0 Then
                    LineCalibX = Val_(calibs(0))
                    LineCalibY = 0
                ElseIf UBound(calibs) > 0 Then
                    LineCalibX = Val_(calibs(0))
                    LineCalibY = Val_(calibs(1))
                End If
            End If
        End If

        lastLineCalib = cvtNothingStr(ReadFromIniFile(localinifile, "System", "LineCalibration", "", IniRetVal.Text))
        If lastLineCalib.Length > 0 Then
            calibs = Split(lastLineCalib, ",")
            If UBound(calibs) = 0 Then
                LineCalibX = Val_(calibs(0))
                LineCalibY = 0
            ElseIf UBound(calibs) > 0 Then
                LineCalibX = Val_(calibs(0))
                LineCalibY = Val_(calibs(1))
            End If
        End If

        'AllowDoubleMode
        immedPatStamm = ReadFromIniFile(localinifile, "System", "ImmedPatMaster", False.ToString, IniRetVal.Text, "")
        allowDoubleMode = ReadFromIniFile(localinifile, "System", "AllowDoubleMode", False.ToString, IniRetVal.Text, "")
        sBackupPath = cvtNothingStr(ReadFromIniFile(iniFile, "System", "BackupPath", "", IniRetVal.Text))

        ' The mail import interval is limited with mussINInt to the bounds 5 and 290.
        autoMailImportTime = mussINInt(ReadFromIniFile(iniFile, "System", "AutoMailImportTime", "5", IniRetVal.ZahlInt), 5, 290)
        UseKdNrInTree = ReadFromIniFile(iniFile, "View", "KdNrInTree", "false", IniRetVal.Logisch)

        Exit Sub
Fehler:
        WriteLog("ModLANLETRA.ReadIniValues: " & Err.Description, logmode, Err.Number)
        Resume Next
    End Sub

    ''' <summary>
    ''' The file to reload comes from LastLoadFiNa and not from the FiNa argument. The global is
    ''' copied and cleared before loadFile is called.
    ''' </summary>
    Public Function reloadFile(ByRef frm As Form1, ByVal FiNa As String) As Boolean
        Dim a As String = LastLoadFiNa
        LastLoadFiNa = ""
        reloadFile = loadFile(frm, a, 0, "", "", False)
    End Function

    Public Function md5Str(wert As String) As String
        ' The text is turned into bytes, hashed with CreateMD5Hash, and the digest is returned as
        ' hexadecimal text.
        md5Str = txt2hex(Byte2Txt(CreateMD5Hash(TextString2ByteArray(wert))))
    End Function

    Public Function replTemplateValues(oldtxt As String, sd As StammPatDataStrk) As String
        Dim a As String = ""

        ' CompareMethod.Text makes each placeholder match regardless of case. None of the
        ' placeholders occurs inside another, since "%salut%" and "%name%" need their own closing
        ' percent sign, so the order of replacements does not change the result.
        a = Replace(oldtxt, "%salut%", sd.Salutation, 1, -1, CompareMethod.Text)
        a = Replace(a, "%salutation%", sd.Salutation, 1, -1, CompareMethod.Text)

        a = Replace(a, "%prename%", sd.Vorname, 1, -1, CompareMethod.Text)
        a = Replace(a, "%surname%", sd.NachName, 1, -1, CompareMethod.Text)
        a = Replace(a, "%name%", sd.Vorname & " " & sd.NachName, 1, -1, CompareMethod.Text)
        a = Replace(a, "%title%", sd.Title, 1, -1, CompareMethod.Text)
        a = Replace(a, "%no%", sd.KdNr, 1, -1, CompareMethod.Text)
        a = Replace(a, "%bday%", sd.BDay, 1, -1, CompareMethod.Text)
        a = Replace(a, "%gender%", sd.Sex, 1, -1, CompareMethod.Text)
        a = Replace(a, "%street%", sd.Strasse, 1, -1, CompareMethod.Text)
        a = Replace(a, "%city%", sd.Ort, 1, -1, CompareMethod.Text)
        a = Replace(a, "%email%", sd.EMail, 1, -1, CompareMethod.Text)
        a = Replace(a, "%mobile%", sd.Mobile, 1, -1, CompareMethod.Text)
        a = Replace(a, "%tel%", sd.Tel, 1, -1, CompareMethod.Text)

        ' Empty fields leave double spaces behind; "Mr %title% %name%" with no title becomes "Mr
        ' A B" and then "Mr A B". The loop repeats until no pair remains, so four spaces shrink to
        ' two and then to one. Double spaces that were already in the template are collapsed too.
        Do While InStr(a, "  ") > 0
            a = Replace(a, "  ", " ")
        Loop

        replTemplateValues = a
    End Function

    Public Sub checkLastBackup(ByRef frm As Form1, MsgBoxO As Form, Optional howManyDays As Integer = 14)
        ' The check runs only when BackupNet is "false" in any letter case; this is also the
        ' default when the key is missing.
        If cvtNothingStr(ReadFromIniFile(iniFile, "System", "BackupNet", "false", IniRetVal.Text)).ToLower = "false" Then
            ' The default is the current time, so when no backup date is stored the difference is
            ' 0 days and no prompt is shown.
            Dim a As String = ReadFromIniFile(iniFile, "System", "BackupLastDate", Now.ToString(), IniRetVal.Text)
            Dim myDate As Date = CDate(a)
            ' Only a gap greater than howManyDays prompts; with the default 14, 14 days stays
            ' silent and 15 asks.
            Dim days As Integer = DateDiff(DateInterval.Day, myDate, Now())

            Dim Ret As Integer = 0
            If days > howManyDays Then
                Ret = MsgBox_(mellanoFont, Replace(St(19), "%var%", " " & cvtNothingStr(days) & " "), MsgBoxO, MessageBoxButtons.YesNo,
                          St(29), MessageBoxIcon.Question)

                If Ret = System.Windows.Forms.DialogResult.Yes Then
                    BackupAll(frm)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The dialog opens at the last stored backup folder when one exists. A cancelled dialog leaves
    ''' everything unchanged.
    ''' </summary>
    Public Sub BackupAll(ByRef frm As Form1)
        Dim fDiag As New FolderBrowserDialog()
        Dim lstPath As String = cvtNothingStr(ReadFromIniFile(iniFile, "System", "BackupPath", "", IniRetVal.Text))
        If lstPath.Length > 0 Then
            fDiag.SelectedPath = lstPath
        End If
        fDiag.Description = St(152)

        If fDiag.ShowDialog() = DialogResult.OK Then
            backItUp(frm, fDiag.SelectedPath.ToString)
        End If
    End Sub

    ''' <summary>
    ''' An empty PutPath falls back to the stored BackupPath. A given path is saved as the new
    ''' BackupPath for later calls.
    ''' </summary>
    Public Sub backItUp(ByRef frm As Form1, PutPath As String)
        Try
            Dim Names() As String
            Dim i As Integer
            Dim isOK As Boolean

            Dim AktDatum As Date = Date.Now
            ' The timestamp has minute resolution, so two backups to the same folder within one
            ' minute get the same archive names.
            Dim MyFormat As String = "yyyyMMdd_HHmm"
            Dim Nowstr As String = AktDatum.ToString(MyFormat)


            Dim DataFileTitle As String = "LANLETRA-Backup_DATA_" & Nowstr & ".zip"
            ' The second archive name contains the result of Span on CurrentUserAndHost, so each
            ' user and machine gets its own file name.
            Dim SysFileTitle As String = "LANLETRA-Backup_" & Span(CurrentUserAndHost, "\") & "_" & Nowstr & ".zip"

            isOK = True

            i = 0

            If PutPath = "" Then
                PutPath = cvtNothingStr(ReadFromIniFile(iniFile, "System", "BackupPath", "", IniRetVal.Text))
            Else
                WriteToIniFile(iniFile, "System", "BackupPath", PutPath)
            End If

            DataFileTitle = AddSlash(PutPath) & DataFileTitle

            ScreenMousePointer(frm, MousePointer.hourglass)
            ' GetSubFiles is called with 10 and True to gather MyDocFolder's files. Any file that
            ' fileUnLock rejects is logged and set to "" before the list is passed to the
            ' archiver.
            Names = GetSubFiles(MyDocFolder, "*.*", 10, True)
            For i = 0 To UBound(Names)
                If Not fileUnLock(Names(i)) Then
                    WriteLog("ModLANLETRA.backItUp not saved file: " & Names(i))
                    Names(i) = ""
                    isOK = False
                End If
            Next

            addFilesToArchiv(DataFileTitle, Names, frm.ToolStripProgressBar1)

            ' The local folder is archived separately only when it differs from MyDocFolder, so
            ' the same folder is not backed up twice.
            If MyDocFolder <> MyDocFolderLocal Then
                SysFileTitle = AddSlash(PutPath) & SysFileTitle

                Names = GetSubFiles(MyDocFolderLocal, "*.*", 10, True)
                addFilesToArchiv(SysFileTitle, Names, frm.ToolStripProgressBar1)
            End If

            frm.ToolStripProgressBar1.Visible = False

            ' The backup time is stored only when no exception occurred before this point, which
            ' is the value checkLastBackup reads.
            WriteToIniFile(iniFile, "System", "BackupLastDate", Now.ToString())
        Catch ex As Exception
            WriteLog("ModLANLETRA.backItUp: " & ex.Message)
            MsgBox_(mellanoFont, ex.Message, frm, MessageBoxButtons.OK, St(39), MessageBoxIcon.Error)
        Finally
            ' Finally brings back the normal mouse pointer on both success and failure.
            ScreenMousePointer(frm, MousePointer.normal)
        End Try
    End Sub

End Module
