' Writes the current Amsler grid and scotoma results for both eyes to an encrypted file and
' updates the patient tree, usage counters and remark history. Joins two files with a delimiter,
' and writes RSA-encrypted text to a file. SaveFile copies the working grid into the left-eye
' and/or right-eye arrays, then serialises both eyes into a byte buffer. It appends a text trailer
' with the remark and flags, AES-encrypts the result, and writes it after a plain five-byte
' header. The module flags saveActive, loadActive and bDrawScotom keep SaveFile from running while
' another save, load or scotoma drawing is in progress.
Imports System.IO
Partial Module ModLANLETRA
    'Punkte, die das Scotom berühren

    Public Function SaveFile(ByRef frm As Form1, Optional ByVal cmbPatText As String = "", Optional ByVal FiNaNoDialog As String = "", Optional ByVal KillExistFile As Boolean = True, Optional ByVal bUpdateTreeView As Boolean = False, Optional ByVal PatientenName As String = "", Optional ByVal ArrayCopy As Boolean = True, Optional ByVal FileDate As String = "", Optional ByVal otherkeyword As Boolean = False) As Boolean
        ' Returns False without changing anything while another save, a load or scotoma drawing is
        ' running, or when an earlier result is shown (notChangeable) and today's file would be written.
        If (saveActive) Or (loadActive) Or (bDrawScotom) Or (notChangeable And FiNaNoDialog.Length = 0) Then Return False
        ' Calibration mode reports success without writing anything, and without touching
        ' saveActive or the Save button.
        If CalibrationMode Then Return True
        saveActive = True
        Dim R(), Rr() As Byte
        Dim res() As Byte
        Dim n() As Byte
        Dim count As Integer
        Dim nResult As Integer
        Dim FileLen As Integer
        Dim x, y As Integer
        Dim z As Integer
        Dim FP As Byte
        Dim i As Integer
        Dim ResultPath, DateStr As String
        Dim res_Str As String
        Dim rstr As String
        Dim tmpCodePage As CodePages
        Dim mycmbPat As String
        Dim tmpStammRecord As StammPatDataStrk
        Dim cNow As DateTime
        Dim AccMsg As String
        Dim n0 As Integer
        Dim SaveFileOK As Boolean = False
        ReDim n(2)
        count = 0
        x = 0
        y = 0
        FP = 0
        z = 0
        mycmbPat = ""
        ' The global code page is switched to UTF-8 for the whole save; the value saved here is
        ' put back near the end and in the patient-dialog cancel branch.
        tmpCodePage = codepg
        codepg = CodePages.UTF8
        ResultPath = ""
        DateStr = CStr(Now())
        res_Str = ""
        rstr = ""
        tmpStammRecord = initStammPatData()
        RTBTxtChanged = False
        Dim SaveDialog As New SaveFileDialog
        ' The grid size at entry is kept in nResult, written into the file trailer and assigned
        ' back to AnzFelder before returning.
        nResult = AnzFelder
        ' Save stays disabled while the save runs; its final state is set again from HasChanged
        ' and AutoSave at the end.
        frm.cmdSave.Enabled = False
        Try
            If AvailFunct(0) Then
                ' With UserVersion "P" and no patient entered, a patient dialog must supply a
                ' name; an empty answer restores the code page and Save button, clears saveActive
                ' and returns False.
                If (UserVersion = "P") And (frm.cmbPatient.Text.Length = 0) Then
                    Dim frmPat As New frmPatient
                    frmPat.formUse = 1
                    frmPat.ShowDialog(frm)
                    cmbPatText = frmPat.strResult
                    frmPat = Nothing
                    If cmbPatText.Length > 0 Then
                        frm.cmbPatient.Text = cmbPatText
                    Else
                        codepg = tmpCodePage
                        frm.cmdSave.Enabled = ModLANLETRA.HasChanged And Not AutoSave
                        saveActive = False
                        Return False
                    End If
                End If
                ' Unless otherkeyword is set, aesKey is rebuilt from the key file MyAESTresor,
                ' decrypted with strAesKey. Otherwise aesKey keeps whatever value it already had.
                If (Not otherkeyword) AndAlso (FileEx(MyAESTresor)) Then                'decrypt AES
                    Dim decTmp As String = clsCrypto.DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray(strAesKey, CodePages.UTF8), 256)
                    aesKey = TextString2ByteArray(decTmp, CodePages.UTF8)
                End If
                ' An explicit PatientenName overrides the combo box; either way cmbPatText ends up
                ' as the name written into the file trailer.
                If PatientenName.Length > 0 Then
                    frm.cmbPatient.Text = PatientenName
                    cmbPatText = PatientenName
                Else
                    cmbPatText = frm.cmbPatient.Text
                End If
                RDelim = "Remark:"
                PDelim = "Patient:"
                If UserVersion = "P" Then
                    ' Only the "P" version looks up the master record; for other versions
                    ' tmpStammRecord stays as initStammPatData returned it, and its KdNr is what
                    ' goes into the file and the tree tag.
                    tmpStammRecord = GetNamesFromStamm(cmbPatText)
                End If
                If ArrayCopy Then               'for Checkin
                    'Aktuelles Auge in ein anderes Auge schreiben
                    If frm.LA.Checked Then
                        ' The element count (UBound+1)² × 4 assumes the grid arrays are square in
                        ' their first two dimensions with four entries in the third. This matches
                        ' the x, y, z 0..3 indexing used by the write loops below. When both eye
                        ' boxes are checked, the same working grid is copied into both eyes.
                        Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldH, 1) + 1) * (UBound(AmslerBezierFeldH, 1) + 1) * 4)
                        Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldV, 1) + 1) * (UBound(AmslerBezierFeldV, 1) + 1) * 4)
                        Array.Copy(scotoma, scotomaLA, scotoma.Length)
                        Array.Copy(scotoma_Meta, scotomaLA_Meta, scotoma_Meta.Length)
                    End If
                    If frm.RA.Checked Then
                        Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldH, 1) + 1) * (UBound(AmslerBezierFeldH, 1) + 1) * 4)
                        Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldV, 1) + 1) * (UBound(AmslerBezierFeldV, 1) + 1) * 4)
                        Array.Copy(scotoma, scotomaRA, scotoma.Length)
                        Array.Copy(scotoma_Meta, scotomaRA_Meta, scotoma_Meta.Length)
                    End If
                End If
                ' Expected binary size is 64 bytes per cell per eye, plus three 16-byte blocks,
                ' plus 20 bytes per scotoma row in each of four tables. For AnzFelder = 10 and
                ' scotomaMax = 10 this is 6400 + 16 + 16 + 6400 + 16 + 200 + 200 + 200 + 200 =
                ' 13648 bytes, exactly what the loops fill.
                FileLen = ((AnzFelder * AnzFelder * 4 * 2) * 4 * 2) + 16 + 16 + ((AnzFelder * AnzFelder * 4 * 2) * 4 * 2) + 16 + (20 * (scotomaMax - 0) * 2) + (20 * (scotomaMax - 0) * 2)
                If FiNaNoDialog.Length = 0 Then
                    ' tmpAsk is always MsgBoxResult.Yes, so when no path is passed the name always
                    ' comes from GetProfSaveFileName and an existing file is overwritten.
                    Dim tmpAsk As Integer = MsgBoxResult.Yes
                    If tmpAsk = MsgBoxResult.Cancel Then
                        saveActive = False
                        Return True
                    ElseIf tmpAsk = MsgBoxResult.Yes Then
                        ' GetProfSaveFileName builds the file name from the patient text; an empty
                        ' result means nothing is written further down.
                        ResultPath = GetProfSaveFileName(frm, True, frm.cmbPatient.Text, DateTime.MinValue)
                        KillExistFile = True
                    Else
                        'SaveFile Normal
                        SaveDialog.FileName = GetProfSaveFileName(frm, False, frm.cmbPatient.Text, DateTime.MinValue)
                        SaveDialog.Filter = stdFileFilter
                        SaveDialog.RestoreDirectory = True
                        SaveDialog.OverwritePrompt = False
                        If SaveDialog.ShowDialog = DialogResult.OK Then
                            ResultPath = SaveDialog.FileName
                        End If
                    End If
                Else
                    ' A caller-supplied path skips name generation and the dialog; KillExistFile
                    ' then decides whether an existing file is replaced.
                    ResultPath = FiNaNoDialog
                End If
                ScreenMousePointer(frm, MousePointer.hourglass)                    'MousePointer setzen, hourglass (Sanduhr)
                If ResultPath.Length > 0 Then                       'nur, wenn nicht <abbrechen> oder das Filedialog-Fenster mit Kreuz geschlossen wurde
                    ' Runs of blanks collapse to one, so "a   b" becomes "a  b" and then "a b"
                    ' before the name is used.
                    While InStr(ResultPath, "  ") > 0                     'solange doppelte Blanks vorhanden sind
                        ResultPath = Replace(ResultPath, "  ", " ")
                    End While
                    frm.Text = MyShortTitle & MinusDelim & GetFileName(ResultPath, False, "\", False, 0)
                    If Not KillExistFile Then           'Sichern, aber nicht überschreiben:
                        If FileEx(ResultPath) Then
                            ' When overwriting is not allowed and the file exists,
                            ' AddLfdNr2Filename derives a different name with a running number and
                            ' "_" separator.
                            ResultPath = AddLfdNr2Filename(ResultPath, 3, 1, "_", "")
                        End If
                    End If
                    ' A file that does not exist yet always causes a tree update, unless
                    ' otherkeyword is set; for an existing file the caller's flag stands.
                    If Not FileEx(ResultPath) And otherkeyword = False Then bUpdateTreeView = True
                    ' SaveDialog.FileName carries the final path to WriteAllBytes even when no
                    ' dialog was shown.
                    SaveDialog.FileName = ResultPath
                    res = New Byte(FileLen - 1) {}
                    If ignoreNetwork = False Then clsNetwork.fileUnLock(ResultPath)
                    ' Header and payload are gathered in memory; the file is only written once
                    ' both are complete, so a failure on the way leaves an existing file as it was.
                    Dim output As New IO.MemoryStream()
                    ' The five-byte header is not encrypted. It holds the second and third
                    ' characters of stdFileExt, the format character, and AnzFelder as two hex
                    ' digits.
                    n(0) = Asc(Mid(stdFileExt, 2, 1))        'Date "0"
                    n(1) = Asc(Mid(stdFileExt, 3, 1))        'Date "1"
                    n(2) = AscW(aktuellesFileFormat)         'Date "2"
                    ReDim Preserve n(4)
                    ' High and low nibble of the grid size as ASCII hex digits: AnzFelder = 20
                    ' gives Int(20/16) = 1, written "1", and 20 − 16 = 4, written "4", so the
                    ' header reads "14". Only values below 256 fit two digits.
                    n(3) = Asc(Hex(Int(AnzFelder / 16)))                            'Date "3"
                    n(4) = Asc(Hex(Int(AnzFelder - Int(AnzFelder / 16) * 16)))                    'Date "4"
                    count = 0                                                               'Ergebniscounter für R
                    ' FP = 1 writes the left eye and FP = 2 the right, so a reader must expect the
                    ' left-eye block first.
                    For FP = 1 To 2
                        For y = 0 To AnzFelder - 1
                            For x = 0 To AnzFelder - 1
                                For z = 0 To 3
                                    If FP = 1 Then
                                        ' For each cell, taken row by row (y outer, x inner), and
                                        ' each of its four points, the order is H.X, H.Y, V.X,
                                        ' V.Y. Each value is 4 bytes in the machine's byte order,
                                        ' giving 16 bytes per point.
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldHlA(x, y, z).X)
                                    Else
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldHrA(x, y, z).X)
                                    End If
                                    For i = 0 To 3
                                        res(count) = R(i)
                                        count = count + 1
                                    Next
                                    If FP = 1 Then
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldHlA(x, y, z).Y)
                                    Else
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldHrA(x, y, z).Y)
                                    End If
                                    For i = 0 To 3
                                        res(count) = R(i)
                                        count = count + 1
                                    Next
                                    If FP = 1 Then
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldVlA(x, y, z).X)
                                    Else
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldVrA(x, y, z).X)
                                    End If
                                    For i = 0 To 3
                                        res(count) = R(i)
                                        count = count + 1
                                    Next
                                    If FP = 1 Then
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldVlA(x, y, z).Y)
                                    Else
                                        R = System.BitConverter.GetBytes(AmslerBezierFeldVrA(x, y, z).Y)
                                    End If
                                    For i = 0 To 3
                                        res(count) = R(i)
                                        count = count + 1
                                    Next
                                Next
                            Next
                        Next
                        ' With z running 0 to 3, this block writes scotoma(0,0) to scotoma(0,3) of
                        ' the current eye, 16 bytes, one of the 16-byte terms in FileLen.
                        For z = 0 To 3
                            R = System.BitConverter.GetBytes(0)
                            Select Case z
                                Case 0
                                    If FP = 1 Then
                                        R = System.BitConverter.GetBytes(scotomaLA(0, 0))
                                    Else
                                        R = System.BitConverter.GetBytes(scotomaRA(0, 0))
                                    End If
                                Case 1
                                    If FP = 1 Then
                                        R = System.BitConverter.GetBytes(scotomaLA(0, 1))
                                    Else
                                        R = System.BitConverter.GetBytes(scotomaRA(0, 1))
                                    End If
                                Case 2
                                    If FP = 1 Then
                                        R = System.BitConverter.GetBytes(scotomaLA(0, 2))
                                    Else
                                        R = System.BitConverter.GetBytes(scotomaRA(0, 2))
                                    End If
                                Case 3
                                    If FP = 1 Then
                                        R = System.BitConverter.GetBytes(scotomaLA(0, 3))
                                    Else
                                        R = System.BitConverter.GetBytes(scotomaRA(0, 3))
                                    End If
                                Case 4
                                    R = System.BitConverter.GetBytes(AFeldDim)
                                Case 5
                                    R = System.BitConverter.GetBytes(AFeldDim)
                                Case 6
                                    R = System.BitConverter.GetBytes(AnzFelder)
                                Case 7
                                    R = System.BitConverter.GetBytes(CInt(AmslerDegree * 10))
                            End Select
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                        Next
                        ' Each of scotomaMax rows contributes its five columns as 4-byte values,
                        ' 20 bytes per row. With scotomaMax = 10 that is 200 bytes per eye.
                        For z = 0 To scotomaMax - 1
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA(z, 0))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA(z, 0))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA(z, 1))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA(z, 1))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA(z, 2))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA(z, 2))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA(z, 3))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA(z, 3))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA(z, 4))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA(z, 4))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                        Next
                        ' The meta table follows the scotoma table in the same row-by-row,
                        ' five-column layout.
                        For z = 0 To scotomaMax - 1
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA_Meta(z, 0))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA_Meta(z, 0))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA_Meta(z, 1))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA_Meta(z, 1))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA_Meta(z, 2))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA_Meta(z, 2))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA_Meta(z, 3))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA_Meta(z, 3))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                            If FP = 1 Then
                                R = System.BitConverter.GetBytes(scotomaLA_Meta(z, 4))
                            Else
                                R = System.BitConverter.GetBytes(scotomaRA_Meta(z, 4))
                            End If
                            For i = 0 To 3
                                res(count) = R(i)
                                count = count + 1
                            Next
                        Next
                    Next
                    ' After both eyes, a 16-byte trailer holds AFeldDim twice, the grid size kept
                    ' at entry, and AmslerDegree × 10 rounded by CInt. For example, 2.5 becomes
                    ' 25.
                    For z = 4 To 7
                        R = System.BitConverter.GetBytes(0)
                        Select Case z
                            Case 0
                                If FP = 1 Then
                                    R = System.BitConverter.GetBytes(scotomaLA(0, 0))
                                Else
                                    R = System.BitConverter.GetBytes(scotomaRA(0, 0))
                                End If
                            Case 1
                                If FP = 1 Then
                                    R = System.BitConverter.GetBytes(scotomaLA(0, 1))
                                Else
                                    R = System.BitConverter.GetBytes(scotomaRA(0, 1))
                                End If
                            Case 2
                                If FP = 1 Then
                                    R = System.BitConverter.GetBytes(scotomaLA(0, 2))
                                Else
                                    R = System.BitConverter.GetBytes(scotomaRA(0, 2))
                                End If
                            Case 3
                                If FP = 1 Then
                                    R = System.BitConverter.GetBytes(scotomaLA(0, 3))
                                Else
                                    R = System.BitConverter.GetBytes(scotomaRA(0, 3))
                                End If
                            Case 4
                                R = System.BitConverter.GetBytes(AFeldDim)
                            Case 5
                                R = System.BitConverter.GetBytes(AFeldDim)
                            Case 6
                                R = System.BitConverter.GetBytes(nResult)
                            Case 7
                                R = System.BitConverter.GetBytes(CInt(AmslerDegree * 10))
                        End Select
                        For i = 0 To 3
                            res(count) = R(i)
                            count = count + 1
                        Next
                    Next
                    If Not output Is Nothing Then
                        Rr = res
                        FileLen = Len(PDelim & cmbPatText & RDelim & frm.RTB1.Rtf & MDelim & MetaGemessenRA & MetaGemessenLA & ScotomGemessenRA & ScotomGemessenLA & MetaMarkRA & MetaMarkLA & getCurrentState(CurrentInversStateRA) & getCurrentState(CurrentInversStateLA) & CusDelim & tmpStammRecord.KdNr)
                        res = New Byte(FileLen - 1) {}     'Append Remark-String
                        res_Str = frm.RTB1.Rtf
                        RTBTxtChanged = False
                        ' A remark equal to the placeholder St(25) is cleared so it is not stored.
                        ' The RTF taken at 370 is put back right after encoding, so the visible
                        ' text is unchanged.
                        If frm.RTB1.Text = St(25) Then frm.RTB1.Text = ""
                        ' The text trailer, encoded with the default code page, holds these parts
                        ' in order: patient name, remark RTF, the measured/marked flags, the
                        ' inversion states of both eyes, and the customer number. They are
                        ' separated by the P, R, M and Cus delimiters, and the binary block comes
                        ' directly before it.
                        res = TextString2ByteArray(PDelim & cmbPatText & RDelim & frm.RTB1.Rtf & MDelim & MetaGemessenRA & MetaGemessenLA & ScotomGemessenRA & ScotomGemessenLA & MetaMarkRA & MetaMarkLA & getCurrentState(CurrentInversStateRA) & getCurrentState(CurrentInversStateLA) & CusDelim & tmpStammRecord.KdNr, CodePages._Default)
                        frm.RTB1.Rtf = res_Str
                        Rr = ByteArrayAppend(Rr, res)          'Textstring anhängen
                        res = Nothing
                        If base64cvn = False Then
                            ' The combined binary and text buffer is turned into a string, either
                            ' directly via the default code page or as Base64 when base64cvn is
                            ' set. That string is then AES-256 encrypted with aesKey, and the
                            ' reader has to use the same choice to decode it.
                            Rr = clsCrypto.EncryptStringToBytes_Aes(ByteArray2TextString(Rr, 1, CodePages._Default), aesKey, 256)
                        Else
                            Rr = clsCrypto.EncryptStringToBytes_Aes(Convert.ToBase64String(Rr, Base64FormattingOptions.None), aesKey, 256)
                        End If
                        ' Header first, then the ciphertext; both go to disk in a single
                        ' WriteAllBytes that creates or replaces the file.
                        output.Write(n, 0, n.Length)                       'Dateikopf=n() schreiben
                        output.Write(Rr, 0, Rr.Length)                     'Binary ByteArray() schreiben
                        IO.File.WriteAllBytes(SaveDialog.FileName, output.ToArray())
                        If FileDate.Length > 0 Then
                            ' All three timestamps are set to FileDate. CDate parses it with the
                            ' current culture, and an unparsable value throws after the file is
                            ' already written, so the method reports False.
                            System.IO.File.SetCreationTime(ResultPath, CDate(FileDate))
                            System.IO.File.SetLastAccessTime(ResultPath, CDate(FileDate))
                            System.IO.File.SetLastWriteTime(ResultPath, CDate(FileDate))
                        End If
                        ' Results are recalculated for eye 1 (left) and eye 2 (right) from the
                        ' arrays that were just saved.
                        CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, frm.TreeView1, False, False, 1)
                        CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, frm.TreeView1, False, False, 2)
                        SaveFileOK = True
                        Rr = Nothing
                        ' The "S" version never updates the tree, whatever the caller asked for.
                        If UserVersion = "S" Then bUpdateTreeView = False
                        If bUpdateTreeView Then             'Nur bei Save-Aktion Treeview updaten, nicht bei Set-Aktion

                            ' The tree is locked for network use here and always unlocked in the
                            ' Finally block, even when no lock was taken.
                            Call lockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
                            Dim treeNodeExists, treeNodeDateExists As Boolean
                            Dim node As System.Windows.Forms.TreeNode
                            treeNodeExists = False
                            treeNodeDateExists = False
                            Call cmbPatAdd(frm, cmbPatText)
                            frm.cmbPatient.Refresh()
                            If (AutoSave) Then DateStr = Span(DateStr, " ", CompareMethod.Binary, 0, False, True, 1)
                            ' From here on cmbPatText holds the masked name, which is also what
                            ' addPatHistory receives at the end.
                            If MaskPatName Then cmbPatText = MaskAText(cmbPatText, 2, -1, "*")
                            ' Top-level nodes are patients, identified by the KdNr in their Tag.
                            ' Child nodes are saves, matched here by the date text occurring in
                            ' their label.
                            For count = 0 To frm.TreeView1.Nodes.Count - 1                           'Ist Pat schon im TreeView als oberster Level vorhanden?
                                If IsNothing(frm.TreeView1.Nodes(count).Tag) = False Then            'ist patID vorhanden?
                                    If frm.TreeView1.Nodes(count).Tag.ToString() = tmpStammRecord.KdNr Then     'PatientenID vorhanden?
                                        For n0 = 0 To frm.TreeView1.Nodes.Item(count).Nodes.Count - 1   'Name bereits vorhanden, sind es auch die Daten?
                                            If InStr(frm.TreeView1.Nodes(count).Nodes(n0).Text, DateStr) > 0 Then 'hier ist man im Namensbaum
                                                'das aktuelle Datum existiert schon
                                                If AutoSave Then
                                                    If FileDate.Length > 0 Then
                                                        frm.TreeView1.Nodes(count).Nodes(n0).Text = FileDate
                                                    Else
                                                        frm.TreeView1.Nodes(count).Nodes(n0).Text = CStr(Now)
                                                    End If
                                                Else                                                'oder -> manueller Save, Doubletten raus
                                                    frm.TreeView1.Nodes(count).Nodes(n0).Remove()
                                                End If
                                                treeNodeDateExists = True
                                                Exit For
                                            End If
                                        Next
                                        treeNodeExists = True
                                        ' A new save entry is added for every manual save, and for
                                        ' an automatic save only when no entry for the date was
                                        ' found.
                                        If ((AutoSave = False) Or (treeNodeDateExists = False)) Then
                                            AddInfo2Treeview(frm, frm.TreeView1, ResultPath, cmbPatText)
                                        End If
                                    End If
                                    If treeNodeExists Then Exit For                             'Name ist jetzt auf jeden Fall im Baum, also gleich wieder raus
                                End If
                            Next
                            ' If no node has this patient's KdNr, a new top-level node is created
                            ' with the (possibly masked) name and tagged with KdNr before the save
                            ' entry is added.
                            If treeNodeExists = False Then                                           'PatName und ID im TreeView eintragen, weil nicht vorhanden
                                node = frm.TreeView1.Nodes.Add(cmbPatText)
                                node.Tag = tmpStammRecord.KdNr
                                AddInfo2Treeview(frm, frm.TreeView1, ResultPath, cmbPatText)
                            End If
                        End If
                    End If
                    ' HasChanged is cleared only when a path was available; an exception jumps
                    ' past this, leaving pending changes flagged.
                    HasChanged = False
                End If
            End If
        Catch ex As IOException
            SaveFileOK = False
            WriteLog("error in Amsler.SaveFile: " & ex.Message, logmode, Err.Number, 0, True)
        Catch ex As Exception
            SaveFileOK = False
            WriteLog("error in Amsler.SaveFile: " & ex.Message, logmode, Err.Number, 0, True)
        Finally
            ' Runs on success, exceptions and the early paths inside Try alike, so the tree is
            ' never left locked.
            Call unlockNetTreeview(frm.TreeView1, frm.ImageList1, 20)                       'Auf jeden Fall freischalten
        End Try
        cNow = DateTime.Now
        DateStr = cNow.ToString("yyyyMMdd")
        AccMsg = ""
        ' Accounting runs after the Try block on every call that got past the entry checks,
        ' whether or not the file was written.
        If noAbrechnung = False Then                                                     'noAbrechnung=false=mit Abrechnung arbeiten
            ' The stored signature is the hash of AccFile; an empty signature marks the data as
            ' verified, and a hash mismatch marks it as not verified.
            Dim acc_verified As String = ReadFromIniFile(iniFile, "Accounting", "Signatur", "", IniRetVal.Text, "mellano", 0)
            If acc_verified.Length = 0 Then Call WriteToIniFile(iniFile, "Accounting", "verified", "true", 3, False, "mellano", 0)
            If clsCrypto.chkFileHash(ModLANLETRA.AccFile, acc_verified) = True Then
                'Datei ist ok
            Else
                'Datei wurde verändert
                WriteToIniFile(iniFile, "Accounting", "verified", "false", 3, False, "mellano", 0)
            End If
            ' SaveCount is incremented and today's date, formatted as yyyyMMdd, is recorded.
            Dim AnzSave As Integer = CInt(ReadFromIniFile(iniFile, "Accounting", "SaveCount", "0", IniRetVal.ZahlLong, "", 0))
            WriteToIniFile(iniFile, "Accounting", "SaveCount", CStr(AnzSave + 1), 3, False, "", 0)
            WriteToIniFile(iniFile, "Accounting", "CountDate", DateStr, 3, False, "", 0)
            ' Each save adds a key of the form date_KdNr under the user-and-host section, with the
            ' UTC time as HH:mm as its value.
            WriteToIniFile(AccFile, CurrentUserAndHost, DateStr & "_" & tmpStammRecord.KdNr, cNow.ToUniversalTime.ToString("HH:mm"), 3, False, "", 8)
            ' The signature is recomputed after the new entry is written. Hashing before the entry
            ' would make the next check at 458 fail.
            WriteToIniFile(iniFile, "Accounting", "Signatur", clsCrypto.crtFileHash(ModLANLETRA.AccFile), 3, False, "mellano", 0)
        End If
        ' The remark goes into the patient history unless it is still the placeholder text.
        If frm.RTB1.Text <> St(25) Then           'save the remark only on a changed remark
            Call addPatHistory(frm, cmbPatText, frm.RTB1.Rtf)
        End If
        ' The code page, grid size and busy flag are restored. The Save button follows HasChanged
        ' but always stays off under AutoSave.
        codepg = tmpCodePage
        RTBTxtChanged = True
        AnzFelder = nResult
        saveActive = False
        RTBTxtChanged = True
        frm.cmdSave.Enabled = ModLANLETRA.HasChanged
        If AutoSave = True Then frm.cmdSave.Enabled = False
        ScreenMousePointer(frm, MousePointer.normal)
        Return SaveFileOK
    End Function

    ''' <summary>
    ''' The text is RSA-encrypted with the given public key and written as bytes in the default code
    ''' page.
    ''' </summary>
    Public Sub SavePwd(ByVal FileName As String, ByVal DoctorsPublicKey As String, ByVal content As String)
        content = crypt.RSAEncryptMessage(content, DoctorsPublicKey, False)
        PutFileBinary(FileName, TextString2ByteArray(content, CodePages._Default), True)
    End Sub

    Public Function AssembleFiles(ByVal FirstFile As String,
                              ByVal SecondFile As String,
                              ByVal OutputFile As String) As Boolean
        Dim AssembleFilesOk As Boolean = False
        Try
            ' The separator is MyDeli repeated five times, encoded as UTF-8 and placed between the
            ' two files' bytes.
            Dim strDelimiter As String = MyDeli & MyDeli & MyDeli & MyDeli & MyDeli
            Dim bDelimiter() As Byte = TextString2ByteArray(strDelimiter, CodePages.UTF8)
            ' Output is first file, then separator, then second file, written in one call.
            Dim Array1() As Byte = GetFileBinary(FirstFile)
            Dim Array2() As Byte = GetFileBinary(SecondFile)

            Dim A1 As Byte() = ByteArrayAppend(Array1, bDelimiter)
            Dim A2 As Byte() = ByteArrayAppend(A1, Array2)
            PutFileBinary(OutputFile, A2, True)
            AssembleFilesOk = True
        Catch ex As Exception
            AssembleFilesOk = False
        End Try
        Return AssembleFilesOk
    End Function

End Module
