' Prints Amsler grid results and passes the picture box, checkbox and eye-selection events of the
' main form on to shared handlers; it also changes the password, resets the patient and fills the
' status label. Printing starts at cmdPrint, which saves and then either opens a maximized preview
' (Ctrl held) or prints directly, under Mono by first rendering the pages to images. Each
' PrintPage call advances the shared Printer_AktPage counter and switches RA/LA, CheckBox1 and
' CheckBox2 to that page's eye and mode. It then calls PicB1.Refresh, so PicB1_Paint rebuilds
' Picb1Bitmap through DrawAmsler before the bitmap is drawn onto the page. At the end of each page
' the saved control states, ShowIndex and printActive are restored. initPatient sets the cell
' count, cell width and Bezier arrays that the drawing and calculation routines then use.
Partial Public Class Form1

    ''' <summary>
    ''' The PrintPage handler draws one page per call, and the number of pages comes from
    ''' Printer_AktPage rather than from the document.
    ''' </summary>
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    ''' <summary>
    ''' ShowStatus fills this label with the current eye and mode, using the eye's color as
    ''' background.
    ''' </summary>
    Friend WithEvents lblInfo1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shown at the screen cursor position when the right mouse button is released over PicB1.
    ''' </summary>
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Its Text is printed after St(24) in the header of every grid page.
    ''' </summary>
    Friend WithEvents cmbPatient As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Builds each page by driving the form's own controls to that page's settings and repainting
    ''' PicB1, so the printed grid is exactly what DrawAmsler would show on screen for that eye and
    ''' mode.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' A failing statement is logged by Err_ and execution resumes at the next one, so the
        ' controls are still restored at the end of the page.
        On Error GoTo Err_

        WriteLog("Do Form1_PrintDocument1_PrintPage", 1100, 0, 0, True)
        printActive = True
        Dim _bVertScotoma As Boolean
        ' Captured before EcoPrint may force CheckBox2 on, and written back at the end of the
        ' page.
        Dim oldColorMode As Boolean = CheckBox2.Checked
        Dim oldRAState As Boolean
        oldRAState = False
        Dim oldShowIndex As Boolean
        Dim tInsFont As StringFormat
        Dim borderX1 As Integer = 0
        Dim borderY1 As Integer = 0


        ' CheckBox1 is changed for every page, so its screen value is kept here for the final
        ' restore.
        Dim tColorMode As Boolean = CheckBox1.Checked
        Dim oldHori As Boolean = cbHori.Checked, oldVert As Boolean = cbVert.Checked
        Dim _FontFace As String = "Arial"
        Dim StartNameTextX As Integer = 75
        Dim myInfoTxt As String = ""
        Dim fntHeight As Integer
        Dim tPrintRec As Rectangle
        Dim iScreenWidth As Integer
        Dim BildAbstandsBreite As Integer
        Dim BildStartX As Integer
        Dim BildStartXbottom As Integer

        fntHeight = 30


        tInsFont = New StringFormat

        ' When the data has changed, the exam date is reset to today. Otherwise an existing
        ' date is kept, and always for an earlier result shown for viewing (notChangeable).
        If HasChanged And Not notChangeable Then
            exDate = ""
        End If
        ' Assigning Date.Today to the string converts it with the current culture's short date
        ' format, and that text is printed in the header of each page.
        If exDate = "" Then exDate = Date.Today

        iScreenWidth = 0
        _bVertScotoma = False
        oldShowIndex = ShowIndex
        ' ShowIndex is forced on while pages are drawn and returned to oldShowIndex afterwards.
        ShowIndex = True


        ' PageBounds is used only to place the page number in the lower right corner.
        tPrintRec = e.PageBounds
        tInsFont.LineAlignment = StringAlignment.Center

        Dim ScotomaTitle As String = ""
        Dim CalcResult As String = ""
        vFett = False
        hFett = False

        oldRAState = RA.Checked

        ' With EcoPrint, CheckBox2 is forced on for all pages. Each page then compares the eye's
        ' stored inverse state with it only to choose the color-mode label, not to change the
        ' drawing.
        If EcoPrint Then
            oldColorMode = CheckBox2.Checked
            CheckBox2.Checked = True

        End If

        ' The page counter is advanced once per PrintPage call and reset to 0 by BeginPrint
        ' before each print run, so the preview's print button starts at page 1 too. Page 1 is the right eye, 2 the left, 3 and 4 the same eyes
        ' with CheckBox1 set.
        Printer_AktPage = Printer_AktPage + 1

        If Not Picb1Bitmap Is Nothing Then

            Dim rc As New Rectangle(New Point(e.MarginBounds.Left, e.MarginBounds.Top), New Size(Picb1Bitmap.Width + 100, Picb1Bitmap.Height + 100))

            ' ColorModeTxt keeps St(218) unless an EcoPrint page finds that the eye's stored
            ' inverse state differs from the forced CheckBox2 value, in which case St(219) is
            ' printed.
            Dim ColorModeTxt As String = St(218)
            Dim AddTitel As String = ""
            CheckBox1.Checked = False


            ' Page sizes and margins are in hundredths of an inch. Example: paper width 850 with
            ' margins of 100 on each side gives iScreenWidth 650.
            iScreenWidth = PrintDocument1.PrinterSettings.DefaultPageSettings.PaperSize.Width - PrintDocument1.PrinterSettings.DefaultPageSettings.Margins.Left - PrintDocument1.PrinterSettings.DefaultPageSettings.Margins.Right


            ' iScreenWidth / 2 is floating-point division rounded back to Integer, while the next
            ' line floors it with Int. With the example above, BildAbstandsBreite is 100 + 325 =
            ' 425 and MussGTInt receives 425 - 325 = 100.
            BildAbstandsBreite = PrintDocument1.PrinterSettings.DefaultPageSettings.Margins.Left + iScreenWidth / 2

            borderX1 = BildAbstandsBreite

            BildStartXbottom = MussGTInt(BildAbstandsBreite - Int(iScreenWidth / 2), 10)
            BildStartX = BildStartXbottom

            ' Page 1 prints the right eye with CheckBox1 off. Setting RA raises RA_CheckedChanged,
            ' which passes the change on to RA__CheckedChanged.
            If Printer_AktPage = 1 Then
                ' Rechtes Auge
                myInfoTxt = St(21)
                AddTitel = St(353)
                RA.Checked = True
                CheckBox1.Checked = False
                If EcoPrint Then
                    If Not CurrentInversStateRA = CheckBox2.Checked Then
                        ColorModeTxt = St(219)  ' Inverse Color Mode
                    End If
                Else
                    ' Without EcoPrint, CheckBox2 takes the inverse state stored for this eye, so
                    ' the print matches what the user last set for it. A change raises
                    ' CheckBox2_CheckedChanged and so InversColor.
                    CheckBox2.Checked = CurrentInversStateRA
                End If

            End If

            If Printer_AktPage = 2 Then
                ' Linkes Auge
                myInfoTxt = St(20)
                AddTitel = St(353)
                LA.Checked = True
                CheckBox1.Checked = False
                If EcoPrint Then
                    If Not CurrentInversStateLA = CheckBox2.Checked Then
                        ColorModeTxt = St(219)  ' Inverse Color Mode
                    End If
                Else
                    CheckBox2.Checked = CurrentInversStateLA
                End If

            End If
            ' Pages 3 and 4 repeat the right and left eye with CheckBox1 checked and St(3) as the
            ' title line.
            If Printer_AktPage = 3 Then
                myInfoTxt = St(21)
                AddTitel = St(3)   '  Schichtbild
                RA.Checked = True
                CheckBox1.Checked = True
                If EcoPrint Then
                    If Not CurrentInversStateRA = CheckBox2.Checked Then
                        ColorModeTxt = St(219)  ' Inverse Color Mode
                    End If
                Else
                    CheckBox2.Checked = CurrentInversStateRA
                End If

            End If
            If Printer_AktPage = 4 Then
                ' Linkes Auge
                myInfoTxt = St(20)
                AddTitel = St(3)   '  Schichtbild
                LA.Checked = True
                CheckBox1.Checked = True
                If EcoPrint Then
                    If Not CurrentInversStateLA = CheckBox2.Checked Then
                        ColorModeTxt = St(219)  ' Inverse Color Mode
                    End If
                Else
                    CheckBox2.Checked = CurrentInversStateLA
                End If

            End If

            ' The picture is repainted for this page's eye and mode before it is drawn.
            PicB1.Refresh()
            Dim calcAll As Boolean
            ' HasMorePages starts True for every page and is cleared once page 4 has been drawn,
            ' so a run ends after four pages.
            e.HasMorePages = True
            calcAll = False
            Select Case Printer_AktPage
                Case 1, 2, 3, 4
                    ' CalcMethod 0 and 1 pick the first two calculations and pass True as the
                    ' ninth argument. Any other value, negative ones included, goes to
                    ' CalculateAmsler_3 with False. ScotomaTitle and calcAll are passed in as
                    ' well, and calcAll is read again below.
                    Select Case CalcMethod
                        Case Is = 0
                            CalcResult = ModLANLETRA.CalculateAmsler_1(ModLANLETRA.AmslerBezierFeldH, ModLANLETRA.AmslerBezierFeldV, scotoma, scotoma_Meta, "", cbHori.Checked, cbVert.Checked, CheckBox1.Checked, True, calcAll, Printer_AktPage, ScotomaTitle)
                        Case Is = 1
                            CalcResult = ModLANLETRA.CalculateAmsler_2(ModLANLETRA.AmslerBezierFeldH, ModLANLETRA.AmslerBezierFeldV, scotoma, scotoma_Meta, "", cbHori.Checked, cbVert.Checked, CheckBox1.Checked, True, calcAll, Printer_AktPage, ScotomaTitle)

                        Case Else
                            CalcResult = ModLANLETRA.CalculateAmsler_3(ModLANLETRA.AmslerBezierFeldH, ModLANLETRA.AmslerBezierFeldV, scotoma, scotoma_Meta, "", cbHori.Checked, cbVert.Checked, CheckBox1.Checked, False, calcAll, Printer_AktPage, ScotomaTitle)
                    End Select

                    ' InStr returns 0 when MyStdTitle contains no "®", and Left_ then receives
                    ' that 0 as the length.
                    e.Graphics.DrawString(Left_(MyStdTitle, InStr(MyStdTitle, "®")), New Font(_FontFace, 14, FontStyle.Bold), Brushes.Black, borderX1 - 190, 1 + fntHeight, tInsFont)
                    e.Graphics.DrawString(myInfoTxt & " " & St(130) & " " & exDate, New Font(_FontFace, 10), Brushes.Black, borderX1 - 180, 25 + fntHeight, tInsFont)
                    e.Graphics.DrawString(St(24) & " " & cmbPatient.Text, New Font(_FontFace, 10, FontStyle.Bold), Brushes.Black, StartNameTextX, 40 + fntHeight)

                    ' The grid bitmap is stretched to a square as wide as the printable width,
                    ' with its top at y = 90.
                    e.Graphics.DrawImage(Picb1Bitmap, BildStartX, 60 + fntHeight, iScreenWidth, iScreenWidth)
                    ' Text below the image is stacked from here. With iScreenWidth 650: title at
                    ' 750, result at 795, notes heading at 840 (955 when calcAll is set),
                    ' color-mode line at 855 and notes at 870.
                    borderY1 = 70 + 1 * iScreenWidth + fntHeight

                    e.Graphics.DrawString(AddTitel, New Font(_FontFace, 10), Brushes.Black, StartNameTextX, borderY1)

                    borderY1 = borderY1 + 45

                    e.Graphics.DrawString(CalcResult, New Font(_FontFace, 10), Brushes.Black, StartNameTextX, borderY1)

                    borderY1 = borderY1 + 45

                    ' Extra vertical space is left when calcAll is set.
                    If calcAll Then
                        borderY1 = borderY1 + 115
                    End If
                    Dim tRTBtext As String
                    tRTBtext = SplitText(RTB1.Text, 90)

                    e.Graphics.DrawString(St(25), New Font(_FontFace, 10, FontStyle.Bold), Brushes.Black, StartNameTextX, borderY1)
                    borderY1 = borderY1 + 15
                    ' initPatient puts St(25) into RTB1 for a new patient. When the split notes
                    ' still equal it, only the color-mode line follows the heading.
                    If Not tRTBtext = St(25) Then

                        e.Graphics.DrawString(ColorModeTxt, New Font(_FontFace, 10), Brushes.Black, StartNameTextX, borderY1)
                        borderY1 = borderY1 + 15


                        e.Graphics.DrawString(tRTBtext, New Font(_FontFace, 10), Brushes.Black, StartNameTextX, borderY1)

                    Else
                        e.Graphics.DrawString(ColorModeTxt, New Font(_FontFace, 10), Brushes.Black, StartNameTextX, borderY1)

                    End If

                    ' PageBounds normally starts at 0,0, so the page number sits 100 units (one
                    ' inch) from the right edge and 150 from the bottom.
                    e.Graphics.DrawString(St(327) & ": " & Printer_AktPage, New Font(_FontFace, 10), Brushes.Black, tPrintRec.Width - tPrintRec.X - 100, tPrintRec.Height - tPrintRec.Y - 150)

                Case 5, 6

                    e.Graphics.DrawString(myInfoTxt & " " & St(130) & ": " & exDate, New Font(_FontFace, 10), Brushes.Black, borderX1 - 170, 12 + 3)
                    e.Graphics.DrawImage(Picb1Bitmap, BildStartX, 60 + 20, iScreenWidth, iScreenWidth)
                    e.Graphics.DrawString(St(327) & ": " & Printer_AktPage, New Font(_FontFace, 10), Brushes.Black, tPrintRec.Width - tPrintRec.X - 100, tPrintRec.Height - tPrintRec.Y - 150)

                Case 7, 8

            End Select

            If Printer_AktPage >= 4 Then e.HasMorePages = False

        End If

        ' CheckBox1, cbHori and cbVert are always written back. CheckBox2 and RA are written only
        ' when their values differ, and those writes run their CheckedChanged handlers.
        CheckBox1.Checked = tColorMode
        cbHori.Checked = oldHori : cbVert.Checked = oldVert
        If Not oldColorMode = CheckBox2.Checked Then CheckBox2.Checked = oldColorMode
        If Not oldRAState = RA.Checked Then RA.Checked = oldRAState
        ShowIndex = oldShowIndex
        printActive = False

        Exit Sub
