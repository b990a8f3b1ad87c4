<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents cbMark As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents RTB2 As System.Windows.Forms.RichTextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Text2 As System.Windows.Forms.TextBox
    Friend WithEvents TreeView2 As System.Windows.Forms.TreeView
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PicB1 = New System.Windows.Forms.PictureBox()
        Me.lblValues = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.RTB1 = New System.Windows.Forms.RichTextBox()
        Me.cmbPatientText = New System.Windows.Forms.TextBox()
        Me.cbHori = New System.Windows.Forms.CheckBox()
        Me.cbVert = New System.Windows.Forms.CheckBox()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.cmdNull = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RA = New System.Windows.Forms.RadioButton()
        Me.LA = New System.Windows.Forms.RadioButton()
        Me.lblInfo1 = New System.Windows.Forms.Label()
        Me.cbMark = New System.Windows.Forms.CheckBox()
        Me.EMail1 = New System.Windows.Forms.TextBox()
        Me.EMail2 = New System.Windows.Forms.TextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NewExamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpeichernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnzeigenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FlickerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.DruckenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DruckerwaehlenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChgPasswordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoLoginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CalibrationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.HilfeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HlpwizardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.FehlerticketToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TicketSystemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnMenu = New System.Windows.Forms.Button()
        Me.Timer5min = New System.Windows.Forms.Timer(Me.components)
        Me.TimerFlicker = New System.Windows.Forms.Timer(Me.components)
        Me.hp = New System.Windows.Forms.HelpProvider()
        Me.PBLogoMellano = New System.Windows.Forms.PictureBox()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.RTB2 = New System.Windows.Forms.RichTextBox()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmbPatient = New System.Windows.Forms.ComboBox()
        Me.Text2 = New System.Windows.Forms.TextBox()
        Me.TreeView2 = New System.Windows.Forms.TreeView()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.btnSendMess = New System.Windows.Forms.Button()
        CType(Me.PicB1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.PBLogoMellano, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PicB1
        '
        Me.PicB1.Location = New System.Drawing.Point(107, 12)
        Me.PicB1.Margin = New System.Windows.Forms.Padding(4)
        Me.PicB1.Name = "PicB1"
        Me.PicB1.Size = New System.Drawing.Size(683, 351)
        Me.PicB1.TabIndex = 0
        Me.PicB1.TabStop = False
        '
        'lblValues
        '
        Me.lblValues.AutoSize = True
        Me.lblValues.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblValues.Location = New System.Drawing.Point(19, 427)
        Me.lblValues.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValues.Name = "lblValues"
        Me.lblValues.Size = New System.Drawing.Size(53, 19)
        Me.lblValues.TabIndex = 17
        Me.lblValues.Text = "Label1"
        '
        'cmdSave
        '
        Me.cmdSave.Image = My.Resources.Resources.savefile
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSave.Location = New System.Drawing.Point(808, 12)
        Me.cmdSave.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(147, 37)
        Me.cmdSave.TabIndex = 21
        Me.cmdSave.Text = "&Speichern"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.Image = My.Resources.Resources.Folderopen
        Me.cmdOpen.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOpen.Location = New System.Drawing.Point(808, 58)
        Me.cmdOpen.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(104, 38)
        Me.cmdOpen.TabIndex = 23
        Me.cmdOpen.Text = "Ö&ffnen"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        '
        'OpenFileDialog1
        '
        '
        'BackgroundWorker1
        '
        '
        'CheckBox1
        '
        Me.CheckBox1.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox1.Image = CType(resources.GetObject("CheckBox1.Image"), System.Drawing.Image)
        Me.CheckBox1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CheckBox1.Location = New System.Drawing.Point(815, 107)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(88, 27)
        Me.CheckBox1.TabIndex = 25
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'RTB1
        '
        Me.RTB1.Location = New System.Drawing.Point(808, 323)
        Me.RTB1.Margin = New System.Windows.Forms.Padding(4)
        Me.RTB1.Name = "RTB1"
        Me.RTB1.Size = New System.Drawing.Size(200, 163)
        Me.RTB1.TabIndex = 35
        Me.RTB1.Text = ""
        '
        'cmbPatientText
        '
        Me.cmbPatientText.Location = New System.Drawing.Point(809, 233)
        Me.cmbPatientText.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbPatientText.Name = "cmbPatientText"
        Me.cmbPatientText.Size = New System.Drawing.Size(197, 22)
        Me.cmbPatientText.TabIndex = 32
        Me.cmbPatientText.Text = "Patient"
        '
        'cbHori
        '
        Me.cbHori.AutoSize = True
        Me.cbHori.Location = New System.Drawing.Point(815, 144)
        Me.cbHori.Margin = New System.Windows.Forms.Padding(4)
        Me.cbHori.Name = "cbHori"
        Me.cbHori.Size = New System.Drawing.Size(94, 21)
        Me.cbHori.TabIndex = 27
        Me.cbHori.Text = "Horizontal"
        Me.cbHori.UseVisualStyleBackColor = True
        '
        'cbVert
        '
        Me.cbVert.AutoSize = True
        Me.cbVert.Location = New System.Drawing.Point(815, 174)
        Me.cbVert.Margin = New System.Windows.Forms.Padding(4)
        Me.cbVert.Name = "cbVert"
        Me.cbVert.Size = New System.Drawing.Size(77, 21)
        Me.cbVert.TabIndex = 28
        Me.cbVert.Text = "Vertikal"
        Me.cbVert.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Image = My.Resources.Resources.Printer
        Me.cmdPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdPrint.Location = New System.Drawing.Point(915, 58)
        Me.cmdPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(95, 36)
        Me.cmdPrint.TabIndex = 24
        Me.cmdPrint.Text = "Drucken"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'PrintDocument1
        '
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'CheckBox2
        '
        Me.CheckBox2.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox2.Image = CType(resources.GetObject("CheckBox2.Image"), System.Drawing.Image)
        Me.CheckBox2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox2.Location = New System.Drawing.Point(915, 107)
        Me.CheckBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(88, 27)
        Me.CheckBox2.TabIndex = 26
        Me.CheckBox2.Text = "CheckBox2"
        Me.CheckBox2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'cmdNull
        '
        Me.cmdNull.Image = CType(resources.GetObject("cmdNull.Image"), System.Drawing.Image)
        Me.cmdNull.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdNull.Location = New System.Drawing.Point(915, 145)
        Me.cmdNull.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdNull.Name = "cmdNull"
        Me.cmdNull.Size = New System.Drawing.Size(93, 27)
        Me.cmdNull.TabIndex = 29
        Me.cmdNull.Text = "0"
        Me.cmdNull.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 10000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'RA
        '
        Me.RA.AutoSize = True
        Me.RA.Checked = True
        Me.RA.Location = New System.Drawing.Point(819, 202)
        Me.RA.Margin = New System.Windows.Forms.Padding(4)
        Me.RA.Name = "RA"
        Me.RA.Size = New System.Drawing.Size(48, 21)
        Me.RA.TabIndex = 30
        Me.RA.TabStop = True
        Me.RA.Text = "RA"
        Me.RA.UseVisualStyleBackColor = True
        '
        'LA
        '
        Me.LA.AutoSize = True
        Me.LA.Location = New System.Drawing.Point(919, 203)
        Me.LA.Margin = New System.Windows.Forms.Padding(4)
        Me.LA.Name = "LA"
        Me.LA.Size = New System.Drawing.Size(46, 21)
        Me.LA.TabIndex = 31
        Me.LA.Text = "LA"
        Me.LA.UseVisualStyleBackColor = True
        '
        'lblInfo1
        '
        Me.lblInfo1.AutoSize = True
        Me.lblInfo1.Location = New System.Drawing.Point(163, 466)
        Me.lblInfo1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblInfo1.Name = "lblInfo1"
        Me.lblInfo1.Size = New System.Drawing.Size(53, 17)
        Me.lblInfo1.TabIndex = 112
        Me.lblInfo1.Text = "lblinfo1"
        Me.lblInfo1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cbMark
        '
        Me.cbMark.AutoSize = True
        Me.cbMark.Location = New System.Drawing.Point(919, 180)
        Me.cbMark.Margin = New System.Windows.Forms.Padding(4)
        Me.cbMark.Name = "cbMark"
        Me.cbMark.Size = New System.Drawing.Size(76, 21)
        Me.cbMark.TabIndex = 113
        Me.cbMark.Text = "cbMark"
        Me.cbMark.UseVisualStyleBackColor = True
        Me.cbMark.Visible = False
        '
        'EMail1
        '
        Me.EMail1.Location = New System.Drawing.Point(808, 263)
        Me.EMail1.Margin = New System.Windows.Forms.Padding(4)
        Me.EMail1.Name = "EMail1"
        Me.EMail1.Size = New System.Drawing.Size(197, 22)
        Me.EMail1.TabIndex = 33
        Me.EMail1.Text = "meine Mail-Adresse"
        '
        'EMail2
        '
        Me.EMail2.Location = New System.Drawing.Point(808, 293)
        Me.EMail2.Margin = New System.Windows.Forms.Padding(4)
        Me.EMail2.Name = "EMail2"
        Me.EMail2.Size = New System.Drawing.Size(197, 22)
        Me.EMail2.TabIndex = 34
        Me.EMail2.Text = "Mail-Adresse meines Doktors"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewExamToolStripMenuItem, Me.SpeichernToolStripMenuItem, Me.AnzeigenToolStripMenuItem, Me.VersendenToolStripMenuItem, Me.ToolStripMenuItem5, Me.ToolStripMenuItem1, Me.FlickerToolStripMenuItem, Me.ToolStripMenuItem4, Me.DruckenToolStripMenuItem, Me.DruckerwaehlenToolStripMenuItem, Me.ToolStripMenuItem3, Me.ChgPasswordToolStripMenuItem, Me.AutoLoginToolStripMenuItem, Me.CalibrationToolStripMenuItem, Me.ToolStripMenuItem2, Me.HilfeToolStripMenuItem, Me.AboutusToolStripMenuItem, Me.ToolStripMenuItem6, Me.FehlerticketToolStripMenuItem, Me.TicketSystemToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(202, 416)
        '
        'NewExamToolStripMenuItem
        '
        Me.NewExamToolStripMenuItem.Name = "NewExamToolStripMenuItem"
        Me.NewExamToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewExamToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.NewExamToolStripMenuItem.Text = "NewExam"
        '
        'SpeichernToolStripMenuItem
        '
        Me.SpeichernToolStripMenuItem.Name = "SpeichernToolStripMenuItem"
        Me.SpeichernToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.SpeichernToolStripMenuItem.Text = "Speichern"
        '
        'AnzeigenToolStripMenuItem
        '
        Me.AnzeigenToolStripMenuItem.Name = "AnzeigenToolStripMenuItem"
        Me.AnzeigenToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.AnzeigenToolStripMenuItem.Text = "Anzeigen"
        '
        'VersendenToolStripMenuItem
        '
        Me.VersendenToolStripMenuItem.Name = "VersendenToolStripMenuItem"
        Me.VersendenToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.VersendenToolStripMenuItem.Text = "Versenden"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(201, 24)
        Me.ToolStripMenuItem5.Text = "Diary"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(198, 6)
        '
        'FlickerToolStripMenuItem
        '
        Me.FlickerToolStripMenuItem.Name = "FlickerToolStripMenuItem"
        Me.FlickerToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.FlickerToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.FlickerToolStripMenuItem.Text = "Flicker"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(198, 6)
        '
        'DruckenToolStripMenuItem
        '
        Me.DruckenToolStripMenuItem.Name = "DruckenToolStripMenuItem"
        Me.DruckenToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.DruckenToolStripMenuItem.Text = "Drucken"
        '
        'DruckerwaehlenToolStripMenuItem
        '
        Me.DruckerwaehlenToolStripMenuItem.Name = "DruckerwaehlenToolStripMenuItem"
        Me.DruckerwaehlenToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.DruckerwaehlenToolStripMenuItem.Text = "Druckerwaehlen"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(198, 6)
        '
        'ChgPasswordToolStripMenuItem
        '
        Me.ChgPasswordToolStripMenuItem.Name = "ChgPasswordToolStripMenuItem"
        Me.ChgPasswordToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.ChgPasswordToolStripMenuItem.Text = "ChgPassword"
        '
        'AutoLoginToolStripMenuItem
        '
        Me.AutoLoginToolStripMenuItem.Name = "AutoLoginToolStripMenuItem"
        Me.AutoLoginToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.AutoLoginToolStripMenuItem.Text = "AutoLogin"
        '
        'CalibrationToolStripMenuItem
        '
        Me.CalibrationToolStripMenuItem.Name = "CalibrationToolStripMenuItem"
        Me.CalibrationToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.CalibrationToolStripMenuItem.Text = "Calibration"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(198, 6)
        '
        'HilfeToolStripMenuItem
        '
        Me.HilfeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HlpwizardToolStripMenuItem, Me.DownloadManualToolStripMenuItem})
        Me.HilfeToolStripMenuItem.Name = "HilfeToolStripMenuItem"
        Me.HilfeToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.HilfeToolStripMenuItem.Text = "Hilfe"
        '
        'HlpwizardToolStripMenuItem
        '
        Me.HlpwizardToolStripMenuItem.Name = "HlpwizardToolStripMenuItem"
        Me.HlpwizardToolStripMenuItem.Size = New System.Drawing.Size(196, 24)
        Me.HlpwizardToolStripMenuItem.Text = "hlpwizard"
        '
        'DownloadManualToolStripMenuItem
        '
        Me.DownloadManualToolStripMenuItem.Name = "DownloadManualToolStripMenuItem"
        Me.DownloadManualToolStripMenuItem.Size = New System.Drawing.Size(196, 24)
        Me.DownloadManualToolStripMenuItem.Text = "DownloadManual"
        '
        'AboutusToolStripMenuItem
        '
        Me.AboutusToolStripMenuItem.Name = "AboutusToolStripMenuItem"
        Me.AboutusToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.AboutusToolStripMenuItem.Text = "aboutus"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(198, 6)
        '
        'FehlerticketToolStripMenuItem
        '
        Me.FehlerticketToolStripMenuItem.Name = "FehlerticketToolStripMenuItem"
        Me.FehlerticketToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.FehlerticketToolStripMenuItem.Text = "Fehlerticket"
        '
        'TicketSystemToolStripMenuItem
        '
        Me.TicketSystemToolStripMenuItem.Name = "TicketSystemToolStripMenuItem"
        Me.TicketSystemToolStripMenuItem.Size = New System.Drawing.Size(201, 24)
        Me.TicketSystemToolStripMenuItem.Text = "TicketSystem"
        '
        'btnMenu
        '
        Me.btnMenu.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnMenu.BackColor = System.Drawing.SystemColors.Window
        Me.btnMenu.Image = My.Resources.Resources.Android_menu_icn
        Me.btnMenu.Location = New System.Drawing.Point(963, 12)
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.Size = New System.Drawing.Size(45, 37)
        Me.btnMenu.TabIndex = 22
        Me.btnMenu.UseVisualStyleBackColor = False
        '
        'Timer5min
        '
        Me.Timer5min.Interval = 300000
        '
        'PBLogoMellano
        '
        Me.PBLogoMellano.Image = My.Resources.Resources.mellano_logo_00
        Me.PBLogoMellano.InitialImage = Nothing
        Me.PBLogoMellano.Location = New System.Drawing.Point(609, 377)
        Me.PBLogoMellano.Name = "PBLogoMellano"
        Me.PBLogoMellano.Size = New System.Drawing.Size(51, 69)
        Me.PBLogoMellano.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PBLogoMellano.TabIndex = 114
        Me.PBLogoMellano.TabStop = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(677, 331)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScriptErrorsSuppressed = True
        Me.WebBrowser1.Size = New System.Drawing.Size(103, 84)
        Me.WebBrowser1.TabIndex = 115
        Me.WebBrowser1.Visible = False
        Me.WebBrowser1.WebBrowserShortcutsEnabled = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripProgressBar1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 470)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1029, 22)
        Me.StatusStrip1.TabIndex = 116
        Me.StatusStrip1.Text = "StatusStrip1"
        Me.StatusStrip1.Visible = False
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(300, 16)
        '
        'RTB2
        '
        Me.RTB2.Location = New System.Drawing.Point(37, 318)
        Me.RTB2.Name = "RTB2"
        Me.RTB2.Size = New System.Drawing.Size(100, 96)
        Me.RTB2.TabIndex = 117
        Me.RTB2.Text = ""
        Me.RTB2.Visible = False
        '
        'TreeView1
        '
        Me.TreeView1.Location = New System.Drawing.Point(1015, 13)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(57, 83)
        Me.TreeView1.TabIndex = 118
        Me.TreeView1.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'cmbPatient
        '
        Me.cmbPatient.FormattingEnabled = True
        Me.cmbPatient.Location = New System.Drawing.Point(386, 387)
        Me.cmbPatient.Name = "cmbPatient"
        Me.cmbPatient.Size = New System.Drawing.Size(138, 24)
        Me.cmbPatient.TabIndex = 119
        Me.cmbPatient.Visible = False
        '
        'Text2
        '
        Me.Text2.Location = New System.Drawing.Point(391, 371)
        Me.Text2.Name = "Text2"
        Me.Text2.Size = New System.Drawing.Size(132, 22)
        Me.Text2.TabIndex = 120
        Me.Text2.Visible = False
        '
        'TreeView2
        '
        Me.TreeView2.Location = New System.Drawing.Point(536, 373)
        Me.TreeView2.Name = "TreeView2"
        Me.TreeView2.Size = New System.Drawing.Size(42, 37)
        Me.TreeView2.TabIndex = 121
        Me.TreeView2.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1029, 24)
        Me.MenuStrip1.TabIndex = 122
        Me.MenuStrip1.Text = "MenuStrip1"
        Me.MenuStrip1.Visible = False
        '
        'btnSendMess
        '
        Me.btnSendMess.Image = My.Resources.Resources.sendmail_dll_Ico5_ico_Ico1
        Me.btnSendMess.Location = New System.Drawing.Point(963, 280)
        Me.btnSendMess.Name = "btnSendMess"
        Me.btnSendMess.Size = New System.Drawing.Size(64, 35)
        Me.btnSendMess.TabIndex = 123
        Me.btnSendMess.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1029, 492)
        Me.Controls.Add(Me.btnSendMess)
        Me.Controls.Add(Me.TreeView2)
        Me.Controls.Add(Me.Text2)
        Me.Controls.Add(Me.cmbPatient)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.RTB2)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PBLogoMellano)
        Me.Controls.Add(Me.btnMenu)
        Me.Controls.Add(Me.EMail2)
        Me.Controls.Add(Me.EMail1)
        Me.Controls.Add(Me.cbMark)
        Me.Controls.Add(Me.lblInfo1)
        Me.Controls.Add(Me.LA)
        Me.Controls.Add(Me.RA)
        Me.Controls.Add(Me.cmdNull)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cbVert)
        Me.Controls.Add(Me.cbHori)
        Me.Controls.Add(Me.cmbPatientText)
        Me.Controls.Add(Me.RTB1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lblValues)
        Me.Controls.Add(Me.PicB1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Form1"
        Me.Text = "A Metamorphopsia Detector®"
        CType(Me.PicB1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.PBLogoMellano, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
