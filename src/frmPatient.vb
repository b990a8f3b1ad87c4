''' <summary>
''' Shows a dialog where the user picks or types a patient name and chooses the right or left eye.
''' The name is either one field or, when seperateName is set, a surname box plus a first-name box.
''' Both are filled from Form1.Patienten, with placeholder hint texts shown in a hint colour. On OK,
''' the formatted name goes into strResult and the eye into optEye. A new name is added to
''' Form1.cmbPatient and appended to Form1.Patienten, which is then rewritten to PatNamesFile.
''' FormClosing can refuse to close while a name is set but no eye is chosen, and it saves the
''' window bounds to the local ini file, which the Load handler reads back.
''' </summary>
Public Class frmPatient

    ''' <summary>
    ''' Name handed back to the caller; empty means nothing chosen. btnOK_Click uses "cancel" as an
    ''' internal marker and resets it to empty before it returns.
    ''' </summary>
    Public strResult As String = ""
    ''' <summary>
    ''' Eye selection as set in btnOK_Click: 0 none, 1 right (optRA), 2 left (optLA).
    ''' </summary>
    Public optEye As Integer = 0
    ''' <summary>
    ''' Caption for the OK button; the window title is this text plus "...". It is replaced by
    ''' St(78) when formUse is 1.
    ''' </summary>
    Public btnokText As String = St(112)
    Public PreSelectName As String = ""
    ''' <summary>
    ''' When 1, the eye options are hidden and preset from Form1.RA and Form1.LA, so the dialog only
    ''' asks for the name.
    ''' </summary>
    Public formUse As Integer = 0
    ''' <summary>
    ''' Form that was active when the dialog was shown; it is the owner for most message boxes
    ''' raised by btnOK_Click.
    ''' </summary>
    Dim MsgBoxO As Form

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Me.Opacity = WinOpacity
        cmbPats.Items.Clear()
        ' Any failing statement is logged at L0 and Resume Next continues with the following one,
        ' so the constructor never throws and the form still opens.
        On Error GoTo L0
        r2lControls(Me)
        cmbPats.Items.Clear() : cmbPatsVornamen.Items.Clear()
        Dim idx As Int32
        Dim i As Int32 = 0
        idx = 0
        Dim sorted() As String = Nothing

        ' In split mode each entry is cut at KommaDelim, and only entries with at least two parts
        ' add their first part, once each, e.g. "A,B" and "A,C" give the single surname "A".
        ' Without splitting, every non-empty entry is added whole, duplicates included.
        For i = 0 To Form1.Patienten.Count - 1
            If seperateName Then
                sorted = Split(Form1.Patienten(i), KommaDelim)
                If sorted.Length > 1 Then
                    idx = cmbPats.FindStringExact(sorted(0))
                    If idx = -1 Then
                        cmbPats.Items.Add(sorted(0))
                    End If
                End If
            Else
                If Form1.Patienten(i).Length > 0 Then
                    cmbPats.Items.Add(Form1.Patienten(i))
                End If
            End If
        Next i
        selColor()
        cmbPats.Focus()
        cmbPats.TabIndex = 0
        cmbPatsVornamen.TabIndex = 1

        FormResize()
        Exit Sub
