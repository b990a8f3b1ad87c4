' Builds the result text for measured distortion and scotoma indices, measures how much rotated
' scotoma ellipses overlap, and keeps the Amsler Bezier arrays sized to the grid. It also converts
' state flags to and from "+"/"-", reloads the most recent earlier measurement file, compares its
' indices with the current ones, and gets mail provider data over HTTP. GetcurLANLETRAIndices runs
' CalculateAmsler once per eye and reads each value back out of frm.lblValues.Text, so its results
' depend on that label's layout. getlastLANLETRA and compareIndices both go through it. The
' routines share module state such as ShowGesIndex, scotomOverLapCount, LastInversStat, oldInd and
' the AmslerBezierFeld arrays.
Imports System.Math
Imports System.Threading

Partial Module ModLANLETRA

    ''' <summary>
    ''' Returns the text to display and also sets LabelTag to the unshortened text. Values are
    ''' formatted with fixed decimals: deviation and scotoma index to three places, the other
    ''' indices to two. The ShowGesIndex, ShowIndex and optio switches then shorten or extend the
    ''' returned text, but they never change LabelTag.
    ''' </summary>
    Public Function FormatLabel1_text(ByVal gDeviation As Double, ByVal Ind1 As Double, ByVal Ind2 As Double,
                                      ByVal Ind3 As Double, ByVal ScotomIndex As Double, ByVal scotomExzent As Double,
                                      ByRef LabelTag As String, Optional ByVal optio As Boolean = False,
                                      Optional ByVal maxX As Double = 0.0#, Optional ByVal maxY As Double = 0.0#,
                                      Optional ByVal dHori As Double = 0.0#, Optional ByVal dVert As Double = 0.0#,
                                      Optional ByVal eHori As Double = 0.0#, Optional ByVal eVert As Double = 0.0#,
                                      Optional ByVal aHori As Double = 0.0#, Optional ByVal aVert As Double = 0.0#,
                                      Optional ByVal scotomArea As Double = 0.0#, Optional ByVal welchesAuge As Integer = 0) _
                                      As String
        Dim st1 As String = ""
        Dim ngemputst As String
        Dim ngemstr As String
        calcDistance(False) '(abstand) > der maximal mögliche Abstand der Messpunkte
        ' With CalcMethod below 2 the text ends after the scotoma index. Otherwise the scotoma
        ' eccentricity and area are appended, labelled again with St(211) and St(212).
        If CalcMethod < 2 Then
            st1 = St(26) & ": " & St(120) & " " & Strings.Format(gDeviation, "0.000") & dDelim & St(210) & ": " &
                  Strings.Format(Ind1, "0.00") & dDelim & St(211) &
                  ": " &
                  Strings.Format(Ind2, "0.00") & dDelim & St(212) & ": " & Strings.Format(Ind3, "0.00") & dDelim & St(121) & " " &
                  Strings.Format(ScotomIndex, "0.000") & dDelim & St(27)
        Else
            st1 = St(26) & ": " & St(120) & " " & Strings.Format(gDeviation, "0.000") & dDelim & St(210) & ": " &
                  Strings.Format(Ind1, "0.00") & dDelim & St(211) &
                  ": " &
                  Strings.Format(Ind2, "0.00") & dDelim & St(212) & ": " & Strings.Format(Ind3, "0.00") & dDelim & St(121) & " " &
                  Strings.Format(ScotomIndex, "0.000") & dDelim & St(211) & ": " & Strings.Format(scotomExzent, "0.00") & dDelim &
                  St(212) &
                  ": " & Strings.Format(scotomArea, "0.00") & dDelim & St(27)
        End If
        ' This is the exact text the CalcMethod >= 2 layout produces when scotoma index,
        ' eccentricity and area are all zero. For example, index 0, eccentricity 0 and area 0 give
        ' "St(121) 0" & deciDelim & "000...". The match only works when deciDelim equals the
        ' decimal separator that Strings.Format uses.
        ngemputst = St(121) & " 0" & deciDelim & "000" & dDelim & St(211) & ": 0" & deciDelim & "00" & dDelim & St(212) &
                    ": 0" & deciDelim & "00"
        ' The replacement shows ngemDelim in place of each of the three zero values.
        ngemstr = St(121) & ngemDelim & dDelim & St(211) & ":" & ngemDelim & dDelim & St(212) & ":" & ngemDelim
        ' welchesAuge 1 tests the left-eye flag and 2 the right-eye flag. Any other value,
        ' including the default 0, never applies the replacement.
        If welchesAuge = 1 Then
            If ScotomGemessenLA = "-" Then
                st1 = Replace(st1, ngemputst, ngemstr)
            End If
        End If
        If welchesAuge = 2 Then
            If ScotomGemessenRA = "-" Then
                st1 = Replace(st1, ngemputst, ngemstr)
            End If
        End If
        ' LabelTag takes the full text here, before the ShowGesIndex and ShowIndex switches below
        ' can shorten st1.
        LabelTag = st1 & strAbstand
        ' The compact form keeps only the overall deviation and the scotoma index. It drops the d,
        ' e and a indices and the eccentricity and area values.
        If ShowGesIndex Then
            st1 = St(26) & ": " & St(120) & " " & Strings.Format(gDeviation, "0.000") & dDelim & St(121) & " " &
                  Strings.Format(ScotomIndex, "0.000") & dDelim & St(27)
        End If

        If ShowIndex Then
            st1 = st1 & strAbstand
        Else
            ' With ShowIndex off, every value is dropped and only St(27) plus the distance text is
            ' returned.
            st1 = St(27) & strAbstand
        End If

        ' Appends eight lines: the maximum plus the d, e and a values, first horizontal (St(33))
        ' and then vertical (St(34)), each to three decimals.
        If optio Then
            st1 = st1 & vbCrLf & St(286) & " " & St(33) & ": " & Strings.Format(maxX, "0.000")
            st1 = st1 & vbCrLf & St(210) & " " & St(33) & ": " & Strings.Format(dHori, "0.000")
            st1 = st1 & vbCrLf & St(211) & " " & St(33) & ": " & Strings.Format(eHori, "0.000")
            st1 = st1 & vbCrLf & St(212) & " " & St(33) & ": " & Strings.Format(aHori, "0.000")

            st1 = st1 & vbCrLf & St(286) & " " & St(34) & ": " & Strings.Format(maxY, "0.000")
            st1 = st1 & vbCrLf & St(210) & " " & St(34) & ": " & Strings.Format(dVert, "0.000")
            st1 = st1 & vbCrLf & St(211) & " " & St(34) & ": " & Strings.Format(eVert, "0.000")
            st1 = st1 & vbCrLf & St(212) & " " & St(34) & ": " & Strings.Format(aVert, "0.000")
        End If
        ' Each "dDelim & St(121)" is replaced by a line feed, so the scotoma part starts on its
        ' own line in the returned text only.
        FormatLabel1_text = Replace(st1, dDelim & St(121), vbLf & St(121))
    End Function

    ''' <summary>
    ''' Each row of elli holds center x, center y, width, height and a rotation in degrees. Rows
    ''' with both width and height at 2 or less are ignored. The result adds up the intersection
    ''' area of every ordered pair i &lt;&gt; j, so an overlapping pair adds its area twice and
    ''' raises scotomOverLapCount by 2.
    ''' </summary>
    Public Function CalcEllipsenAreaIntersection(ByVal elli(,) As Integer, ByVal fillRegion As Boolean) As Double
        WriteLog("ModLANLETRA.CalcEllipsenAreaIntersection: ", 1100, 0, 0, True)
        ' On any error the message is logged and execution resumes at the statement after the one
        ' that failed. The normal path returns before the err_ label is reached.
        On Error GoTo err_

        Dim i As Integer = 0, j As Integer = 0
        Dim iLines As Long
        Dim p As Point = New Point(), center As Point = New Point()
        Dim r As Region = New Region()
        Dim gEllipse(scotomaMax - 1) As Drawing2D.GraphicsPath
        Dim s As RectangleF()
        Dim sc As Integer = 0
        Dim z_len As Double
        Dim area As Double = 0
        scotomOverLapCount = 0
        Dim gE As Drawing2D.GraphicsPath
        Dim rM As Drawing2D.Matrix
        For i = 0 To scotomaMax - 1
            If elli(i, 2) > 2 Or elli(i, 3) > 2 Then
                gE = New Drawing2D.GraphicsPath
                ' The top-left corner is the center minus half the size, scaled by
                ' ZoomFaktorAmsler. For example, center (100,80), size 40x20 and zoom 2 give a
                ' corner at (160,140) and an 80x40 ellipse.
                p.X = CInt((elli(i, 0) - elli(i, 2) / 2) * ZoomFaktorAmsler)
                p.Y = CInt((elli(i, 1) - elli(i, 3) / 2) * ZoomFaktorAmsler)
                center.X = CInt(elli(i, 0) * ZoomFaktorAmsler)
                center.Y = CInt(elli(i, 1) * ZoomFaktorAmsler)
                gE.AddEllipse(p.X, p.Y, CInt(elli(i, 2) * ZoomFaktorAmsler), CInt(elli(i, 3) * ZoomFaktorAmsler))
                rM = New Drawing2D.Matrix
                ' The rotation is about the scaled center, so the ellipse turns in place instead
                ' of around the origin.
                rM.RotateAt(elli(i, 4), center)
                gE.Transform(rM)
                gEllipse(i) = gE
            End If
        Next
        z_len = 0

        iLines = 0
        For i = 0 To scotomaMax - 1
            ' This uses the same size filter as the building loop, so gEllipse(i) and gEllipse(j)
            ' were created for every pair that reaches the intersection.
            If elli(i, 2) > 2 Or elli(i, 3) > 2 Then
                For j = 0 To scotomaMax - 1
                    If elli(j, 2) > 2 Or elli(j, 3) > 2 Then
                        If i <> j Then
                            Dim r1 As Region = New Region(gEllipse(i))
                            Dim r2 As Region = New Region(gEllipse(j))
                            r1.Intersect(r2)
                            ' The intersection comes back as a set of non-overlapping rectangles.
                            ' Summing width times height gives the overlap area in the coordinates
                            ' of mygraphics.Transform.
                            s = r1.GetRegionScans(mygraphics.Transform)
                            iLines = s.Length
                            If iLines > 0 Then
                                ' area is reset for each pair, so z_len gets only this pair's
                                ' overlap added to it.
                                area = 0
                                For sc = 0 To UBound(s)
                                    area += s(sc).Height * s(sc).Width  'calculates area of regions
                                Next
                                z_len += area
                                scotomOverLapCount += 1
                            End If
                            ' The temporary regions are disposed for every pair. The GraphicsPath
                            ' and Matrix objects built above are not disposed here.
                            r1.Dispose() : r2.Dispose()
                        End If
                    End If
                Next j
            End If
        Next i
        Return z_len
err_:
        WriteLog("ModLANLETRA.CalcEllipsenAreaIntersection: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function

    ''' <summary>
    ''' Only the first dimension of AmslerBezierFeldH is checked, and all eight arrays are assumed
    ''' to share its size. The ReDim has no Preserve, so resizing discards all stored points. For
    ''' example, AnzFelder 21 gives indices 0..20 by 0..20 by 0..3.
    ''' </summary>
    Public Sub redimAmslerField(ByVal AnzFelder As Integer)
        Try
            If UBound(AmslerBezierFeldH, 1) + 1 <> AnzFelder Then
                ReDim AmslerBezierFeldH(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldV(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldHlA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldVlA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldHrA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldVrA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldHd(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldVd(AnzFelder - 1, AnzFelder - 1, 3)
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.redimAmslerField: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps True to "+" and False to "-". setCurrentState reverses this.
    ''' </summary>
    Public Function getCurrentState(ByVal s As Boolean) As String
        Try
            If s = True Then
                Return "+"
            Else
                Return "-"
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.getCurrentState: " & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Only exactly "+" gives True. "-", an empty string or any other text gives False.
    ''' </summary>
    Public Function setCurrentState(ByVal str As String) As Boolean
        Try
            If str = "+" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.setCurrentState: " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Packs the two eye states into bit flags: bit 1 is the right eye and bit 2 the left, so both
    ''' set gives 3. The value is rebuilt from 0 on each call.
    ''' </summary>
    Public Sub setCurInvState()
        Try
            LastInversStat = 0
            If CurrentInversStateRA = True Then
                LastInversStat = LastInversStat Or 1
            End If

            If CurrentInversStateLA = True Then
                LastInversStat = LastInversStat Or 2
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.setCurInvState: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs worker.h2_main with the file name on a new thread and returns at once without waiting
    ''' for it. Only a failure to start the thread is caught and logged here.
    ''' </summary>
    Public Sub getMozillaMailProvider(ByVal FiNa As String)
        Dim worker As New ModLANLETRA1
        worker.fil = FiNa
        Try
            Dim trd As New Thread(AddressOf worker.h2_main)
            trd.Start()
        Catch ex As Exception
            WriteLog("ModLANLETRA.getMozillaMailProvider: " & ex.Message, logmode, 0, 0, True)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Searches MyDocFolder for *.akf files whose names start with the user domain name. It loads
    ''' the one whose last-write date is the fewest days away from today, skipping files written
    ''' today. For example, files written 0, 3 and 7 days ago select the 3-day file. Because of Abs,
    ''' future dates count the same way.
    ''' </summary>
    Public Function getlastLANLETRA(ByRef frm As Form1) As LANLETRAIndicies
        Dim retind As New LANLETRAIndicies
        Try
            Dim st1 As DateTime = DateTime.Now
            Dim st2 As DateTime = DateTime.Now
            Dim AmslerFilen As String() = GetSubFiles(MyDocFolder, Environment.UserDomainName.ToString & "*.akf", 0,
                                                      True)
            Dim i As Integer = 0
            Dim xi As Integer = 99999999
            Dim dif As Integer = 0
            Dim lastAfile As String = ""
            For i = 0 To UBound(AmslerFilen)
                st2 = IO.File.GetLastWriteTime(AmslerFilen(i))
                dif = CInt(Abs(DateDiff(DateInterval.Day, st1.Date, st2.Date)))
                If dif = 0 Then
                End If
                ' The strict "<" keeps the first file found when two files are equally old.
                If dif < xi And dif > 0 Then
                    xi = dif
                    lastAfile = AmslerFilen(i)
                End If
            Next
            ' When no file qualifies, lastAfile stays empty and nothing is loaded. The indices
            ' below are then computed from whatever is already loaded.
            If FileEx(lastAfile) Then
                loadFile(frm, lastAfile, 0, "", "", False)
            End If
            retind = GetcurLANLETRAIndices(frm)
        Catch ex As Exception
            WriteLog("ModLANLETRA.getlastLANLETRA: " & ex.Message, logmode, 0, 0, True)
        End Try
        Return retind
    End Function

    ''' <summary>
    ''' Compares the current indices against the module-level oldInd with a 5% margin. Higher index
    ''' values count as worse. Any index more than 5% above its old value returns -1. Only if none
    ''' is worse, any index more than 5% below its old value returns 1. For example, an old d index
    ''' of 2.0 gives -1 for 2.2 (above 2.1) and 1 for 1.8 (below 1.9).
    ''' </summary>
    Public Function compareIndices(ByRef frm As Form1) As Int16
        Dim retind As Int16 = 0
        Dim dThreshHold As Double = 1.05
        Dim eThreshHold As Double = 1.05
        Dim aThreshHold As Double = 1.05
        Dim akInd As LANLETRAIndicies
        akInd = GetcurLANLETRAIndices(frm)
        'Return Value <0 LANLETRAIndex Verschlechtert compared to Last Measurement
        'Return Value 0 LANLETRAIndex gleich oder ändert sich nicht stark
        'Return Value >0 LANLETRAIndex verbessert compared to Last Measurement
        If akInd.dIndexRA > oldInd.dIndexRA * dThreshHold Then
            retind = -1
        End If
        If akInd.eIndexRA > oldInd.eIndexRA * eThreshHold Then
            retind = -1
        End If
        If akInd.aIndexRA > oldInd.aIndexRA * aThreshHold Then
            retind = -1
        End If

        If akInd.dIndexLA > oldInd.dIndexLA * dThreshHold Then
            retind = -1
        End If
        If akInd.eIndexLA > oldInd.eIndexLA * eThreshHold Then
            retind = -1
        End If
        If akInd.aIndexLA > oldInd.aIndexLA * aThreshHold Then
            retind = -1
        End If
        If retind <> -1 Then
            ' 1 + (1 - 1.05) is 0.95, the lower bound of the 5% margin.
            If akInd.dIndexRA < oldInd.dIndexRA * (1 + (1 - dThreshHold)) Then
                retind = 1
            End If
            If akInd.eIndexRA < oldInd.eIndexRA * (1 + (1 - eThreshHold)) Then
                retind = 1
            End If
            If akInd.aIndexRA < oldInd.aIndexRA * (1 + (1 - aThreshHold)) Then
                retind = 1
            End If

            If akInd.dIndexLA < oldInd.dIndexLA * (1 + (1 - dThreshHold)) Then
                retind = 1
            End If
            If akInd.eIndexLA < oldInd.eIndexLA * (1 + (1 - eThreshHold)) Then
                retind = 1
            End If
            If akInd.aIndexLA < oldInd.aIndexLA * (1 + (1 - aThreshHold)) Then
                retind = 1
            End If
        End If
        Return retind
    End Function

    ''' <summary>
    ''' Runs the calculation for the right eye (mode 2) and then the left eye (mode 1). After each
    ''' run it reads the sum, d, e, a and scotoma values from positions 0 to 4 of
    ''' frm.lblValues.Text.
    ''' </summary>
    Public Function GetcurLANLETRAIndices(ByRef frm As Form1) As LANLETRAIndicies
        Dim snd As New LANLETRAIndicies
        ' ShowGesIndex is cleared for both calculations and set to True afterwards, whatever it
        ' was before. If an exception occurs, it stays False.
        ShowGesIndex = False
        CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, frm.TreeView1, True,
                        False, 2)
        snd.SumIndexRA = GetMessWert(frm.lblValues.Text, 0)
        snd.dIndexRA = GetMessWert(frm.lblValues.Text, 1)
        snd.eIndexRA = GetMessWert(frm.lblValues.Text, 2)
        snd.aIndexRA = GetMessWert(frm.lblValues.Text, 3)
        snd.scotomaIndexRA = GetMessWert(frm.lblValues.Text, 4)
        CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, frm.TreeView1, True,
                        False, 1)
        snd.SumIndexLA = GetMessWert(frm.lblValues.Text, 0)
        snd.dIndexLA = GetMessWert(frm.lblValues.Text, 1)
        snd.eIndexLA = GetMessWert(frm.lblValues.Text, 2)
        snd.aIndexLA = GetMessWert(frm.lblValues.Text, 3)
        snd.scotomaIndexLA = GetMessWert(frm.lblValues.Text, 4)
        ShowGesIndex = True
        Return snd
    End Function

    ''' <summary>
    ''' Downloads MailProviderURL. If the download is non-empty and has no "error", it takes the
    ''' anchor content of each line, saves the list to FileName and returns it. Otherwise it returns
    ''' the list cached in FileName, split on CRLF.
    ''' </summary>
    Public Function getMailProvider(ByVal FileName As String) As String()
        Dim retStr() As String = Nothing
        Dim str1 As String = ""
        Dim svstring As String = ""
        clsNetwork.GetHttpFile(MailProviderURL, False, str1, 30000, FileName)
        Dim parts() As String
        Try
            If str1.Length > 0 And InStr(str1, "error") = 0 Then 'download wohl erfolgt
                Dim i As Integer = 0
                Dim ix As Integer = 0
                parts = Split(str1, vbLf)
                ix = 0
                ' The array starts with one empty slot and ix is raised before each store. After a
                ' download, entries therefore begin at index 1 and index 0 stays Nothing.
                retStr = New String(0) {}
                For i = 0 To UBound(parts)
                    parts(i) = GetPartStr(parts(i), "<a", "</a>", True, True, True, True, 1, False, False, False)
                    If parts(i).Length > 0 Then
                        ReDim Preserve retStr(UBound(retStr) + 1)
                        ix += 1
                        retStr(ix) = parts(i)
                    End If
                Next i
                svstring = ""
                If Not IsNothing(retStr) Then
                    For i = 0 To UBound(retStr)
                        If Not IsNothing(retStr(i)) Then
                            If retStr(i).Length > 0 Then
                                ' Empty and Nothing entries are skipped, so the cached file holds
                                ' only the found entries, one per CRLF-ended line.
                                svstring &= retStr(i) & vbCrLf
                            End If
                        End If
                    Next i
                    PutTextFile(FileName, svstring, False, 0, False)
                End If
            Else
                retStr = Split(GetTextFile(FileName, CodePages._Default, True, vbCrLf), vbCrLf)
            End If
            Return retStr
        Catch ex As Exception
            WriteLog("ModLANLETRA.getMailProvider: " & ex.Message, logmode, 0, 0, True)
            Return retStr
        End Try
    End Function

    ''' <summary>
    ''' Reads a provider configuration document and fills in the IMAP and SMTP host, port and SSL
    ''' flag. If the response contains "error" in any case, it returns early and leaves all ByRef
    ''' values unchanged. If a server block is missing, that server's outputs also keep their
    ''' previous values.
    ''' </summary>
    Public Sub getMailProviderInfo(ByVal ProviderUrl As String, ByRef MIHost As String, ByRef MIPort As Integer,
                                   ByRef MISSL As Boolean, ByRef MMHost As String, ByRef MMPort As Integer,
                                   ByRef MMSSL As Boolean)
        Try
            Dim MailProv As String = ""
            clsNetwork.GetHttpFile(ProviderUrl, False, MailProv, 30000, "")
            If InStr(MailProv, "error", CompareMethod.Text) <> 0 Then
                Return
            End If
            Dim incomingServerType As String = ""
            Dim incomingServer As String = ""
            Dim sLead As String = "<incomingServer type=""imap"""
            Dim sEnd As String = "</incomingServer>"
            Dim iserchStart As Integer = 0
            incomingServer = GetPartStr(MailProv, sLead, sEnd, True, True, True, True, 1, False, False, False)
            iserchStart = InStr(MailProv, sLead)
            If incomingServer.Length > 0 Then
                MIHost = GetPartStr(incomingServer, "<hostname>", "</hostname>", True, False, False, True, 1, False, False, False)
                ' A port value that is not a number makes CInt throw. The exception is logged, and
                ' the rest is skipped, including the SMTP lookup and the ini writes.
                MIPort = CInt(GetPartStr(incomingServer, "<port>", "</port>", True, False, False, True, 1, False, False, False))
                incomingServerType = GetPartStr(incomingServer, "<socketType>", "</socketType>", True, False, False, True, 1, False, False, False)
                ' Only a socketType of "SSL" (in any case) sets the flag. Any other value, such as
                ' STARTTLS, or a missing tag clears it.
                If UCase(incomingServerType) = "SSL" Then
                    MISSL = True
                Else
                    MISSL = False
                End If
            End If
            iserchStart += incomingServer.Length
            sLead = "<outgoingServer type=""smtp"""
            sEnd = "</outgoingServer>"
            incomingServer = GetPartStr(MailProv, sLead, sEnd, True, True, True, True, 1, False, False, False)
            If incomingServer.Length > 0 Then
                MMHost = GetPartStr(incomingServer, "<hostname>", "</hostname>", True, False, False, True, 1, False, False, False)
                MMPort = CInt(GetPartStr(incomingServer, "<port>", "</port>", True, False, False, True, 1, False, False, False))
                incomingServerType = GetPartStr(incomingServer, "<socketType>", "</socketType>", True, False, False, True, 1, False, False, False)
                If UCase(incomingServerType) = "SSL" Then
                    MMSSL = True
                Else
                    MMSSL = False
                End If
            End If
            ' Both hosts are marked unchecked in the ini file after the new settings are read.
            WriteToIniFile(iniFile, "System", "MyMailHostChecked", "False", 3, False, "", 0)
            WriteToIniFile(iniFile, "System", "MyIMAPHostChecked", "False", 3, False, "", 0)
        Catch ex As Exception
            WriteLog("ModLANLETRA.getMailProviderInfo: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Gets patient mail over IMAP with the stored host, port, user, password and SSL settings. In
    ''' automatic mode, or when no status label is given, progress objects are passed as Nothing.
    ''' Otherwise the default Form1 instance's progress bar is used, not frm's, together with tssl.
    ''' </summary>
    Public Function GetPatientMail(ByRef frm As Form1, ByVal autom As Boolean,
                                   ByVal tssl As ToolStripStatusLabel) As String()
        Dim retf As String()

        Try
            retf = Nothing
            If autom Or IsNothing(tssl) Then
                retf = clsNetwork.GetMailextIMAP(MyIMAPHost, MyIMAPPort, MyMailUser, MyMailPwd, MyIMAPSSL,
                                                 MyIMAPTlsSSLVers, 20000, Nothing, Nothing)
                Return retf
            End If
            retf = clsNetwork.GetMailextIMAP(MyIMAPHost, MyIMAPPort, MyMailUser, MyMailPwd, MyIMAPSSL,
                                             MyIMAPTlsSSLVers, 20000, Form1.ToolStripProgressBar1, tssl)

            Return retf

        Catch ex As Exception
            ' Any exception returns Nothing without being logged, so callers must handle a Nothing
            ' result.
            Return Nothing
        End Try
    End Function
End Module
