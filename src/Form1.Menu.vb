Partial Public Class Form1

    Friend WithEvents SpeichernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnzeigenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VersendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DruckenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents HilfeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChgPasswordToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Help provider used by Form1_SetLanguage. It sets a Topic navigator on every direct child
    ''' control and sets help strings for btnMenu and cmbPatientText.
    ''' </summary>
    Friend WithEvents hp As System.Windows.Forms.HelpProvider

    Friend WithEvents AboutusToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DruckerwaehlenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CalibrationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FehlerticketToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TicketSystemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HlpwizardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownloadManualToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewExamToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Applies the current language to the form. Captions come from St and tooltips from Sh, both
    ''' by index, and layout direction and fonts are set for the direct child controls. With
    ''' withLogin the login dialog runs first and modally, so the texts are applied only after it
    ''' has closed.
    ''' </summary>
    Sub Form1_SetLanguage(Optional ByVal withLogin As Boolean = False)

        ' The handler at Err logs the error and resumes at the next statement, so one failing
        ' assignment does not stop the remaining texts from being set.
        On Error GoTo Err

        Call WriteLog("Do Form1_SetLanguage", 999)

        If withLogin = True Then
            ' ChangePwd uses the same login form with loginas.chgPwd. This value selects its login
            ' mode before it is shown.
            howToUseLoginFrm = loginas.login
            frmLogin.ShowDialog()
            frmLogin = Nothing
        End If

        If right2left = True Then
            Me.RightToLeft = Windows.Forms.RightToLeft.Yes
            Dim ctrl1 As Control
            ' Me.Controls holds only direct children, so this loop does not visit controls nested
            ' inside containers.
            For Each ctrl1 In Me.Controls
                hp.SetHelpNavigator(ctrl1, HelpNavigator.Topic)
                ctrl1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                ctrl1.Font = mellanoFont
            Next

        Else
            Me.RightToLeft = System.Windows.Forms.RightToLeft.No
            Dim ctrl2 As Control
            For Each ctrl2 In Me.Controls
                hp.SetHelpNavigator(ctrl2, HelpNavigator.Topic)
                ' Only controls explicitly set to Yes are switched back. A control left at Inherit
                ' follows the form, which was set to No above.
                If ctrl2.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then ctrl2.RightToLeft = System.Windows.Forms.RightToLeft.No
                ctrl2.Font = mellanoFont
            Next
            ' RTB1 is set to No whatever its current value, unlike the loop, which changes only
            ' controls that are at Yes.
            RTB1.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        ' This is set after the loops, which give every direct child the regular font, so the
        ' label keeps the bold one.
        lblInfo1.Font = mellanoFontBold
        
        Dim txt As String
        Dim txt1 As String

        txt = St(6)
        txt1 = St(7)

        ContextMenuStrip1.Font = mellanoFont

        'Top Menu
        SpeichernToolStripMenuItem.Text = St(58)
        AnzeigenToolStripMenuItem.Text = St(59)
        VersendenToolStripMenuItem.Text = St(207)
        FlickerToolStripMenuItem.Text = St(290)

        DruckenToolStripMenuItem.Text = St(60)
        DruckerwaehlenToolStripMenuItem.Text = St(303)
        ChgPasswordToolStripMenuItem.Text = St(109)

        AutoLoginToolStripMenuItem.Text = St(143)

        HilfeToolStripMenuItem.Text = St(180)
        AboutusToolStripMenuItem.Text = St(181)
        TicketSystemToolStripMenuItem.Text = St(193)
        FehlerticketToolStripMenuItem.Text = St(194)
        HlpwizardToolStripMenuItem.Text = St(340)
        DownloadManualToolStripMenuItem.Text = St(204)

        NewExamToolStripMenuItem.Text = St(112)

        ' The patient text starts with the name stored under System/MyName in the ini file, or
        ' empty when that entry is missing. initPatient sets it to St(74) instead.
        cmbPatientText.Text = ReadFromIniFile(iniFile, "System", "MyName", "", IniRetVal.Text)

        '*************************************************
        'Form-Controles mit Inhalt füllen
        '*************************************************

        ToolTip1.SetToolTip(cmdSave, Sh(188))
        ' Each button and its menu item share the same caption and tooltip index, here St(58) and
        ' Sh(188) for saving, so both show identical texts.
        SpeichernToolStripMenuItem.ToolTipText = Sh(188)
        cmdSave.Text = St(58)

        ToolTip1.SetToolTip(cmdOpen, Sh(140))
        cmdOpen.Text = St(59)
        AnzeigenToolStripMenuItem.ToolTipText = Sh(140)

        ToolTip1.SetToolTip(cmdPrint, Sh(139))
        DruckenToolStripMenuItem.ToolTipText = Sh(139)
        cmdPrint.Text = St(60)

        ToolTip1.SetToolTip(cmdNull, Sh(131))
        cmdNull.Text = St(35)

        ChgPasswordToolStripMenuItem.Text = St(109)

        FlickerToolStripMenuItem.Text = St(290)

        ToolTip1.SetToolTip(EMail1, Sh(141))

        ToolTip1.SetToolTip(EMail2, Sh(142))

        'Menu Button
        ToolTip1.SetToolTip(btnMenu, Sh(143))
        ' This is the string the HelpProvider shows when help is requested while btnMenu has
        ' focus.
        hp.SetHelpString(btnMenu, Sh(12))

        'ToolTips
        CalibrationToolStripMenuItem.Text = St(13)
        ToolTip1.SetToolTip(cbHori, Sh(8))
        cbHori.Text = St(33)
        ToolTip1.SetToolTip(cbVert, Sh(9))
        cbVert.Text = St(34)
        ToolTip1.SetToolTip(cmbPatientText, Sh(145))
        hp.SetHelpString(cmbPatientText, Sh(145))
        ToolTip1.SetToolTip(RTB1, Sh(135))
        ToolTip1.SetToolTip(CheckBox1, Sh(13))
        ToolTip1.SetToolTip(CheckBox2, Sh(14))
        ToolTip1.SetToolTip(lblValues, Sh(137))

        LA.Text = St(20)
        RA.Text = St(21)
        ToolTip1.SetToolTip(LA, Sh(21))
        ToolTip1.SetToolTip(RA, Sh(22))

        ' The send button gets no caption, so only its tooltip Sh(138) describes it.
        btnSendMess.Text = ""
        ToolTip1.SetToolTip(btnSendMess, Sh(138))
        VersendenToolStripMenuItem.ToolTipText = Sh(138)

        ToolStripMenuItem5.ToolTipText = Sh(78)
        FlickerToolStripMenuItem.ToolTipText = Sh(79)
        DruckerwaehlenToolStripMenuItem.ToolTipText = Sh(80)
        ChgPasswordToolStripMenuItem.ToolTipText = Sh(81)
        AutoLoginToolStripMenuItem.ToolTipText = Sh(82)
        CalibrationToolStripMenuItem.ToolTipText = Sh(86)
        HilfeToolStripMenuItem.ToolTipText = Sh(83)
        AboutusToolStripMenuItem.ToolTipText = Sh(0)
        FehlerticketToolStripMenuItem.ToolTipText = Sh(85)
        TicketSystemToolStripMenuItem.ToolTipText = Sh(84)
        HlpwizardToolStripMenuItem.ToolTipText = Sh(88)
        DownloadManualToolStripMenuItem.ToolTipText = Sh(87)

        ' Tooltip delays are in milliseconds. 50000 keeps a tip visible for 50 seconds, 1 shows it
        ' almost at once, and 100 is the wait before the next tip appears when the pointer moves
        ' to another control.
        ToolTip1.Active = True
        ToolTip1.AutoPopDelay = 50000
        ToolTip1.InitialDelay = 1
        ToolTip1.ReshowDelay = 100
        Exit Sub
