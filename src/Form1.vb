' Main window of a grid editor. It keeps the working grid: AnzFelder by AnzFelder cells, each edge
' a four-point cubic Bezier segment, plus a scotoma table. It copies these into separate LA and RA
' stores. The code lays out the controls around the grid box and handles load, the close sequence
' (save, confirm, flicker offer, backup) and file opening with an optionally typed key. Keyboard
' and mouse input goes to shared routines that take the form. State is shared through module
' variables such as HasChanged, AnzFelder, AFeldBreite, aesKey and the grid arrays. Form1_Load
' runs first, FormClosing decides whether to close, and only then does FormClosed write the ini.
Imports System.Math
Imports System.Security
Imports System.IO.Compression
Imports System.Runtime.InteropServices.Marshal
Imports System.Web
Imports System.Drawing.Drawing2D

Partial Public Class Form1

    ''' <summary>
    ''' Owner passed to the message boxes; it is Nothing until Form1_Load assigns the form itself.
    ''' </summary>
    Dim MsgBoxO As Form
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so its Length reads 0 before any entry is
    ''' added.
    ''' </summary>
    Public Patienten() As String = {}
    Friend WithEvents PicB1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblValues As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents RTB1 As System.Windows.Forms.RichTextBox
    Friend WithEvents cmbPatientText As System.Windows.Forms.TextBox
    Friend WithEvents cbHori As System.Windows.Forms.CheckBox
    Friend WithEvents cbVert As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents cmdNull As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents RA As System.Windows.Forms.RadioButton
    Friend WithEvents LA As System.Windows.Forms.RadioButton
    Friend WithEvents EMail1 As System.Windows.Forms.TextBox
    Friend WithEvents EMail2 As System.Windows.Forms.TextBox
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    Friend WithEvents FlickerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PBLogoMellano As System.Windows.Forms.PictureBox
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents btnSendMess As Button

    ''' <summary>
    ''' Resets grid lines to straight segments. Each horizontal segment (i,j) runs from x=i*w to
    ''' (i+1)*w at y=(j+1)*w, where w is AFeldBreite. Both inner control points sit at the midpoint,
    ''' so the Bezier is straight. Example w=20, i=2, j=0: (40,20),(50,20),(50,20),(60,20). Vertical
    ''' segments swap the axes. With both indexes at -1 every line is reset; otherwise only row line
    ''' SetZeile0 or column line SetSpalte0 is reset.
    ''' </summary>
    Public Sub initAmslerBezier(Optional ByVal SetSpalte0 As Integer = -1, Optional ByVal SetZeile0 As Integer = -1, Optional ByVal WelchesAuge As Integer = 0)
        Try
            Dim i, j, k As Integer
            For j = 0 To AnzFelder - 1
                For i = 0 To AnzFelder - 1
                    If SetZeile0 = -1 Or j = SetZeile0 Then 'Knüpfpunkte Moved in Horizontale
                        AmslerBezierFeldH(i, j, 0).X = i * AFeldBreite
                        AmslerBezierFeldH(i, j, 0).Y = (j + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 1).X = i * AFeldBreite + AFeldBreite / 2
                        AmslerBezierFeldH(i, j, 1).Y = (j + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 2).X = i * AFeldBreite + AFeldBreite / 2
                        AmslerBezierFeldH(i, j, 2).Y = (j + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 3).X = (i + 1) * AFeldBreite
                        AmslerBezierFeldH(i, j, 3).Y = (j + 1) * AFeldBreite
                    End If
                    If SetSpalte0 = -1 Or SetSpalte0 = j Then 'Knüpfpunkte Moved in Vertikale
                        AmslerBezierFeldV(i, j, 0).Y = i * AFeldBreite
                        AmslerBezierFeldV(i, j, 0).X = (j + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 1).Y = i * AFeldBreite + AFeldBreite / 2
                        AmslerBezierFeldV(i, j, 1).X = (j + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 2).Y = i * AFeldBreite + AFeldBreite / 2
                        AmslerBezierFeldV(i, j, 2).X = (j + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 3).Y = (i + 1) * AFeldBreite
                        AmslerBezierFeldV(i, j, 3).X = (j + 1) * AFeldBreite
                    End If
                Next
            Next

            ' Scotoma entries return to the grid centre AFeldDim/2 with state 1 on a full reset,
            ' or when CheckBox1 is checked; a single-line reset with CheckBox1 unchecked keeps
            ' them.
            If CheckBox1.Checked Or (SetSpalte0 = -1 And SetZeile0 = -1) Then
                k = 0
                For k = 0 To scotomaMax - 1
                    scotoma(k, 0) = AFeldDim / 2
                    scotoma(k, 1) = AFeldDim / 2
                    scotoma(k, 2) = 1 '1 = nothing set, 2 , in Arbeit, 3 = complete defined
                    scotoma(k, 3) = 1
                Next
            End If

            ' After a reset the grid counts as unchanged, so Save stays disabled until the next
            ' edit.
            HasChanged = False
            cmdSave.Enabled = False
            ' Only a full reset also overwrites the per-eye stores: WelchesAuge 0 writes both, 1
            ' the LA set, 2 the RA set. A partial reset touches only the working arrays.
            If DontChangeAFeldDim = False And SetSpalte0 = -1 And SetZeile0 = -1 Then
                If WelchesAuge = 0 Or WelchesAuge = 1 Then
                    ' Array.Copy walks multi-dimensional arrays as one flat row-major sequence.
                    ' Here the count is (upper bound + 1) squared times 4; with upper bound 9 that
                    ' is 10*10*4 = 400 points.
                    Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldH, 1) + 1) * (UBound(AmslerBezierFeldH, 1) + 1) * 4)
                    Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldV, 1) + 1) * (UBound(AmslerBezierFeldV, 1) + 1) * 4)
                    Array.Copy(scotoma, scotomaLA, scotoma.Length)
                End If
                If WelchesAuge = 0 Or WelchesAuge = 2 Then
                    Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldH, 1) + 1) * (UBound(AmslerBezierFeldH, 1) + 1) * 4)
                    Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldV, 1) + 1) * (UBound(AmslerBezierFeldV, 1) + 1) * 4)
                    Array.Copy(scotoma, scotomaRA, scotoma.Length)
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged, so the arrays can be left partly reset.
            WriteLog("Form1.initAmslerBezier: " & ex.Message, logmode, , , True)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only after FormClosing let the close stand. On Error Resume Next skips a failing write,
    ''' so wa.Close is still reached.
    ''' </summary>
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        ' Only addresses passing IsEmail are written, so an invalid entry leaves the earlier ini
        ' value in place.
        If IsEmail(MyMailAddress) Then WriteToIniFile(iniFile, "System", "MyMail", MyMailAddress)
        If IsEmail(DrMailAddress) Then WriteToIniFile(iniFile, "System", "DrMail", DrMailAddress)
        ' A name field still holding the text St(74) is not written.
        If cmbPatientText.Text <> St(74) Then WriteToIniFile(iniFile, "System", "MyName", cmbPatientText.Text)
        WriteLog("Programmende", , , , True)
        wa.Close()
    End Sub
    ''' <summary>
    ''' Errors resume at the next line, so a failing step does not stop the close sequence.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo Err_handler
        If AutoSave Then SaveFile(Me, , , , , Environment.UserDomainName.ToString, True)
        ' With forcePrgEnd set, only the autosave above runs: no question, flicker dialog, backup
        ' or pause.
        If forcePrgEnd = False Then
            If DontAskForPrgEnd = False Then
                ' With no unsaved changes the user confirms Yes/No. With changes, and only if
                ' AvailFunct(0), a Yes/No/Cancel dialog appears: Yes saves and closes, No closes
                ' without saving, Cancel keeps the form. When AvailFunct(0) is false, no question
                ' is asked and the close goes ahead.
                If HasChanged = False Then
                    Dim Answ As MsgBoxResult = MsgBox_(mellanoFont, St(28), MsgBoxO, MessageBoxButtons.YesNo, St(29), MessageBoxIcon.Question)
                    If Answ = MsgBoxResult.Yes Then
                        e.Cancel = False
                    Else
                        e.Cancel = True
                    End If
                Else
                    If AvailFunct(0) Then
                        Dim Answ As MsgBoxResult = MsgBox_(mellanoFont, St(30), MsgBoxO, MessageBoxButtons.YesNoCancel, St(29), MessageBoxIcon.Question)
                        If Answ = MsgBoxResult.Cancel Then
                            e.Cancel = True
                        End If
                        If Answ = MsgBoxResult.Yes Then SaveFile(Me, , , , , Environment.UserDomainName.ToString, True)
                    End If
                End If
            End If
            If e.Cancel = False Then
                ' The flicker dialog is offered only when compareIndices(Me) is true. The two
                ' flags are read after OK and are only true if MsgBoxMod sets them.
                If compareIndices(Me) Then
                    Dim FlickerSent As Boolean = False
                    Dim FlickerPrinted As Boolean = False
                    Dim strAboutFlicker As String = St(196) 'Default: Flicker nicht versendet
                    If (EMail2.Text.Length > 0) And (EMail2.Text = St(131)) Then strAboutFlicker = ""
                    If MsgBoxMod(Me, FlickerSent, FlickerPrinted, St(234), St(29), MessageBoxButtons.OK, St(196), St(309)) = Windows.Forms.DialogResult.OK Then
                        ' The menu and print handlers are reused directly, with the closing event
                        ' args passed through.
                        If FlickerSent Then Call VersendenToolStripMenuItem_Click(sender, e)
                        If FlickerPrinted Then Call cmdPrint_Click(sender, e)
                    End If
                End If
                If AutoBackup Then
                    Dim aPath As String = cvtNothingStr(ReadFromIniFile(iniFile, "System", "BackupPath"))
                    ' An empty ini path, or one whose folder is missing, makes the user pick a
                    ' folder. An empty answer skips the backup.
                    If aPath.Length = 0 Or Not FolderEx(GetPath(aPath)) Then aPath = getFolder(, St(152))
                    If aPath.Length > 0 Then backItUp(Me, aPath)
                End If
                ' Abbruch and escKey are shared flags set for other code to read. The one-second
                ' pause runs before the close completes.
                Abbruch = True
                escKey = True
                Pause(1000)
            End If
        End If
        Exit Sub

