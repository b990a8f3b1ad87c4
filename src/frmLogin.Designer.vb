<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents UsernameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UsernameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.UsernameLabel = New System.Windows.Forms.Label()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UsernameTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.OK = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.PasswordLabel2 = New System.Windows.Forms.Label()
        Me.PasswordTextBox2 = New System.Windows.Forms.TextBox()
        Me.PasswordLabel3 = New System.Windows.Forms.Label()
        Me.PasswordTextBox3 = New System.Windows.Forms.TextBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.cbAutoLogin = New System.Windows.Forms.CheckBox()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = CType(resources.GetObject("LogoPictureBox.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(13, 13)
        Me.LogoPictureBox.Margin = New System.Windows.Forms.Padding(4)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(207, 252)
        Me.LogoPictureBox.TabIndex = 0
        Me.LogoPictureBox.TabStop = False
        '
        'UsernameLabel
        '
        Me.UsernameLabel.Location = New System.Drawing.Point(229, 0)
        Me.UsernameLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.UsernameLabel.Name = "UsernameLabel"
        Me.UsernameLabel.Size = New System.Drawing.Size(293, 18)
        Me.UsernameLabel.TabIndex = 0
        Me.UsernameLabel.Text = "&Benutzername"
        Me.UsernameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PasswordLabel
        '
        Me.PasswordLabel.Location = New System.Drawing.Point(229, 53)
        Me.PasswordLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(293, 28)
        Me.PasswordLabel.TabIndex = 2
        Me.PasswordLabel.Text = "Kennwort"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UsernameTextBox
        '
        Me.UsernameTextBox.Location = New System.Drawing.Point(232, 25)
        Me.UsernameTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.UsernameTextBox.Name = "UsernameTextBox"
        Me.UsernameTextBox.Size = New System.Drawing.Size(292, 22)
        Me.UsernameTextBox.TabIndex = 1
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(232, 78)
        Me.PasswordTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.PasswordTextBox.Name = "PasswordTextBox"
        Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox.Size = New System.Drawing.Size(292, 22)
        Me.PasswordTextBox.TabIndex = 2
        '
        'OK
        '
        Me.OK.Location = New System.Drawing.Point(232, 237)
        Me.OK.Margin = New System.Windows.Forms.Padding(4)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(148, 28)
        Me.OK.TabIndex = 6
        Me.OK.Text = "&OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(397, 237)
        Me.Cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(125, 28)
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "&Abbrechen"
        '
        'PasswordLabel2
        '
        Me.PasswordLabel2.Location = New System.Drawing.Point(229, 106)
        Me.PasswordLabel2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PasswordLabel2.Name = "PasswordLabel2"
        Me.PasswordLabel2.Size = New System.Drawing.Size(293, 18)
        Me.PasswordLabel2.TabIndex = 6
        Me.PasswordLabel2.Text = "&Kennwort"
        Me.PasswordLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PasswordTextBox2
        '
        Me.PasswordTextBox2.Location = New System.Drawing.Point(232, 128)
        Me.PasswordTextBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.PasswordTextBox2.Name = "PasswordTextBox2"
        Me.PasswordTextBox2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox2.Size = New System.Drawing.Size(292, 22)
        Me.PasswordTextBox2.TabIndex = 3
        '
        'PasswordLabel3
        '
        Me.PasswordLabel3.Location = New System.Drawing.Point(229, 156)
        Me.PasswordLabel3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PasswordLabel3.Name = "PasswordLabel3"
        Me.PasswordLabel3.Size = New System.Drawing.Size(293, 18)
        Me.PasswordLabel3.TabIndex = 8
        Me.PasswordLabel3.Text = "Kennwort &Wiederholung"
        Me.PasswordLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PasswordTextBox3
        '
        Me.PasswordTextBox3.Location = New System.Drawing.Point(232, 178)
        Me.PasswordTextBox3.Margin = New System.Windows.Forms.Padding(4)
        Me.PasswordTextBox3.Name = "PasswordTextBox3"
        Me.PasswordTextBox3.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox3.Size = New System.Drawing.Size(292, 22)
        Me.PasswordTextBox3.TabIndex = 4
        '
        'ProgressBar1
        '
        Me.ProgressBar1.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.ProgressBar1.Location = New System.Drawing.Point(232, 208)
        Me.ProgressBar1.MarqueeAnimationSpeed = 0
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(290, 11)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 9
        '
        'cbAutoLogin
        '
        Me.cbAutoLogin.AutoSize = True
        Me.cbAutoLogin.Location = New System.Drawing.Point(232, 273)
        Me.cbAutoLogin.Name = "cbAutoLogin"
        Me.cbAutoLogin.Size = New System.Drawing.Size(99, 21)
        Me.cbAutoLogin.TabIndex = 5
        Me.cbAutoLogin.Text = "Auto-Login"
        Me.cbAutoLogin.UseVisualStyleBackColor = True
        '
        'frmLogin
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(535, 309)
        Me.Controls.Add(Me.cbAutoLogin)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.PasswordTextBox3)
        Me.Controls.Add(Me.PasswordLabel3)
        Me.Controls.Add(Me.PasswordTextBox2)
        Me.Controls.Add(Me.PasswordLabel2)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.UsernameTextBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UsernameLabel)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmLogin"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PasswordLabel2 As System.Windows.Forms.Label
    Friend WithEvents PasswordTextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel3 As System.Windows.Forms.Label
    Friend WithEvents PasswordTextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents cbAutoLogin As System.Windows.Forms.CheckBox

End Class