Err:
        ' The error is logged with level 5 and its number, and Resume Next then continues after
        ' the statement that failed.
        WriteLog("Form1.Form1_SetLanguage", 5, Err.Number)
        Resume Next

    End Sub

    ''' <summary>
    ''' A plain integer point. isInEllipsoid takes its point, centre and radii in this form.
    ''' </summary>
    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

    Private Sub AboutusToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutusToolStripMenuItem.Click


        ' The help window gets its title and start URL before Show, and it opens modeless with
        ' this form as its owner.
        frmWebHelp.Text = "About us"
        frmWebHelp.InitialWebURL = getcorURL(aboutusURL, Me)
        frmWebHelp.Show(Me)

    End Sub

    Private Sub PBLogoMellano_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PBLogoMellano.Click
        clsNetwork.ShowWebPage("http://www.mellano.example/")
    End Sub

    ''' <summary>
    ''' Drucker auswählen
    ''' </summary>
    Private Sub DruckerwaehlenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DruckerwaehlenToolStripMenuItem.Click

        Dim objfrmPrinterSel As New frmPrinterSel

        ' With no printer the dialog has already shown St(61) and closed itself.
        If Not objfrmPrinterSel.IsDisposed Then objfrmPrinterSel.ShowDialog()

        ' The printer name is written to the local ini even when the dialog did not open, so
        ' whatever SelPrinter holds at this point is stored.
        WriteToIniFile(localinifile, "System", "Printer", SelPrinter, 3)

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly.
        objfrmPrinterSel.Dispose()
        objfrmPrinterSel = Nothing

    End Sub

    ''' <summary>
    ''' Drucken
    ''' </summary>
    Private Sub DruckenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DruckenToolStripMenuItem.Click
        ' This uses the button's path, where cmdPrint_Click runs cmdSave_Click before printing.
        cmdPrint_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Automatisches Backup ein/ausschalten
    ''' </summary>
    Private Sub CalibrationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalibrationToolStripMenuItem.Click

        ' The check mark is flipped by hand on each click, and AutoBackup then follows it.
        If CalibrationToolStripMenuItem.Checked = True Then
            CalibrationToolStripMenuItem.Checked = False
        Else
            CalibrationToolStripMenuItem.Checked = True
        End If

        If CalibrationToolStripMenuItem.Checked = True Then AutoBackup = True Else AutoBackup = False
        ' The new state is persisted at once under System/AutoBackup in the local ini, as text
        ' from cvtBool2String.
        WriteToIniFile(localinifile, "System", "AutoBackup", cvtBool2String(AutoBackup), 3)

    End Sub


    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click
        Try
            Dim objfrmDiary As New frmDiary

            ' The diary opens modally. Any exception from creating or showing it is caught, and
            ' the handler then ends.
            objfrmDiary.ShowDialog()
            objfrmDiary = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lblValues_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblValues.GotFocus
        ' Focus arriving at the value label is passed on to btnMenu, so the label never keeps
        ' keyboard focus.
        btnMenu.Focus()
    End Sub

    Private Sub Label1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblValues.Resize
        ' Keeps lblInfo1 20 pixels below the top of lblValues and 10 pixels right of its right
        ' edge. For example, Left 10, Width 200 and Top 5 place lblInfo1 at Left 220, Top 25.
        lblInfo1.Top = lblValues.Top + 20
        lblInfo1.Left = lblValues.Left + lblValues.Width + 10
    End Sub

    ''' <summary>
    ''' Fehlerticket senden
    ''' </summary>
    Private Sub FehlerticketToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FehlerticketToolStripMenuItem.Click
        ' Builds a diagnostic text from runtime and system details plus the program title and
        ' assembly version, and attaches the log file. Depending on the MyMailHostChecked ini
        ' flag, it either sends the text directly or opens a prepared mail.
        Dim InstalledVer = clsUpdate.GetAssemblyVersion()
        Dim errText As String = ""
        Dim MailAttach() As String
        Dim ret As String = ""
        Dim objfrmNotepad As frmNotepad

        errText = "Version: " & System.Environment.Version.ToString & " / " & lWinOs & vbNewLine
        errText = errText & "OS-Version: " & System.Environment.OSVersion.ToString & vbNewLine
        errText = errText & "OS-Version (long): " & lWinOs.ToString & vbNewLine
        errText = errText & "64Bit: " & System.Environment.Is64BitOperatingSystem.ToString & vbNewLine
        errText = errText & "64Bit-Process: " & System.Environment.Is64BitProcess.ToString & vbNewLine
        errText = errText & "Machine-Name: " & System.Environment.MachineName.ToString & vbNewLine
        errText = errText & ".NET-Framework-Version: " & System.Environment.Version.ToString & vbNewLine
        errText = errText & "UserDomainName: " & System.Environment.UserDomainName.ToString & vbNewLine

        errText = errText & MyStdTitle & " / " & MyShortTitle & ": " & InstalledVer

        ' There is exactly one attachment: the path held in LogFileName.
        ReDim MailAttach(0)
        MailAttach(0) = LogFileName

        ' When direct mail is configured, the user first types a description in an input box, and
        ' it is placed in front of the diagnostic text.
        If CBool(ReadFromIniFile(iniFile, "System", "MyMailHostChecked", "false", IniRetVal.Logisch)) = True Then

            objfrmNotepad = New frmNotepad
            objfrmNotepad.NotepadUse = NotePadUses.InputBox
            objfrmNotepad.NotepadText = St(177)
            objfrmNotepad.NotepadbtnOKtxt = St(194)
            objfrmNotepad.ShowDialog()

            ' Nothing is sent when the text read back from frmNotepad is empty.
            If Not frmNotepad.NotepadText.Length = 0 Then
                errText = frmNotepad.NotepadText & vbCrLf & vbCrLf & errText
                ' The sender address is MyMailAddress with "_at_" replaced by "@". Host, port,
                ' credentials and SSL come from the MyMail settings.
                ret = clsNetwork.SendMailext(Replace(MyMailAddress, "_at_", "@"), "ticket@mellano.example", "postmaster@mellano.example", "", "Ticket",
                                   errText, MailAttach, MyMailHost, MyMailPort, MyMailUser, MyMailPwd,
                                   MyMailSSL, 30000)

                ' A non-empty return is treated as an error message and shown under the St(39)
                ' title.
                If ret <> "" Then
                    MsgBox_(mellanoFont, St(39) + ControlChars.NewLine +
                        ret, MsgBoxO, MessageBoxButtons.YesNo, St(39))
                End If
            End If
        Else
            ' Without direct mail, CreateEmail gets the recipient, the subject and a prefilled
            ' German body with the diagnostic text at the end. The log file is not attached on
            ' this path.
            CreateEmail("ticket@mellano.example", "Fehlermeldung",
                           "Sehr geehrtes mellano Team," + vbNewLine + vbNewLine +
                           "bitte kontaktieren Sie mich zu folgendem Thema bzgl. des LANLETRA-Professional:" + vbNewLine +
                           "Telefon: " + vbNewLine +
                           "Anhängend Informationen zum Programm: " + vbNewLine + vbNewLine + errText)
        End If

    End Sub

    ''' <summary>
    ''' Onlineticketsystem aufrufen
    ''' </summary>
    Private Sub TicketSystemToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TicketSystemToolStripMenuItem.Click
        clsNetwork.ShowWebPage(TicketsystemURL)
    End Sub

    ''' <summary>
    ''' Send Nachricht
    ''' </summary>
    Private Sub btnSendMess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendMess.Click
        ' The button and the menu item run the same send handler.
        VersendenToolStripMenuItem_Click(sender, e)
    End Sub

    Private Sub btnSendMess_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSendMess.KeyUp
        ' Key releases while this button has focus are passed on to the form's own key handler.
        Form1_KeyUp(sender, e)
    End Sub

    Private Sub HlpwizardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HlpwizardToolStripMenuItem.Click
        ' The wizard is given the standard URL each time it is opened from this menu, replacing
        ' any earlier value.
        Wizard.wizardURL = wizardStdURL
        Wizard.Show()
    End Sub


    Private Sub DownloadManualToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadManualToolStripMenuItem.Click
        ' Connectivity is checked first. When it fails, only the St(217) message is shown.
        If clsNetwork.AvailInternetSync(True) = True Then
            Dim osWeb As New System.Net.WebClient()

            ScreenMousePointer(Me, MousePointer.hourglass)

            ' The manual URL is setupLocation plus a fixed base name, help_ext and ".pdf". The
            ' file is opened after download, and its signature is not checked.
            frmDownloadFile.DownloadFileURL = setupLocation & "LANLETRA-Standard" & help_ext & ".pdf"
            frmDownloadFile.CheckSignatur = False
            frmDownloadFile.startProcessAfterDownload = True
            frmDownloadFile.Show()
        Else
            MsgBox_(mellanoFont, St(217), Me, MessageBoxButtons.OK, St(39))
        End If

        ' This runs on both paths, and it restores the normal pointer once Show has returned.
        ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    ''' <summary>
    ''' Neue Untersuchung
    ''' </summary>
    Private Sub NewExamToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewExamToolStripMenuItem.Click
        ' A new exam resets the edit state, field arrays, texts and inverse states through
        ' initPatient.
        initPatient()
    End Sub

End Class