Err_handler:
        WriteLog("Form1.FormClosing", logmode, Err.Number, , True)
        Resume Next
    End Sub
    ''' <summary>
    ''' PageDown/PageUp step through flicker files in auto mode and go to the shared handler
    ''' otherwise. Ctrl+N, Ctrl+P and Ctrl+2 need Control as the only modifier. N, P and 2 without
    ''' it do nothing and are not forwarded.
    ''' </summary>
    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.PageDown  ' naechstes Bild auswählen
                If flickerAuto Then nextFlickerFile(1) Else Form1__KeyUp(Me, sender, e, Control.MousePosition, Me)
            Case Keys.PageUp  ' vorheriges Bild auswählen
                If flickerAuto Then nextFlickerFile(-1) Else Form1__KeyUp(Me, sender, e, Control.MousePosition, Me)
            Case Keys.N
                If (e.Modifiers = Keys.Control) Then
                    initPatient()
                End If
            Case Keys.P
                If (e.Modifiers = Keys.Control) Then
                    printStandard()
                End If
            Case Keys.D2
                If (e.Modifiers = Keys.Control) Then
                    Flickern()
                End If
            Case Else
                Form1__KeyUp(Me, sender, e, Control.MousePosition, Me)
        End Select
    End Sub
    Public Sub ShowFlickerFile()
    End Sub
    ''' <summary>
    ''' The main window's own start, after login and ReadIniValues: grid, today's result (or a
    ''' fresh grid) with the last earlier result as oldInd for the close, texts, own data from the
    ''' ini and the menu ticks.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MsgBoxO = Me : ChgIsFree = True
        lblValues.UseCompatibleTextRendering = True ' Mono draws no text in this auto-sized 3D label otherwise
        calcMainFormSize(Me, True)
        ScreenSize(Me)
        initPatient()
        ' Called directly so its work is done once at start, before the timer first fires.
        Timer5min_Tick(sender, e)
        ' The earlier result is read before the load, because loadFile replaces the current grid.
        oldInd = getlastLANLETRA(Me)
        If Not loadFile(Me, UserDateiname, 0, "", "", False) Then initPatient()
        If Top + Height > Screen.PrimaryScreen.Bounds.Height Then Top = 0 ' Mono applies the new height only later
        Form1_SetLanguage()
        ' Laid out again for the captions and for the grid size of a loaded result; the info label
        ' follows the values below the grid, as on their resize.
        Form1Resize() : Label1_Resize(lblValues, EventArgs.Empty)
        ' Only the doctor address is read here; MyMailAddress is already set when the form loads.
        DrMailAddress = cvtNothingStr(ReadFromIniFile(iniFile, "System", "DrMail", "", IniRetVal.eMailString))
        ' The LostFocus handlers are called to apply their checks to the text just set, as if
        ' focus had left the boxes.
        EMail1.Text = MyMailAddress : EMail1_LostFocus(sender, e)
        EMail2.Text = DrMailAddress : EMail2_LostFocus(sender, e)
        Text1_LostFocus(sender, e)
        AutoLoginToolStripMenuItem.Checked = bAutoLogin : CalibrationToolStripMenuItem.Checked = AutoBackup
    End Sub
    Public Sub Form1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Form1__MouseMove(Me, sender, e)
    End Sub
    ''' <summary>
    ''' Forwarded only while lWinOs is below 10000000; otherwise a form-level mouse-up does nothing.
    ''' </summary>
    Private Sub Form1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If lWinOs < 10000000 Then PicB1_MouseUp(sender, e)
    End Sub
    ''' <summary>
    ''' Ignored while bRedrawActiv is set. The wheel reaches PicB1 only when lWinOs is below 640000
    ''' and the pointer passes the test on form coordinates. MouseFrom is 9 only during that call
    ''' and 0 afterwards.
    ''' </summary>
    Private Sub Form1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If bRedrawActiv = False Then
            WriteLog("Do Form1.MouseWheel, WinOS:" & lWinOs, 500, , , True)
            If lWinOs < 640000 Then
                ' Example: AFeldDim 400 makes PicB1 401 high at Top 5, so y must be below 396.
                If e.X < PicB1.Width And e.Y < (PicB1.Height - PicB1.Top) Then
                    WriteLog("Form1.MouseWheel, call PicB1.MouseWheel", 999, , , True)
                    MouseFrom = 9
                    PicB1_MouseWheel(sender, e)
                    MouseFrom = 0
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Form1Resize changes control and form sizes, which can raise Resize again. ResizeActive drops
    ''' such nested calls. AnzFelder is clamped before the layout reads it.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If ResizeActive Then Exit Sub
        ResizeActive = True
        If AnzFelder > MaxAnzFelder Then AnzFelder = MaxAnzFelder
        Form1Resize()
        ResizeActive = False
    End Sub
    Private Sub Form1Resize()
        ' Border is half the width difference; the title bar is the height difference minus both
        ' borders. Example: Width 816 with client 800 gives 8; Height 639 with client 600 gives
        ' 639-600-16 = 23.
        FormBorderWidth = (Me.Width - Me.ClientSize.Width) / 2
        FormTitlebarHeight = Me.Height - Me.ClientSize.Height - 2 * FormBorderWidth
        Dim nExtend As Integer = 0
        ScreenSize(Me)
        calcDistance(False)
        PicB1.Top = 5
        PicB1.Left = 15
        ' One pixel more than AFeldDim, so a line drawn at coordinate AFeldDim is still inside the
        ' box.
        PicB1.Width = AFeldDim + 1
        PicB1.Height = AFeldDim + 1
        lblValues.Top = PicB1.Top + PicB1.Height + 10

        Dim StrWidth As Integer
        Dim lblTextUsedSize As New Drawing.SizeF
        Using g As Graphics = lblValues.CreateGraphics : lblTextUsedSize = g.MeasureString(St(26), lblValues.Font) : End Using
        lblValues.Width = MussLTInt(lblTextUsedSize.Width + 5, PicB1.Left - lblValues.Left)

        cmdPrint.Enabled = True

        cmdSave.Top = PicB1.Top
        cmdSave.Left = PicB1.Left + PicB1.Width + 10
        ' cmdSave stretches to the right edge, leaving room for the square menu button (as wide as
        ' cmdSave is high) plus 40 px.
        cmdSave.Width = Me.Width - cmdSave.Left - cmdSave.Height - 40
        ' StrWidth is the width of the right column; the controls below are sized from it.
        StrWidth = cmdSave.Width + btnMenu.Width + 5

        btnMenu.Left = cmdSave.Left + cmdSave.Width + 5
        btnMenu.Top = cmdSave.Top
        btnMenu.Width = cmdSave.Height
        btnMenu.Height = cmdSave.Height

        cmdOpen.Top = cmdSave.Top + cmdSave.Height + 10
        cmdOpen.Left = cmdSave.Left
        ' Open and Print share the column: each gets half minus 4, with 8 px between them.
        cmdOpen.Width = (StrWidth / 2) - 4
        ' The height of 30 is set only after cmdSave.Height was used for the widths above, so
        ' those use the height from before this pass.
        cmdSave.Height = 30
        cmdOpen.Height = cmdSave.Height
        cmdPrint.Height = cmdSave.Height

        cmdPrint.Left = cmdOpen.Left + cmdOpen.Width + 8
        cmdPrint.Top = cmdOpen.Top
        cmdPrint.Width = (StrWidth / 2) - 4

        CheckBox1.Text = St(31)
        CheckBox1.Width = cmdOpen.Width
        CheckBox1.Height = cmdOpen.Height
        CheckBox1.Top = cmdOpen.Top + cmdOpen.Height + 10
        CheckBox1.Left = cmdOpen.Left

        CheckBox2.Text = St(32)
        CheckBox2.Width = cmdPrint.Width
        CheckBox2.Height = cmdOpen.Height
        CheckBox2.Top = cmdOpen.Top + cmdOpen.Height + 10
        CheckBox2.Left = cmdPrint.Left

        cbHori.Left = CheckBox1.Left
        cbHori.Top = CheckBox1.Top + CheckBox1.Height + 10
        cbHori.Text = St(33)
        cbVert.Left = CheckBox1.Left
        cbVert.Top = cbHori.Top + cbHori.Height + 5
        cbVert.Text = St(34)

        cmdNull.Top = cbHori.Top
        cmdNull.Left = cbHori.Left + cbHori.Width + 5
        cmdNull.Width = (cmdPrint.Left + cmdPrint.Width) - cmdNull.Left
        cmdNull.Text = St(35)
        cmdNull.Height = (cbVert.Top + cbVert.Height) - cmdNull.Top

        LA.Left = CheckBox1.Left
        LA.Top = cbVert.Top + cbVert.Height + 10
        RA.Left = LA.Left + LA.Width + 10
        RA.Top = LA.Top

        cmbPatientText.Left = cmdSave.Left
        cmbPatientText.Width = StrWidth
        cmbPatientText.Top = LA.Top + LA.Height + 10
        EMail1.Left = cmbPatientText.Left
        EMail1.Width = StrWidth
        EMail1.Top = cmbPatientText.Top + cmbPatientText.Height + 10
        ' The send button is four text-box heights wide, and EMail2 takes the rest of the column
        ' minus a 5 px gap.
        btnSendMess.Width = EMail2.Height * 4
        EMail2.Left = cmbPatientText.Left
        EMail2.Width = StrWidth - 5 - btnSendMess.Width
        EMail2.Top = EMail1.Top + EMail1.Height + 10
        btnSendMess.Left = EMail2.Left + EMail2.Width + 5
        btnSendMess.Top = EMail2.Top
        btnSendMess.Height = EMail2.Height

        RTB1.Left = cmbPatientText.Left
        RTB1.Top = EMail2.Top + EMail2.Height + 10
        ' The text box fills the form height below EMail2, less 60 px.
        RTB1.Height = Me.Height - RTB1.Top - 60
        RTB1.Width = StrWidth

        PBLogoMellano.Left = 10
        PBLogoMellano.Top = lblValues.Top
        lblValues.Left = PBLogoMellano.Left + PBLogoMellano.Width + 5
        ' With a Lizenz value, a web page takes exactly the bounds of RTB1 and replaces it once
        ' loaded.
        If Lizenz.Length > 0 Then
            Try
                WebBrowser1.Top = RTB1.Top
                WebBrowser1.Left = RTB1.Left
                WebBrowser1.Width = StrWidth
                WebBrowser1.Height = RTB1.Height
                WebBrowser1.Navigate(getcorURL(WerbungStr, Me))
                ' The browser loads asynchronously, so the loop polls every 100 ms until a
                ' document with a body exists, for at most 20 passes.
                Do 'Auf korrekten Aufbau warten.
                    nExtend = nExtend + 1
                    Pause2(100)
                    If Not (IsNothing(WebBrowser1.Document)) = True Or nExtend > 30 Then
                        If Not (IsNothing(WebBrowser1.Document.Body)) Or nExtend > 20 Then Exit Do
                    End If
                Loop
                ' Only a body that appeared in time, and whose text does not contain "http 404",
                ' swaps the controls. Otherwise their visibility is not changed here.
                If nExtend < 21 Then
                    If InStr(WebBrowser1.Document.Body.InnerText.ToString, "http 404", CompareMethod.Text) = 0 Then
                        WebBrowser1.Visible = True
                        RTB1.Visible = False
                    End If
                End If
            Catch ex As Exception
                WriteLog("Form1.Form1resize: " & ex.Message, , , , True)
            End Try
        Else
            WebBrowser1.Visible = False
        End If
        ShowStatus()
        ' Lets pending paint messages run before returning.
        Application.DoEvents()
    End Sub

    Private Sub chgScrollbar(Bar As Integer, vh As Integer)
        vFett = False : hFett = False
        ' vh 0 marks the vertical side, any other value the horizontal one. With both cbHori and
        ' cbVert checked, both flags stay false.
        If vh = 0 Then
            If Not (cbHori.Checked And cbVert.Checked) Then
                vFett = True : hFett = False
            End If
        Else
            If Not (cbHori.Checked And cbVert.Checked) Then
                vFett = False : hFett = True
            End If
        End If
    End Sub
    Public Sub InversColor()
        On Error GoTo Err_handler
        WriteLog("Do Form1_InversColor", 999, , , True)
        ShowStatus()
        ' Checked means white background with black drawing; unchecked means black background with
        ' white drawing.
        If CheckBox2.Checked Then
            bkcol = Color.White
            focol = Color.Black
            CheckBox2.BackColor = Color.LightBlue
        Else
            bkcol = Color.Black
            focol = Color.White
            CheckBox2.BackColor = StdBackgroundCol
        End If
        ' While printing, the per-eye state is not touched, so a print pass cannot overwrite the
        ' setting stored for the eye.
        If printActive = False Then
            If RA.Checked Then 'Wenn Aktuelles Auge rechtes Auge
                CurrentInversStateRA = CheckBox2.Checked
            Else
                CurrentInversStateLA = CheckBox2.Checked
            End If
        End If
        ' Refresh repaints the grid box at once with the new colours.
        PicB1.Refresh()
        Exit Sub

