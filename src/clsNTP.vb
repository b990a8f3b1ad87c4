''' <summary>Small SNTP client (RFC 4330) over UDP port 123.</summary>
Public Class clsNTP
    ''' <summary>Time server asked by GetTime (host name or address; a setting may replace it).</summary>
    Public Shared NtpServer As String = "pool.ntp.org"

    ''' <summary>Local time from the time server; Date.MinValue when it does not answer within 3 s.</summary>
    Public Shared Function GetTime() As Date
        Try
            Dim data(47) As Byte
            data(0) = &H1B ' version 3, mode 3 (client)
            Using udp As New Net.Sockets.UdpClient()
                udp.Client.ReceiveTimeout = 3000
                udp.Connect(NtpServer, 123)
                udp.Send(data, data.Length)
                data = udp.Receive(Nothing)
            End Using
            If data.Length < 48 Then Return Date.MinValue
            ' Transmit timestamp: seconds and fraction since 1900-01-01 UTC, big-endian at byte 40.
            Dim sec As ULong = (CULng(data(40)) << 24) Or (CULng(data(41)) << 16) Or (CULng(data(42)) << 8) Or data(43)
            Dim frac As ULong = (CULng(data(44)) << 24) Or (CULng(data(45)) << 16) Or (CULng(data(46)) << 8) Or data(47)
            Return New Date(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(sec + frac / 4294967296.0).ToLocalTime()
        Catch ex As Exception
            WriteLog("clsNTP.GetTime " & NtpServer & ": " & ex.Message, logmode, 0, 0, True)
            Return Date.MinValue
        End Try
    End Function
End Class

''' <summary>Thread worker of GetNetTimeAsync: fills NetDateTime.</summary>
Public Class clsNTPThread
    Public Sub nthreadGetTime()
        NetDateTime = GetNetTime()
    End Sub
End Class
