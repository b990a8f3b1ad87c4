''' <summary>
''' Tests password change, auto-login, backup on close, search and the password bar by driving the
''' main form and its dialogs as a user would. Each test starts with StartFresh, and initProgram
''' followed by loginUser plays a restart of the program. Dialogs are answered by the Action(Of
''' Form) handlers given to Answer, listed in the order their dialogs are expected. Changed,
''' TypedWithAutoLogin and cancelled build such handlers for frmLogin. LoginWithoutDialog tells an
''' automatic login apart from one that would need the password dialog.
''' </summary>
Public Class AccountTests
    '''<summary>An answer that fills frmLogin's change mode (old, new twice) and presses OK once the
    ''' answer has returned, so that a message OK opens can be answered too.</summary>
    Private Function Changed(oldPwd As String, newPwd As String) As Action(Of Form)
        Return Sub(f)
                   Dim l As frmLogin = CType(f, frmLogin)
                   l.PasswordTextBox.Text = oldPwd
                   ' The same new password goes into both confirmation boxes, so the outcome
                   ' depends only on the old password.
                   l.PasswordTextBox2.Text = newPwd
                   l.PasswordTextBox3.Text = newPwd
                   l.BeginInvoke(Sub() l.OK.PerformClick())
               End Sub
    End Function

    '''<summary>An answer that ticks the login dialog's auto-login box, then types the password.</summary>
    Private Function TypedWithAutoLogin(pwd As String) As Action(Of Form)
        Return Sub(f)
                   ' The box is ticked before Typed's answer runs, so it is already set when the
                   ' password is entered on the same form.
                   CType(f, frmLogin).cbAutoLogin.Checked = True
                   Typed(pwd)(f)
               End Sub
    End Function

    ''' <summary>
    ''' Cancels the login dialog. It is listed after a wrong password so that the login which
    ''' follows ends and loginUser can return False.
    ''' </summary>
    Private ReadOnly cancelled As Action(Of Form) = Sub(f) CType(f, frmLogin).Cancel.PerformClick()

    <Fact>
    Public Sub PasswordChangeKeepsResultsAndOnlyNewPasswordLogsIn()
        StartFresh()
        Answer(Typed("old secret"))
        Assert.True(loginUser())
        Dim f As Form1 = MainForm()
        ' Auto-login is switched on here so that the check further down can show that a password
        ' change switches it off.
        f.AutoLoginToolStripMenuItem.PerformClick()
        f.RTB1.Text = "before"
        ' A result saved under the old password. After the change it must still open with the new
        ' one.
        Assert.True(SaveFile(f, , MyDocFolder & "before.akf", , , Environment.UserDomainName, True))
        Answer(Changed("old secret", "new secret 2"))
        f.ChgPasswordToolStripMenuItem.PerformClick()
        ' After the change, the temporary password file must not contain the typed passwords.
        Assert.DoesNotContain("secret", File.ReadAllText(tmpPwdFile))
        Assert.False(f.AutoLoginToolStripMenuItem.Checked)
        f.RTB1.Text = "after"
        Assert.True(SaveFile(f, , MyDocFolder & "after.akf", , , Environment.UserDomainName, True))
        CloseMainForm()

        ' On restart, the old password must not log in, and the cancel answer ends the login that
        ' follows it.
        initProgram()
        Answer(Typed("old secret"), cancelled)
        Assert.False(loginUser())
        Answer(Typed("new secret 2"))
        Assert.True(loginUser())
        f = MainForm()
        ' Each file is loaded after initPatient and must give back exactly its own remark, whether
        ' it was saved before or after the change.
        For Each name As String In {"before", "after"}
            f.initPatient()
            Assert.True(loadFile(f, MyDocFolder & name & ".akf"))
            Assert.Equal(name, f.RTB1.Text.TrimEnd())
        Next
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub WrongOldPasswordShowsMessageAndChangesNothing()
        StartFresh()
        Answer(Typed("mine"))
        Assert.True(loginUser())
        ' The key store's bytes are kept to show that a wrong old password leaves the store
        ' untouched.
        Dim tresor() As Byte = GetFileBinary(MyAESTresor)
        Dim f As Form1 = MainForm()
        f.AutoLoginToolStripMenuItem.PerformClick()
        Dim shown As String = ""
        ' The second answer takes the text of the message that the wrong old password brings up.
        Answer(Changed("not mine", "other"),
               Sub(d) shown = Said(d))
        f.ChgPasswordToolStripMenuItem.PerformClick()
        Assert.Equal(St(103), shown)
        Assert.Equal(tresor, GetFileBinary(MyAESTresor))
        ' Auto-login stays ticked, so the restart below logs in without a dialog and yields the
        ' unchanged password.
        Assert.True(f.AutoLoginToolStripMenuItem.Checked)
        CloseMainForm()
        initProgram()
        Assert.True(LoginWithoutDialog())
        Assert.Equal("mine", strAesKey)
    End Sub

    <Fact>
    Public Sub AutoLoginSkipsTheDialogOnlyWhileTicked()
        StartFresh()
        Answer(Typed("auto pwd"))
        Assert.True(loginUser())
        ' The first login left auto-login off, so this start needs the dialog, and the box is
        ' ticked there.
        initProgram()
        Answer(TypedWithAutoLogin("auto pwd"))
        Assert.True(loginUser())
        ' The key from that login is kept to compare with the key an automatic login yields.
        Dim key() As Byte = aesKey
        initProgram()
        Assert.True(LoginWithoutDialog())
        Assert.Equal(key, aesKey)
        Dim f As Form1 = MainForm()
        Assert.True(f.AutoLoginToolStripMenuItem.Checked)
        ' Unticking in the menu must make the next start need the dialog. Ticking it again must
        ' restore the automatic login with the same key.
        f.AutoLoginToolStripMenuItem.PerformClick()
        CloseMainForm()
        initProgram()
        Assert.False(LoginWithoutDialog())
        Answer(Typed("auto pwd"))
        Assert.True(loginUser())
        f = MainForm()
        Assert.False(f.AutoLoginToolStripMenuItem.Checked)
        f.AutoLoginToolStripMenuItem.PerformClick()
        CloseMainForm()
        initProgram()
        Assert.True(LoginWithoutDialog())
        Assert.Equal(key, aesKey)
    End Sub

    <Fact>
    Public Sub BackupOnCloseHoldsTheSavedResults()
        StartFresh()
        Dim f As Form1 = MainForm()
        ' Calibration is ticked before the close so the check after the restart shows the setting
        ' survived the backup.
        f.CalibrationToolStripMenuItem.PerformClick()
        Dim backups As String = EigeneDateienPfad & "backups"
        CreateDir(backups)
        WriteToIniFile(iniFile, "System", "BackupPath", backups)
        f.RTB1.Text = "kept"
        Assert.True(SaveFile(f, , , , , Environment.UserDomainName, True))
        Dim result As String = GetSubFiles(MyDocFolder, "*.akf", 0, False)(0)
        ' Yes answers the dialog the close opens, so the close writes a single zip archive into
        ' the backup folder.
        Answer(Reply(DialogResult.Yes))
        f.Close()
        ' The closed form is removed from My.Forms so that MainForm builds a new one.
        WindowsApplication1.My.MyProject.Forms.Form1 = Nothing
        Dim zips() As String = GetSubFiles(backups, "LANLETRA-Backup_DATA_*.zip", 0, False)
        Assert.Single(zips)
        Assert.True(getFilesFromArchiv(zips(0), backups & "/out", Nothing, Nothing, True))
        ' The unpacked copy must match the saved result byte for byte.
        Assert.Equal(GetFileBinary(result), GetFileBinary(backups & "/out/" & GetFileName(result)))
        f = MainForm()
        Assert.True(f.CalibrationToolStripMenuItem.Checked)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub BackupOnCloseIntoAFolderThatIsGoneIsReported()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.CalibrationToolStripMenuItem.PerformClick()
        CreateDir(EigeneDateienPfad & "stick")
        ' The backup path points to a subfolder that does not exist, inside a folder that does.
        WriteToIniFile(iniFile, "System", "BackupPath", EigeneDateienPfad & "stick/backups")
        Dim shown As String = ""
        Answer(Reply(DialogResult.Yes), Sub(d) shown = Said(d))
        f.Close()
        WindowsApplication1.My.MyProject.Forms.Form1 = Nothing
        ' The message shown names the archive, and BackupLastDate stays empty because no backup
        ' was made.
        Assert.Contains("LANLETRA-Backup_DATA_", shown)
        Assert.Equal("", cvtNothingStr(ReadFromIniFile(iniFile, "System", "BackupLastDate", "", IniRetVal.Text)))
    End Sub

    <Fact>
    Public Sub SearchSelectsTheFoundEntryOrSaysNotFound()
        StartFresh()
        Dim f As Form1 = MainForm()
        Dim hit As TreeNode = f.TreeView1.Nodes.Add("2024-05-01 right eye")
        f.TreeView1.Nodes.Add("2024-05-02 left eye")
        Dim shown As String = "none"
        ' The search dialog gets "right" in its text box and then its OK button, found by its
        ' DialogResult or its caption.
        Answer(Sub(d)
                   d.Controls.OfType(Of TextBox).First().Text = "right"
                   d.Controls.OfType(Of Button).First(Function(b) b.DialogResult = DialogResult.OK Or b.Text = "OK").PerformClick()
               End Sub)
        ' Ctrl+F opens the search, and the node containing "right" must become the selected one.
        Raise(f, "OnKeyUp", New KeyEventArgs(Keys.F Or Keys.Control))
        Assert.Same(hit, f.TreeView1.SelectedNode)
        f.Text2.Text = "cataract"
        ' With searchStr cleared, F3 searches for the text in Text2. Finding nothing, it shows
        ' that text in quotes, a line feed and St(12).
        searchStr = ""
        Answer(Sub(d) shown = Said(d))
        Raise(f, "OnKeyUp", New KeyEventArgs(Keys.F3))
        Assert.Equal("""cataract""" & vbLf & St(12), shown)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub PasswordBarGoesBackToItsMinimum()
        Dim bar As New ProgressBar
        ' The bar is first set to 80 and then to 0 within the range 0 to 100, and it must end at
        ' 0.
        crypt.ColorProgressbar(bar, clsCrypto.ProgressBarColor.Green, 80, 0, 100)
        crypt.ColorProgressbar(bar, clsCrypto.ProgressBarColor.Red, 0, 0, 100)
        Assert.Equal(0, bar.Value)
    End Sub

    '''<summary>loginUser, with any login dialog it shows cancelled: True only when it needed none.</summary>
    Private Function LoginWithoutDialog() As Boolean
        Using t As New Timer With {.Interval = 100}
            ' The timer ticks while loginUser's dialog runs its message loop and presses Cancel on
            ' any open frmLogin. loginUser therefore returns instead of waiting, and False means a
            ' dialog was needed.
            AddHandler t.Tick, Sub() Application.OpenForms.OfType(Of frmLogin).FirstOrDefault()?.Cancel.PerformClick()
            t.Start()
            Return loginUser()
        End Using
    End Function
End Class
