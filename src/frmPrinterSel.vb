Imports System.Drawing.Printing

Public Class frmPrinterSel

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu
        Me.Text = St(63)
        Me.Label1.Text = St(64)
        Me.btnOK.Text = St(65)

        ' fill combobox with printer data:

        With Me.cboPrinters
            For Each printer As String In PrinterSettings.InstalledPrinters
                .Items.Add(printer)
            Next
            If .Items.Count > 0 Then
                ' Selecting the first printer before the stored one leaves a selection even when
                ' the stored name is not listed.
                .SelectedIndex = 0
                If SelPrinter.Length > 0 Then .Text = SelPrinter
            Else
                MsgBox_(mellanoFont, St(61), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)

                Me.Close()
            End If
        End With
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' Stores the choice for the next time this dialog opens; New has already set SelectedItem.
        SelPrinter = Me.cboPrinters.SelectedItem.ToString

        '############ Aktuelle Form beenden ##############
        Me.Close()
    End Sub

End Class
