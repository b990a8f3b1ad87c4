' Reads the patient name out of encrypted measurement files, fills patient combo boxes, maps
' language names to short codes, adds dated entries to a patient's rich-text history, prints a
' picture box, and handles the reset button and the eye switch of the main form. Name extraction
' decrypts a stored private key, RSA-decrypts a session passphrase kept at the end of the file,
' then AES-decrypts the body and cuts the name out between PDelim and RDelim. Printing is split in
' two steps: PrintPictureBox captures the box into PicBox2Printer and starts printPicture, and
' printPicture's PrintPage event runs PrintImage, which draws that copy. The eye handlers keep
' separate left and right copies of the Bezier fields and scotoma arrays and swap them with the
' working arrays, so after each switch the working arrays hold the checked eye's data.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text

Partial Module ModLANLETRA

    ''' <summary>
    ''' This returns "" when the extension is not ".rsa". It returns St(39) when the private key
    ''' cannot be decrypted or any step throws (logged), and St(267) when the passphrase or the
    ''' name comes out empty.
    ''' </summary>
    Public Function GetPatNameFromMeasurement(ByVal FiNa As String) As String
        Dim s, encSession As Byte()
        Dim b1() As Byte
        Dim keyBytes() As Byte
        Dim encStr As String
        Dim PassPhrase As String = ""
        Dim encSessionStr As String = ""
        Dim encBytesLen As Integer = 0
        Dim RSAStart As Integer = -1
        Dim decrStr As String
        Dim decBytes() As Byte = Nothing
        Dim dlgOpenFile As New OpenFileDialog
        Dim gridCount As Integer = 0
        Dim FCreatedTime, FAccessTime, FModTime As Date
        Dim encDataLen As Integer = 0

        ' The empty string set here is also the result when the file passes the first extension
        ' check but no later branch assigns a value.
        GetPatNameFromMeasurement = ""
        FCreatedTime = Now()
        FAccessTime = Now()
        FModTime = Now()
        Try
            If LCase(GetExt(FiNa, True)) = ".rsa" Then
                FCreatedTime = File.GetCreationTime(FiNa)
                FAccessTime = File.GetLastAccessTime(FiNa)
                FModTime = File.GetLastWriteTime(FiNa)
                s = GetFileBinary(FiNa)
                ' encBytesLen starts as the last index of the file bytes, not their count; it
                ' becomes the trailer's byte count once RSAStart is known.
                encBytesLen = s.Length - 1
                ' The private key file holds Base64 text that is itself AES-encrypted with aesKey;
                ' the decrypted string is the private key that RSADecryptMessage uses below.
                keyBytes = Convert.FromBase64String(GetTextFile(ModLANLETRA.PrivateKeyFile, CodePages._Default, True, vbCrLf))
                decrStr = clsCrypto.DecryptStringFromBytes_Aes(keyBytes, aesKey, 256)
                If decrStr.Length = 0 Then
                    GetPatNameFromMeasurement = St(39)
                    Exit Function
                End If
                If GetFileExt(FiNa, True, False) = ".rsa" Then
                    ' RSAAttached gives the offset where the RSA-encrypted session data begins;
                    ' the bytes from there to the end of the file form that trailer, and only an
                    ' offset above 0 is used.
                    RSAStart = RSAAttached(s)
                End If
                If GetFileExt(FiNa, True, False) = ".pwd" Then
                    RSAStart = 0
                End If
                If RSAStart > 0 Then
                    ' For example, a 1000-byte file with RSAStart 700 has last index 999, so
                    ' encSession gets indices 0..299 and the 300 bytes from 700 to 999 are copied.
                    ReDim encSession(encBytesLen - RSAStart)
                    encBytesLen = encBytesLen - RSAStart + 1
                    Array.Copy(s, RSAStart, encSession, 0, encBytesLen)
                    encSessionStr = ByteArray2TextString(encSession, 1, CodePages._Default)
                    ' Triple '=' padding is cut to two before the Base64 text goes to the RSA
                    ' decryption.
                    encSessionStr = Replace(encSessionStr, "===", "==")
                    PassPhrase = crypt.RSADecryptMessage(encSessionStr, decrStr, clsCrypto.EncFromOS.Java)
                    If PassPhrase.Length > 0 Then
                        b1 = GetFileBinary(FiNa)
                        ' The body ends 10 bytes (EncFrom 2) or 15 bytes (EncFrom 1) before the
                        ' trailer. With RSAStart 700 and EncFrom 2, decBytes holds the 690 bytes
                        ' at indices 0..689.
                        If EncFrom = 2 Then
                            ReDim decBytes(RSAStart - 11)
                            Array.Copy(b1, 0, decBytes, 0, RSAStart - 10)
                        End If
                        If EncFrom = 1 Then
                            ReDim decBytes(RSAStart - 16)
                            Array.Copy(b1, 0, decBytes, 0, RSAStart - 15)
                        End If
                        ' If EncFrom is neither 1 nor 2, decBytes stays Nothing, nothing is
                        ' decrypted and the empty result stands.
                        If Not IsNothing(decBytes) Then
                            ' Bytes 3 and 4 are two characters read by cvtHex2Dec into
                            ' gridCount, which sizes the leading data that is skipped below.
                            gridCount = CInt(cvtHex2Dec(Chr(decBytes(3)) & Chr(decBytes(4))))
                            ' The character at byte 2 picks the header size: types "4" to "7" skip
                            ' a 5-byte header, any other type skips 3 bytes.
                            If (Chr(decBytes(2)).ToString = "4" Or Chr(decBytes(2)).ToString = "5") Then
                                ReDim b1(decBytes.Length - 6)
                                Array.Copy(decBytes, 5, b1, 0, decBytes.Length - 5)
                                ' For example, with gridCount 16 this is 6432 + 16*16*64 + 16 =
                                ' 22832. Types "6" and "7" add a further 40 * scotomaMax.
                                encDataLen = (6432 + gridCount * gridCount * 4 * 2 * 4 * 2 + 16)
                            ElseIf (Chr(decBytes(2)).ToString = "6" Or Chr(decBytes(2)).ToString = "7") Then
                                ReDim b1(decBytes.Length - 6)
                                Array.Copy(decBytes, 5, b1, 0, decBytes.Length - 5)
                                encDataLen = (6432 + gridCount * gridCount * 4 * 2 * 4 * 2 + 16 + 20 * scotomaMax * 2)
                            Else
                                ' For other types encDataLen stays 0, so the whole decrypted text
                                ' is Base64-decoded below.
                                ReDim b1(decBytes.Length - 4)
                                Array.Copy(decBytes, 3, b1, 0, decBytes.Length - 3)
                            End If
                            ' The RSA-decrypted passphrase, taken as ASCII bytes, is the AES key
                            ' for the body.
                            encStr = clsCrypto.DecryptAES(b1, TextString2ByteArray(PassPhrase, CodePages.ASCII), 256)
                            ' The decrypted text is read from character encDataLen + 1 on, which
                            ' skips the leading measurement data; that tail is Base64 and holds
                            ' the patient text.
                            encStr = ByteArray2TextString(Convert.FromBase64String(Mid_(encStr, encDataLen + 1, 0)), 1, CodePages._Default)
                            ' The name is the text between the module delimiters PDelim and
                            ' RDelim; cmdNull__Click sets them to "Patient:" and "Remark:" on one
                            ' of its paths.
                            GetPatNameFromMeasurement = GetPartStr(encStr, PDelim, RDelim, True, False, False, True, 1, False, False, False)
                            If GetPatNameFromMeasurement.Length = 0 Then
                                GetPatNameFromMeasurement = St(267)
                            End If
                        End If
                        decBytes = Nothing
                    Else
                        GetPatNameFromMeasurement = St(267)
                    End If
                End If
            End If
            If LCase(GetExt(FiNa, True)) = ModLANLETRA.stdFileExt Then
            End If

        Catch ex As Exception
            WriteLog("ModLANLETRA.GetPatNameFromMeasurement: " & ex.Message, logmode, 0, 0, True)
            GetPatNameFromMeasurement = St(39)
        End Try
    End Function

    ''' <summary>
    ''' Only the root nodes of the tree are listed, not their children. The combo box is cleared
    ''' first, so after an error it may hold only part of the list.
    ''' </summary>
    Public Sub getPatfromTree(ByRef cmb As ComboBox, ByVal tv As TreeView)
        Dim i, j, k As Integer
        Try
            i = 0
            j = 0
            k = tv.Nodes.Count - 1
            cmb.Items.Clear()
            For i = 0 To k
                cmb.Items.Add(tv.Nodes(i).Text)
            Next i
        Catch ex As Exception
            WriteLog("ModLANLETRA.getPatfromTree: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Public Sub addPatfromTree(ByRef cmb As ComboBox, ByVal tv As TreeView, ByVal ProgBar As ToolStripProgressBar)
        Dim i, j, k As Integer
        Dim s() As String

        Try
            i = 0
            j = 0
            k = tv.Nodes.Count - 1
            cmb.Items.Clear()
            For i = 0 To k
                cmb.Items.Add(tv.Nodes(i).Text)
            Next i
            ' The master-data names come after the tree names; if GetStammDataNames returns
            ' Nothing, UBound throws, the catch logs it, and the combo keeps only the tree names.
            s = GetStammDataNames(ProgBar)
            k = UBound(s)
            For i = 0 To k
                If s(i).Length > 0 Then
                    ' FindStringExact ignores case, so only a name already listed as a whole,
                    ' in any case, is not added again.
                    j = cmb.FindStringExact(s(i))
                    If j < 0 Then
                        cmb.Items.Add(s(i))
                    End If
                End If
            Next i
        Catch ex As Exception
            WriteLog("ModLANLETRA.addPatfromTree: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a lower-case English language name to a short code, for example "german" gives "de" and
    ''' "chinese" gives "zh-CN". An unlisted name falls back to its first two characters, so
    ''' "korean" gives "ko".
    ''' </summary>
    Public Function LangShortCut(ByVal lang As String) As String
        ' How to find language_code: Locate-> 'i686-redhat-linux-gnu/java/1.2.2/libnative_threads/nls/msg_fr.properties'
        ' Analyze 'msg_XX.properties' and use XX as language_code: 'fr'
        LangShortCut = ""
        If lang = "english" Then LangShortCut = "en" ' English | English 
        If lang = "german" Then LangShortCut = "de"  ' German | Deutsch
        If lang = "french" Then LangShortCut = "fr" ' French | Français
        If lang = "spanish" Then LangShortCut = "es" ' Spanish | Español
        If lang = "italic" Then LangShortCut = "it" ' Italian | Italiano 
        If lang = "russian" Then LangShortCut = "ru" ' Russian | Русский язык
        If lang = "japanese" Then LangShortCut = "ja" ' Japanese | 日本語(ニホンゴ)
        If lang = "icelandic" Then LangShortCut = "is" ' Icelandic | Íslenska
        If lang = "hebrew" Then LangShortCut = "iw" ' Hebrew | עִבְרִית, עברית  
        If lang = "hungarian" Then LangShortCut = "hu" ' Hungarian | Magyar
        If lang = "chinese" Then LangShortCut = "zh-CN" ' Chinese | 中文  
        If lang = "armenian" Then LangShortCut = "hy" ' Armenian
        If lang = "basque" Then LangShortCut = "eu" ' Basque | Euskara
        If lang = "bosnian" Then LangShortCut = "bs" ' Bosnian | Bosanski
        If lang = "bulgarian" Then LangShortCut = "bg" ' Bulgarian 
        If lang = "estonian" Then LangShortCut = "et" ' Estonian | Eesti keel
        If lang = "georgian" Then LangShortCut = "ka" ' Georgian
        If lang = "greek" Then LangShortCut = "el" ' Greek 
        If lang = "irish" Then LangShortCut = "ga" ' Irish | Gaeilge
        If lang = "kazakh" Then LangShortCut = "kk" ' Kazakh
        If lang = "latvian" Then LangShortCut = "lv" ' Latvian | Latviešu valoda
        If lang = "lithuanian" Then LangShortCut = "lt" ' Lithuanian | lietuvių kalba
        If lang = "luxembourgish" Then LangShortCut = "lb" ' Luxembourgish | Lëtzebuergesch
        If lang = "maltese" Then LangShortCut = "mt" ' Maltese | Malti
        If lang = "macedonian" Then LangShortCut = "mk" ' Macedonian | македонски јазик
        If lang = "dutch" Then LangShortCut = "nl" ' Dutch | Nederlands
        If lang = "polish" Then LangShortCut = "pl" ' Polish | Polski
        If lang = "portuguese" Then LangShortCut = "pt" ' Portuguese | Português
        If lang = "swedish" Then LangShortCut = "sv" ' Swedish | Svenska  
        If lang = "serbian" Then LangShortCut = "sr" ' Serbian | Српски језик
        If lang = "slovak" Then LangShortCut = "sk" ' Slovak | Slovenčina
        If lang = "czech" Then LangShortCut = "cs" ' Czech | Čeština
        If lang = "turkish" Then LangShortCut = "tr" ' Turkish | Türkçe
        If lang = "welsh" Then LangShortCut = "cy" ' Welsh | Cymraeg
        If lang = "whiterussian" Or lang = "white russian" Then LangShortCut = "be" ' Weißrussisch | Белорусский
        If lang = "croatian" Then LangShortCut = "hr" ' Kroatisch | Hrvatski
        If lang = "albanian" Then LangShortCut = "sq" ' Albanian, Shqipe, Gjuha shqipe
        If lang = "croatian" Then LangShortCut = "hr" ' Croatian, Hrvatski 
        If lang = "bosian" Then LangShortCut = "bs" ' Bosian, Bosanski
        If lang = "hindi" Then LangShortCut = "hi" ' Hindi, Hindi 
        If lang = "bengali" Then LangShortCut = "bn" ' Bengali
        If lang = "marathi" Then LangShortCut = "mr" ' Marathi
        If lang = "tamil" Then LangShortCut = "ta" ' Tamil
        If lang = "indonesian" Then LangShortCut = "id" ' Indonesian 
        If lang = "khmer" Then LangShortCut = "km" ' Khmer
        If lang = "mongolian" Then LangShortCut = "mn" ' Mongolian 
        If lang = "nepalese" Then LangShortCut = "ne" ' Nepalese, नेपाली 
        If lang = "pashtun" Then LangShortCut = "ps" ' Pashtun, پښتو
        If lang = "persian" Then LangShortCut = "fa" ' Persian, فارسی 
        If lang = "punjabi" Then LangShortCut = "pa" ' Punjabi, ਪੰਜਾਬੀ
        If lang = "thai" Then LangShortCut = "th" ' Thai 
        If lang = "vietnamese" Then LangShortCut = "vi" ' Vietnamese, tiếng Việt
        If lang = "white russian" Then LangShortCut = "be" ' Weißrussisch | Белорусский
        If lang = "swahili" Then LangShortCut = "sw" ' Swahili
        If lang = "telugu" Then LangShortCut = "te" ' telugu
        If lang = "xhosa" Then LangShortCut = "xh" ' xhosa
        If lang = "sindhi" Then LangShortCut = "sd" ' sindhi
        If lang = "singhalese" Then LangShortCut = "si" ' singhalese |  සිංහල
        If LangShortCut.Length = 0 Then
            LangShortCut = Left_(lang, 2)
        End If
    End Function

    ''' <summary>
    ''' Namen is expected as "Lastname, Firstname". The new entry is added to the patient's stored
    ''' history with today's date, after any copy of the same text is taken out of that history.
    ''' </summary>
    Public Sub addPatHistory(ByRef frm As Form1, ByVal Namen As String, ByVal addTxt As String)
        Dim s, t As String
        Dim strk As StammPatDataStrk

        Try
            strk = New StammPatDataStrk
            ' RTB2 serves as a converter: loading addTxt as RTF and reading Text gives the entry's
            ' plain text, which is used below to take out an earlier copy.
            frm.RTB2.Rtf = addTxt
            s = frm.RTB2.Text
            ' The first name is everything after the first comma, trimmed; without a comma InStr
            ' returns 0, so the whole of Namen becomes the first name.
            strk.Vorname = Trim(Mid_(Namen, InStr(Namen, ",") + 1, 0))
            strk.NachName = Trim(Span(Namen, ",", CompareMethod.Binary, 0, False, True, 1))
            ' The customer number is looked up by last and first name; when none is found, a
            ' master record is saved before the history is loaded by strk.KdNr.
            strk.KdNr = getMasterDataKdNr(strk.NachName, strk.Vorname, True)
            If strk.KdNr.Length = 0 Then
                SaveMasterData(strk, False)
            End If
            t = ModLANLETRA.loadRTBHistory(strk.KdNr)
            frm.RTB2.Rtf = t
            ' Date stamps of today are taken out of the history, together with the line break
            ' before them, so the same day never shows more than one stamp.
            frm.RTB2.Text = Replace(frm.RTB2.Text, vbCrLf & Now.Date & ": ", "")
            ' Taking out the entry's plain text keeps a repeated entry from being stored twice.
            frm.RTB2.Text = Replace(frm.RTB2.Text, s, "")
            frm.RTB2.SelectionStart = frm.RTB2.TextLength + 1
            ' The new date stamp and then addTxt are placed at the end of the text; setting
            ' SelectionStart past the end puts the caret at the end.
            frm.RTB2.SelectedText = vbCrLf & Now.Date & ": "
            frm.RTB2.SelectionStart = frm.RTB2.TextLength + 1
            frm.RTB2.SelectedRtf = addTxt
            t = frm.RTB2.Rtf
            ' The merged RTF replaces the stored history for that customer number.
            ModLANLETRA.saveRTBHistory(strk.KdNr, t)
        Catch ex As Exception
            WriteLog("modLANLETRA.addPatHistory: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Public Sub PrintPictureBox(ByRef pb As PictureBox)
        Try
            ' PicBox2Printer holds a picture of the box, as it shows, because the PrintPage
            ' handler draws from it; the box keeps its own image.
            PicBox2Printer = New PictureBox With {.Name = pb.Name}
            Dim Printer As Graphics = pb.CreateGraphics
            ' The bitmap has the box's size and takes its resolution from the box's Graphics,
            ' which is disposed as soon as the bitmap exists.
            Dim bmp As Bitmap = New Bitmap(pb.Width, pb.Height, Printer)
            Printer.Dispose()
            ' DrawToBitmap captures the box as it is rendered, including anything painted on it,
            ' not just its Image.
            pb.DrawToBitmap(bmp, New Rectangle(0, 0, pb.Width, pb.Height))
            PicBox2Printer.Image = bmp
            Dim pgdlg As PrintDialog
            pgdlg = New System.Windows.Forms.PrintDialog
            ' The dialog writes the chosen printer into the document's settings.
            pgdlg.Document = ModLANLETRA.printPicture
            If pgdlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                ModLANLETRA.printPicture.DocumentName = PicBox2Printer.Name
                ModLANLETRA.printPicture.Print()
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.PrintPictureBox: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each page of printPicture. HasMorePages is never set, so every print is one page.
    ''' </summary>
    Private Sub PrintImage(ByVal sender As Object, _
                              ByVal e As PrintPageEventArgs) Handles printPicture.PrintPage
        Try
            ' Remove Print Page Margins
            Dim NoMargins As New Drawing.Printing.Margins(0, 0, 0, 0)
            ModLANLETRA.printPicture.DefaultPageSettings.Margins = NoMargins
            ' The captured image is drawn at the page Graphics origin at its own size, with no
            ' scaling.
            e.Graphics.DrawImage(PicBox2Printer.Image, 0, 0)
        Catch ex As Exception
            WriteLog("ModLANLETRA.PrintImage: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Public Sub cmdNull__Click(ByRef frm As Form1)
        ' Any error is logged and Resume Next continues with the following statement, so a failed
        ' reset still reaches the refresh and the save-button update.
        On Error GoTo Err_
        WriteLog("Do Form1_cmdNull_Click", 1100)
        Dim amslDatNo As Integer = 0
        If (Not notChangeable) Then
            ' amslDatNo is 1 for the left eye and 2 for the right; if both boxes were checked the
            ' right eye wins, and with neither it stays 0.
            If (frm.LA.Checked) Then amslDatNo = 1
            If (frm.RA.Checked) Then amslDatNo = 2
            If (frm.CheckBox1.CheckState = CheckState.Unchecked) Then
                ' HR Amsler
                If WinKey(True) = "CTRL" Then
                    initAmslerBezier(frm, -1, -1, amslDatNo) : PDelim = "Patient:" : RDelim = "Remark:"
                    InitScotomaField(frm, scotoma_Meta, -1)
                Else
                    If Not (frm.cbHori.Checked And frm.cbVert.Checked) Then
                        ' In a one-line If the statements after the colon also belong to the
                        ' condition, so the edit line is cleared and the field reset only when
                        ' that box is checked.
                        If (frm.cbHori.Checked) Then LastEditLineH = 0 : initAmslerBezier(frm, 999, LastEditLine, 0)
                        If (frm.cbVert.Checked) Then LastEditLineV = 0 : initAmslerBezier(frm, LastEditLine, 999, 0)
                    Else
                        ' With both direction boxes checked, only the current metamorphopsia
                        ' scotoma, scotomaCur_Meta, is reset.
                        InitScotomaField(frm, scotoma_Meta, ModLANLETRA.scotomaCur_Meta)
                    End If
                End If
            Else
                ' Scotoma
                If WinKey(True) = "CTRL" Then
                    ' With CTRL held, the scotoma field is reset with -1; otherwise only the
                    ' current scotoma, scotomaCur, is reset.
                    InitScotomaField(frm, scotoma, -1)
                Else
                    InitScotomaField(frm, scotoma, ModLANLETRA.scotomaCur)
                End If
            End If
            HasChanged = True
            frm.PicB1.Refresh()
            ' With AutoSave the save button stays disabled; otherwise it follows HasChanged, which
            ' is True here.
            If AutoSave Then frm.cmdSave.Enabled = False Else frm.cmdSave.Enabled = HasChanged
        End If
        frm.Focus()
        Exit Sub
Err_:
        WriteLog("Form1.cmdNull_Click", logmode)
        WriteLog(Err.Description, logmode)
        Resume Next
    End Sub

    ' Wahl des linken Auges
    Public Sub LA__CheckedChanged(ByVal frm As Form1, ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo Err_
        Dim b As Boolean = False

        WriteLog("Do ModLANLETRA.LA__CheckedChanged", 1100)
        frm.ShowStatus()
        ' The swap runs only in the handler whose box has just become checked; for the box that
        ' was unchecked, only PicB1 is repainted.
        If (frm.LA.Checked) Then
            'Aktuelle Bezierfelder für rechtes Auge sichern
            Array.Copy(ModLANLETRA.AmslerBezierFeldH, ModLANLETRA.AmslerBezierFeldHrA, (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * 4)
            Array.Copy(ModLANLETRA.AmslerBezierFeldV, ModLANLETRA.AmslerBezierFeldVrA, (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * 4)
            Array.Copy(ModLANLETRA.scotoma, ModLANLETRA.scotomaRA, ModLANLETRA.scotoma.Length)
            Array.Copy(ModLANLETRA.scotoma_Meta, ModLANLETRA.scotomaRA_Meta, ModLANLETRA.scotoma_Meta.Length)
            'Bezierfelder für linkes Auge kopieren
            Array.Copy(ModLANLETRA.AmslerBezierFeldHlA, ModLANLETRA.AmslerBezierFeldH, (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * 4)
            Array.Copy(ModLANLETRA.AmslerBezierFeldVlA, ModLANLETRA.AmslerBezierFeldV, (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * 4)
            Array.Copy(ModLANLETRA.scotomaLA, ModLANLETRA.scotoma, ModLANLETRA.scotoma.Length)
            Array.Copy(ModLANLETRA.scotomaLA_Meta, ModLANLETRA.scotoma_Meta, ModLANLETRA.scotoma_Meta.Length)
            ' The invert checkbox takes the left eye's stored state, except while printing.
            If (Not ModLANLETRA.printActive) Then frm.CheckBox2.Checked = ModLANLETRA.CurrentInversStateLA
        End If
        ' If the selected level-2 node's text contains St(46) followed by dDelim, selection moves
        ' to the next sibling and the form is not refreshed here; any other selection, or none,
        ' refreshes the whole form.
        If (frm.LA.Checked) Then
            If (Not IsNothing(frm.TreeView1.SelectedNode)) Then
                If frm.TreeView1.SelectedNode.Level = 2 Then
                    If InStr(frm.TreeView1.SelectedNode.Text, St(46) & dDelim) > 0 Then
                        frm.TreeView1.SelectedNode = frm.TreeView1.SelectedNode.NextNode
                    Else
                        b = True
                    End If
                Else
                    b = True
                End If
            Else
                b = True
            End If
            If b Then frm.Refresh()
        End If
        ' PicB1 is repainted on every call, whichever box changed.
        frm.PicB1.Refresh()
        Exit Sub
Err_:
        WriteLog("ModLANLETRA.LA__CheckedChanged: " & Err.Description, logmode)
        Resume Next
    End Sub

    ' Wahl des rechten Auges 
    Public Sub RA__CheckedChanged(ByVal frm As Form1, ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo Err_
        Dim b As Boolean = False

        WriteLog("Do ModLANLETRA.RA__CheckedChanged", 1100)
        frm.ShowStatus()
        ' This mirrors LA__CheckedChanged: the working arrays are saved into the left-eye copies
        ' before the right-eye copies are loaded.
        If (frm.RA.Checked) Then
            'Aktuelle Bezierfelder für linkes Auge sichern
            Array.Copy(ModLANLETRA.AmslerBezierFeldH, ModLANLETRA.AmslerBezierFeldHlA, (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * 4)
            Array.Copy(ModLANLETRA.AmslerBezierFeldV, ModLANLETRA.AmslerBezierFeldVlA, (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * 4)
            Array.Copy(ModLANLETRA.scotoma, ModLANLETRA.scotomaLA, ModLANLETRA.scotoma.Length)
            Array.Copy(ModLANLETRA.scotoma_Meta, ModLANLETRA.scotomaLA_Meta, ModLANLETRA.scotoma_Meta.Length)
            'Bezierfelder für rechtes Auge kopieren
            Array.Copy(ModLANLETRA.AmslerBezierFeldHrA, ModLANLETRA.AmslerBezierFeldH, (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldH) + 1) * 4)
            Array.Copy(ModLANLETRA.AmslerBezierFeldVrA, ModLANLETRA.AmslerBezierFeldV, (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * (UBound(ModLANLETRA.AmslerBezierFeldV) + 1) * 4)
            Array.Copy(ModLANLETRA.scotomaRA, ModLANLETRA.scotoma, ModLANLETRA.scotoma.Length)
            Array.Copy(ModLANLETRA.scotomaRA_Meta, ModLANLETRA.scotoma_Meta, ModLANLETRA.scotoma_Meta.Length)
            If (Not ModLANLETRA.printActive) Then frm.CheckBox2.Checked = ModLANLETRA.CurrentInversStateRA
        End If
        If (frm.RA.Checked) Then
            If (Not IsNothing(frm.TreeView1.SelectedNode)) Then
                If frm.TreeView1.SelectedNode.Level = 2 Then
                    ' The right eye moves selection to the previous sibling when the level-2
                    ' node's text contains St(47) followed by dDelim.
                    If InStr(frm.TreeView1.SelectedNode.Text, St(47) & dDelim) > 0 Then
                        frm.TreeView1.SelectedNode = frm.TreeView1.SelectedNode.PrevNode
                    Else
                        b = True
                    End If
                Else
                    b = True
                End If
            Else
                b = True
            End If
            If b Then frm.Refresh()
        End If
        frm.PicB1.Refresh()
        Exit Sub
Err_:
        WriteLog("ModLANLETRA.RA__CheckedChanged: " & Err.Description, logmode)
        Resume Next
    End Sub

End Module
