Imports System.Drawing.Printing

''' <summary>
''' Renders a Windows Forms form as a bitmap and either prints it, previews it or saves it as a
''' JPEG. The constructor stores margins and header settings and connects one PrintDocument to a
''' preview dialog. Print then stores the zoom, centering and preview options and either opens the
''' preview or prints directly. Both paths raise Doc_PrintPage, which draws the optional header and
''' date, captures the form with DrawToBitmap and scales it to fit the page. Print must be called
''' after construction, because PrintPage reads the fields that Print sets. SaveAsJpg works on its
''' own with whatever form it is given.
''' </summary>
Public Class clsPrintForm

    Public Sub New(ByVal mFrm As Form, Optional ByVal mLeftMargin As Single = 20, Optional ByVal mTopMargin As Single = 30, Optional ByVal mLandscape As Boolean = False, Optional ByVal mHeader As String = Nothing, Optional ByVal mHeaderFontName As String = "Arial", Optional ByVal mHeaderFontSize As Integer = 10, Optional ByVal mHeaderFontBold As Boolean = True)
        m_Frm = mFrm
        ' Margins arrive in millimetres and are converted to hundredths of an inch, which is the
        ' unit of the page bounds and of GraphicsUnit.Display on a printer; 20 mm becomes about
        ' 78.7.
        m_LeftMargin = mLeftMargin / 0.254 '1 inch = 2.54cm
        m_TopMargin = mTopMargin / 0.254
        m_Header = mHeader
        m_FontName = mHeaderFontName
        m_FontSize = mHeaderFontSize
        m_FontBold = mHeaderFontBold
        Doc.DefaultPageSettings.Landscape = mLandscape
        Doc.DocumentName = "PrintForm_" & m_Frm.Name
        ' Because the preview shares Doc, both the preview and the real print go through
        ' Doc_PrintPage.
        PrnPreview.Document = Doc
    End Sub

    Public Sub Print(Optional ByVal mZoom As Single = 100, Optional ByVal mZoomAutomatic As Boolean = True, Optional ByVal mImageHorizontalCenter As Boolean = True, Optional ByVal AsPreview As Boolean = False, Optional ByVal PrinterName As String = Nothing)
        ' Doc_PrintPage reads these values later, so they must be set before the dialog or the
        ' Print call raises it.
        m_Preview = AsPreview
        m_Zoom = mZoom
        m_AutoZoom = mZoomAutomatic
        m_ImageHorizontalCenter = mImageHorizontalCenter
        ' Without a name, the document keeps whatever printer it already has.
        If Not String.IsNullOrEmpty(PrinterName) Then Doc.PrinterSettings.PrinterName = PrinterName
        If AsPreview Then
            PrnPreview.ShowDialog()
        Else
            Doc.Print()
        End If
    End Sub

    ' Form an Jpg sichern (jpg Name, jpg Upstand 0-100%)
    Public Sub SaveAsJpg(ByVal mFrm As Form, ByVal Filename As String, Optional ByVal Ratio As Integer = 85)
        Try
            Using bmp As New Bitmap(mFrm.Width, mFrm.Height)
                Dim Rect As New Rectangle
                Rect.Size = mFrm.Size

                ' The rectangle starts at 0,0 and has the form's full size, so the whole form is
                ' captured.
                mFrm.DrawToBitmap(bmp, Rect)

                Dim myEncoderParameters As New System.Drawing.Imaging.EncoderParameters(1)
                ' Ratio is the JPEG quality from 0 to 100; higher values keep more detail and
                ' produce larger files.
                Dim myEncoderParameter As New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, Ratio)
                myEncoderParameters.Param(0) = myEncoderParameter
                Dim myImageCodecInfo As System.Drawing.Imaging.ImageCodecInfo

                myImageCodecInfo = GetEncoderInfo("image/jpeg")

                bmp.Save(Filename, myImageCodecInfo, myEncoderParameters)
            End Using
        Catch ex As Exception
            ' Any failure, such as an unwritable path, is shown to the user instead of being
            ' raised to the caller.
            MessageBox.Show(ex.ToString())
        End Try

    End Sub

    Private Function GetEncoderInfo(ByVal mimeType As String) As System.Drawing.Imaging.ImageCodecInfo
        Dim info() As System.Drawing.Imaging.ImageCodecInfo
        info = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        Dim i As Integer
        For i = 0 To info.Length
            ' The comparison is exact and case-sensitive, and the first matching encoder is
            ' returned.
            If info(i).MimeType = mimeType Then
                Return info(i)
            End If
        Next i
        Return Nothing
    End Function

    Private m_Frm As Form
    Private m_LeftMargin As Single
    Private m_TopMargin As Single
    Private m_Header As String
    Private m_Zoom As Single
    Private m_AutoZoom As Boolean = True
    Private m_Preview As Boolean
    Private m_FontName As String
    Private m_FontSize As Integer
    Private m_FontBold As Boolean
    Private WithEvents Doc As New PrintDocument
    Private WithEvents PrnPreview As New PrintPreviewDialog
    Private m_ImageHorizontalCenter As Boolean

    Private Sub PrnPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrnPreview.Load
        PrnPreview.WindowState = FormWindowState.Maximized
        ' The preview opens maximized at 100 percent instead of letting the control shrink the
        ' page to fit the window.
        PrnPreview.PrintPreviewControl.Zoom = 1
        PrnPreview.PrintPreviewControl.AutoZoom = False
    End Sub

    Private Sub Doc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Doc.PrintPage
        Dim g As Graphics = e.Graphics
        g.PageUnit = GraphicsUnit.Display

        Dim fmtX As Single = Doc.DefaultPageSettings.HardMarginX
        Dim fmtY As Single = Doc.DefaultPageSettings.HardMarginY


        ' On a printer, the drawing origin sits at the hard margin, so coordinates are shifted
        ' back by that amount; the preview draws from the page corner, so no shift is applied.
        If m_Preview Then
            fmtX = 0
            fmtY = 0
        End If

        Dim marg As Rectangle = Doc.DefaultPageSettings.Bounds

        Dim FontStil As FontStyle
        ' Otherwise FontStil keeps its default value, FontStyle.Regular.
        If m_FontBold = True Then FontStil = FontStyle.Bold

        Using f As New Font(m_FontName, m_FontSize, FontStil)
            Dim hdrFh As Single = 0

            If Not String.IsNullOrEmpty(m_Header) Then
                'Header 
                g.DrawString(m_Header, f, Brushes.Black, m_LeftMargin - fmtX, m_TopMargin - fmtY)
                ' Three text lines of space are reserved below the header, and the image is pushed
                ' down by this height.
                hdrFh = g.MeasureString("x", f).Height * 3
                Dim st As String = DateTime.Now.ToString("dd.MM.yyyy")
                ' The date is right-aligned so that its right edge sits one left margin in from
                ' the page edge, mirroring the header.
                Dim stX As Single = marg.Width - g.MeasureString(st, f).Width

                'Datum
                g.DrawString(st, f, Brushes.Black, stX - m_LeftMargin - fmtX, m_TopMargin - fmtY)
            End If

            'Printing image
            Using bmp As New Bitmap(m_Frm.Width, m_Frm.Height)
                Dim Rect As New Rectangle()
                Rect.Size = m_Frm.Size
                m_Frm.DrawToBitmap(bmp, Rect)

                Dim bmpW As Single = bmp.Width * (m_Zoom / 100)
                Dim bmpH As Single = bmp.Height * (m_Zoom / 100)
                Dim usedR As Single

                If m_AutoZoom Then
                    usedR = 0

                    'Check if width fits
                    Dim expws As Single = marg.Width - (m_LeftMargin * 2)

                    ' The scale factors use the unzoomed bitmap size, so when the image must
                    ' shrink, the requested zoom is replaced rather than combined.
                    If bmpW > expws Then
                        usedR = expws / bmp.Width
                    End If

                    'Check if height fits,
                    'set ratio if neither image fit or image was scaled down on basis of width factor
                    Dim expHs As Single = marg.Height - m_TopMargin - hdrFh - 50

                    If bmpH > expHs Then
                        ' The smaller of the width and height ratios wins, so the image fits in
                        ' both directions; 50 units stay free at the bottom.
                        If usedR = 0 Or ((expHs / bmp.Height) < usedR) Then usedR = expHs / bmp.Height
                    End If

                    'If neither image fits or image was scaled down on basis of width factor
                    'set image width and height
                    If usedR > 0 Then
                        ' Example: an 800-wide form on a page 827 wide with 78.7 margins gets
                        ' 669.5/800 = 0.837, trimmed to 0.817, which gives a width of about 653.
                        usedR = usedR - 0.02  'make sure image fits area
                        bmpW = bmp.Width * usedR
                        bmpH = bmp.Height * usedR
                    End If

                End If

                Dim x As Single
                x = m_LeftMargin - fmtX

                'print Center if ImageHorizontalCenter is true
                If m_ImageHorizontalCenter Then
                    ' Centering uses the whole page width and ignores the left margin.
                    x = ((marg.Width - bmpW) / 2) - fmtX
                End If

                'print image
                g.DrawImage(bmp, x, m_TopMargin - fmtY + hdrFh, bmpW, bmpH)
            End Using
        End Using
    End Sub

End Class
