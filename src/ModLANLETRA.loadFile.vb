Imports System.IO
Partial Module ModLANLETRA

    ''' <summary>Printer chosen in frmPrinterSel (localinifile System/Printer).</summary>
    Public SelPrinter As String = ""
    ''' <summary>Collapse the tree before a search (localinifile View/tidyTreeView).</summary>
    Public tidyTreeView As Boolean = True
    ''' <summary>Free MB on the documents drive, refreshed by Timer5min.</summary>
    Public freeOnLogDisc As Double = 0

    ''' <summary>
    ''' Reads a measurement written by SaveFile into the form: both eyes, patient, remark, flags
    ''' and grid geometry. Decrypts with aesKey as it stands. Returns False, without a message,
    ''' when the file cannot be read or decrypted. The optional parameters are unused.
    ''' </summary>
    Public Function loadFile(ByRef frm As Form1, ByVal FiNa As String, Optional ByVal mode As Integer = 0, Optional ByVal s1 As String = "", Optional ByVal s2 As String = "", Optional ByVal b As Boolean = False) As Boolean
        Dim tmpCodePage As CodePages = codepg
        Dim ok As Boolean = False
        loadActive = True
        codepg = CodePages.UTF8
        Try
            ' Header: 2nd and 3rd char of stdFileExt, format char, AnzFelder as two hex digits.
            If Not FileEx(FiNa) Then Return False
            Dim n() As Byte = GetFileBinary(FiNa)
            If n Is Nothing OrElse n.Length <= 5 Then Return False
            If n(0) <> Asc(Mid(stdFileExt, 2, 1)) Or n(1) <> Asc(Mid(stdFileExt, 3, 1)) Then Return False
            Dim fmt As Char = Chr(n(2))
            Dim A As Integer = Convert.ToInt32(Chr(n(3)) & Chr(n(4)), 16)
            Dim cipher(n.Length - 6) As Byte
            Array.Copy(n, 5, cipher, 0, cipher.Length)
            Dim plain As String = clsCrypto.DecryptStringFromBytes_Aes(cipher, aesKey, 256)
            If plain.Length = 0 Then Return False
            Dim Rr() As Byte
            If base64cvn Then Rr = Convert.FromBase64String(plain) Else Rr = TextString2ByteArray(plain, CodePages._Default)
            ' Binary block of both eyes plus the trailing block, then the text trailer.
            Dim binLen As Integer = 128 * A * A + 48 + 80 * scotomaMax
            If A < 1 Or Rr.Length <= binLen Then Return False
            Dim t As String = ByteArray2TextString(Rr, binLen + 1, CodePages._Default)
            PDelim = "Patient:"
            RDelim = "Remark:"
            ' Parsed from the end, as the remark RTF may hold the other delimiters.
            Dim k As Integer = InStrRev(t, CusDelim)
            Dim r As Integer = InStr(t, RDelim)
            If Not t.StartsWith(PDelim) Or r = 0 Or k < 13 Then Return False
            If Mid(t, k - 12, 4) <> MDelim Or k - 12 < r + RDelim.Length Then Return False
            Dim flags As String = Mid(t, k - 8, 8)
            Dim patName As String = Mid(t, PDelim.Length + 1, r - PDelim.Length - 1)
            Dim rtf As String = Mid(t, r + RDelim.Length, k - 12 - r - RDelim.Length)

            redimAmslerField(A)
            AnzFelder = A
            Dim p As Integer = 0
            Dim rd As Func(Of Integer) = Function()
                                             p += 4
                                             Return BitConverter.ToInt32(Rr, p - 4)
                                         End Function
            For eye As Integer = 1 To 2
                Dim H As Point(,,) = If(eye = 1, AmslerBezierFeldHlA, AmslerBezierFeldHrA)
                Dim V As Point(,,) = If(eye = 1, AmslerBezierFeldVlA, AmslerBezierFeldVrA)
                Dim S As Integer(,) = If(eye = 1, scotomaLA, scotomaRA)
                Dim SM As Integer(,) = If(eye = 1, scotomaLA_Meta, scotomaRA_Meta)
                For y As Integer = 0 To A - 1
                    For x As Integer = 0 To A - 1
                        For z As Integer = 0 To 3
                            H(x, y, z).X = rd() : H(x, y, z).Y = rd()
                            V(x, y, z).X = rd() : V(x, y, z).Y = rd()
                        Next
                    Next
                Next
                p += 16 ' copy of scotoma row 0
                For z As Integer = 0 To scotomaMax - 1
                    For c As Integer = 0 To 4 : S(z, c) = rd() : Next
                Next
                For z As Integer = 0 To scotomaMax - 1
                    For c As Integer = 0 To 4 : SM(z, c) = rd() : Next
                Next
            Next
            Dim savedDim As Integer = rd()
            p += 8 ' AFeldDim again and AnzFelder
            AmslerDegree = rd() / 10
            tanXdeg = Math.Tan(AmslerDegree * pi / 180)
            LastLoadFileFormat = Val(fmt)
            If savedDim <> AFeldDim Then
                AFeldDim = savedDim
                chgPicSize(frm)
            End If
            AFeldBreite = AFeldDim / AnzFelder

            MetaGemessenRA = flags(0) : MetaGemessenLA = flags(1)
            ScotomGemessenRA = flags(2) : ScotomGemessenLA = flags(3)
            MetaMarkRA = flags(4) : MetaMarkLA = flags(5)
            CurrentInversStateRA = setCurrentState(flags(6))
            CurrentInversStateLA = setCurrentState(flags(7))
            If frm.LA.Checked Then
                Array.Copy(AmslerBezierFeldHlA, AmslerBezierFeldH, AmslerBezierFeldH.Length)
                Array.Copy(AmslerBezierFeldVlA, AmslerBezierFeldV, AmslerBezierFeldV.Length)
                Array.Copy(scotomaLA, scotoma, scotoma.Length)
                Array.Copy(scotomaLA_Meta, scotoma_Meta, scotoma_Meta.Length)
            ElseIf frm.RA.Checked Then
                Array.Copy(AmslerBezierFeldHrA, AmslerBezierFeldH, AmslerBezierFeldH.Length)
                Array.Copy(AmslerBezierFeldVrA, AmslerBezierFeldV, AmslerBezierFeldV.Length)
                Array.Copy(scotomaRA, scotoma, scotoma.Length)
                Array.Copy(scotomaRA_Meta, scotoma_Meta, scotoma_Meta.Length)
            End If
            setInversStatus(frm, 0)

            RTBTxtChanged = False
            frm.cmbPatient.Text = patName
            If rtf.Length > 0 Then frm.RTB1.Rtf = rtf Else frm.RTB1.Text = ""
            ' Mono reads the closing \par as one more line break, and its Rtf setter raises no
            ' TextChanged, so the breaks are cut and the remark's colour is set here.
            Dim breaks As Integer = frm.RTB1.TextLength - frm.RTB1.Text.TrimEnd(ControlChars.Lf).Length
            frm.RTB1.Select(frm.RTB1.TextLength - breaks, breaks) : frm.RTB1.SelectedText = ""
            frm.RTB1.ForeColor = colText
            If frm.RTB1.Text.Length = 0 Then frm.RTB1.Text = St(25)
            RTBTxtChanged = True
            exDate = CStr(File.GetLastWriteTime(FiNa).Date)
            ModLANLETRA.FiNa = FiNa
            LastLoadFiNa = FiNa
            ' Only today's own file stays editable and is saved again; an earlier one is shown as it is.
            notChangeable = String.Compare(GetFileName(FiNa), GetFileName(UserDateiname), True) <> 0
            frm.Text = MyShortTitle & MinusDelim & GetFileName(FiNa, False, "\", False, 0)
            CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, frm.TreeView1, False, False, 1)
            CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, frm.TreeView1, False, False, 2)
            HasChanged = False
            frm.cmdSave.Enabled = False
            frm.PicB1.Refresh()
            ok = True
        Catch ex As Exception
            WriteLog("ModLANLETRA.loadFile: " & ex.Message, logmode, 0, 0, True)
        Finally
            codepg = tmpCodePage
            loadActive = False
        End Try
        Return ok
    End Function

    ''' <summary>
    ''' Thread procedure of readImpMsgThread: fetches measurement mails over IMAP. The lock file
    ''' AutoMailImportActive, holding CurrentUser, keeps a second import from running meanwhile.
    ''' </summary>
    Public Sub readImpMsg()
        If FileEx(AutoMailImportActive) Then Exit Sub
        Try
            PutTextFile(AutoMailImportActive, CurrentUser)
            Dim files() As String = GetPatientMail(Nothing, True, Nothing)
            WriteLog("ModLANLETRA.readImpMsg: " & If(files Is Nothing, 0, files.Length) & " files", 900, 0, 0, True)
        Catch ex As Exception
            WriteLog("ModLANLETRA.readImpMsg: " & ex.Message, logmode, 0, 0, True)
        Finally
            Kill_(AutoMailImportActive, 3)
        End Try
    End Sub

    ''' <summary>PicCut helper: clips r to the bitmap; False when nothing is left.</summary>
    Function Adjust_Rect(bmp As Bitmap, ByRef r As Rectangle) As Boolean
        r.Intersect(New Rectangle(0, 0, bmp.Width, bmp.Height))
        Return r.Width > 0 And r.Height > 0
    End Function

    ''' <summary>
    ''' PicCut helper: fits the largest rectangle of src's aspect ratio, centred, into dst (an
    ''' empty dst takes src's size). False when src is empty.
    ''' </summary>
    Function Zoom_Rect(ByRef src As Rectangle, ByRef dst As Rectangle) As Boolean
        If src.Width <= 0 Or src.Height <= 0 Then Return False
        If dst.Width <= 0 Or dst.Height <= 0 Then
            dst.Size = src.Size
            Return True
        End If
        Dim f As Double = Math.Min(dst.Width / src.Width, dst.Height / src.Height)
        Dim w As Integer = CInt(src.Width * f), h As Integer = CInt(src.Height * f)
        dst = New Rectangle(dst.X + (dst.Width - w) \ 2, dst.Y + (dst.Height - h) \ 2, w, h)
        Return True
    End Function
End Module
