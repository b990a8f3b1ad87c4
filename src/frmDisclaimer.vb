Public NotInheritable Class frmDisclaimer

    Private okbuttonClicked As Boolean = False
    Private HlpButtonClicked As Boolean = False

    Private Sub frmDisclaimer_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' btnHelp has DialogResult.Yes, so clicking it also closes the dialog; this flag cancels
        ' that one close and is then cleared so the next close goes through.
        If (HlpButtonClicked = True) Then
            e.Cancel = True
        End If
        HlpButtonClicked = False

        ' This runs on every close attempt, including the cancelled help one; only a close after
        ' OK counts as accepted.
        If (okbuttonClicked = True) Then
            Abbruch = False
        Else
            Abbruch = True
        End If

    End Sub

  
    Private Sub frmDisclaimer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Die Informationen zur Anwendung aus den Assembly-Informationen zum Dialogfeld "Info" festlegen.
        Dim appTitle As String

        If (My.Application.Info.Title <> "") Then
            appTitle = My.Application.Info.Title
        Else
            appTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If

        Me.Text = String.Format("Info {0}", appTitle)
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName

        ' English is the default; only help_ext "_de" switches to German.
        Dim txt As String = My.Resources.disclaimer_en & "%lf%%lf%" & My.Resources.privacyheader_en & My.Resources.privacypolicy_en

        'set help version
        Select Case help_ext
            Case "_de"
                txt = My.Resources.disclaimer_de & "%lf%%lf%" & My.Resources.privacyheader_de & My.Resources.privacypolicy_de
        End Select

        ' The two %lf% markers leave a blank line between disclaimer and privacy text.
        txt = Replace(txt, "%lf%", vbCrLf)

        Me.TextBoxDescription.Text = txt
        Me.btnHelp.Text = St(180)
        Me.OKButton.Text = St(65)
        Me.AcceptButton = Me.OKButton
        Me.OKButton.Select()
    End Sub

    ' Methods Name:    OKButton_Click
    ' Description:     The button click event for the OK button, closes the window
    ' Arguments:       sender - Object that raised the event
    '                  e - Event argument corresponding to the event type
    ' Returns:         Nothing
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Set before Close so FormClosing sees it.
        okbuttonClicked = True
        Me.Close()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        Wizard.wizardURL = wizardStdURL
        Wizard.Show()

        HlpButtonClicked = True
    End Sub
End Class
