Partial Module ModLANLETRA

    ''' <summary>
    ''' Start, before the first form: identity of this single-user edition (no licence is granted
    ''' here), the user folder with its ini, the data folder named by the ini, the log, the files
    ''' of setFilesNFolder, the UI language and, when the ini names one, the server base that
    ''' replaces the program's own server hosts in the URL globals.
    ''' </summary>
    Public Sub initProgram()
        MyShortTitle = "LANLETRA"
        UserVersion = "S"
        SplashScreenTitle = MyShortTitle
        SplashScreenMotto = Mid(MyStdTitle, Len(MyShortTitle & MinusDelim) + 1)
        MyDocFolderLocal = AddSlash(EigeneDateienPfad & MyShortTitle & "-Dateien", False, "\", True)
        CreateDir(MyDocFolderLocal)
        iniFile = MyDocFolderLocal & "LANLETRA-User.ini"
        localinifile = iniFile
        MyDocFolder = AddSlash(cvtNothingStr(ReadFromIniFile(iniFile, "System", "DocFolder", MyDocFolderLocal, IniRetVal.Text)), False, "\", True)
        CreateDir(MyDocFolder)
        LogFileName = MyDocFolderLocal & "LANLETRA.log"
        TempDir = GetTempDir
        codepg = CodePages.UTF8
        setFilesNFolder()
        loadLanguage(AddSlash(AppDomain.CurrentDomain.BaseDirectory) & "Languages\English.lng")

        Dim server As String = cvtNothingStr(ReadFromIniFile(iniFile, "System", "ServerURL", "", IniRetVal.Text))
        If server.Length > 0 Then
            For Each fld As Reflection.FieldInfo In GetType(ModLANLETRA).GetFields()
                If fld.FieldType Is GetType(String) AndAlso Not fld.IsLiteral Then
                    Dim url As String = cvtNothingStr(fld.GetValue(Nothing))
                    For Each host As String In {"main-server.example", "backup-server.example"}
                        url = Replace(Replace(url, "https://" & host & "/", server), "http://" & host & "/", server)
                    Next
                    If url <> cvtNothingStr(fld.GetValue(Nothing)) Then fld.SetValue(Nothing, url)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills St() and Sh() from a language file of "St(n)=text" and "Sh(n)=text" lines (\n stands
    ''' for a line break, lines starting with ; are comments) and sets the language globals.
    ''' </summary>
    Public Sub loadLanguage(ByVal FiNa As String)
        LanguageFiNa = FiNa
        LanguagesPath = GetPath(FiNa)
        For Each line As String In IO.File.ReadAllLines(FiNa, Text.Encoding.UTF8)
            Dim p As Integer = InStr(line, ")=")
            If p > 4 And Not line.StartsWith(";") Then
                Dim txt As String = Replace(Mid(line, p + 2), "\n", vbCrLf)
                If line.StartsWith("St(") Then St(CInt(Mid(line, 4, p - 4))) = txt
                If line.StartsWith("Sh(") Then Sh(CInt(Mid(line, 4, p - 4))) = txt
            End If
        Next
        CurrLanguage = LangShortCut(LCase(IO.Path.GetFileNameWithoutExtension(FiNa)))
        help_ext = "_" & CurrLanguage
        right2left = False
    End Sub

    ''' <summary>Stores the password for auto-login, encrypted with SerialHash as loginUser reads it.</summary>
    Public Sub SaveAutoLogin(pwd As String)
        PutFileBinary(AutoLoginFile, clsCrypto.EncryptAES(TextString2ByteArray(pwd, CodePages.UTF8), TextString2ByteArray(SerialHash, CodePages.UTF8), 256), True)
    End Sub

    ''' <summary>
    ''' Login before the main window. First run (no password hash or no key store): the user sets
    ''' a password, its hash goes where frmLogin's login mode reads it and a new data key is stored
    ''' in MyAESTresor, wrapped with the password. With auto-login on, the password comes from
    ''' AutoLoginFile; otherwise frmLogin asks until the password is right or the user cancels.
    ''' Sets strAesKey and aesKey as SaveFile expects; False means the program must stop.
    ''' </summary>
    Public Function loginUser() As Boolean
        Dim regKey As String = "SOFTWARE\mellano\" & MyShortTitle
        stopProgram = False : PwdIsOk = False : typedinPwd = ""
        bAutoLogin = ReadFromIniFile(iniFile, "System", "AutoLogin", "false", IniRetVal.Logisch, "", 0)
        If wrkRegEntry(-2147483647, regKey, "PasswordHash", 3, ArbeiteMit.Lesen, "").Length = 0 Or Not FileEx(MyAESTresor) Then
            howToUseLoginFrm = loginas.newPwd
            Do
                frmLogin.ShowDialog() : frmLogin = Nothing
                If stopProgram Then Return False
            Loop While typedinPwd.Length = 0
            wrkRegEntry(-2147483647, regKey, "PasswordHash", 3, ArbeiteMit.Schreiben, ByteArray2TextString(CreateSHA256Hash(TextString2ByteArray(typedinPwd, codepg)), 1, codepg))
            PutFileBinary(MyAESTresor, clsCrypto.EncryptAES(TextString2ByteArray(clsCrypto.GenRandomBig(32), CodePages.UTF8), TextString2ByteArray(typedinPwd, CodePages.UTF8), 256), True)
        ElseIf bAutoLogin And FileEx(AutoLoginFile) Then
            typedinPwd = clsCrypto.DecryptAES(GetFileBinary(AutoLoginFile), TextString2ByteArray(SerialHash, CodePages.UTF8), 256)
        Else
            howToUseLoginFrm = loginas.login
            Do
                frmLogin.ShowDialog() : frmLogin = Nothing
                If stopProgram Then Return False
            Loop Until PwdIsOk
        End If
        strAesKey = typedinPwd : typedinPwd = ""
        aesKey = TextString2ByteArray(clsCrypto.DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray(strAesKey, CodePages.UTF8), 256), CodePages.UTF8)
        Return True
    End Function
End Module
