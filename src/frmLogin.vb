''' <summary>
''' A password dialog with three modes, chosen by the shared howToUseLoginFrm value: login, new
''' password and change password. The constructor lays out the controls for the active mode.
''' OK_Click then turns the typed password into SHA-256 bytes with code page codepg and compares
''' them, as text, with the hash read through wrkRegEntry. It records the outcome in the shared
''' PwdIsOk flag, and in change mode it writes a new hash. The TextChanged handlers show password
''' strength on ProgressBar1 and keep OK disabled until the new password and its confirmation match.
''' </summary>
Public Class frmLogin
    Private hp As New HelpProvider
    Public Sub New()

        TempDir = GetTempDir
        ' OK_Click empties this temp file after a successful change and deletes it after a failed
        ' check.
        tmpPwdFile = TempDir & "~pwd.txt"

        codepg = CodePages._Default
        ' This overrides the line above, so UTF8 is the code page for every conversion in
        ' OK_Click. Stored and typed hashes only compare equal when both were produced with the
        ' same code page.
        codepg = CodePages.UTF8

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.HelpButton = True
        Me.Text = St(125)
        ' Lizenz is appended only when it is non-empty.
        If Lizenz.Length > 0 Then Me.Text &= " " & Lizenz

        ' By default only the first password label and box are shown; the mode blocks below reveal
        ' further controls.
        Me.UsernameLabel.Visible = False
        Me.UsernameLabel.Text = St(107)
        hp.SetHelpString(UsernameLabel, Sh(50))

        Me.UsernameTextBox.Visible = False
        hp.SetHelpString(UsernameTextBox, Sh(50))

        Me.PasswordTextBox.Visible = True
        hp.SetHelpString(PasswordTextBox, Sh(51))

        Me.PasswordTextBox2.Visible = False
        hp.SetHelpString(PasswordTextBox2, Sh(52))

        Me.PasswordTextBox3.Visible = False
        hp.SetHelpString(PasswordTextBox3, Sh(53))

        Me.PasswordLabel.Visible = True
        Me.PasswordLabel2.Visible = False
        Me.PasswordLabel3.Visible = False

        Me.ProgressBar1.Value = 0
        Me.ProgressBar1.Style = ProgressBarStyle.Blocks
        Me.ProgressBar1.MarqueeAnimationSpeed = 0

        Me.cbAutoLogin.Visible = False

        ' In login mode the auto-login checkbox sits 5 px below the first password box, indented
        ' 10 px. Its state comes from the ini key System/AutoLogin, defaulting to "false".
        If howToUseLoginFrm = loginas.login Then
            Me.PasswordLabel.Text = St(108)
            Me.cbAutoLogin.Visible = True
            Me.cbAutoLogin.Left = Me.PasswordTextBox.Left + 10
            Me.cbAutoLogin.Top = Me.PasswordTextBox.Top + Me.PasswordTextBox.Height + 5
            Me.cbAutoLogin.Checked = ReadFromIniFile(iniFile, "System", "AutoLogin", "false", IniRetVal.Logisch, "", 0)
            Me.cbAutoLogin.Text = St(143)
        End If

        ' Only the label is revealed here; UsernameTextBox stays hidden.
        If howToUseLoginFrm = loginas.newPwd Then
            Me.PasswordLabel.Text = St(108)
            Me.UsernameLabel.Text = St(61)
            Me.UsernameLabel.Visible = True
            Me.UsernameLabel.AutoSize = True
        End If

        If howToUseLoginFrm = loginas.chgPwd Then
            Me.PasswordLabel.Text = St(105)
            Me.PasswordLabel2.Text = St(104)
            Me.PasswordLabel3.Text = St(106)
            Me.PasswordTextBox.Visible = True
            Me.PasswordTextBox2.Visible = True
            Me.PasswordTextBox3.Visible = True
            Me.PasswordLabel.Visible = True
            Me.PasswordLabel2.Visible = True
            Me.PasswordLabel3.Visible = True
            ' OK stays disabled until the TextChanged handlers find the new and confirmation boxes
            ' equal.
            Me.OK.Enabled = False
        End If

        If right2left Then
            Me.RightToLeft = Windows.Forms.RightToLeft.Yes
            ' Only direct children of the form are switched here; controls nested inside
            ' containers are not visited by this loop.
            For Each ctr As Control In Me.Controls
                ctr.RightToLeft = Windows.Forms.RightToLeft.Yes
            Next
        End If
    End Sub

    Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK.Click
        Dim pwd() As Byte
        Dim passwordHash1 As String = ""

        typedinPwd = Me.PasswordTextBox.Text
        typedinUsr = Me.UsernameTextBox.Text
        typedinPwd2 = Me.PasswordTextBox2.Text
        Dim typedinPwd3 As String = Me.PasswordTextBox3.Text

        If howToUseLoginFrm = loginas.chgPwd Then
            ' typedinPwd = Pwd
            ' typedinPwd2 = konfirm. Pwd
            If Len(typedinPwd) > 0 Then
                pwd = TextString2ByteArray(typedinPwd, codepg)
                pwd = CreateSHA256Hash(pwd)
            Else
                pwd = TextString2ByteArray(typedinPwd, codepg)
            End If
            passwordHash1 = wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Lesen, typedinPwd)
            If passwordHash1 = ByteArray2TextString(pwd, 1, codepg) Then
                PwdIsOk = True
                ' A new hash is written only when the new password differs from the current one,
                ' and the temp file is then emptied.
                If typedinPwd <> typedinPwd2 Then
                    pwd = TextString2ByteArray(typedinPwd2, codepg)
                    pwd = CreateSHA256Hash(pwd)
                    passwordHash1 = wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Schreiben, ByteArray2TextString(pwd, 1, codepg))
                    PutTextFile(tmpPwdFile, "", False, 0, False)
                End If
            Else
                ' On a mismatch the typed values are cleared, a message is shown and the form
                ' closes. The auto-login settings below are left untouched.
                typedinPwd = ""
                typedinPwd2 = ""
                typedinPwd3 = ""
                If FileEx(tmpPwdFile) Then Kill(tmpPwdFile)
                MsgBox_(mellanoFont, St(103), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Asterisk)
                Me.Close() : Exit Sub
            End If
        End If
        If howToUseLoginFrm = loginas.login Then
            ' Resetting PwdIsOk first means a failed comparison always leaves it False.
            PwdIsOk = False
            pwd = TextString2ByteArray(typedinPwd, codepg)
            pwd = CreateSHA256Hash(pwd)
            passwordHash1 = wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Lesen, passwordHash1)
            If passwordHash1 = ByteArray2TextString(pwd, 1, codepg) Then PwdIsOk = True
        End If
        If howToUseLoginFrm = loginas.newPwd Then
            ' No hash check happens in this mode; the raw typed bytes become aesKey, and PwdIsOk
            ' is not changed.
            aesKey = TextString2ByteArray(typedinPwd, codepg)
        End If

        ' The checkbox state is always saved. The auto-login file is deleted when the box is
        ' unchecked, and SaveAutoLogin runs only when the box is checked and PwdIsOk is True.
        WriteToIniFile(iniFile, "System", "AutoLogin", cbAutoLogin.Checked, 3, False, "", 0)
        If cbAutoLogin.CheckState = CheckState.Unchecked And FileEx(AutoLoginFile) Then Kill(AutoLoginFile)
        If cbAutoLogin.Checked And PwdIsOk Then SaveAutoLogin(typedinPwd)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel.Click
        ' stopProgram is set alongside PwdIsOk = False, so code outside the form can tell a cancel
        ' from a failed password.
        stopProgram = True
        PwdIsOk = False
        Me.Close()
    End Sub

    Private Sub PasswordTextBox2_TextChanged(sender As Object, e As EventArgs) Handles PasswordTextBox2.TextChanged
        ' Matching is re-checked from either box, so typing in the confirmation field first also
        ' enables OK once they agree.
        If PasswordTextBox2.Text = PasswordTextBox3.Text Then
            OK.Enabled = True
        Else
            OK.Enabled = False
        End If

        '
        '   Passwort Qualitäts-Prüfung
        '
        Dim passwordQuality As Integer = MussLTInt(MussGTInt(crypt.PassQuality(PasswordTextBox2.Text) * 1, 1), 100)

        If PasswordTextBox2.Text.Length > 0 Then
            ' Scores below 33 show red, 33–65 yellow and 66 and up green. For example, a score of
            ' 40 fills the bar to 40 in yellow.
            If passwordQuality < 33 Then
                crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Red, passwordQuality, 0, 100)
            ElseIf passwordQuality >= 33 And passwordQuality < 66 Then
                crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Yellow, passwordQuality, 0, 100)
            ElseIf passwordQuality >= 66 Then
                crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Green, passwordQuality, 0, 100)
            End If
        Else
            ' Empty text shows a red bar at 1 instead of a score.
            crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Red, 1, 0, 100)
        End If
    End Sub

    Private Sub PasswordTextBox3_TextChanged(sender As Object, e As EventArgs) Handles PasswordTextBox3.TextChanged
        If PasswordTextBox2.Text = PasswordTextBox3.Text Then
            OK.Enabled = True
        Else
            OK.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' This is the same strength display for the first box, so in change mode the bar reflects
    ''' whichever box changed last.
    ''' </summary>
    Private Sub PasswordTextBox_TextChanged(sender As Object, e As EventArgs) Handles PasswordTextBox.TextChanged
        '
        '   Passwort Qualitäts-Prüfung
        '
        Dim passwordQuality As Integer = MussLTInt(MussGTInt(crypt.PassQuality(PasswordTextBox.Text) * 1, 1), 100)

        If PasswordTextBox.Text.Length > 0 Then
            If passwordQuality < 33 Then
                crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Red, passwordQuality, 0, 100)
            ElseIf passwordQuality >= 33 And passwordQuality < 66 Then
                crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Yellow, passwordQuality, 0, 100)
            ElseIf passwordQuality >= 66 Then
                crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Green, passwordQuality, 0, 100)
            End If
        Else
            crypt.ColorProgressbar(Me.ProgressBar1, clsCrypto.ProgressBarColor.Red, 1, 0, 100)
        End If
    End Sub

End Class