' Only the error description is logged, and Resume Next continues after the failing statement, so
' a half-drawn page can still be output.
Err_:       WriteLog("Form1.PrintDocument1_PrintPage: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next


    End Sub

    Private Sub PrintDocument1_BeginPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.BeginPrint
        Printer_AktPage = 0
    End Sub

    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click

        ' The exam is saved before printing, so what is printed has already been stored.
        cmdSave_Click(sender, e)

        printStandard()


    End Sub

    Private Sub printStandard()
        Dim tKey As String

        ' The preview opens only when WinKey returns "CTRL". Any other result prints directly.
        tKey = WinKey(True)

        ' Without AvailFunct(0) the click does nothing and shows no message.
        If AvailFunct(0) Then     ' Grundberechtigung

            SetDefaultPrinter(SelPrinter, "", "")


            ' BeginPrint resets the counter again for each run, including a run started from the
            ' preview's own print button.
            Printer_AktPage = 0
            If tKey = "CTRL" Then
                With PrintPreviewDialog1
                    Dim tControlToolStrip As ToolStrip
                    .Document = PrintDocument1
                    ' The preview toolbar items are addressed by position, so this depends on
                    ' the layout of the framework dialog's ToolStrip, with item 0 being its
                    ' print button. Mono's dialog has a ToolBar there instead and is left as it is.
                    If TypeOf .Controls.Item(1) Is ToolStrip Then
                        tControlToolStrip = CType(.Controls.Item(1), ToolStrip)
                        tControlToolStrip.Items.Item(0).Enabled = True
                        tControlToolStrip.Items.Item(4).Enabled = False
                        tControlToolStrip.Items.Item(5).Enabled = False
                        tControlToolStrip.Items.Item(6).Enabled = False
                        tControlToolStrip.Items.Item(7).Enabled = False
                        tControlToolStrip = Nothing
                    End If
                    .WindowState = FormWindowState.Maximized
                    ' DocumentName is passed through Erlaubt with the listed characters, and this
                    ' name is what the preview and print spooler use for the job.
                    .Document.DocumentName = Erlaubt(Me.Text, " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890,;.-_+)(äöüÄÖÜ\&[]~", "", False)
                    .ShowDialog()
                End With
            Else

                ' When SelPrinterExist rejects SelPrinter, nothing is printed and a message shows
                ' the quoted name followed by St(330). An empty name that passes leaves
                ' PrinterSettings.PrinterName unchanged.
                If SelPrinterExist(SelPrinter) Then
                    With PrintDocument1
                        If Len(SelPrinter) > 0 Then
                            .PrinterSettings.PrinterName = SelPrinter
                        End If
                        .DocumentName = Erlaubt(Me.Text, " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890,;.-_+)(äöüÄÖÜ\&[]~", "", False)
                        ' Mono is detected by the presence of the Mono.Runtime type. A document
                        ' whose controller is already a PreviewPrintController prints through it
                        ' directly even under Mono.
                        If Type.GetType("Mono.Runtime") Is Nothing OrElse TypeOf .PrintController Is Printing.PreviewPrintController Then .Print() Else printAsPictures()
                    End With
                Else
                    MsgBox_(mellanoFont, """" & SelPrinter & """" & vbLf & St(330), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk) ' no valid printer available
                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' Mono's printing places text too far from the page origin, so under Mono the pages are drawn
    ''' as the print preview draws them and go to the printer as pictures.
    ''' </summary>
    Private Sub printAsPictures()
        ' n counts the images already sent and is shared with the PrintPage lambda below.
        Dim preview As New Printing.PreviewPrintController, n As Integer = 0
        Dim controller As Printing.PrintController = PrintDocument1.PrintController
        ' Printing once through a PreviewPrintController runs BeginPrint and PrintPage as usual
        ' and captures each page as an image. The original controller is then put back for later
        ' prints.
        PrintDocument1.PrintController = preview : PrintDocument1.Print() : PrintDocument1.PrintController = controller
        ' One PreviewPageInfo per page produced, four for a full run.
        Dim pages() As Printing.PreviewPageInfo = preview.GetPreviewPageInfo()
        ' The second document copies the printer settings and name, and the Using block disposes
        ' it after printing.
        Using doc As New Printing.PrintDocument With {.PrinterSettings = PrintDocument1.PrinterSettings, .DocumentName = PrintDocument1.DocumentName}
            AddHandler doc.PrintPage, Sub(s, ev)
                                          ' Each captured image is stretched over the whole page,
                                          ' and pages continue while images remain.
                                          ev.Graphics.DrawImage(pages(n).Image, ev.PageBounds)
                                          n += 1 : ev.HasMorePages = n < pages.Length
                                      End Sub
            doc.Print()
        End Using
    End Sub

    ''' <summary>
    ''' Clicks are ignored while bRedrawActiv is set. Otherwise they are passed on with the form as
    ''' first argument.
    ''' </summary>
    Private Sub PicB1_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseClick
        Dim mytext As String = ""
        mytext = "do MouseClick from: " & sender.ToString
        mytext = mytext & "MouseClick bRedrawActiv: " & bRedrawActiv

        WriteLog(mytext, 999, 0, 0, True)
        If bRedrawActiv Then  ' means: padding process unter progress. do nothing
            Exit Sub
        End If


        Call PicB1__MouseClick(Me, e)
    End Sub

    Private Sub PicB1_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseDown
        Call PicB1__MouseDown(Me, sender, e)
    End Sub

    Private Sub PicB1_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseMove
        Call PicB1__MouseMove(Me, sender, e)
    End Sub

    Private Sub PicB1_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseUp

        ' The right button opens the context menu at the screen cursor position, and the release
        ' is still passed on to PicB1__MouseUp afterwards.
        If e.Button = Windows.Forms.MouseButtons.Right Then

            ContextMenuStrip1.Show(MousePosition)
        End If
        Call PicB1__MouseUp(Me, sender, e)


    End Sub


    ''' <summary>
    ''' Wheel input is dropped during a redraw, like clicks. Errors from CtrlMouseWheel are logged
    ''' and skipped.
    ''' </summary>
    Private Sub PicB1_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseWheel
        WriteLog("Form1_PicB1_MouseWheel bRedrawActiv:" & bRedrawActiv.ToString(), 999, 0, 0, True)
        If bRedrawActiv Then
            Exit Sub
        End If

        On Error GoTo Err_


        WriteLog("Do Form1_PicB1_MouseWheel from:" & sender.ToString, 999, 0, 0, True)
        Call CtrlMouseWheel(Me, sender, e)
        Exit Sub
Err_:       WriteLog("Form1.PicB1_MouseWheel", logmode, Err.Number, 0, True)
        Resume Next

    End Sub

    Private Sub PicB1_KeyUp(sender As Object, e As KeyEventArgs) Handles PicB1.KeyUp
        Form1_KeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' Every paint disposes and recreates both mygraphics and Picb1Bitmap at PicB1's current size.
    ''' PrintPage depends on this, because PicB1.Refresh repaints synchronously and leaves a fresh
    ''' bitmap for the page.
    ''' </summary>
    Private Sub PicB1_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles PicB1.Paint
        If mygraphics IsNot Nothing Then mygraphics.Dispose()
        mygraphics = Nothing
        mygraphics = PicB1.CreateGraphics()
        mygraphics.SmoothingMode = SmoothMode
        If Picb1Bitmap IsNot Nothing Then Picb1Bitmap.Dispose()
        Picb1Bitmap = Nothing
        ' The bitmap takes its resolution from the control's Graphics, which is then disposed and
        ' replaced by a Graphics on the bitmap before DrawAmsler runs. A zero width or height
        ' makes this constructor throw.
        Picb1Bitmap = New Bitmap(PicB1.Width, PicB1.Height, mygraphics)
        mygraphics.Dispose()
        mygraphics = Graphics.FromImage(Picb1Bitmap)

        Call DrawAmsler(Me, PicB1, cbHori.Checked, cbVert.Checked, CheckBox1.Checked, TreeView1, False)

        If Not Picb1Bitmap Is Nothing Then
            e.Graphics.DrawImage(Picb1Bitmap, 0, 0)
        End If


    End Sub


    ''' <summary>
    ''' CheckedChanged also fires when code sets CheckBox2 (PrintPage, initPatient), so InversColor
    ''' runs on those changes too.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox2.CheckedChanged
        InversColor()
    End Sub

    ''' <summary>
    ''' Click is raised only by user activation, so only user toggles mark the exam as changed.
    ''' </summary>
    Private Sub CheckBox2_Click(sender As System.Object, e As System.EventArgs) Handles CheckBox2.Click
        HasChanged = True

    End Sub

    Private Sub CheckBox2_KeyUp(sender As Object, e As KeyEventArgs) Handles CheckBox2.KeyUp
        Form1_KeyUp(sender, e)
    End Sub

    Private Sub cmdNull_Click(sender As System.Object, e As System.EventArgs) Handles cmdNull.Click
        Call cmdNull__Click(Me)
    End Sub

    Private Sub cmdNull_KeyUp(sender As Object, e As KeyEventArgs) Handles cmdNull.KeyUp
        Form1_KeyUp(sender, e)
    End Sub

    Private Sub LA_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles LA.CheckedChanged
        Call LA__CheckedChanged(Me, sender, e)
    End Sub

    Private Sub LA_KeyUp(sender As Object, e As KeyEventArgs) Handles LA.KeyUp
        Form1_KeyUp(sender, e)
    End Sub

    Private Sub RA_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RA.CheckedChanged
        Call RA__CheckedChanged(Me, sender, e)
    End Sub

    Private Sub RA_KeyUp(sender As Object, e As KeyEventArgs) Handles RA.KeyUp
        Form1_KeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' Opens the login form in chgPwd mode. The key store is rewrapped only when tmpPwdFile exists
    ''' and the new password typed differs from the old one.
    ''' </summary>
    Public Sub ChangePwd()
        On Error GoTo err_
        WriteLog("Do Form1_ChangePwd", 999, 0, 0, True)
        Dim tCallState As String
        Dim temp As Integer

        tCallState = ""
        temp = 6

        If temp = 6 Then
            howToUseLoginFrm = loginas.chgPwd
            frmLogin.ShowDialog()

            frmLogin = Nothing
            If FileEx(tmpPwdFile) And Not typedinPwd = typedinPwd2 Then
                ' strAesKey takes the new password even when the key store turns out not to
                ' decrypt.
                strAesKey = typedinPwd2
                Dim buffer As String
                Dim aesKeyArray() As Byte
                ' The key store is decrypted with the old password and re-encrypted with the
                ' new one, both as UTF-8 bytes with a 256-bit key size, so the stored key
                ' stays the same and only its wrapping changes. A store that does not decrypt
                ' is left as it is.
                buffer = clsCrypto.DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray(typedinPwd, CodePages.UTF8), 256)
                aesKeyArray = TextString2ByteArray(buffer, CodePages.UTF8)
                If Len(buffer) > 0 Then PutFileBinary(MyAESTresor, clsCrypto.EncryptAES(aesKeyArray, TextString2ByteArray(typedinPwd2, CodePages.UTF8), 256), True)

            End If

        End If

        ' Both typed passwords are cleared on every path, including after logged errors, because
        ' Resume Next always reaches these lines.
        typedinPwd = ""
        typedinPwd2 = ""

        Exit Sub
err_:       WriteLog("Form1.ChangePwd", 5, Err.Number, 0, True)
        Resume Next

    End Sub

    ''' <summary>
    ''' Tests the ellipse equation with the boundary included. Center 0,0 and radius 4,2: point 2,1
    ''' gives 0.25 + 0.25 = 0.5, True; 4,0 gives exactly 1, True; 4,1 gives 1.25, False. A zero
    ''' radius on either axis yields Infinity or NaN, and so False.
    ''' </summary>
    Public Function isInEllipsoid(punkt As POINTAPI, center As POINTAPI, radius As POINTAPI) As Boolean


        Dim isInElli As Boolean = False

        If (Math.Pow((punkt.X - center.X), 2) / Math.Pow(radius.X, 2)) + (Math.Pow((punkt.Y - center.Y), 2) / Math.Pow(radius.Y, 2)) <= 1 Then isInElli = True

        Return isInElli

    End Function

    Public Sub initPatient()

        On Error GoTo Err_
        WriteLog("Do initPatient", 999, 0, 0, True)

        LastEditLine = 0
        LastEditLineH = 0
        LastEditLineV = 0
        ' Fresh edit state, so the next edit starts with no last line remembered.
        notChangeable = False ' a new exam is the user's own and editable
        MinLineAbstand = ReadFromIniFile(iniFile, "View", "MinLineDist", "0.8", IniRetVal.ZahlDouble, "", 0)
        ' Example: WorkScreenHeight 1080 gives Int(9.72) * 100 = 900, plus the status bar height.
        AFeldDim = Int(WorkScreenHeight * 0.9 / 100) * 100 + StatusStrip1.Height
        Me.Height = AFeldDim + 130

        ' click die Felder so lange wie sie nicht mehr als 1 mm sind.
        AnzFelder = MaxAnzFelder + 2
        Do
            AnzFelder = AnzFelder - 2
            ' Unless DontChangeAFeldDim is set, the grid side is recomputed from the new form
            ' height. A form height of 1052 gives Int(9.468) * 100 = 900.
            If Not DontChangeAFeldDim Then AFeldDim = Int(Me.Height * 0.9 / 100) * 100
            AFeldBreite = AFeldDim / AnzFelder

        Loop Until (AFeldBreite / ppix * 2.54) > MinLineAbstand


        ' MaxAnzFelder only shrinks, so a later call starts from the reduced count.
        MaxAnzFelder = AnzFelder

        CurrentInversStateRA = False
        CurrentInversStateLA = False

        ' ReDim without Preserve clears all eight arrays to AnzFelder by AnzFelder cells with four
        ' values each (index 0 to 3).
        ReDim AmslerBezierFeldH(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ReDim AmslerBezierFeldV(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ReDim AmslerBezierFeldHlA(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ReDim AmslerBezierFeldVlA(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ReDim AmslerBezierFeldHrA(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ReDim AmslerBezierFeldVrA(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ReDim AmslerBezierFeldHd(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ReDim AmslerBezierFeldVd(0 To AnzFelder - 1, 0 To AnzFelder - 1, 3)
        ' Unchecking raises InversColor if CheckBox2 was checked, and both eyes' stored inverse
        ' states were already cleared above.
        CheckBox2.Checked = False
        ModLANLETRA.initAmslerBezier(Me, -1, -1, 0)  ' Zweck: Initialisiert alle Punktewerte
        cmbPatientText.Text = St(74)
        RTB1.Text = St(25)
        Me.Text = MyStdTitle

        Call Form1Resize()
        Exit Sub
Err_:       WriteLog("Form1.initPatient", 5, Err.Number, 0, True)
        Resume Next

    End Sub

    Public Sub ShowStatus()
        On Error GoTo err_
        WriteLog("Do Form1_ShowStatus", 999, 0, 0, True)

        If RA.Checked Then
            lblInfo1.BackColor = RAcolor
            lblInfo1.Text = St(21)
        Else
            lblInfo1.BackColor = LAColor
            lblInfo1.Text = St(20)
        End If
        ' The line checkboxes are enabled only in this branch, and when CheckBox1 is checked their
        ' enabled state is left as it was.
        If CheckBox1.Checked Then
            lblInfo1.Text = lblInfo1.Text & " / " & St(44)
        Else
            lblInfo1.Text = lblInfo1.Text & " / " & St(339)

            cbVert.Enabled = True
            cbHori.Enabled = True
        End If
        Exit Sub
err_:       WriteLog("Form1.ShowStatus", 5, Err.Number, 0, True)
        Resume Next

    End Sub

End Class