Err_handler:
        WriteLog("Form1.InversColor", logmode, Err.Number, , True)
        Resume Next
    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' No save while notChangeable is set.
        If notChangeable = False Then SaveFile(Me, , , , , Environment.UserDomainName.ToString, True)
    End Sub
    Private Sub cmdSave_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdSave.KeyUp
        Form1_KeyUp(sender, e)
    End Sub
    Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
        Dim Answer As Long
        Dim aesKeyNew() As Byte
        Dim aesStr As String = ""
        Dim aesKeyOld() As Byte
        Dim fd As New OpenFileDialog

        On Error GoTo ErrHandler
        aesStr = WinKey(True)

        If AutoSave Then SaveFile(Me, , , , , Environment.UserDomainName.ToString, True)
        ' Answer starts at 0, so when nothing changed, neither the Yes nor the Cancel branch runs.
        If HasChanged Then Answer = MsgBox_(mellanoFont, St(36), MsgBoxO, MessageBoxButtons.YesNoCancel, St(37), MessageBoxIcon.Question)
        If Answer = MsgBoxResult.Yes Then SaveFile(Me, , , , , Environment.UserDomainName.ToString, True)
        If Answer = MsgBoxResult.Cancel Then Exit Sub
        FiNa = ""

        fd.InitialDirectory = MyDocFolder
        ' .akf files are listed first and are the default; all files is the second choice.
        fd.Filter = St(38) & "(*.akf)|*.akf|all files (*.*)|*.*"
        fd.RestoreDirectory = False

        If fd.ShowDialog() = DialogResult.OK Then
            flickerAuto = False 'Muss sein, damit sonst beim laden Flicker Probleme macht
            FlickerToolStripMenuItem.Checked = False
            aesKeyOld = aesKey
            ' When WinKey reports "CTRL", the user types a key used for this load only, and the
            ' earlier key is restored after it.
            If aesStr = "CTRL" Then
                aesKeyNew = TextString2ByteArray(InputBox(St(4), St(61)), CodePages.UTF8)
                aesKey = aesKeyNew
            End If
            ' A load returning False only shows a message; an exception goes to ErrHandler
            ' instead.
            If loadFile(Me, fd.FileName, 0) = False Then MsgBox_(mellanoFont, St(41), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information)
            If aesStr = "CTRL" Then aesKey = aesKeyOld
        End If

        Exit Sub
