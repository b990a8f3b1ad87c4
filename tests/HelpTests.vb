''' <summary>
''' Exercises the help menu's network and file features against local servers and files. An error
''' ticket is sent through a local SMTP server and read back from its maildir. The update check
''' reads version.txt under ServerData, first at form start and again on a Timer5min tick. The
''' manual download and the about page are compared byte for byte with the served files. XML files
''' are signed and verified with a freshly generated key pair. Tests that need server data call
''' StartFresh(True), and ini settings are written before MainForm so the form reads them when it
''' loads.
''' </summary>
Public Class HelpTests
    <Fact>
    Public Sub ErrorTicketArrivesWithTextAndLog()
        StartFresh()
        ' port is filled in by StartSmtp through its ByRef parameter.
        Dim maildir As String = EigeneDateienPfad & "mail", port As Integer
        Dim smtp As Process = StartSmtp(maildir, port)
        Try
            Dim keys() As String = {"MyMailHostChecked", "MyMailHost", "MyMailPort", "MyMailSSL", "MyMail"}
            Dim values() As String = {"True", "127.0.0.1", CStr(port), "False", "me@example.org"}
            ' Mail server settings must be in the ini file before MainForm opens, since the ticket
            ' uses them.
            For i As Integer = 0 To 4 : WriteToIniFile(iniFile, "System", keys(i), values(i)) : Next
            Dim f As Form1 = MainForm()
            WriteLog("line of the log")
            ' The notepad dialog receives the ticket text and is confirmed, which lets the ticket
            ' send go ahead.
            Answer(Sub(d)
                       CType(d, frmNotepad).TextBox1.Text = "the grid flickers"
                       CType(d, frmNotepad).btnOK.PerformClick()
                   End Sub)
            f.FehlerticketToolStripMenuItem.PerformClick()
            ' Mailbox stores each mail as a file in the maildir's new folder. Single asserts that
            ' exactly one mail arrived.
            Dim mail As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(Directory.GetFiles(Path.Combine(maildir, "new")).Single())
            Assert.Equal("ticket@mellano.example", mail.To.ToString())
            Assert.StartsWith("the grid flickers", mail.TextBody)
            Dim log As MimeKit.MimePart = mail.Attachments.OfType(Of MimeKit.MimePart).Single()
            Assert.Equal("LANLETRA.log", log.FileName)
            Using ms As New MemoryStream()
                ' DecodeTo undoes the attachment's transfer encoding before the text is searched
                ' for the written log line.
                log.Content.DecodeTo(ms)
                Assert.Contains("line of the log", Text.Encoding.UTF8.GetString(ms.ToArray()))
            End Using
        Finally
            ' The server is killed in Finally so a failing assert leaves no process on the port.
            smtp.Kill()
            CloseMainForm()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateCheckOffersOnlyANewerVersion()
        StartFresh(True)
        WriteToIniFile(localinifile, "System", "AutoUpdate", "False")
        ' The served version file is kept so Finally can restore it for later tests.
        Dim versionFile As String = Path.Combine(ServerData, "AMDDB", "version.txt"), served As String = File.ReadAllText(versionFile)
        Dim shown As New List(Of String)
        ' Builds a dialog handler that records the dialog's first label and closes it with the
        ' given result.
        Dim see = Function(r As DialogResult) New Action(Of Form)(Sub(d)
                                                                     shown.Add(d.Controls.OfType(Of Label).First().Text)
                                                                     d.DialogResult = r
                                                                 End Sub)
        Answer(see(DialogResult.OK))
        Dim f As Form1 = MainForm()
        ' At start, exactly one dialog appears, starting with St(215), and an UpdateSearch stamp
        ' is then stored.
        Assert.StartsWith(St(215), shown.Single())
        Assert.NotEqual("", cvtNothingStr(ReadFromIniFile(iniFile, "System", "UpdateSearch", "", IniRetVal.Text)))
        Try
            File.WriteAllText(versionFile, "9.0.0.0" & vbLf & "setup.exe" & vbLf & "notes.txt")
            File.WriteAllText(Path.Combine(ServerData, "AMDDB", "notes.txt"), "colour grids")
            Answer(see(DialogResult.No))
            ' The timer tick repeats the check, and the second dialog must carry St(214) and the
            ' notes text.
            Raise(f.Timer5min, "OnTick", EventArgs.Empty)
            Assert.StartsWith(St(214), shown(1))
            Assert.Contains("colour grids", shown(1))
        Finally
            File.WriteAllText(versionFile, served)
            CloseMainForm()
        End Try
    End Sub

    <Fact>
    Public Sub ManualDownloadWritesTheServedFile()
        StartFresh(True)
        Dim f As Form1 = MainForm()
        Dim local As String = TempDir & "LANLETRA-Standard_en.pdf"
        ' The local copy is deleted first, so the comparison cannot pass on a stale file.
        File.Delete(local)
        f.DownloadManualToolStripMenuItem.PerformClick()
        Dim until As Date = Now.AddSeconds(10)
        ' The loop waits up to ten seconds while the download window is still open, pumping
        ' messages so it can finish.
        Do While Application.OpenForms.OfType(Of frmDownloadFile).Any() And Now < until
            Application.DoEvents()
        Loop
        Assert.Equal(File.ReadAllBytes(Path.Combine(ServerData, "AMDDB", "LANLETRA-Standard_en.pdf")), File.ReadAllBytes(local))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub AboutUsFetchesTheServedPage()
        StartFresh(True)
        Dim f As Form1 = MainForm()
        f.AboutusToolStripMenuItem.PerformClick()
        Dim page As String = WindowsApplication1.My.MyProject.Forms.frmWebHelp.InitialWebURL
        ' The page is fetched into a local file, and the help form opens that path rather than a
        ' remote address.
        Assert.Equal(MyDocFolderLocal & "aboutus", page)
        Assert.Equal(File.ReadAllText(Path.Combine(ServerData, "LANLETRAHelp", "aboutus")), File.ReadAllText(page))
        WindowsApplication1.My.MyProject.Forms.frmWebHelp.Close()
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub TicketSystemAndLogoWithoutBrowserBreakNothing()
        StartFresh(True)
        Dim f As Form1 = MainForm()
        f.TicketSystemToolStripMenuItem.PerformClick()
        Raise(f.PBLogoMellano, "OnClick", EventArgs.Empty)
        Assert.True(f.Visible)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub XmlFileSignedHereChecksAsSignedUntilChanged()
        StartFresh()
        Dim priv As String = "", xml As String = EigeneDateienPfad & "news.xml"
        ' The pair's public half is placed in mellanoPubRSAKey, so IsXMLSigned verifies against
        ' the key used for signing here.
        Assert.True(crypt.RSACreateKeyPair(priv, mellanoPubRSAKey))
        File.WriteAllText(xml, "<?xml version=""1.0""?>" & vbCrLf & "<news>" & vbCrLf & vbCrLf & "</news>" & vbCrLf)
        Assert.True(clsCrypto.RSASignXMLFile(xml, priv))
        Assert.True(clsCrypto.IsXMLSigned(xml))
        ' Re-signing an already signed file must still verify, so the old signature line is not
        ' counted as content.
        Assert.True(clsCrypto.RSASignXMLFile(xml, priv)) ' signed again over its own signature line
        Assert.True(clsCrypto.IsXMLSigned(xml))
        File.AppendAllText(xml, "<item/>")
        Assert.False(clsCrypto.IsXMLSigned(xml))
    End Sub

    '''<summary>The e-mail stand-in (python3-aiosmtpd) on a free port of 127.0.0.1, storing mails in maildir.</summary>
    Private Function StartSmtp(maildir As String, ByRef port As Integer) As Process
        ' FreePort picks the port and WaitForPort blocks until the server listens, so the ticket
        ' is not sent too early. aiosmtpd runs with -n, listens on -l, and uses the Mailbox
        ' handler writing into maildir.
        port = FreePort()
        Dim p As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & port & " -c aiosmtpd.handlers.Mailbox " & maildir) With {.UseShellExecute = False})
        WaitForPort(port)
        Return p
    End Function
End Class