L0:
        WriteLog("frmPatient.New: " & (Err.Description), logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Uses fixed sizes: 202 high for one box, 240 for two. The eye options and buttons are stacked
    ''' below the last visible combo box with fixed gaps.
    ''' </summary>
    Private Sub FormResize()
        On Error GoTo L0
        Dim top As Int32 = 0, winsize As String
        Me.Height = 202
        Me.Width = 465
        cmbPats.Top = 10
        cmbPats.Left = 10
        top = cmbPats.Top + cmbPats.Height + 15
        If seperateName Then
            cmbPatsVornamen.Visible = True

            Me.Height = 240

            cmbPats.Width = Me.Width - 40
            cmbPatsVornamen.Width = cmbPats.Width

            cmbPatsVornamen.Left = cmbPats.Left
            cmbPatsVornamen.Visible = True

            cmbPatsVornamen.Top = cmbPats.Top + cmbPats.Height + 20
            top = cmbPatsVornamen.Top + cmbPats.Height + 20


        Else
            cmbPatsVornamen.Visible = False
        End If
        winsize = ReadFromIniFile(localinifile, "frmPatient", "WinSize", "0,0,0,0", IniRetVal.Text, "", 0)
        winsize = SpanS(winsize, ",", CompareMethod.Binary, InStr(winsize, ",") + 1, False) & "," & Me.Width & "," & Me.Height
        optRA.Top = top
        optLA.Top = top
        btnOK.Top = optRA.Top + optRA.Height + 15
        btnCan.Top = btnOK.Top
        Exit Sub
L0:
        WriteLog("frmPatient.FormResize: " & (Err.Description), logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Private Sub frmPatient_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Restores position and size from the "WinSize" key that frmPatient_FormClosing writes.
        SetWinSizePos(Me, "frmPatient", "WinSize", "", False)
    End Sub

    Private Sub frmPatient_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        On Error GoTo L0
        ' Captured first so that hints or PreSelectName are applied only while the surname box is
        ' empty; a name already typed survives a repeated Shown.
        Dim oldName As String = cmbPats.Text
        btnCan.Text = St(69)
        optRA.Text = St(21)
        optLA.Text = St(20)
        optRA.Checked = False
        optLA.Checked = False
        If formUse = 1 Then
            optRA.Visible = False
            optLA.Visible = False
            optRA.Checked = Form1.RA.Checked
            optLA.Checked = Form1.LA.Checked
            btnokText = St(78) 'take over then
        End If

        If seperateName Then
            cmbPatsVornamen.Visible = True
        End If

        ' PreSelectName is split by splitName into surname and first name in split mode. The whole
        ' surname text is then selected so typing replaces it.
        If oldName.Length = 0 Then
            If PreSelectName.Length = 0 Then
                If seperateName Then
                    cmbPats.Text = St(235)
                    cmbPatsVornamen.Text = St(236)
                Else
                    cmbPats.Text = St(74)
                End If
            Else
                If seperateName Then
                    Dim d As StammPatDataStrk
                    d = splitName(PreSelectName, True)
                    cmbPats.Text = d.NachName
                    cmbPatsVornamen.Text = d.Vorname
                Else
                    cmbPats.Text = PreSelectName
                End If
            End If
            cmbPats.SelectionStart = 0
            cmbPats.SelectionLength = cmbPats.Text.Length
        End If
        btnOK.Text = btnokText
        Me.Text = btnokText & "..."
        MsgBoxO = Form.ActiveForm
        Exit Sub
L0:
        WriteLog("frmPatient.Activated: " & (Err.Description), logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Ends with strResult as the name to return, or empty after a No answer. A name is stored via
    ''' add2Patienten unless the user cancelled.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        On Error GoTo L0
        Dim d As StammPatDataStrk, Result As MsgBoxResult = vbYes, id As Int32
        ' Missing first name in split mode: the user is asked, and No sets the "cancel" marker
        ' that blocks all later storing.
        If seperateName And cmbPatsVornamen.Text.Length = 0 Then
            strResult = ""
            Result = MsgBox_(app4eyesFont, St(331), Me, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question)
            If Result = vbNo Then
                strResult = "cancel"
            End If
        End If

        ' Only a chosen eye leads to the name being built and listed; otherwise the else branch
        ' reports it.
        If (optRA.Checked Or optLA.Checked) And Not (strResult = "cancel") Then
            If optRA.Checked Then optEye = 1
            If optLA.Checked Then optEye = 2
            ' A surname equal to the window title counts as no name.
            If cmbPats.Text = Me.Text Then
                strResult = ""
            Else
                If seperateName Then
                    strResult = getName(cmbPats.Text, cmbPatsVornamen.Text)
                    ' Both boxes still show their hint texts, so confirmation is asked. Answering
                    ' No clears the eye and the name, so no list is updated and no name returned.
                    If cmbPatsVornamen.Text = St(236) And cmbPats.Text = St(235) Then
                        Result = MsgBox_(app4eyesFont, St(307), MsgBoxO, MessageBoxButtons.YesNo, St(39), MessageBoxIcon.Information)
                        If Result = vbNo Then
                            optEye = 0
                            strResult = "cancel"
                        End If
                    End If
                Else
                    strResult = formatNameText(cmbPats.Text, 0)
                    ' In single mode the hint check compares against the combined hint name built
                    ' by getName from both hint texts.
                    If cmbPats.Text = getName(St(235), St(236)) Then
                        Result = MsgBox_(app4eyesFont, St(307), MsgBoxO, MessageBoxButtons.YesNo, St(39), MessageBoxIcon.Information)
                        If Result = vbNo Then
                            optEye = 0
                            strResult = "cancel"
                        End If
                    End If
                End If

                ' Result is still vbYes unless a prompt was answered No. A new name is added to
                ' Form1.cmbPatient; a known one is selected there instead.
                If Result = vbYes Then
                    If strResult.Length > 0 Then
                        id = Form1.cmbPatient.FindStringExact(strResult)
                        If id = -1 Then
                            Form1.cmbPatient.Items.Add(strResult)
                        Else
                            Form1.cmbPatient.Text = strResult
                        End If
                        d = splitName(strResult, True)
                        d = GetMasterData("", d.NachName, d.Vorname)
                    End If
                End If

            End If
        Else
            ' No eye chosen: optEye becomes 0 but strResult keeps the name, so
            ' frmPatient_FormClosing refuses to close until an eye is picked.
            If Not (strResult = "cancel") Then
                optEye = 0
                strResult = formatNameText(cmbPats.Text, 0)
                MsgBox_(app4eyesFont, St(289), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information)
            End If
        End If
        ' Puts the eye selection back on the options after the checks above.
        If optEye = 1 Then optRA.Checked = True
        If optEye = 2 Then optLA.Checked = True
        ' The marker is cleared so the caller sees an empty result and nothing is added to
        ' Form1.Patienten.
        If strResult = "cancel" Then
            strResult = ""
            Exit Sub
        End If
        add2Patienten(strResult)
        Exit Sub
L0:
        WriteLog("frmPatient.btnOk_click: " & (Err.Description), logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Private Sub cmbPats_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbPats.DrawItem
        Dim dummy As Color
        ' Draws the list with the surname hint text St(235) passed in as the hint.
        ComboBoxColor(cmbPats, sender, e, dummy, dummy, St(235))
    End Sub

    Private Sub cmbPats_GotFocus(sender As Object, e As System.EventArgs) Handles cmbPats.GotFocus
        Try
            selColor()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' An emptied box gets its hint text back, which selColor then shows in the hint colour.
    ''' </summary>
    Private Sub cmbPats_LostFocus(sender As Object, e As System.EventArgs) Handles cmbPats.LostFocus
        Try
            If seperateName Then
                If cmbPats.Text.Length = 0 Then cmbPats.Text = St(235)
            Else
                If cmbPats.Text.Length = 0 Then cmbPats.Text = St(74)
            End If
            selColor()
        Catch ex As Exception
            WriteLog("frmPatient.cmbPats_LostFocus: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub btnCan_Click(sender As Object, e As EventArgs) Handles btnCan.Click
        ' Emptying strResult makes frmPatient_FormClosing skip its checks, so cancelling always
        ' closes.
        strResult = ""
    End Sub

    Private Sub frmPatient_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' With a name set, closing is cancelled if no eye option is checked or the marker is still
        ' "cancel".
        If strResult.Length > 0 Then
            If Not optRA.Checked And Not optLA.Checked Then
                e.Cancel = True
            End If
            If strResult = "cancel" Then
                e.Cancel = True
            End If
        End If
        ' Stored as Top,Left,Width,Height for SetWinSizePos on the next Load.
        Dim area As String = Me.Top & "," & Me.Left & "," & Me.Width & "," & Me.Height
        WriteToIniFile(localinifile, "frmPatient", "WinSize", area, 3, False, "", 0)
    End Sub

    Private Sub cmbPatsVornamen_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbPatsVornamen.DrawItem
        Dim dummy As Color
        ComboBoxColor(cmbPatsVornamen, sender, e, dummy, dummy, St(236))
    End Sub

    Private Sub cmbPatsVornamen_LostFocus(sender As Object, e As System.EventArgs) Handles cmbPatsVornamen.LostFocus
        Try
            If seperateName Then
                selColor()
            End If
        Catch ex As Exception
            WriteLog("frmPatient.cmbPatsVornamen_LostFocus: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub cmbPatsVornamen_TextChanged(sender As Object, e As System.EventArgs) Handles cmbPatsVornamen.TextChanged
        If cmbPatsVornamen.Text.Length > 0 Then
            selColor()
        End If
    End Sub

    ''' <summary>
    ''' Lists every non-empty first name whose entry's surname part exactly equals the chosen
    ''' surname, then selects the first one.
    ''' </summary>
    Private Sub cmbPats_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbPats.SelectedIndexChanged
        Dim cnt As Int32 = 0, SplitResult() As String = Nothing
        Try
            If cmbPats.Text.Length > 0 Then
                cmbPatsVornamen.Items.Clear()
                For cnt = 0 To UBound(Form1.Patienten)
                    SplitResult = Split(Form1.Patienten(cnt), KommaDelim)
                    If SplitResult(0) = cmbPats.Text Then
                        If SplitResult.Length > 1 Then
                            If SplitResult(1).Length > 0 Then
                                cmbPatsVornamen.Items.Add(SplitResult(1))
                            End If
                        End If
                    End If
                Next cnt
                If cmbPatsVornamen.Items.Count > 0 Then
                    cmbPatsVornamen.SelectedIndex = 0
                End If
            End If
            cmbPatsVornamen.Refresh()
        Catch ex As Exception
            WriteLog("frmPatient.cmbPats_SelectedIndexChanged: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub cmbPats_TextChanged(sender As Object, e As System.EventArgs) Handles cmbPats.TextChanged
        ' A changed surname invalidates the first name, so both its list and its text are cleared.
        If cmbPatsVornamen.Text.Length > 0 Then     'wenn was im Vornamen steht
            cmbPatsVornamen.Items.Clear()
            cmbPatsVornamen.Text = ""
            selColor()
        End If
    End Sub

    ''' <summary>
    ''' Linear exact-match search. Only a new name is appended, after which the whole array is
    ''' rewritten to PatNamesFile.
    ''' </summary>
    Private Sub add2Patienten(ByVal was As String)
        Dim cnt As Int32 = 0, found As Boolean = False
        For cnt = 0 To UBound(Form1.Patienten)
            If Form1.Patienten(cnt) = was Then found = True
            If found Then Exit For
        Next
        If Not found Then
            ReDim Preserve Form1.Patienten(UBound(Form1.Patienten) + 1)
            Form1.Patienten(UBound(Form1.Patienten)) = was
            PutTextFileFromArray(PatNamesFile, Form1.Patienten, False, 8, False, vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Text equal to the box's hint (St(235) or St(236) in split mode, St(74) otherwise) gets
    ''' colHintText; anything else gets colText.
    ''' </summary>
    Private Sub selColor()
        If seperateName Then
            If cmbPats.Text <> St(235) Then
                cmbPats.ForeColor = colText
            Else
                cmbPats.ForeColor = colHintText
            End If
            If cmbPatsVornamen.Text <> St(236) Then
                cmbPatsVornamen.ForeColor = colText
            Else
                cmbPatsVornamen.ForeColor = colHintText
            End If
        Else
            If cmbPats.Text <> St(74) Then
                cmbPats.ForeColor = colText
            Else
                cmbPats.ForeColor = colHintText
            End If
        End If
    End Sub


End Class