ErrHandler:
        If aesKeyOld IsNot Nothing Then aesKey = aesKeyOld ' a key typed for this load is not kept
        MsgBox_(mellanoFont, St(40), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Error)
        ' The module's routine is called, not this form's method, resetting the grid for both eyes
        ' before the repaint.
        ModLANLETRA.initAmslerBezier(Me, -1, -1, 0)
        Refresh()
    End Sub
    Private Sub cmdOpen_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdOpen.KeyUp
        Form1_KeyUp(sender, e)
    End Sub
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        cbHori_CheckedChanged(sender, e)
        ' Checking forces both direction boxes on and locks them; unchecking unlocks them but
        ' leaves both checked.
        If CheckBox1.Checked Then
            cbHori.Checked = True
            cbVert.Checked = True
            cbHori.Enabled = False
            cbVert.Enabled = False
            Application.DoEvents()
            CheckBox1.Text = St(339)
        Else
            cbHori.Enabled = True
            cbVert.Enabled = True
            CheckBox1.Text = St(44)
        End If
        Refresh()
    End Sub
    Private Sub CheckBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CheckBox1.KeyUp
        Form1_KeyUp(sender, e)
    End Sub
    Private Sub cbHori_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbHori.CheckedChanged
        ShowStatus()
        If cbHori.Checked And cbVert.Checked And CheckBox1.Checked = False Then
            ToolTip1.SetToolTip(PicB1, "")
        Else
            ToolTip1.SetToolTip(PicB1, "")
        End If
    End Sub
    Private Sub cbHori_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbHori.CheckStateChanged
        ' Any direction change clears the highlight flags set by chgScrollbar, and the form
        ' repaints.
        vFett = False : hFett = False
        Refresh()
    End Sub
    Private Sub cbHori_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbHori.KeyUp
        Form1_KeyUp(sender, e)
    End Sub
    Private Sub cbVert_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbVert.CheckStateChanged
        vFett = False : hFett = False
        Refresh()
    End Sub
    ''' <summary>
    ''' Click fires on user action only, while setting Checked from code does not raise it. So
    ''' CheckBox1 forcing these boxes on does not mark the grid as changed.
    ''' </summary>
    Private Sub cbVert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbVert.Click
        HasChanged = True
    End Sub
    Private Sub cbHori_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbHori.Click
        HasChanged = True
    End Sub
    Private Sub cbVert_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbVert.KeyUp
        Form1_KeyUp(sender, e)
    End Sub
End Class
