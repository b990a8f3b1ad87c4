' Stand-in for the program maker's web server, for tests and tries on this machine. It serves the
' files of a data folder (GET/HEAD) and takes the two uploads the program makes:
'   POST cgi-bin/ul2.php               a public key, stored as AMDDB/pubkeys/<posted file name>
'   POST cgi-bin/ul3.php?email=<from>  an encrypted bundle, stored in uploads/
' Both uploads come as multipart/form-data (WebClient.UploadFile). Point the program at it with
' [System] ServerURL=http://127.0.0.1:<port>/ in its ini.
' Start: mono bin/Debug/net48/StandInServer.exe [port, default 8765] [data folder, default www/]
Imports System.IO
Imports System.Net
Imports System.Text

Module Program
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8765)
        Dim root As String = Path.GetFullPath(If(args.Length > 1, args(1),
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "www")))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Stand-in server on http://127.0.0.1:" & port & "/, data folder " & root)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Handle(ctx, root)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
                Try : Reply(ctx, 500, "false: " & ex.Message) : Catch : End Try
            End Try
        Loop
    End Sub

    Private Sub Handle(ctx As HttpListenerContext, root As String)
        Dim req As HttpListenerRequest = ctx.Request
        Dim rel As String = Uri.UnescapeDataString(req.Url.AbsolutePath).TrimStart("/"c)
        Console.WriteLine(req.HttpMethod & " " & req.RawUrl)
        If req.HttpMethod = "POST" Then
            Dim name As String = ""
            Dim data As Byte() = ReadUpload(req, name)
            Dim target As String
            If rel = "cgi-bin/ul2.php" Then
                target = Path.Combine(root, "AMDDB", "pubkeys", name)
            ElseIf rel = "cgi-bin/ul3.php" Then
                Dim sender As String = SafeName(req.QueryString("email"))
                If sender = "" Then Reply(ctx, 200, "false: no sender") : Return
                target = Path.Combine(root, "uploads", sender & "_" & Date.Now.ToString("yyyyMMddHHmmssfff") & "_" & name)
            Else
                Reply(ctx, 404, "false: unknown script") : Return
            End If
            If name = "" OrElse data.Length = 0 Then Reply(ctx, 200, "false: no file posted") : Return
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.WriteAllBytes(target, data)
            Reply(ctx, 200, "true: stored " & data.Length & " bytes")
            Return
        End If
        Dim found As String = Path.GetFullPath(Path.Combine(root, rel))
        If Not found.StartsWith(root) OrElse Not File.Exists(found) Then Reply(ctx, 404, "not found") : Return
        Reply(ctx, 200, File.ReadAllBytes(found), ContentType(found), req.HttpMethod = "HEAD")
    End Sub

    ''' <summary>The file part of a multipart/form-data body; name gets its file name (last path segment).</summary>
    Private Function ReadUpload(req As HttpListenerRequest, ByRef name As String) As Byte()
        Dim ms As New MemoryStream()
        req.InputStream.CopyTo(ms)
        Dim body As String = Latin1.GetString(ms.ToArray())
        Dim ct As String = If(req.ContentType, "")
        Dim b As Integer = ct.IndexOf("boundary=")
        If b < 0 Then Return New Byte() {}
        Dim boundary As String = "--" & ct.Substring(b + 9).Trim(""""c)
        Dim partStart As Integer = body.IndexOf(boundary)
        Dim headEnd As Integer = If(partStart < 0, -1, body.IndexOf(vbCrLf & vbCrLf, partStart))
        If headEnd < 0 Then Return New Byte() {}
        Dim head As String = body.Substring(partStart, headEnd - partStart)
        Dim f As Integer = head.IndexOf("filename=""")
        If f >= 0 Then name = SafeName(head.Substring(f + 10, head.IndexOf(""""c, f + 10) - f - 10))
        Dim dataEnd As Integer = body.IndexOf(vbCrLf & boundary, headEnd + 4)
        If dataEnd < 0 Then Return New Byte() {}
        Return Latin1.GetBytes(body.Substring(headEnd + 4, dataEnd - headEnd - 4))
    End Function

    ''' <summary>Last segment of a path with / or \ (the program posts Windows-style paths); "" for . and ..</summary>
    Private Function SafeName(s As String) As String
        s = If(s, "").Split("/"c, "\"c).Last().Trim()
        Return If(s = "." OrElse s = "..", "", s)
    End Function

    Private Function ContentType(file As String) As String
        Select Case Path.GetExtension(file).ToLowerInvariant()
            Case ".html", "" : Return "text/html; charset=utf-8"
            Case ".xml" : Return "text/xml; charset=utf-8"
            Case ".pdf" : Return "application/pdf"
            Case ".txt" : Return "text/plain; charset=utf-8"
            Case Else : Return "application/octet-stream"
        End Select
    End Function

    Private Sub Reply(ctx As HttpListenerContext, status As Integer, text As String)
        Reply(ctx, status, Encoding.UTF8.GetBytes(text), "text/plain; charset=utf-8", False)
    End Sub

    Private Sub Reply(ctx As HttpListenerContext, status As Integer, data As Byte(), type As String, headOnly As Boolean)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = type
        ctx.Response.ContentLength64 = data.Length
        If Not headOnly Then ctx.Response.OutputStream.Write(data, 0, data.Length)
        ctx.Response.Close()
    End Sub
End Module
