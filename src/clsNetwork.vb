Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Search
Imports MailKit.Security
Imports MimeKit

''' <summary>
''' Network helpers: HTTP download and upload, SMTP and IMAP mail, reachability check, file locks
''' on the shared data folder and hand-over of web pages and new mails to the system.
''' </summary>
Public Module clsNetwork
    ''' <summary>Measurement files locked by this process, each held open without sharing.</summary>
    Private ReadOnly HeldLocks As New Dictionary(Of String, FileStream)(StringComparer.OrdinalIgnoreCase)

    Public Function IsEmail(ByVal s As String) As Boolean
        If s Is Nothing Then Return False
        Return System.Text.RegularExpressions.Regex.IsMatch(s.Trim(), "^[^@\s]+@[^@\s]+\.[^@\s\.]+$")
    End Function

    ''' <summary>
    ''' True when the program's main server (host of UrlAMDDB) answers an HTTP request. Any HTTP
    ''' answer counts, also an error status. userWaits (a check the user started) allows a longer
    ''' timeout than the background checks.
    ''' </summary>
    Public Function AvailInternetSync(ByVal userWaits As Boolean) As Boolean
        Try
            Dim req As WebRequest = WebRequest.Create(UrlAMDDB)
            req.Method = "HEAD"
            req.Timeout = If(userWaits, 5000, 2000)
            req.GetResponse().Close()
            Return True
        Catch ex As WebException When ex.Response IsNot Nothing
            ex.Response.Close()
            Return True
        Catch ex As Exception
            WriteLog("clsNetwork.AvailInternetSync: " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    Private Function HttpGet(ByVal url As String, ByVal timeoutMs As Integer) As Byte()
        Dim req As WebRequest = WebRequest.Create(url)
        req.Timeout = timeoutMs
        Using resp As WebResponse = req.GetResponse(), s As Stream = resp.GetResponseStream(), ms As New MemoryStream()
            s.CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' HTTP GET. content receives the body, or "error: ..." on failure. The body is saved to
    ''' saveAs when given. Returns the body when asText is True, else the path of the saved file (a
    ''' temporary file when saveAs is empty); "" on failure.
    ''' </summary>
    Public Function GetHttpFile(ByVal url As String, ByVal asText As Boolean, ByRef content As String,
                                ByVal timeoutMs As Integer, ByVal saveAs As String) As String
        Try
            Dim data As Byte() = HttpGet(url, timeoutMs)
            content = System.Text.Encoding.UTF8.GetString(data)
            If saveAs = "" And Not asText Then saveAs = Path.GetTempFileName()
            If saveAs <> "" Then File.WriteAllBytes(saveAs, data)
            Return If(asText, content, saveAs)
        Catch ex As Exception
            content = "error: " & ex.Message
            WriteLog("clsNetwork.GetHttpFile " & url & ": " & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>Downloads url to localFile; returns localFile, or "" when the download failed.</summary>
    Public Function DownloadFile(ByVal url As String, ByVal localFile As String) As String
        Return GetHttpFile(url, False, "", 30000, localFile)
    End Function

    ''' <summary>
    ''' Uploads a file (multipart form) and returns the server's reply, or "false: error" on failure.
    ''' inBackground starts the upload on a worker and returns "" at once.
    ''' </summary>
    Public Function PostHttpFile(ByVal url As String, ByVal file As String, ByVal method As String,
                                 Optional ByVal inBackground As Boolean = False) As String
        If inBackground Then
            Task.Run(Function() PostHttpFile(url, file, method))
            Return ""
        End If
        Try
            Using wc As New WebClient()
                Return System.Text.Encoding.UTF8.GetString(wc.UploadFile(url, method, file))
            End Using
        Catch ex As Exception
            WriteLog("clsNetwork.PostHttpFile " & url & ": " & ex.Message, logmode, 0, 0, True)
            Return "false: " & ex.Message
        End Try
    End Function

    ''' <summary>Sends a mail by SMTP. Returns "" when sent, else the error text.</summary>
    Public Function SendMailext(ByVal sender As String, ByVal recipients As String, ByVal cc As String, ByVal bcc As String,
                                ByVal subject As String, ByVal body As String, ByVal attachments() As String,
                                ByVal host As String, ByVal port As Integer, ByVal user As String, ByVal pwd As String,
                                ByVal ssl As Boolean, ByVal timeoutMs As Integer) As String
        Try
            Using msg As New MailMessage(), smtp As New SmtpClient(host, port)
                msg.From = New MailAddress(sender)
                msg.To.Add(recipients)
                If cc <> "" Then msg.CC.Add(cc)
                If bcc <> "" Then msg.Bcc.Add(bcc)
                msg.Subject = subject
                msg.Body = body
                If attachments IsNot Nothing Then
                    For Each a As String In attachments
                        If a <> "" AndAlso File.Exists(a) Then msg.Attachments.Add(New Attachment(a))
                    Next
                End If
                smtp.EnableSsl = ssl
                smtp.Timeout = timeoutMs
                If user <> "" Then smtp.Credentials = New NetworkCredential(user, pwd)
                smtp.Send(msg)
            End Using
            Return ""
        Catch ex As Exception
            WriteLog("clsNetwork.SendMailext: " & ex.Message, logmode, 0, 0, True)
            Return ex.Message & If(ex.InnerException Is Nothing, "", " " & ex.InnerException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Saves the .RSA attachments of unread inbox mails into MyDocFolder and marks those mails
    ''' read. Returns the saved files, Nothing on failure. The TLS version is left to the system.
    ''' </summary>
    Public Function GetMailextIMAP(ByVal host As String, ByVal port As Integer, ByVal user As String, ByVal pwd As String,
                                   ByVal ssl As Boolean, ByVal tlsVers As Integer, ByVal timeoutMs As Integer,
                                   ByVal pb As ToolStripProgressBar, ByVal status As ToolStripStatusLabel) As String()
        Dim files As New List(Of String)
        Try
            Using client As New ImapClient()
                client.Timeout = timeoutMs
                client.Connect(host, port, If(ssl, SecureSocketOptions.SslOnConnect, SecureSocketOptions.StartTlsWhenAvailable))
                client.Authenticate(user, pwd)
                client.Inbox.Open(FolderAccess.ReadWrite)
                Dim uids As IList(Of UniqueId) = client.Inbox.Search(SearchQuery.NotSeen)
                If pb IsNot Nothing Then pb.Maximum = Math.Max(1, uids.Count) : pb.Value = 0
                For i As Integer = 0 To uids.Count - 1
                    If status IsNot Nothing Then status.Text = "IMAP " & (i + 1) & "/" & uids.Count
                    Dim found As Boolean = False
                    For Each part As MimePart In client.Inbox.GetMessage(uids(i)).Attachments.OfType(Of MimePart)()
                        If LCase(Path.GetExtension(part.FileName)) = ".rsa" Then
                            Dim fn As String = MyDocFolder & Path.GetFileName(part.FileName)
                            Using fs As FileStream = File.Create(fn)
                                part.Content.DecodeTo(fs)
                            End Using
                            files.Add(fn)
                            found = True
                        End If
                    Next
                    If found Then client.Inbox.AddFlags(uids(i), MessageFlags.Seen, True)
                    If pb IsNot Nothing Then pb.Value = i + 1
                Next
                client.Disconnect(True)
            End Using
            Return files.ToArray()
        Catch ex As Exception
            WriteLog("clsNetwork.GetMailextIMAP: " & ex.Message, logmode, 0, 0, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>Locks a measurement file: it stays open here without sharing until fileUnLock.</summary>
    Public Sub fileLock(ByVal file As String)
        Try
            SyncLock HeldLocks
                Dim key As String = file.Replace("\"c, "/"c)
                If Not HeldLocks.ContainsKey(key) Then HeldLocks(key) = New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None)
            End SyncLock
        Catch ex As Exception
            WriteLog("clsNetwork.fileLock " & file & ": " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Releases this process's lock on file. True when the file is free afterwards (missing, or
    ''' nobody else holds it open).
    ''' </summary>
    Public Function fileUnLock(ByVal file As String) As Boolean
        Dim fs As FileStream = Nothing
        Dim key As String = file.Replace("\"c, "/"c)
        SyncLock HeldLocks
            If HeldLocks.TryGetValue(key, fs) Then
                fs.Dispose()
                HeldLocks.Remove(key)
            End If
        End SyncLock
        If Not System.IO.File.Exists(file) Then Return True
        Try
            Using New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None)
            End Using
            Return True
        Catch ex As Exception
            WriteLog("clsNetwork.fileUnLock " & file & ": " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>Hands url to the system (browser, mail program); logs when none is there.</summary>
    Public Sub ShowWebPage(ByVal url As String)
        Try
            Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
        Catch ex As Exception
            WriteLog("clsNetwork.ShowWebPage " & url & ": " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a new mail in the default mail program. A mailto: link cannot carry a file, so the
    ''' attachment's path is named in the body for the user to attach.
    ''' </summary>
    Public Sub CreateEmail(ByVal recipient As String, ByVal subject As String, ByVal body As String,
                           Optional ByVal attachment As String = "")
        If attachment <> "" AndAlso InStr(body, attachment) = 0 Then body &= vbNewLine & attachment
        ShowWebPage("mailto:" & recipient & "?subject=" & Uri.EscapeDataString(subject) & "&body=" & Uri.EscapeDataString(body))
    End Sub
End Module
