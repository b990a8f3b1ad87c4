Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' General helpers of the program: log, ini files, files and folders, text and byte
''' conversions, message box, tree view storage, registry, printers and screen.
''' </summary>
Public Module BasicFunc
    Public Enum CodePages
        UTF7
        UTF8
        Unicode
        iso_8859_1
        ANSI
        ASCII
        CP437
        UTF32
        _Default
    End Enum
    ''' <summary>Type of the value ReadFromIniFile returns.</summary>
    Public Enum IniRetVal
        Text
        Logisch
        ZahlInt
        ZahlLong
        ZahlDouble
        eMailString
    End Enum
    ''' <summary>Write modes passed to WriteToIniFile; every value is written as a text line.</summary>
    Public Enum IniWriteTyp
        unicod
    End Enum
    Public Enum IniType
        Text
    End Enum
    Public Enum MousePointer
        normal
        hourglass
    End Enum
    Public Enum ArbeiteMit
        Lesen
        Schreiben
    End Enum
    Public Enum FilesOrDirs
        Files
    End Enum
    ''' <summary>SortNodes mode: unsorted compares the node texts only; any other value compares
    ''' texts that read as dates by date.</summary>
    Public Enum Sortop
        unsorted
    End Enum
    Public Enum USER_Infos
        BenutzerName
    End Enum

    Public logmode As Integer = 0
    Public LogFileName As String = ""
    ''' <summary>Writer of the log file; WriteLog opens it, Form1 closes it at the end.</summary>
    Public wa As StreamWriter = StreamWriter.Null
    Public iniFile As String = ""
    Public Abbruch As Boolean = False
    Public dDelim As String = " | "
    Public deciDelim As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Public dataDelim As String = ";"
    Public MyDeli As String = ChrW(&HFFFA)
    Public codepg As CodePages = CodePages.UTF8
    Public TempDir As String = ""
    ''' <summary>Windows version as major * 100000 + minor * 10000 + build (6.2.9200 gives 629200). Off
    ''' Windows it is 0: there the wheel goes to the focused control, as before Windows 10, and the form
    ''' hands it on to the grid (lWinOSThres).</summary>
    Public lWinOs As Long = If(Environment.OSVersion.Platform <> PlatformID.Win32NT, 0, Environment.OSVersion.Version.Major * 100000L + Environment.OSVersion.Version.Minor * 10000L + Math.Max(Environment.OSVersion.Version.Build, 0))
    Public EigeneDateienPfad As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & Path.DirectorySeparatorChar
    Public right2left As Boolean = False
    Public CurrLanguage As String = ""
    Public help_ext As String = ""
    Public mellanoFont As New Font("Microsoft Sans Serif", 9)
    Public mellanoFontBold As New Font("Microsoft Sans Serif", 9, FontStyle.Bold)
    Public mellanoFontBig As New Font("Microsoft Sans Serif", 14)
    Public app4eyesFont As New Font("Microsoft Sans Serif", 9)
    Public app4eyesFontBold As New Font("Microsoft Sans Serif", 9, FontStyle.Bold)
    Private ReadOnly logLock As New Object

    ''' <summary>
    ''' Appends a time-stamped line to LogFileName when level is not above logmode. Never throws.
    ''' </summary>
    Public Sub WriteLog(msg As String, Optional level As Integer = 0, Optional errNo As Integer = 0, Optional unused As Integer = 0, Optional withTime As Boolean = True)
        If level > logmode OrElse String.IsNullOrEmpty(LogFileName) Then Return
        SyncLock logLock
            Try
                If wa Is StreamWriter.Null OrElse wa Is Nothing OrElse wa.BaseStream Is Nothing Then
                    wa = New StreamWriter(LogFileName, True, New UTF8Encoding(False)) With {.AutoFlush = True}
                End If
                wa.WriteLine(If(withTime, Now.ToString("yyyy-MM-dd HH:mm:ss") & " ", "") & msg & If(errNo <> 0, " (" & errNo & ")", ""))
            Catch
            End Try
        End SyncLock
    End Sub

    '--- encodings and conversions
    Private Function Enc(cp As CodePages) As Encoding
        Select Case cp
            Case CodePages.UTF7 : Return Encoding.UTF7
            Case CodePages.UTF8 : Return New UTF8Encoding(False)
            Case CodePages.Unicode : Return Encoding.Unicode
            Case CodePages.iso_8859_1 : Return Encoding.GetEncoding(28591)
            Case CodePages.ANSI : Return Encoding.GetEncoding(1252)
            Case CodePages.ASCII : Return Encoding.ASCII
            Case CodePages.CP437 : Return Encoding.GetEncoding(437)
            Case CodePages.UTF32 : Return Encoding.UTF32
            Case CodePages._Default : Return Encoding.Default
            Case Else : Return Enc(codepg)
        End Select
    End Function
    ''' <summary>Encoding of the file functions: 0 (not given) stands for codepg.</summary>
    Private Function FileEnc(cp As Integer) As Encoding
        Return Enc(If(cp = 0, codepg, CType(cp, CodePages)))
    End Function

    ''' <summary>Encodes s with the code page (codepg when omitted).</summary>
    Public Function TextString2ByteArray(s As String, Optional cp As CodePages = CType(-1, CodePages)) As Byte()
        Return Enc(cp).GetBytes(If(s, ""))
    End Function
    ''' <summary>Decodes b from the 1-based position start with the code page (codepg when omitted).</summary>
    Public Function ByteArray2TextString(b() As Byte, Optional start As Integer = 1, Optional cp As CodePages = CType(-1, CodePages)) As String
        If b Is Nothing Then Return ""
        start = Math.Max(start, 1)
        If start > b.Length Then Return ""
        Return Enc(cp).GetString(b, start - 1, b.Length - start + 1)
    End Function
    Public Function ByteArrayAppend(a() As Byte, b() As Byte) As Byte()
        Return If(a, New Byte() {}).Concat(If(b, New Byte() {})).ToArray()
    End Function
    Public Function StrArrayAppend(a() As String, b() As String) As String()
        Return If(a, New String() {}).Concat(If(b, New String() {})).ToArray()
    End Function
    Public Function reversStringArray(a() As String) As String()
        Return If(a, New String() {}).Reverse().ToArray()
    End Function
    ''' <summary>Sorts a(lo..hi) in place by ordinal text order, descending when asked.</summary>
    Public Sub QuickSort(ByRef a() As String, lo As Integer, hi As Integer, descending As Boolean)
        If a Is Nothing OrElse hi <= lo Then Return
        Array.Sort(a, lo, hi - lo + 1, StringComparer.Ordinal)
        If descending Then Array.Reverse(a, lo, hi - lo + 1)
    End Sub
    ''' <summary>Hex text of the UTF-8 bytes of s.</summary>
    Public Function TextString2Hex(s As String) As String
        Return BitConverter.ToString(Encoding.UTF8.GetBytes(If(s, ""))).Replace("-", "")
    End Function
    Public Function Byte2Base64(b() As Byte) As String
        Return Convert.ToBase64String(If(b, New Byte() {}))
    End Function
    Public Function cvtBase642Hex(s As String) As String
        Return BitConverter.ToString(Convert.FromBase64String(If(s, ""))).Replace("-", "")
    End Function
    Public Function cvtHex2Dec(s As String) As Long
        Try
            Return Convert.ToInt64(s.Trim(), 16)
        Catch
            Return 0
        End Try
    End Function
    Public Function cvtBool2String(b As Boolean) As String
        Return b.ToString()
    End Function
    ''' <summary>Repairs text whose UTF-8 bytes were read as ANSI characters; other text is returned as is.</summary>
    Public Function cvtUTF82ASCII(s As String) As String
        Try
            Dim ansi As Encoding = Encoding.GetEncoding(1252, EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback)
            Return New UTF8Encoding(False, True).GetString(ansi.GetBytes(s))
        Catch
            Return s
        End Try
    End Function
    ''' <summary>Writes characters above 127 as HTML character references.</summary>
    Public Function cvtTxt2html(s As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(s, "")
            If AscW(c) > 127 Then sb.Append("&#" & AscW(c) & ";") Else sb.Append(c)
        Next
        Return sb.ToString()
    End Function
    ''' <summary>Wiki text to HTML: "==Title==" lines (6 "=" = h1) become headings, other lines paragraphs.</summary>
    Public Function cvtWiki2html(s As String) As String
        Dim sb As New StringBuilder
        For Each ln As String In Split(Replace(If(s, ""), vbCr, ""), vbLf)
            Dim m As Match = Regex.Match(ln, "^\s*(={2,6})\s*(.*?)\s*\1\s*$")
            If m.Success Then
                Dim h As Integer = 7 - m.Groups(1).Length
                sb.Append("<h" & h & ">" & Net.WebUtility.HtmlEncode(m.Groups(2).Value) & "</h" & h & ">")
            ElseIf ln.Trim().Length > 0 Then
                sb.Append("<p>" & Net.WebUtility.HtmlEncode(ln) & "</p>")
            End If
        Next
        Return cvtTxt2html(sb.ToString())
    End Function
    ''' <summary>Nothing/DBNull gives "", anything else its text.</summary>
    Public Function cvtNothingStr(o As Object) As String
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return CStr(o)
    End Function
    ''' <summary>Number at the start of s; decimal comma and point are both accepted (flags of the callers are not needed).</summary>
    Public Function Val_(s As String, Optional b1 As Boolean = False, Optional b2 As Boolean = False, Optional b3 As Boolean = False) As Double
        Return Val(If(s, "").Trim().Replace(",", "."))
    End Function
    Public Function MussGTInt(v As Double, min As Integer) As Integer
        Return CInt(Math.Max(v, min))
    End Function
    Public Function MussLTInt(v As Double, max As Integer) As Integer
        Return CInt(Math.Min(v, max))
    End Function
    Public Function mussINInt(v As Object, min As Integer, max As Integer) As Integer
        Return MussLTInt(MussGTInt(CDbl(v), min), max)
    End Function

    '--- strings
    ''' <summary>Mid that never throws; length 0 means up to the end.</summary>
    Public Function Mid_(s As String, start As Integer, length As Integer) As String
        If s Is Nothing Then Return ""
        start = Math.Max(start, 1)
        Return If(length > 0, Mid(s, start, length), Mid(s, start))
    End Function
    Public Function Left_(s As String, n As Integer) As String
        Return Left(If(s, ""), Math.Max(n, 0))
    End Function
    Public Function Right_(s As String, n As Integer) As String
        Return Right(If(s, ""), Math.Max(n, 0))
    End Function
    ''' <summary>Part of s before the occurrence-th delimiter found from position start; s when there is none.</summary>
    Public Function Span(s As String, delim As String, Optional cmp As CompareMethod = CompareMethod.Binary, Optional start As Integer = 0, Optional b1 As Boolean = False, Optional b2 As Boolean = True, Optional occurrence As Integer = 1) As String
        Dim p As Integer = 0
        For k As Integer = 1 To Math.Max(occurrence, 1)
            p = InStr(If(p = 0, Math.Max(start, 1), p + delim.Length), s, delim, cmp)
            If p = 0 Then Return s
        Next
        Return Left(s, p - 1)
    End Function
    ''' <summary>Part of s before the first delimiter at or after position start.</summary>
    Public Function SpanS(s As String, delim As String, cmp As CompareMethod, start As Integer, b As Boolean) As String
        Return Span(s, delim, cmp, start)
    End Function
    ''' <summary>
    ''' Text between the occurrence-th startTag and the next endTag (to the end when endTag is
    ''' missing); "" when startTag is missing. The tags are included on request.
    ''' </summary>
    Public Function GetPartStr(s As String, startTag As String, endTag As String, Optional ignoreCase As Boolean = False, Optional withStartTag As Boolean = False, Optional withEndTag As Boolean = False, Optional b4 As Boolean = False, Optional occurrence As Integer = 1, Optional b5 As Boolean = False, Optional b6 As Boolean = False, Optional b7 As Boolean = False) As String
        If String.IsNullOrEmpty(s) OrElse String.IsNullOrEmpty(startTag) Then Return ""
        Dim cmp As CompareMethod = If(ignoreCase, CompareMethod.Text, CompareMethod.Binary)
        Dim p As Integer = 0
        For k As Integer = 1 To Math.Max(occurrence, 1)
            p = InStr(p + 1, s, startTag, cmp)
            If p = 0 Then Return ""
        Next
        Dim a As Integer = p + startTag.Length
        Dim q As Integer = If(a > s.Length, 0, InStr(a, s, If(endTag, ""), cmp))
        Dim b As Integer = If(withStartTag, p, a)
        Dim e As Integer = If(q = 0, s.Length + 1, If(withEndTag, q + endTag.Length, q))
        Return Mid(s, b, Math.Max(e - b, 0))
    End Function
    ''' <summary>Word-wraps s to lines of at most width characters (longer words stay whole).</summary>
    Public Function SplitText(s As String, width As Integer) As String
        Dim lines As New List(Of String)
        For Each para As String In Split(Replace(If(s, ""), vbCr, ""), vbLf)
            Dim ln As String = ""
            For Each w As String In para.Split(" "c)
                If ln.Length > 0 AndAlso ln.Length + 1 + w.Length > width Then
                    lines.Add(ln) : ln = w
                Else
                    ln = If(ln.Length = 0, w, ln & " " & w)
                End If
            Next
            lines.Add(ln)
        Next
        Return String.Join(vbCrLf, lines)
    End Function
    ''' <summary>Keeps the characters of s found in allowedChars and puts replacement for the others.</summary>
    Public Function Erlaubt(s As String, allowedChars As String, replacement As String, b As Boolean) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(s, "")
            If allowedChars.IndexOf(c) >= 0 Then sb.Append(c) Else sb.Append(replacement)
        Next
        Return sb.ToString()
    End Function
    ''' <summary>Keeps the first keep characters and masks count following ones (-1 = all).</summary>
    Public Function MaskAText(s As String, keep As Integer, count As Integer, maskChar As String) As String
        If s Is Nothing OrElse s.Length <= keep Then Return If(s, "")
        Dim n As Integer = If(count < 0, s.Length - keep, Math.Min(count, s.Length - keep))
        Return Left(s, keep) & StrDup(n, maskChar) & Mid(s, keep + n + 1)
    End Function
    ''' <summary>"Name ,  Vorname " becomes "Name, Vorname" (single spaces, KommaDelim after the name).</summary>
    Public Function formatNameText(s As String, mode As Integer) As String
        s = Regex.Replace(If(s, "").Trim(), "\s+", " ")
        Dim p As Integer = s.IndexOf(","c)
        If p < 0 Then Return s
        Dim n As String = s.Substring(0, p).Trim(), v As String = s.Substring(p + 1).Trim()
        Return If(v.Length = 0, n, n & ModLANLETRA.KommaDelim & v)
    End Function

    '--- ini files
    Private Function IniKeyIndex(lines As List(Of String), section As String, key As String, ByRef secIdx As Integer, ByRef lastIdx As Integer) As Integer
        secIdx = -1 : lastIdx = -1
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            If t.StartsWith("[") Then
                If secIdx >= 0 Then Exit For
                If String.Equals(t, "[" & section & "]", StringComparison.OrdinalIgnoreCase) Then secIdx = i : lastIdx = i
            ElseIf secIdx >= 0 Then
                If t.Length > 0 Then lastIdx = i
                Dim p As Integer = t.IndexOf("="c)
                If p > 0 AndAlso String.Equals(t.Substring(0, p).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function
    Private Function IniLines(fileName As String, cp As Integer) As List(Of String)
        If Not File.Exists(fileName) Then Return New List(Of String)
        Return File.ReadAllLines(fileName, FileEnc(cp)).ToList()
    End Function

    ''' <summary>
    ''' Reads key= of [section] from an ini file, converted to retType; def when the key is
    ''' missing. A value stored with a password is decrypted with it.
    ''' </summary>
    Public Function ReadFromIniFile(iniPath As String, section As String, key As String, Optional def As String = "", Optional retType As IniRetVal = IniRetVal.Text, Optional pwd As String = "", Optional cp As Integer = 0) As Object
        Dim v As String = Nothing
        Try
            Dim lines As List(Of String) = IniLines(iniPath, cp)
            Dim i As Integer = IniKeyIndex(lines, section, key, 0, 0)
            If i >= 0 Then v = lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
            If v IsNot Nothing AndAlso v.Length > 0 AndAlso Not String.IsNullOrEmpty(pwd) Then
                v = clsCrypto.DecryptAES(Convert.FromBase64String(v), TextString2ByteArray(pwd, CodePages.UTF8))
            End If
        Catch ex As Exception
            WriteLog("BasicFunc.ReadFromIniFile " & iniPath & " [" & section & "] " & key & ": " & ex.Message, logmode)
            v = Nothing
        End Try
        If v Is Nothing Then v = If(def, "")
        Select Case retType
            Case IniRetVal.Logisch : Return If(IsNumeric(v), Val_(v) <> 0, String.Equals(v.Trim(), "True", StringComparison.OrdinalIgnoreCase))
            Case IniRetVal.ZahlInt : Return CInt(Val_(v))
            Case IniRetVal.ZahlLong : Return CLng(Val_(v))
            Case IniRetVal.ZahlDouble : Return Val_(v)
            Case IniRetVal.eMailString : Return If(clsNetwork.IsEmail(v), v, def)
            Case Else : Return v
        End Select
    End Function
    ''' <summary>
    ''' Writes key=value into [section] (file and section are created when missing); deleteKey
    ''' removes the key. With a password the value is stored encrypted. True on success.
    ''' </summary>
    Public Function WriteToIniFile(iniPath As String, section As String, key As String, value As Object, Optional writeType As Integer = 3, Optional deleteKey As Boolean = False, Optional pwd As String = "", Optional cp As Integer = 0) As Boolean
        Try
            Dim s As String = cvtNothingStr(value)
            If s.Length > 0 AndAlso Not String.IsNullOrEmpty(pwd) Then
                s = Convert.ToBase64String(clsCrypto.EncryptStringToBytes_Aes(s, TextString2ByteArray(pwd, CodePages.UTF8)))
            End If
            Dim lines As List(Of String) = IniLines(iniPath, cp)
            Dim secIdx, lastIdx As Integer
            Dim i As Integer = IniKeyIndex(lines, section, key, secIdx, lastIdx)
            If deleteKey Then
                If i < 0 Then Return True
                lines.RemoveAt(i)
            ElseIf i >= 0 Then
                lines(i) = key & "=" & s
            ElseIf secIdx >= 0 Then
                lines.Insert(lastIdx + 1, key & "=" & s)
            Else
                lines.Add("[" & section & "]") : lines.Add(key & "=" & s)
            End If
            Dim d As String = Path.GetDirectoryName(iniPath)
            If Not String.IsNullOrEmpty(d) Then Directory.CreateDirectory(d)
            File.WriteAllText(iniPath, String.Join(vbCrLf, lines) & vbCrLf, FileEnc(cp))
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.WriteToIniFile " & iniPath & " [" & section & "] " & key & ": " & ex.Message, logmode)
            Return False
        End Try
    End Function

    ''' <summary>Reads (Lesen) or writes (Schreiben) a registry value; hive HKEY_CURRENT_USER or HKEY_LOCAL_MACHINE; type 3 is stored binary. Returns the value, "" when missing.</summary>
    Public Function wrkRegEntry(hive As Long, subKey As String, valueName As String, valueType As Integer, mode As ArbeiteMit, value As String) As String
        Try
            Dim root As RegistryKey = If(hive = &H80000002L OrElse hive = -2147483646L, Registry.LocalMachine, Registry.CurrentUser)
            If mode = ArbeiteMit.Schreiben Then
                Using k As RegistryKey = root.CreateSubKey(subKey)
                    If valueType = 3 Then k.SetValue(valueName, Encoding.UTF8.GetBytes(If(value, "")), RegistryValueKind.Binary) Else k.SetValue(valueName, If(value, ""))
                End Using
                Return value
            End If
            Using k As RegistryKey = root.OpenSubKey(subKey)
                Dim o As Object = If(k Is Nothing, Nothing, k.GetValue(valueName))
                If TypeOf o Is Byte() Then Return Encoding.UTF8.GetString(CType(o, Byte()))
                Return cvtNothingStr(o)
            End Using
        Catch ex As Exception
            WriteLog("BasicFunc.wrkRegEntry " & subKey & ": " & ex.Message, logmode)
            Return ""
        End Try
    End Function

    '--- files and folders
    Public Function FileEx(fileName As String) As Boolean
        Return Not String.IsNullOrEmpty(fileName) AndAlso File.Exists(fileName)
    End Function
    Public Function FolderEx(folder As String) As Boolean
        Return Not String.IsNullOrEmpty(folder) AndAlso Directory.Exists(folder)
    End Function
    Public Sub CreateDir(folder As String)
        Directory.CreateDirectory(folder)
    End Sub
    ''' <summary>Deletes the folder only when it holds nothing.</summary>
    Public Sub killEmptyFolder(folder As String)
        Try
            If FolderEx(folder) AndAlso Not Directory.EnumerateFileSystemEntries(folder).Any() Then Directory.Delete(folder)
        Catch ex As Exception
            WriteLog("BasicFunc.killEmptyFolder " & folder & ": " & ex.Message, logmode)
        End Try
    End Sub
    ''' <summary>Runs act up to tries times, 100 ms apart, until it succeeds.</summary>
    Private Function Retry(act As Action, tries As Integer, what As String) As Boolean
        For i As Integer = 1 To Math.Max(tries, 1)
            Try
                act() : Return True
            Catch ex As Exception
                If i >= tries Then WriteLog("BasicFunc." & what & ": " & ex.Message, logmode) Else Threading.Thread.Sleep(100)
            End Try
        Next
        Return False
    End Function
    ''' <summary>Deletes a file, trying up to tries times; True when it is gone.</summary>
    Public Function Kill_(fileName As String, Optional tries As Integer = 1) As Boolean
        Retry(Sub() If FileEx(fileName) Then File.Delete(fileName), tries, "Kill_ " & fileName)
        Return Not FileEx(fileName)
    End Function
    ''' <summary>Moves src to dst (target folder created); an existing dst is replaced when either flag is set.</summary>
    Public Function MoveFile(src As String, dst As String, replaceTarget As Boolean, overwrite As Boolean, Optional tries As Integer = 1) As Boolean
        Return Retry(Sub()
                         If File.Exists(dst) AndAlso (replaceTarget OrElse overwrite) Then File.Delete(dst)
                         Dim d As String = Path.GetDirectoryName(dst)
                         If Not String.IsNullOrEmpty(d) Then Directory.CreateDirectory(d)
                         File.Move(src, dst)
                     End Sub, tries, "MoveFile " & src)
    End Function
    ''' <summary>Copies src to dst (target folder created); an existing dst is replaced when either flag is set.</summary>
    Public Function CopyFile(src As String, dst As String, replaceTarget As Boolean, overwrite As Boolean, b3 As Boolean, Optional b4 As Boolean = False) As Boolean
        Return Retry(Sub()
                         Dim d As String = Path.GetDirectoryName(dst)
                         If Not String.IsNullOrEmpty(d) Then Directory.CreateDirectory(d)
                         File.Copy(src, dst, replaceTarget OrElse overwrite)
                     End Sub, 1, "CopyFile " & src)
    End Function
    ''' <summary>Full paths of the files matching pattern in folder (and its sub-folders when recursive), sorted; empty when the folder is missing.</summary>
    Public Function GetSubFiles(folder As String, Optional pattern As String = "*.*", Optional mode As FilesOrDirs = FilesOrDirs.Files, Optional recursive As Boolean = True) As String()
        Try
            If Not FolderEx(folder) Then Return New String() {}
            Dim r() As String = Directory.GetFiles(folder, pattern, If(recursive, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
            Array.Sort(r, StringComparer.Ordinal)
            Return r
        Catch ex As Exception
            WriteLog("BasicFunc.GetSubFiles " & folder & ": " & ex.Message, logmode)
            Return New String() {}
        End Try
    End Function

    '--- paths ("\" given as separator also accepts "/")
    Private Function LastSep(p As String, sep As String) As Integer
        If p Is Nothing Then Return -1
        Return If(sep = "\", p.LastIndexOfAny({"\"c, "/"c}), p.LastIndexOf(sep))
    End Function
    ''' <summary>Name part after the last separator, without its extension unless withExt.</summary>
    Public Function GetFileName(fullPath As String, Optional withExt As Boolean = True, Optional sep As String = "\", Optional b As Boolean = False, Optional n As Integer = 0) As String
        Dim name As String = If(fullPath, "").Substring(LastSep(fullPath, sep) + 1)
        If Not withExt AndAlso name.LastIndexOf("."c) > 0 Then name = name.Substring(0, name.LastIndexOf("."c))
        Return name
    End Function
    ''' <summary>Folder part including the last separator; "" when there is none.</summary>
    Public Function GetPath(fullPath As String) As String
        Return Left(If(fullPath, ""), LastSep(fullPath, "\") + 1)
    End Function
    ''' <summary>Extension of the name part, with the dot when withDot; "" when there is none.</summary>
    Public Function GetExt(fullPath As String, Optional withDot As Boolean = True) As String
        Dim name As String = GetFileName(fullPath)
        Dim p As Integer = name.LastIndexOf("."c)
        If p < 0 Then Return ""
        Return name.Substring(If(withDot, p, p + 1))
    End Function
    ''' <summary>Like GetExt, lower-cased unless keepCase.</summary>
    Public Function GetFileExt(fullPath As String, withDot As Boolean, keepCase As Boolean) As String
        Return If(keepCase, GetExt(fullPath, withDot), GetExt(fullPath, withDot).ToLowerInvariant())
    End Function
    ''' <summary>Appends the separator unless the path is empty or ends with one; with "\" a path written with "/" gets "/".</summary>
    Public Function AddSlash(folder As String, Optional b1 As Boolean = False, Optional sep As String = "\", Optional b2 As Boolean = True) As String
        If String.IsNullOrEmpty(folder) Then Return ""
        If sep = "\" Then
            If folder.EndsWith("\") OrElse folder.EndsWith("/") Then Return folder
            If folder.Contains("/") AndAlso Not folder.Contains("\") Then sep = "/"
        ElseIf folder.EndsWith(sep) Then
            Return folder
        End If
        Return folder & sep
    End Function
    ''' <summary>First name "path[sep]NNN[suffix].ext" with a running number from start that does not exist yet.</summary>
    Public Function AddLfdNr2Filename(fullPath As String, digits As Integer, start As Integer, sep As String, suffix As String) As String
        Dim ext As String = GetExt(fullPath, True)
        Dim stem As String = Left(fullPath, fullPath.Length - ext.Length)
        Dim n As Integer = start
        Do
            Dim f As String = stem & sep & n.ToString(New String("0"c, Math.Max(digits, 1))) & suffix & ext
            If Not FileEx(f) Then Return f
            n += 1
        Loop
    End Function
    Public Function GetTempDir() As String
        Return Path.GetTempPath()
    End Function
    ''' <summary>Folder chosen in a folder dialog; "" when cancelled.</summary>
    Public Function getFolder(Optional startPath As String = "", Optional title As String = "") As String
        Using fb As New FolderBrowserDialog With {.Description = title, .SelectedPath = startPath}
            Return If(fb.ShowDialog() = DialogResult.OK, fb.SelectedPath, "")
        End Using
    End Function
    ''' <summary>Free space of the drive holding drive (the root of that path), in unit KB/MB/GB (else bytes); 0 when unknown.</summary>
    Public Function GetDriveFreeSpace(drive As String, unit As String) As Double
        Try
            Dim root As String = Path.GetPathRoot(Path.GetFullPath(drive & Path.DirectorySeparatorChar))
            Dim div As Double = 1
            Select Case UCase(unit)
                Case "KB" : div = 1024.0
                Case "MB" : div = 1024.0 ^ 2
                Case "GB" : div = 1024.0 ^ 3
            End Select
            Return New DriveInfo(root).AvailableFreeSpace / div
        Catch ex As Exception
            WriteLog("BasicFunc.GetDriveFreeSpace " & drive & ": " & ex.Message, logmode)
            Return 0
        End Try
    End Function

    ''' <summary>Whole file as bytes; Nothing when it cannot be read.</summary>
    Public Function GetFileBinary(fileName As String) As Byte()
        Try
            Return File.ReadAllBytes(fileName)
        Catch ex As Exception
            WriteLog("BasicFunc.GetFileBinary " & fileName & ": " & ex.Message, logmode)
            Return Nothing
        End Try
    End Function
    ''' <summary>Writes data to a file; an existing file is kept (False) unless overwrite.</summary>
    Public Function PutFileBinary(fileName As String, data() As Byte, overwrite As Boolean) As Boolean
        Try
            If Not overwrite AndAlso File.Exists(fileName) Then Return False
            File.WriteAllBytes(fileName, If(data, New Byte() {}))
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.PutFileBinary " & fileName & ": " & ex.Message, logmode)
            Return False
        End Try
    End Function
    ''' <summary>Lines of a text file (code page, 0 = codepg); Nothing when it cannot be read.</summary>
    Public Function GetTextFile2Array(fileName As String, Optional cp As Integer = CodePages._Default) As String()
        Try
            Return File.ReadAllLines(fileName, FileEnc(cp))
        Catch ex As Exception
            WriteLog("BasicFunc.GetTextFile " & fileName & ": " & ex.Message, logmode)
            Return Nothing
        End Try
    End Function
    ''' <summary>Text file with its lines joined by lineDelim; Nothing when it cannot be read.</summary>
    Public Function GetTextFile(fileName As String, Optional cp As Integer = CodePages._Default, Optional b As Boolean = True, Optional lineDelim As String = vbCrLf) As String
        Dim lines() As String = GetTextFile2Array(fileName, cp)
        Return If(lines Is Nothing, Nothing, String.Join(lineDelim, lines))
    End Function
    ''' <summary>Writes (or appends) text to a file; 0 on success, else the error number.</summary>
    Public Function PutTextFile(fileName As String, text As String, Optional append As Boolean = False, Optional cp As Integer = 0, Optional b As Boolean = False) As Integer
        Try
            If append Then File.AppendAllText(fileName, text, FileEnc(cp)) Else File.WriteAllText(fileName, text, FileEnc(cp))
            Return 0
        Catch ex As Exception
            WriteLog("BasicFunc.PutTextFile " & fileName & ": " & ex.Message, logmode)
            Return If(ex.HResult = 0, -1, ex.HResult)
        End Try
    End Function
    ''' <summary>Writes the array as lines ended by delim.</summary>
    Public Sub PutTextFileFromArray(fileName As String, lines() As String, append As Boolean, cp As Integer, b As Boolean, delim As String)
        PutTextFile(fileName, String.Concat(If(lines, New String() {}).Select(Function(l) l & delim)), append, cp)
    End Sub

    '--- zip archives
    Private Sub Progress(pb As ToolStripProgressBar, value As Integer, max As Integer)
        If pb Is Nothing Then Return
        pb.Visible = True : pb.Maximum = Math.Max(max, 1) : pb.Value = Math.Min(value, pb.Maximum)
        Application.DoEvents()
    End Sub
    ''' <summary>Adds the files (empty entries skipped) to the zip, named relative to their common folder; a zip that cannot be written throws.</summary>
    Public Sub addFilesToArchiv(zipName As String, files() As String, pb As ToolStripProgressBar)
        Dim list() As String = If(files, New String() {}).Where(Function(f) FileEx(f)).ToArray()
        If list.Length = 0 Then Return
        Dim base As String = GetPath(list(0))
        For Each f As String In list
            Do While base.Length > 0 AndAlso Not f.StartsWith(base, StringComparison.OrdinalIgnoreCase)
                base = GetPath(base.Substring(0, base.Length - 1))
            Loop
        Next
        Try
            Using za As ZipArchive = ZipFile.Open(zipName, If(File.Exists(zipName), ZipArchiveMode.Update, ZipArchiveMode.Create))
                For i As Integer = 0 To list.Length - 1
                    Dim entry As String = list(i).Substring(base.Length).Replace("\", "/")
                    Try
                        If za.Mode = ZipArchiveMode.Update Then za.GetEntry(entry)?.Delete()
                        za.CreateEntryFromFile(list(i), entry)
                    Catch ex As Exception
                        WriteLog("BasicFunc.addFilesToArchiv " & list(i) & ": " & ex.Message, logmode)
                    End Try
                    Progress(pb, i + 1, list.Length)
                Next
            End Using
        Catch ex As Exception
            WriteLog("BasicFunc.addFilesToArchiv " & zipName & ": " & ex.Message, logmode)
            Throw
        End Try
    End Sub
    ''' <summary>Extracts all files of the zip into destFolder (sub-folders kept); False on failure.</summary>
    Public Function getFilesFromArchiv(zipName As String, destFolder As String, pb As ToolStripProgressBar, frm As Form, overwrite As Boolean) As Boolean
        Try
            Using za As ZipArchive = ZipFile.OpenRead(zipName)
                Dim i As Integer = 0
                For Each en As ZipArchiveEntry In za.Entries
                    i += 1
                    If en.Name.Length = 0 Then Continue For
                    Dim target As String = AddSlash(destFolder) & en.FullName
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    en.ExtractToFile(target, overwrite)
                    Progress(pb, i, za.Entries.Count)
                Next
            End Using
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.getFilesFromArchiv " & zipName & ": " & ex.Message, logmode)
            Return False
        End Try
    End Function

    '--- user interface
    ''' <summary>
    ''' Modal message box in the given font with one button per choice of buttons; returns the
    ''' answer. MsgBoxStyle values (vbOKOnly, vbInformation) work as well.
    ''' </summary>
    Public Function MsgBox_(fnt As Font, text As String, owner As Form, buttons As MessageBoxButtons, title As String, Optional icon As MessageBoxIcon = MessageBoxIcon.None) As MsgBoxResult
        Dim answers() As DialogResult
        Select Case buttons
            Case MessageBoxButtons.OKCancel : answers = {DialogResult.OK, DialogResult.Cancel}
            Case MessageBoxButtons.YesNo : answers = {DialogResult.Yes, DialogResult.No}
            Case MessageBoxButtons.YesNoCancel : answers = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
            Case MessageBoxButtons.RetryCancel : answers = {DialogResult.Retry, DialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore : answers = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
            Case Else : answers = {DialogResult.OK}
        End Select
        Using f As New Form With {.Text = title, .Font = fnt, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False,
                                  .ShowInTaskbar = False, .StartPosition = If(owner Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent)}
            If right2left Then f.RightToLeft = RightToLeft.Yes
            Dim x As Integer = 12
            Dim ico As Icon = Nothing
            Select Case icon
                Case MessageBoxIcon.Error : ico = SystemIcons.Error
                Case MessageBoxIcon.Question : ico = SystemIcons.Question
                Case MessageBoxIcon.Warning : ico = SystemIcons.Warning
                Case MessageBoxIcon.Information : ico = SystemIcons.Information
            End Select
            If ico IsNot Nothing Then
                f.Controls.Add(New PictureBox With {.Image = ico.ToBitmap(), .Size = New Size(32, 32), .Location = New Point(12, 12)})
                x = 56
            End If
            Dim lbl As New Label With {.Text = text, .AutoSize = True, .MaximumSize = New Size(520, 0), .Location = New Point(x, 12)}
            f.Controls.Add(lbl)
            Dim y As Integer = Math.Max(lbl.Bottom, 44) + 16, bx As Integer = x
            For Each r As DialogResult In answers
                Dim btn As New Button With {.Text = r.ToString(), .DialogResult = r, .AutoSize = True, .Location = New Point(bx, y)}
                f.Controls.Add(btn)
                If f.AcceptButton Is Nothing Then f.AcceptButton = btn
                If r = DialogResult.Cancel OrElse (r = DialogResult.No AndAlso f.CancelButton Is Nothing) Then f.CancelButton = btn
                bx = btn.Right + 8
            Next
            f.ClientSize = New Size(Math.Max(lbl.Right, bx) + 12, y + 40)
            Return CType(If(owner Is Nothing, f.ShowDialog(), f.ShowDialog(owner)), MsgBoxResult)
        End Using
    End Function
    Public Sub ScreenMousePointer(frm As Form, mp As MousePointer)
        frm.Cursor = If(mp = MousePointer.hourglass, Cursors.WaitCursor, Cursors.Default)
    End Sub
    Public Sub Pause(ms As Integer)
        Threading.Thread.Sleep(Math.Max(ms, 0))
    End Sub
    ''' <summary>Waits ms milliseconds while the UI keeps handling messages.</summary>
    Public Sub Pause2(ms As Integer)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub
    ''' <summary>Modifier key held now: "CTRL", "SHIFT", "ALT" or "".</summary>
    Public Function WinKey(b As Boolean) As String
        Dim k As Keys = Control.ModifierKeys
        If (k And Keys.Control) = Keys.Control Then Return "CTRL"
        If (k And Keys.Shift) = Keys.Shift Then Return "SHIFT"
        If (k And Keys.Alt) = Keys.Alt Then Return "ALT"
        Return ""
    End Function
    ''' <summary>Owner-draw of a combo box item; the hint text is drawn grey. Empty colours mean the defaults.</summary>
    Public Sub ComboBoxColor(cmb As ComboBox, sender As Object, e As DrawItemEventArgs, ByRef foreCol As Color, ByRef backCol As Color, hint As String)
        If e.Index < 0 Then Return
        e.DrawBackground()
        If Not backCol.IsEmpty AndAlso (e.State And DrawItemState.Selected) = 0 Then
            Using bb As New SolidBrush(backCol) : e.Graphics.FillRectangle(bb, e.Bounds) : End Using
        End If
        Dim t As String = cmb.GetItemText(cmb.Items(e.Index))
        Dim fc As Color = If(Not foreCol.IsEmpty, foreCol, If(t = hint, Color.Gray, e.ForeColor))
        Using fb As New SolidBrush(fc) : e.Graphics.DrawString(t, e.Font, fb, e.Bounds) : End Using
        e.DrawFocusRectangle()
    End Sub

    '--- tree view
    Private Function FindNode(nd As TreeNode, search As String, wholeText As Boolean, cmp As CompareMethod) As TreeNode
        If If(wholeText, StrComp(nd.Text, search, cmp) = 0, InStr(1, nd.Text, search, cmp) > 0) Then Return nd
        For Each c As TreeNode In nd.Nodes
            Dim r As TreeNode = FindNode(c, search, wholeText, cmp)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Selects the first node (top-level branches from startIndex on, then from the start)
    ''' whose text contains search; startIndex gets that branch's index. False when none.
    ''' </summary>
    Public Function FindnSelectNode(tv As TreeView, search As String, wholeText As Boolean, cmp As CompareMethod, ByRef startIndex As Integer, b As Boolean) As Boolean
        If tv Is Nothing OrElse String.IsNullOrEmpty(search) Then Return False
        Dim n As Integer = tv.Nodes.Count
        For k As Integer = 0 To n - 1
            Dim i As Integer = (Math.Max(startIndex, 0) + k) Mod n
            Dim hit As TreeNode = FindNode(tv.Nodes(i), search, wholeText, cmp)
            If hit IsNot Nothing Then
                tv.SelectedNode = hit : hit.EnsureVisible() : startIndex = i
                Return True
            End If
        Next
        Return False
    End Function
    Private Function CompareNodeTexts(a As String, b As String, mode As Sortop) As Integer
        If mode <> Sortop.unsorted AndAlso IsDate(a) AndAlso IsDate(b) Then Return Date.Compare(CDate(a), CDate(b))
        Return String.Compare(a, b, StringComparison.CurrentCultureIgnoreCase)
    End Function
    ''' <summary>Sorts the nodes by text (stable), sub-nodes too when recursive; progress on pb.</summary>
    Public Sub SortNodes(nodes As TreeNodeCollection, recursive As Boolean, ascending As Boolean, mode As Sortop, pb As ToolStripProgressBar, showProgress As Boolean)
        If nodes Is Nothing OrElse nodes.Count = 0 Then Return
        Dim old() As TreeNode = nodes.Cast(Of TreeNode)().ToArray()
        Dim cmp As IComparer(Of TreeNode) = Comparer(Of TreeNode).Create(Function(a, b) CompareNodeTexts(a.Text, b.Text, mode) * If(ascending, 1, -1))
        Dim arr() As TreeNode = old.OrderBy(Function(nd) nd, cmp).ToArray()
        If Not arr.SequenceEqual(old) Then
            Dim tv As TreeView = old(0).TreeView
            Dim sel As TreeNode = If(tv Is Nothing, Nothing, tv.SelectedNode)
            nodes.Clear() : nodes.AddRange(arr)
            If sel IsNot Nothing Then tv.SelectedNode = sel
        End If
        For i As Integer = 0 To arr.Length - 1
            If recursive Then SortNodes(arr(i).Nodes, True, ascending, mode, Nothing, False)
            If showProgress Then Progress(pb, i + 1, arr.Length)
        Next
    End Sub
    Private Sub AppendNodes(sb As StringBuilder, nodes As TreeNodeCollection)
        For Each nd As TreeNode In nodes
            sb.Append(vbLf).Append(String.Join(vbTab, {nd.Level.ToString(), nd.ImageIndex.ToString(), nd.SelectedImageIndex.ToString(), Uri.EscapeDataString(nd.Name),
                Uri.EscapeDataString(nd.Text), If(nd.Tag Is Nothing, "%", Uri.EscapeDataString(nd.Tag.ToString())), Uri.EscapeDataString(nd.ToolTipText)}))
            AppendNodes(sb, nd.Nodes)
        Next
    End Sub
    ''' <summary>Saves all nodes (level, image indexes, name, text, tag, tool tip) AES-encrypted with key.</summary>
    Public Sub TreeviewSave(tv As TreeView, fileName As String, key() As Byte, il As ImageList)
        Try
            Dim sb As New StringBuilder("TV1")
            AppendNodes(sb, tv.Nodes)
            PutFileBinary(fileName, clsCrypto.EncryptStringToBytes_Aes(sb.ToString(), key), True)
        Catch ex As Exception
            WriteLog("BasicFunc.TreeviewSave " & fileName & ": " & ex.Message, logmode)
        End Try
    End Sub
    ''' <summary>Replaces the nodes of tv by those TreeviewSave stored; tv stays as is when the file is missing or the key does not fit.</summary>
    Public Sub TreeviewLoad(tv As TreeView, fileName As String, key() As Byte, il As ImageList)
        If Not FileEx(fileName) Then Return
        Dim txt As String = clsCrypto.DecryptAES(GetFileBinary(fileName), key)
        If Not txt.StartsWith("TV1") Then
            WriteLog("BasicFunc.TreeviewLoad: " & fileName & " not readable with this key", logmode)
            Return
        End If
        tv.BeginUpdate()
        Try
            tv.Nodes.Clear()
            If il IsNot Nothing Then tv.ImageList = il
            Dim parents As New List(Of TreeNode)
            For Each ln As String In txt.Split(ChrW(10)).Skip(1)
                Dim f() As String = ln.Split(ChrW(9))
                If f.Length < 7 Then Continue For
                Dim lvl As Integer = CInt(f(0))
                Dim nd As New TreeNode(Uri.UnescapeDataString(f(4)), CInt(f(1)), CInt(f(2))) With {.Name = Uri.UnescapeDataString(f(3)),
                    .Tag = If(f(5) = "%", Nothing, Uri.UnescapeDataString(f(5))), .ToolTipText = Uri.UnescapeDataString(f(6))}
                If parents.Count > lvl Then parents.RemoveRange(lvl, parents.Count - lvl)
                If lvl = 0 OrElse parents.Count < lvl Then
                    tv.Nodes.Add(nd) : parents.Clear()
                Else
                    parents(lvl - 1).Nodes.Add(nd)
                End If
                parents.Add(nd)
            Next
        Finally
            tv.EndUpdate()
        End Try
    End Sub

    '--- system
    ''' <summary>Index in Screen.AllScreens of the screen with the largest area.</summary>
    Public Function GetBiggestScreen(a As Integer, b As Integer) As Integer
        Dim best As Integer = 0
        Dim scr() As Screen = Screen.AllScreens
        For i As Integer = 1 To scr.Length - 1
            If scr(i).Bounds.Width * scr(i).Bounds.Height > scr(best).Bounds.Width * scr(best).Bounds.Height Then best = i
        Next
        Return best
    End Function
    Public Function GetUserInfo(what As USER_Infos) As String
        Return Environment.UserName
    End Function
    ''' <summary>Two-letter country of the current culture ("" when it has none).</summary>
    Public Function GetLocalCountry() As String
        Try
            Return New Globalization.RegionInfo(Globalization.CultureInfo.CurrentCulture.Name).TwoLetterISORegionName
        Catch
            Return ""
        End Try
    End Function
    Public Function GetDefaultPrinter() As String
        Try
            Return New Printing.PrinterSettings().PrinterName
        Catch
            Return ""
        End Try
    End Function
    Public Function SelPrinterExist(name As String) As Boolean
        Try
            Return Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().Any(Function(p) String.Equals(p, name, StringComparison.OrdinalIgnoreCase))
        Catch
            Return False
        End Try
    End Function
    ''' <summary>Makes an installed printer the user's default printer (lpoptions on Unix, printui on Windows).</summary>
    Public Sub SetDefaultPrinter(name As String, s2 As String, s3 As String)
        If Not SelPrinterExist(name) Then Return
        Try
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("lpoptions", "-d """ & name & """")
            Else
                Process.Start("rundll32", "printui.dll,PrintUIEntry /y /n """ & name & """")
            End If
        Catch ex As Exception
            WriteLog("BasicFunc.SetDefaultPrinter " & name & ": " & ex.Message, logmode)
        End Try
    End Sub
End Module
