Imports System.Drawing.Printing

''' <summary>
''' Prints through a PreviewPrintController, so pages are rendered to bitmaps instead of a printer.
''' Text on them is found by pixel search in Shows, and grid content is compared through GridBand
''' strings. The close tests drive the quit, save and send dialogs through Answer handlers.
''' </summary>
Public Class PrintTests
    <Fact>
    Public Sub PrintGivesFourPagesWithTheirTextsAndKeepsTheWindow()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.RTB1.Text = "blurred corner"
        f.LA.Checked = True
        ' The left eye is inverted before printing, so the pages show the state that printing must
        ' leave unchanged.
        f.CheckBox2.Checked = True
        Dim preview As New PreviewPrintController
        f.PrintDocument1.PrintController = preview
        f.cmdPrint.PerformClick()
        Dim pages() As Bitmap = preview.GetPreviewPageInfo().Select(Function(p) CType(p.Image, Bitmap)).ToArray()
        Assert.Equal(4, pages.Length)
        For i As Integer = 0 To 3
            ' Even pages carry St(21) and odd pages St(20), each with St(130) and today's date.
            ' The first two pages show St(353) and the last two St(3), and each page is numbered
            ' with St(327).
            Assert.True(Shows(pages(i), If(i Mod 2 = 0, St(21), St(20)) & " " & St(130) & " " & Date.Today, centred:=True))
            Assert.True(Shows(pages(i), St(24) & " " & f.cmbPatient.Text, FontStyle.Bold))
            Assert.True(Shows(pages(i), If(i < 2, St(353), St(3))))
            Assert.True(Shows(pages(i), "blurred corner"))
            Assert.True(Shows(pages(i), St(327) & ": " & (i + 1)))
        Next
        ' The grid view shows no lines while no direction is ticked, the scotoma view shows
        ' them all; the left eye is inverted.
        Assert.NotEqual(GridBand(pages(0)), GridBand(pages(2)))
        Assert.NotEqual(GridBand(pages(1)), GridBand(pages(3)))
        Assert.NotEqual(GridBand(pages(0)), GridBand(pages(1)))
        ' After printing, the form must be back as set up: left eye, no direction or scotoma box
        ' ticked, CheckBox2 kept, and the right eye not inverted.
        Assert.True(f.LA.Checked)
        Assert.False(f.CheckBox1.Checked Or f.cbHori.Checked Or f.cbVert.Checked)
        Assert.True(f.CheckBox2.Checked)
        Assert.False(CurrentInversStateRA)
        ' The preview's print button prints the same document again, from its first page.
        preview = New PreviewPrintController
        f.PrintDocument1.PrintController = preview
        ' Calling Print directly, as the preview's button does, must again give all four pages.
        f.PrintDocument1.Print()
        Assert.Equal(4, preview.GetPreviewPageInfo().Length)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub PrintNeedsTheLicenceAndAnInstalledPrinter()
        StartFresh()
        Dim f As Form1 = MainForm()
        Dim preview As New PreviewPrintController
        f.PrintDocument1.PrintController = preview
        ' With AvailFunct(0) cleared, the menu print produces no pages.
        AvailFunct(0) = False
        f.DruckenToolStripMenuItem.PerformClick()
        Assert.Empty(preview.GetPreviewPageInfo())
        AvailFunct(0) = True
        ' With a printer name that is not installed, Ctrl+P shows a message containing St(330) and
        ' prints nothing.
        SelPrinter = "Gone"
        Dim shown As String = ""
        Answer(Sub(d) shown = Said(d))
        Raise(f, "OnKeyUp", New KeyEventArgs(Keys.P Or Keys.Control))
        Assert.Contains(St(330), shown)
        Assert.Empty(preview.GetPreviewPageInfo())
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub PrinterChoiceListsThePrintersAndIsKeptInTheIni()
        StartFresh()
        Dim f As Form1 = MainForm()
        Dim listed As New List(Of String)
        Answer(Sub(d)
                   Dim sel As frmPrinterSel = CType(d, frmPrinterSel)
                   listed.AddRange(sel.cboPrinters.Items.Cast(Of String))
                   ' OK is pressed with the dialog's preset choice, which the asserts expect to be
                   ' the listed PDF printer, saved to the local ini file.
                   sel.btnOK.PerformClick()
               End Sub)
        f.DruckerwaehlenToolStripMenuItem.PerformClick()
        Assert.Contains("PDF", listed)
        Assert.Equal("PDF", ReadFromIniFile(localinifile, "System", "Printer", "", IniRetVal.Text))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub CloseWithoutChangesAsksToQuit()
        StartFresh()
        Dim f As Form1 = MainForm()
        ' The third page's grid band before the close attempt serves as the reference for the one
        ' after it.
        Dim grid As String = GridBand(PrintedPages(f)(2))
        Dim asked As String = ""
        Answer(Sub(d)
                   asked = d.Controls.OfType(Of Label).First().Text
                   ' Answering No to St(28) cancels the quit, so the form stays visible and still
                   ' draws the same grid.
                   d.DialogResult = DialogResult.No
               End Sub)
        f.Close()
        Assert.Equal(St(28), asked)
        Assert.True(f.Visible)
        Assert.Equal(grid, GridBand(PrintedPages(f)(2))) ' the grid is still drawn after the cancelled close
        Answer(Reply(DialogResult.Yes))
        f.Close()
        Assert.True(f.IsDisposed)
        Finish(f)
    End Sub

    <Fact>
    Public Sub CloseWithChangesOffersToSave()
        For Each answ As DialogResult In {DialogResult.Cancel, DialogResult.No, DialogResult.Yes}
            StartFresh()
            Dim f As Form1 = MainForm()
            ' Clicking CheckBox2 counts as a change, which makes closing ask St(30) instead of
            ' St(28).
            Raise(f.CheckBox2, "OnClick", EventArgs.Empty)
            Dim asked As String = ""
            Answer(Sub(d)
                       asked = d.Controls.OfType(Of Label).First().Text
                       d.DialogResult = answ
                   End Sub)
            f.Close()
            Assert.Equal(St(30), asked)
            ' Only Cancel keeps the window open, and only Yes leaves a saved .akf file in
            ' MyDocFolder.
            Assert.Equal(answ = DialogResult.Cancel, f.Visible)
            Assert.Equal(answ = DialogResult.Yes, GetSubFiles(MyDocFolder, "*.akf", 0, False).Any(Function(x) x > ""))
            Finish(f)
        Next
    End Sub

    <Fact>
    Public Sub CloseAfterValuesDifferFromTheLastResultOffersSendAndPrint()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True
        For Each c As Point In {AmslerBezierFeldH(3, 2, 1), AmslerBezierFeldH(5, 4, 1), AmslerBezierFeldH(7, 6, 1)}
            ' Three clicks on different lines, 6 pixels below, make the values differ from a
            ' straight grid.
            ClickAt(f, c.X, c.Y + 6)
        Next
        SaveFile(f, , , , , Environment.UserDomainName, True)
        Dim earlier As String = MyDocFolder & Environment.UserDomainName & "_earlier.akf"
        ' The saved file is renamed and back-dated three days, so on restart it counts as an
        ' earlier result rather than today's.
        File.Move(GetSubFiles(MyDocFolder, "*.akf", 0, False)(0), earlier)
        File.SetLastWriteTime(earlier, Now.AddDays(-3))
        CloseMainForm()
        f = MainForm()
        forcePrgEnd = False
        MyMailAddress = "me@example.org" : DrMailAddress = ""
        Dim preview As New PreviewPrintController
        f.PrintDocument1.PrintController = preview
        Dim ticks As String = "", sendAsked As Boolean = False
        ' The three handlers answer the close's dialogs: Yes to the first, both send and print
        ' ticked in frmDialog, and the address dialog cancelled.
        Answer(Reply(DialogResult.Yes),
               Sub(d)
                   Dim dlg As frmDialog = CType(d, frmDialog)
                   ticks = dlg.lblMsg.Text & "|" & dlg.CheckBox1.Text & "|" & dlg.CheckBox2.Text
                   dlg.CheckBox1.Checked = True : dlg.CheckBox2.Checked = True
                   dlg.OK_Button.PerformClick()
               End Sub,
               Sub(d)
                   sendAsked = TypeOf d Is frmMailAddr
                   d.DialogResult = DialogResult.Cancel
               End Sub)
        f.Close()
        Assert.Equal(St(234) & "|" & St(196) & "|" & St(309), ticks)
        Assert.True(sendAsked)
        ' Ticking print in the dialog must produce the full four-page printout while closing.
        Assert.Equal(4, preview.GetPreviewPageInfo().Length)
        Finish(f)
    End Sub

    <Fact>
    Public Sub PictureBoxPrintsWhatItShowsAsChosenInTheDialogAndKeepsItsImage()
        StartFresh()
        Dim shown As New Bitmap(40, 30)
        Using g As Graphics = Graphics.FromImage(shown) : g.Clear(Color.Red) : End Using
        Dim pb As New PictureBox With {.Size = shown.Size, .Image = shown}
        Dim preview As New PreviewPrintController
        printPicture.PrintController = preview
        Answer(Sub(d)
                   ' The single NumericUpDown inside the dialog's group boxes sets the copy count,
                   ' and the accept button confirms it.
                   d.Controls.OfType(Of GroupBox).SelectMany(Function(g) g.Controls.OfType(Of NumericUpDown)).Single().Value = 2
                   CType(d.AcceptButton, Button).PerformClick()
               End Sub)
        PrintPictureBox(pb)
        Assert.Equal(2S, printPicture.PrinterSettings.Copies)
        ' The box keeps its own image object, and the printed page shows its red pixels.
        Assert.Same(shown, pb.Image)
        Assert.Equal(Color.Red.ToArgb, CType(preview.GetPreviewPageInfo().Single().Image, Bitmap).GetPixel(5, 5).ToArgb)
    End Sub

    ''' <summary>The pages that Print gives, drawn by a print preview.</summary>
    Private Function PrintedPages(f As Form1) As Bitmap()
        Dim preview As New PreviewPrintController
        f.PrintDocument1.PrintController = preview
        f.cmdPrint.PerformClick()
        Return preview.GetPreviewPageInfo().Select(Function(p) CType(p.Image, Bitmap)).ToArray()
    End Function

    ''' <summary>Closes the main window unless the test has closed it already.</summary>
    Private Sub Finish(f As Form1)
        ' A form disposed by the test itself only needs the default instance cleared, while an
        ' open one is closed normally.
        If f.IsDisposed Then WindowsApplication1.My.MyProject.Forms.Form1 = Nothing Else CloseMainForm()
    End Sub

    ''' <summary>True when the page shows the text as PrintPage draws it (Arial 10), found anywhere on the page.</summary>
    Private Function Shows(page As Bitmap, text As String, Optional style As FontStyle = FontStyle.Regular, Optional centred As Boolean = False) As Boolean
        Dim probe As New Bitmap(page.Width, 80)
        Using g As Graphics = Graphics.FromImage(probe)
            g.Clear(Color.White)
            ' The text is drawn at y 40 in an 80-pixel strip. With centred set, it is centred
            ' vertically on that line instead of starting there.
            g.DrawString(text, New Font("Arial", 10, style), Brushes.Black, 0, 40, New StringFormat With {.LineAlignment = If(centred, StringAlignment.Center, StringAlignment.Near)})
        End Using
        Dim p() As Integer = Pixels(page), t() As Integer = Pixels(probe)
        ' Ink is every pixel that is not opaque white (ARGB -1). Because indexes run row by row,
        ' ink(0) and ink.Last give the top and bottom rows, while x needs Min and Max.
        Dim ink = Enumerable.Range(0, t.Length).Where(Function(k) t(k) <> -1).Select(Function(k) New Point(k Mod probe.Width, k \ probe.Width)).ToArray()
        Dim x0 As Integer = ink.Min(Function(q) q.X), y0 As Integer = ink(0).Y
        Dim w As Integer = ink.Max(Function(q) q.X) - x0, h As Integer = ink.Last.Y - y0
        ' Every offset where the ink box fits is tried, requiring an exact match for each ink
        ' pixel. For example, with x0 = 10 and y0 = 35, the ink pixel (12, 41) is compared with
        ' page pixel (x + 2, y + 6). Anti-aliasing must therefore match too, so font, size and
        ' style have to equal the printing code's.
        For y As Integer = 0 To page.Height - 1 - h
            For x As Integer = 0 To page.Width - 1 - w
                Dim ok As Boolean = True
                For Each q As Point In ink
                    If p((y + q.Y - y0) * page.Width + x + q.X - x0) <> t(q.Y * probe.Width + q.X) Then ok = False : Exit For
                Next
                If ok Then Return True
            Next
        Next
        Return False
    End Function

    Private Function Pixels(b As Bitmap) As Integer()
        ' Locking as 32bppArgb gives four bytes per pixel with no row padding, so one flat copy
        ' puts pixel (x, y) at index y × Width + x.
        Dim d = b.LockBits(New Rectangle(0, 0, b.Width, b.Height), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
        Dim a(b.Width * b.Height - 1) As Integer
        Runtime.InteropServices.Marshal.Copy(d.Scan0, a, 0, a.Length)
        b.UnlockBits(d)
        Return a
    End Function

    ''' <summary>Rows of pixels across the upper half of the page, where the printed grid is.</summary>
    Private Function GridBand(page As Bitmap) As String
        ' The forty rows run from Height/80 to Height/2. For example, a height of 1100 gives rows
        ' 13, 27 and so on up to 550. Their ARGB values are joined into one string, so a single
        ' assert compares them all.
        Dim rows = Enumerable.Range(1, 40).Select(Function(k) page.Height * k \ 80)
        Return String.Join(",", rows.SelectMany(Function(y) Enumerable.Range(0, page.Width).Select(Function(x) page.GetPixel(x, y).ToArgb)))
    End Function
End Class
