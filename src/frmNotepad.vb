Public Class frmNotepad

    ''' <summary>Mode, one of NotePadUses; InputBox (99) asks for a text.</summary>
    Public NotepadUse As Integer = 0

    ''' <summary>
    ''' Text shown in the box, and the edited text after OK ("" otherwise). Shared, because the
    ''' caller reads it through the class after showing a New instance.
    ''' </summary>
    Public Shared NotepadText As String = ""

    ''' <summary>Caption of the OK button (kept when empty).</summary>
    Public NotepadbtnOKtxt As String = ""

    ''' <summary>Window title (kept when empty).</summary>
    Public NotepadTitleText As String = ""

    ''' <summary>Text file shown on open and saved on OK, when set.</summary>
    Public npFileName As String = ""

    Private Sub frmNotepad_Load(sender As Object, e As EventArgs) Handles Me.Load
        If NotepadTitleText.Length > 0 Then Me.Text = NotepadTitleText
        If NotepadbtnOKtxt.Length > 0 Then btnOK.Text = NotepadbtnOKtxt
        If npFileName.Length > 0 AndAlso FileEx(npFileName) Then NotepadText = GetTextFile(npFileName)
        TextBox1.Text = NotepadText
        ' As an input box the prompt is selected, so typing replaces it.
        If NotepadUse = NotePadUses.InputBox Then TextBox1.SelectAll() Else TextBox1.Select(0, 0)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        NotepadText = TextBox1.Text
        If npFileName.Length > 0 Then PutTextFile(npFileName, NotepadText)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmNotepad_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then NotepadText = ""
    End Sub

End Class
