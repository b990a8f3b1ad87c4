' Builds a diary entry form at run time from a structure description fetched with
' getDBStructFromServer, and saves the entered values to a text file named after the chosen date.
' InitFrmXML runs from the constructor. It turns each container block of the description into a
' tab page holding one group box, filled with label-and-masked-text rows, checkbox lists and
' picture boxes. The OK handler walks the form's controls that have children, gathers their
' content through GetControlsContent and writes the filled entries into the date file; Cancel
' closes without writing.
Imports WindowsApplication1.ModLANLETRA
Imports WindowsApplication1.modXML
Imports WindowsApplication1.BasicFunc

Public Class frmDiary

    ''' <summary>
    ''' Each control array keeps one spare, empty slot at its end: the current index points at it, a
    ''' control is created there, and ReDim Preserve adds the next slot. lbl and tb share one index
    ''' that runs across all tabs, while gp is indexed by tab number.
    ''' </summary>
    Public gp(0) As GroupBox
    Public lbl(0) As Label
    Public tb(0) As MaskedTextBox
    Public lb(0) As ListView
    Friend WithEvents TabC As New TabControl
    Public img(0) As PictureBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button
    Friend WithEvents btnfwd As New Button
    Friend WithEvents btnbck As New Button

    ''' <summary>
    ''' InitFrmXML must run after InitializeComponent, since it places controls relative to
    ''' DateTimePicker1 and attaches picBoxMenu.
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFrmXML()
    End Sub

    Private Sub InitFrmXML()
        Dim StrAr() As String = getDBStructFromServer("DiaryDB", DiaryDBStructURL, MyDocFolder)
        Dim i As Integer
        Dim j As Integer = 0
        Dim n As Integer
        Dim lby As Integer = 0
        Dim tby As Integer = 0
        Dim impy As Integer = 0
        Dim StrGr(0) As String
        Dim StrItem(0) As String
        Dim pos As Integer
        Dim msk As String = ""
        Dim itmCnt As Integer = 0
        If StrAr Is Nothing Then Exit Sub
        ' Blanking the last line makes it a sentinel: it never matches the current container, so
        ' the ElseIf branch fires on it and flushes the final tab's group.
        StrAr(UBound(StrAr)) = ""
        Try
            Me.Visible = True
            'add tabctrl
            Controls.Add(TabC)
            TabC.Left = 5
            ' The tab control starts 10 px below the date picker and fills the width, leaving room
            ' at the bottom for the buttons.
            TabC.Top = DateTimePicker1.Height + DateTimePicker1.Top + 10

            TabC.Height = Me.Height - DateTimePicker1.Height - DateTimePicker1.Top - 100
            TabC.Width = Me.Width - 30

            'add btnOK
            Me.Controls.Add(btnOK)
            btnOK.Text = St(65)
            btnOK.Top = Me.Height - 85
            btnOK.Left = 10
            btnOK.Height = 33
            btnOK.Width = Me.Width / 10
            'add btncancel
            Me.Controls.Add(btnCancel)
            btnCancel.Top = btnOK.Top
            btnCancel.Left = btnOK.Left + btnOK.Width + 20
            btnCancel.Height = btnOK.Height
            btnCancel.Width = btnOK.Width
            btnCancel.Text = St(69)
            tby = 0
            ' Lines containing container:index= with the current tab number collect in StrGr. The
            ' first line naming the next number, or the sentinel, closes the group, builds its
            ' tab, then seeds StrGr with that new container line. Lines matching neither are
            ' skipped.
            For i = 0 To UBound(StrAr)                              ' tabitems fill
                If InStr(StrAr(i), "container:index=" & CStr(tby), CompareMethod.Text) > 0 Then
                    StrGr(UBound(StrGr)) = StrAr(i)
                    ReDim Preserve StrGr(UBound(StrGr) + 1)

                ElseIf InStr(StrAr(i), "container:index=" & CStr(tby + 1), CompareMethod.Text) > 0 Or i = UBound(StrAr) Then
                    StrGr(UBound(StrGr)) = ""
                    If InStr(StrGr(LBound(StrGr)), "container", CompareMethod.Text) > 0 Then
                        StrItem(UBound(StrItem)) = CStr(tby)
                        ' The tab caption is the first group line's text between /CurrLanguage=
                        ' and the next /, and the page key is the tab number.
                        TabC.TabPages.Add(CStr(tby), GetPartStr(StrGr(LBound(StrGr)), "/" & CurrLanguage & "=", "/"))
                        TabC.TabPages(tby).Font = app4eyesFontBold
                        gp(tby) = New GroupBox
                        TabC.SelectedIndex = tby

                        TabC.TabPages(tby).Controls.Add(gp(tby))

                        gp(tby).Top = 10
                        gp(tby).Left = 10
                        gp(tby).Width = TabC.Width - 20
                        gp(tby).Height = TabC.Height - 20
                        gp(tby).Visible = True


                        ReDim Preserve gp(UBound(gp) + 1)

                        ' pos remembers where lby stood when this tab began, so row positions
                        ' restart on each tab.
                        pos = lby
                        itmCnt = 0
                    End If

                    For j = LBound(StrGr) To UBound(StrGr)              ' groupbox items fill

                        If InStr(StrGr(j), "type=single", CompareMethod.Text) > 0 Then
                            lbl(lby) = New Label
                            gp(tby).Controls.Add(lbl(lby))
                            lbl(lby).Font = app4eyesFontBold
                            lbl(lby).Width = 300
                            ' Example: the third row on a tab has lby - pos = 2, so Top is 90, and
                            ' the group box then ends at 90 + 25 + 10 = 125.
                            lbl(lby).Top = (lby - pos) * 30 + 30
                            lbl(lby).Left = 10
                            lbl(lby).Visible = True

                            ' The caption comes from the line before the single entry, or from the
                            ' entry itself when it is first in the group.
                            If j > 0 Then
                                lbl(lby).Text = GetPartStr(StrGr(j - 1), CurrLanguage & "=", "/")
                            Else

                                lbl(lby).Text = GetPartStr(StrGr(j), CurrLanguage & "=", "/")
                            End If

                            tb(lby) = New MaskedTextBox
                            gp(tby).Controls.Add(tb(lby))

                            ' The tag carries the caption, tying the entered value to its label.
                            tb(lby).Tag = lbl(lby).Text
                            tb(lby).Font = app4eyesFont
                            tb(lby).Top = (lby - pos) * 30 + 30
                            tb(lby).Left = lbl(lby).Left + lbl(lby).Width + 10
                            tb(lby).Height = 25
                            tb(lby).Width = gp(tby).Width - lbl(lby).Width - lbl(lby).Left - 20
                            ' The group box grows with each row to 10 px below its text box.
                            gp(tby).Height = tb(lby).Top + tb(lby).Height + 10
                            lby += 1
                            ReDim Preserve lbl(lby)
                            ReDim Preserve tb(lby)
                            itmCnt = itmCnt + 1
                        End If

                        ' A mask line applies to the most recently created text box; an empty mask
                        ' value falls back to a numeric pattern with three decimals.
                        If InStr(StrGr(j), "mask=", CompareMethod.Text) > 0 Then
                            msk = GetPartStr(StrGr(j), "mask=", "/")
                            If msk.Length > 0 Then
                                tb(lby - 1).Mask = msk
                            Else
                                tb(lby - 1).Mask = "###,###,##0.000"
                            End If
                        End If

                        If InStr(StrGr(j), "type=multilist", CompareMethod.Text) > 0 Then
                            n = UBound(lb)
                            lb(n) = New ListView
                            gp(tby).Controls.Add(lb(n))
                            lb(n).Top = 20
                            lb(n).Left = 10
                            lb(n).Width = gp(tby).Width - 30
                            lb(n).Height = gp(tby).Height - 50
                            lb(n).Font = app4eyesFont
                            lb(n).MultiSelect = True
                            lb(n).Sorting = SortOrder.Ascending
                            lb(n).CheckBoxes = True
                            lb(n).View = View.List
                            ' The following item:index= lines become list entries. The loop stops
                            ' at the first other line or at the group's last slot, which is always
                            ' blank.
                            j += 1
                            While InStr(StrGr(j), "item:index=", CompareMethod.Text) > 0 And j < UBound(StrGr)
                                msk = GetPartStr(StrGr(j), CurrLanguage & "=", "/")
                                lb(n).Items.Add(msk)
                                j += 1
                            End While
                            j -= 1 ' Next j goes on with the line after the items

                            ReDim Preserve lb(UBound(lb) + 1)

                            n = UBound(lb)

                        End If

                        ' A picture sits 10 px below the group's current content and is square, as
                        ' wide as the box less 20. The group height is then recomputed: with two
                        ' 25 px rows it is (2 + 2) * 30 plus the picture height.
                        If InStr(StrGr(j), "type=image", CompareMethod.Text) > 0 Then
                            img(impy) = New PictureBox
                            gp(tby).Controls.Add(img(impy))
                            img(impy).Left = 10
                            img(impy).Top = gp(tby).Height + 10
                            img(impy).Width = gp(tby).Width - 20
                            img(impy).Height = img(impy).Width
                            gp(tby).Height = (lby - pos + 2) * (If(lby > 0, tb(lby - 1).Height, 25) + 5) + img(impy).Height

                            img(impy).BorderStyle = BorderStyle.Fixed3D
                            img(impy).ContextMenuStrip = picBoxMenu
                            img(impy).Tag = "img" & CStr(impy)

                            ReDim Preserve img(UBound(img) + 1)
                            impy = UBound(img)
                        End If

                    Next j

                    ' Restart the group with the line that opened the next container; slot 1 is
                    ' the spare slot for its lines.
                    ReDim StrGr(1)
                    StrGr(0) = StrAr(i)
                    tby += 1

                End If

            Next i


        Catch ex As Exception
            ' Any failure is logged and leaves the controls built so far on the form.
            WriteLog("frmDiary.InitFrmXML: " & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub
    Private Sub btnOk_click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ctrl As Control
        Dim ctrls As Integer = Me.Controls.Count

        ' This first array is replaced by each GetControlsContent result.
        Dim ContentAr(ctrls - 1) As String
        Dim j As Integer = 0
        Dim curStr As String
        Dim dniStr As String
        Dim curDateTime As Date
        curDateTime = DateTimePicker1.Value
        dniStr = curDateTime.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)

        ' The file name is the date as yyyy-MM-dd, the same in every culture and valid on every
        ' system.
        curStr = MyDocFolder & "Diary\" & dniStr
        ' Saving twice on the same date targets the same file.
        CreateDir(MyDocFolder & "Diary\")


        For Each ctrl In Me.Controls

            ' Only top-level controls with children are read, so field values are reached through
            ' the tab control and whatever GetControlsContent gathers below it.
            If ctrl.HasChildren Then
                ContentAr = GetControlsContent(ctrl)
                For j = LBound(ContentAr) To UBound(ContentAr)
                    ' Kept are "label;value" pairs with a value and ticked list items.
                    Dim pair() As String = Split(cvtNothingStr(ContentAr(j)), dataDelim, 2)
                    ' Example: an empty value, the value false, or a value of only punctuation is
                    ' dropped. An entry without dataDelim splits into one part and is dropped too.
                    If UBound(pair) = 1 AndAlso pair(1) <> "false" AndAlso pair(1).Any(AddressOf Char.IsLetterOrDigit) Then
                        PutTextFile(curStr, ContentAr(j) & vbCrLf, True)
                    End If

                Next
            End If

        Next
        Me.Close()
    End Sub

    Private Sub btnCancel_click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closes the form without writing anything to the diary file.
        Me.Close()

    End Sub

    Private Sub btnbck_Click(sender As Object, e As EventArgs) Handles btnbck.Click

    End Sub

End Class
