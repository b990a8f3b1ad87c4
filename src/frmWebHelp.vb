Public Class frmWebHelp

    ''' <summary>Address (URL or local file) shown when the window opens; set before Show.</summary>
    Public InitialWebURL As String = ""

    ''' <summary>
    ''' HTML shown when no InitialWebURL is set. Shared, because showHelp sets it through the
    ''' class and then shows a New instance.
    ''' </summary>
    Public Shared WebHtmlCode As String = ""

    Private Sub frmWebHelp_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            If InitialWebURL.Length > 0 Then
                WebBrowser1.Navigate(InitialWebURL)
            Else
                WebBrowser1.DocumentText = WebHtmlCode
            End If
        Catch ex As Exception
            WriteLog("frmWebHelp_Load: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

End Class
