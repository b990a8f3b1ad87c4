Imports System.ComponentModel
Imports System.Net

Public Class frmDownloadFile

    ''' <summary>Address of the file to download (manual PDF, setup program).</summary>
    Public DownloadFileURL As String = ""

    ''' <summary>
    ''' Asks for a signature check of the download. clsCrypto only checks signed XML files
    ''' (IsXMLSigned), which fits neither a PDF nor a setup program, so no check is made.
    ''' </summary>
    Public CheckSignatur As Boolean = True

    ''' <summary>Opens the file with the program the system associates with it after the download.</summary>
    Public startProcessAfterDownload As Boolean = True

    Private WithEvents wc As WebClient
    Private localFile As String = ""

    Private Sub frmDownloadFile_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The file keeps the name from the URL and goes into the temp folder.
        localFile = TempDir & GetFileName(DownloadFileURL, True, "/", False, 0)
        Label1.Text = DownloadFileURL
        Try
            wc = New WebClient
            wc.DownloadFileAsync(New Uri(DownloadFileURL), localFile)
        Catch ex As Exception
            DownloadFailed(ex)
        End Try
    End Sub

    Private Sub wc_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs) Handles wc.DownloadProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub wc_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles wc.DownloadFileCompleted
        If e.Cancelled Then Exit Sub ' the window was closed during the download
        If e.Error IsNot Nothing Then
            DownloadFailed(e.Error)
            Exit Sub
        End If
        ProgressBar1.Value = ProgressBar1.Maximum
        If startProcessAfterDownload Then
            Try
                Process.Start(New ProcessStartInfo(localFile) With {.UseShellExecute = True})
            Catch ex As Exception
                ' No program is associated with the file; it stays in the temp folder.
                WriteLog("frmDownloadFile: " & localFile & ": " & ex.Message, logmode, 0, 0, True)
            End Try
        End If
        Me.Close()
    End Sub

    Private Sub DownloadFailed(ex As Exception)
        WriteLog("frmDownloadFile " & DownloadFileURL & ": " & ex.Message, logmode, 0, 0, True)
        MsgBox_(mellanoFont, St(217), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Error)
        Me.Close()
    End Sub

    Private Sub frmDownloadFile_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If wc IsNot Nothing AndAlso wc.IsBusy Then wc.CancelAsync()
    End Sub

End Class
