Public Class frmMailAddr

    ''' <summary>
    ''' Receiver address: prefills the box, holds the address after OK and "" otherwise. Shared,
    ''' because the caller sets and reads it through the class while it shows a New instance.
    ''' </summary>
    Public Shared MailAddRet As String = ""

    Private Sub frmMailAddr_Load(sender As Object, e As EventArgs) Handles Me.Load
        txtMailAddr.Text = MailAddRet
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Only a valid address closes the dialog; otherwise it stays open for a correction.
        If clsNetwork.IsEmail(txtMailAddr.Text) Then
            MailAddRet = txtMailAddr.Text.Trim
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox_(mellanoFont, St(175), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub frmMailAddr_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then MailAddRet = ""
    End Sub

End Class
