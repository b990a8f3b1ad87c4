' Scores a drawn Amsler grid in three variants, each turning the same inputs into one label string
' through FormatLabel1_text. Each variant first checks whether any of the first four points of any
' cell is nonzero. It then measures how far the stored horizontal and vertical line points lie
' from their grid positions, weighting each deviation by the cell's distance from the grid centre,
' and adds ellipse areas from the scotoma and marker tables minus their intersections.
' CalculateAmsler_2 hands off to CalculateAmsler_3 for file formats above 6. All three read module
' state such as AnzFelder, AFeldBreite, AFeldDim, scotomaMax and logAdd, and write into P(1).
Imports System.Math

Partial Module ModLANLETRA


    ''' <summary>
    ''' Variant whose deviation sums are only divided by ten rather than log-transformed, and whose
    ''' ellipse weight is 100 over the centre distance in percent of the half field size. It returns
    ''' the FormatLabel1_text string, or an empty string when AnzFelder exceeds MaxAnzFelder.
    ''' </summary>
    Function CalculateAmsler_1(ByRef AmslerBezierFeldH(,,) As Point, ByRef AmslerBezierFeldV(,,) As Point, scotoma(,) As Integer, scotoma_Meta(,) As Integer, ByRef strlbl As String, cbHori_CheckState As Boolean, cbVert_CheckState As Boolean, checkbox1_CheckState As Boolean, Optional onlyCalculation As Boolean = False, Optional calcAll As Boolean = False, Optional WelchesAuge As Integer = 0, Optional ByRef LabelTag As String = "") As String
        ' On any runtime error the handler at fehler logs it and Resume Next continues with the
        ' following statement. Later steps then run with whatever partial sums exist, and the
        ' function still returns a string.
        On Error GoTo fehler
        WriteLog("Do CalculateAmsler_1", 1100, 0, 0, True)

        Dim i As Integer = 0, j As Integer = 0, k As Integer = 0
        Dim D As Double = 0
        Dim ScotX As Double = 0
        Dim ScotY As Double = 0
        Dim AmslerScotomkount As Double = 0
        Dim AmslerAreasHori As Double = 0
        Dim AmslerAreasVert As Double = 0
        Dim ScotomWorstHori As Double = 0
        Dim ScotomWorstVert As Double = 0
        Dim ScotomSantaFactorHori As Double = 0
        Dim ScotomSantaFactorVert As Double = 0
        Dim ScotomeAmslerHori As Double = 0
        Dim ScotomeAmslerVert As Double = 0
        Dim AfeldCountHori As Double = 0
        Dim AfeldCountVert As Double = 0
        Dim Scorinkoeff As Double = 0
        Dim ScorValueAreasStart As Double = 0
        Dim ScorValueAreas As Double = 0
        Dim ScorValueGesamt As Double = 0
        Dim radius As Double = 0
        Dim diameterA As Double = 0
        Dim diameterB As Double = 0
        Dim sizeX As Double = 0
        Dim ofX As Integer = 0, ofY As Integer = 0
        Dim posX As Integer = 0, posY As Integer = 0
        Dim toleranz As Integer = 1
        Dim ScotomArea As String = ""
        Dim notEmpty As Boolean = False
        Dim scoareaX As Double

        'prüfen ob leere felder
        For j = 0 To AnzFelder - 1
            For i = 0 To AnzFelder - 1
                ' Looks only at points 0 to 3 of each cell in both arrays, so both must be at
                ' least AnzFelder by AnzFelder by 4. The three nested exits stop the scan at the
                ' first nonzero coordinate.
                k = 0
                Do
                    If Not AmslerBezierFeldH(i, j, k).X = 0 Then notEmpty = True
                    If Not AmslerBezierFeldH(i, j, k).Y = 0 Then notEmpty = True
                    If Not AmslerBezierFeldV(i, j, k).X = 0 Then notEmpty = True
                    If Not AmslerBezierFeldV(i, j, k).Y = 0 Then notEmpty = True
                    If notEmpty Then Exit Do
                    k = k + 1
                Loop While k <= 3
                If notEmpty Then Exit For
            Next
            If notEmpty Then Exit For
        Next

        ' An all-zero grid yields the label built from zeros and skips the deviation, ellipse and
        ' calcDistance steps entirely.
        If Not notEmpty Then
            Return FormatLabel1_text(0, 0, 0, 0, 0, 0, LabelTag, False, 0, 0, 0, 0, 0, 0, 0, 0, 0, WelchesAuge)
        End If

        If AnzFelder <= MaxAnzFelder Then
            For j = 0 To AnzFelder - 1
                ' Offsets centre the cell indices: for AnzFelder 10, i runs 0..9 and ofX runs
                ' -4..5, so cell (4,4) has offset 0 and D 1, the smallest possible value because
                ' of the added 1.
                ofY = CInt(j - AnzFelder / 2 + 1)
                For i = 0 To AnzFelder - 1
                    ofX = CInt(i - AnzFelder / 2 + 1)
                    D = Sqrt(ofX ^ 2 + ofY ^ 2) + 1 'Abstand Amslerpunkt von zentralem Punkt

                    P(1).X = AmslerBezierFeldV(i, j, 1).X
                    ' The expected coordinate comes from the row index j and AFeldBreite, rounded.
                    ' With AFeldBreite 40 and j 2 it is 120, and the tolerance of 1 ignores values
                    ' 119 to 121.
                    posX = CInt(Round((j + 1) * AFeldBreite + 0))

                    If P(1).X > posX + toleranz Or P(1).X < posX - toleranz Then
                        sizeX = Abs(P(1).X - (j + 1) * AFeldBreite)
                        If sizeX > ScotomWorstVert Then ScotomWorstVert = sizeX
                        ScotomSantaFactorVert = ScotomSantaFactorVert + sizeX
                        AmslerAreasHori = AmslerAreasHori + sizeX
                        ' The weight 50/(D²+50) falls off with distance. At D 1 it is 50/51, about
                        ' 0.98. At cell (0,0) of a 10 grid (D = √32+1 ≈ 6.66) it is about 0.53, so
                        ' a 5 pixel deviation adds 4.9 or 2.65 to diameterA.
                        sizeX = sizeX * 10.0 / (D ^ 2 + 50.0) * 5.0
                        'mit Abstand zum Zentrum
                        AmslerAreasVert = AmslerAreasVert + 10 / (D ^ 2 + 50) * 5.0
                        ' ScotomeAmsler sums D over deviating cells and AfeldCount counts them per
                        ' direction, while AmslerScotomkount counts both directions together for
                        ' the percentage later.
                        ScotomeAmslerVert = ScotomeAmslerVert + D
                        diameterA = diameterA + sizeX
                        AmslerScotomkount = AmslerScotomkount + 1.0
                        AfeldCountVert = AfeldCountVert + 1.0
                    End If

                    P(1).Y = AmslerBezierFeldH(i, j, 1).Y
                    posY = CInt(Round((j + 1) * AFeldBreite + 0))

                    ' Same test for the horizontal array, comparing the Y of point 1 against the
                    ' same row-based position. Its results go to diameterB and the Hori counters.
                    If P(1).Y > posY + toleranz Or P(1).Y < posY - toleranz Then
                        sizeX = Abs(P(1).Y - (j + 1) * AFeldBreite)
                        AmslerAreasHori = AmslerAreasHori + sizeX
                        If sizeX > ScotomWorstHori Then ScotomWorstHori = sizeX
                        ScotomSantaFactorHori = ScotomSantaFactorHori + sizeX
                        sizeX = sizeX * 10.0 / (D ^ 2 + 50.0) * 5.0
                        'mit Abstand zum Zentrum
                        AmslerAreasVert = AmslerAreasVert + 10 / (D ^ 2 + 50) * 5.0
                        ScotomeAmslerHori = ScotomeAmslerHori + D
                        diameterB = diameterB + sizeX
                        AmslerScotomkount = AmslerScotomkount + 1.0
                        AfeldCountHori = AfeldCountHori + 1.0
                    End If
                Next
            Next

            ' The total is the natural log of both weighted deviation sums; logAdd keeps the
            ' argument off zero when nothing deviates.
            ScorValueGesamt = Log(diameterA + diameterB + logAdd) * 1.3

            'experimental
            scoareaX = 0.0
            ' The marker and scotoma intersection areas are combined once. This single term is
            ' then subtracted from every counted ellipse below, divided by scotomOverLapCount + 1.
            scoareaX = CalcEllipsenAreaIntersection(scotoma_Meta, True) + CalcEllipsenAreaIntersection(scotoma, False)

            For j = 0 To scotomaMax - 1
                ScotY = scotoma(j, 2)
                ScotX = scotoma(j, 3)
                ' Columns 2 and 3 hold the ellipse extents and columns 0 and 1 its centre. An
                ' entry is dropped only when both extents are below 3, so an ellipse of 2 by 10
                ' still counts.
                If ScotY < 3 And ScotX < 3 Then
                    ScotY = 0 : ScotX = 0
                End If

                If ScotY > 0 Or ScotX > 0 Then
                    'mit Overlapcount
                    ScorValueAreas = ScotY * ScotX * PI - scoareaX / CDbl(scotomOverLapCount + 1) 'Ellipsenfläche

                    'skaliert auf 1 Feld
                    ScorValueAreas = ScorValueAreas / (AFeldDim * AFeldDim) * 30

                    'mit Abstand zur Mitte
                    radius = AFeldDim / 2.0
                    ' Distance of the ellipse centre from the field middle (radius, radius),
                    ' turned into percent of the half size. With AFeldDim 400, a centre at
                    ' (300,200) is 100 away, i.e. 50 percent.
                    Scorinkoeff = Sqrt((scotoma(j, 0) - radius) ^ 2 + (scotoma(j, 1) - radius) ^ 2)
                    Scorinkoeff = Scorinkoeff / (AFeldDim / 2) * 100.0

                    ' Inverting makes central ellipses weigh more: 50 percent gives 100/50 = 2,
                    ' then 2/25 = 0.08. A centre exactly in the middle would divide by zero, so it
                    ' gets 50, which becomes 2 after the division by 25.
                    If Scorinkoeff > 0 Then
                        Scorinkoeff = 100 / Scorinkoeff
                    Else
                        Scorinkoeff = 50
                    End If
                    'damit näher am Fixpunkt großer Wert gibt
                    Scorinkoeff = Scorinkoeff / 25

                    ScorValueAreas = ScorValueAreas * Scorinkoeff

                    ScorValueAreasStart = ScorValueAreasStart + ScorValueAreas
                End If
            Next

            ' calcDistance runs only when both direction checkboxes are set; nothing it returns is
            ' used here.
            If cbHori_CheckState And cbVert_CheckState Then calcDistance(False)

            AmslerAreasHori = AmslerAreasHori / 10.0
            AmslerAreasVert = AmslerAreasVert / 10.0

            ' Each cell is tested twice, so the count becomes a percentage of AnzFelder² × 2
            ' checks: 20 deviations on a 10 grid give 20/200 × 100 = 10.
            AmslerScotomkount = AmslerScotomkount / (AnzFelder * AnzFelder * 2) * 100.0

            ' Argument positions are fixed by FormatLabel1_text. The sixth and second-to-last
            ' slots stay 0 here and are filled only by CalculateAmsler_3.
            ScotomArea = FormatLabel1_text(ScorValueGesamt, AmslerAreasHori, AmslerAreasVert, AmslerScotomkount, ScorValueAreasStart, 0, LabelTag, False, 0, 0, 0, 0, 0, 0, 0, 0, 0, WelchesAuge)

            'Ausgabe
            If calcAll = True Then
                ' Only positive values are log-transformed, so a zero stays zero instead of
                ' becoming negative infinity. A single deviating cell also gives Log(1) = 0, and
                ' values between 0 and 1 turn negative.
                If ScotomWorstHori > 0 Then ScotomWorstHori = Log(ScotomWorstHori)
                If ScotomWorstVert > 0 Then ScotomWorstVert = Log(ScotomWorstVert)
                If ScotomSantaFactorHori > 0 Then ScotomSantaFactorHori = Log(ScotomSantaFactorHori)
                If ScotomSantaFactorVert > 0 Then ScotomSantaFactorVert = Log(ScotomSantaFactorVert)
                If ScotomeAmslerHori > 0 Then ScotomeAmslerHori = Log(ScotomeAmslerHori)
                If ScotomeAmslerVert > 0 Then ScotomeAmslerVert = Log(ScotomeAmslerVert)
                If AfeldCountHori > 0 Then AfeldCountHori = Log(AfeldCountHori)
                If AfeldCountVert > 0 Then AfeldCountVert = Log(AfeldCountVert)
                ScotomArea = FormatLabel1_text(ScorValueGesamt, AmslerAreasHori, AmslerAreasVert, AmslerScotomkount, ScorValueAreasStart, 0,
                                               LabelTag, True, ScotomWorstHori, ScotomWorstVert, ScotomSantaFactorHori,
                                               ScotomSantaFactorVert, ScotomeAmslerHori, ScotomeAmslerVert,
                                               AfeldCountHori, AfeldCountVert, 0, WelchesAuge)
            End If
        End If

        ' ScotomArea stays empty when AnzFelder is above MaxAnzFelder, because the whole
        ' calculation block is skipped.
        Return ScotomArea

fehler:
        WriteLog("ModLANLETRA.CalculateAmsler_1: " & Err.Description, logmode, Err.Number, 0, True)
        ' Resume Next goes back to the statement after the failing one. The fehler label is
        ' reached only through an error, because the Return comes before it.
        Resume Next
    End Function
    '----------------------------------------------------------------------------------------
    Function CalculateAmsler_2(ByRef AmslerBezierFeldH(,,) As Point, ByRef AmslerBezierFeldV(,,) As Point, scotoma(,) As Integer, scotoma_Meta(,) As Integer,
                               ByRef strlbl As String, cbHori_CheckState As Boolean, cbVert_CheckState As Boolean, cbMark_CheckState As Boolean,
                               Optional onlyCalculation As Boolean = False, Optional calcAll As Boolean = False, Optional WelchesAuge As Integer = 0, Optional ByRef LabelTag As String = "") As String
        ' Log-scaled variant: the deviation sums and the cell percentage pass through Log before
        ' the total, and ellipse areas get a slower logarithmic distance weight. In marker mode
        ' the ellipse score is folded into the count field. For LastLoadFileFormat above 6 it
        ' returns the CalculateAmsler_3 result instead.
        On Error GoTo fehler
        WriteLog("Do CalculateAmsler_2", 1100, 0, 0, True)
        Dim ScotomArea As String = ""
        ' When it does not delegate, and marker mode is on with a format below 5, the Array.Copy
        ' below overwrites the contents of the caller's scotoma array with scotoma_Meta, since the
        ' array parameter refers to the caller's array. scotoma must hold at least
        ' scotoma_Meta.Length elements.
        If LastLoadFileFormat > 6 Then
            ScotomArea = CalculateAmsler_3(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, strlbl,
                                           cbHori_CheckState, cbVert_CheckState, cbMark_CheckState, onlyCalculation, calcAll, WelchesAuge, LabelTag)
            ' Both the returned label and LabelTag get shortC3 inserted before every occurrence of
            ' the St(26) text, so output from CalculateAmsler_3 carries that prefix.
            ScotomArea = Replace(ScotomArea, St(26), shortC3 & St(26))
            LabelTag = Replace(LabelTag, St(26), shortC3 & St(26))
            Return ScotomArea
        End If

        'Marker beim kompilieren transformieren
        If cbMark_CheckState And LastLoadFileFormat < 5 Then Array.Copy(scotoma_Meta, scotoma, scotoma_Meta.Length)

        Dim i As Integer = 0, j As Integer = 0, k As Integer = 0
        Dim D As Double = 0
        Dim ScotX As Double = 0
        Dim ScotY As Double = 0
        Dim AmslerScotomkount As Double = 0
        Dim AmslerAreasHori As Double = 0
        Dim AmslerAreasVert As Double = 0
        Dim ScotomWorstHori As Double = 0
        Dim ScotomWorstVert As Double = 0
        Dim ScotomSantaFactorHori As Double = 0
        Dim ScotomSantaFactorVert As Double = 0
        Dim ScotomeAmslerHori As Double = 0
        Dim ScotomeAmslerVert As Double = 0
        Dim AfeldCountHori As Double = 0
        Dim AfeldCountVert As Double = 0
        Dim Scorinkoeff As Double = 0
        Dim ScorValueAreasStart As Double = 0
        Dim ScorValueAreas As Double = 0
        Dim ScorValueGesamt As Double = 0
        Dim radius As Double = 0
        Dim diameterA As Double = 0
        Dim diameterB As Double = 0
        Dim sizeX As Double = 0
        Dim ofY As Integer = 0, ofX As Integer = 0
        Dim posX As Integer = 0, posY As Integer = 0
        Dim toleranz As Integer = 1
        Dim notEmpty As Boolean = False
        Dim scoareaX As Double

        'prüfen ob leere felder
        For j = 0 To AnzFelder - 1
            For i = 0 To AnzFelder - 1
                ' Same empty-grid scan as in CalculateAmsler_1, stopping at the first nonzero
                ' coordinate among points 0 to 3.
                k = 0
                Do
                    If Not AmslerBezierFeldH(i, j, k).X = 0 Then notEmpty = True
                    If Not AmslerBezierFeldH(i, j, k).Y = 0 Then notEmpty = True
                    If Not AmslerBezierFeldV(i, j, k).X = 0 Then notEmpty = True
                    If Not AmslerBezierFeldV(i, j, k).Y = 0 Then notEmpty = True
                    If notEmpty Then Exit Do
                    k = k + 1
                Loop While k <= 3
                If notEmpty Then Exit For
            Next
            If notEmpty Then Exit For
        Next

        If Not notEmpty Then
            Return FormatLabel1_text(0, 0, 0, 0, 0, 0, LabelTag, False, 0, 0, 0, 0, 0, 0, 0, 0, 0, WelchesAuge)
        End If

        If AnzFelder <= MaxAnzFelder Then
            For j = 0 To AnzFelder - 1
                ofY = CInt(j - AnzFelder / 2 + 1)
                For i = 0 To AnzFelder - 1
                    ofX = CInt(i - AnzFelder / 2 + 1)
                    D = Sqrt(ofX ^ 2 + ofY ^ 2) + 1 'Abstand Amslerpunkt von zentralem Punkt

                    ' The deviation scan is identical to CalculateAmsler_1; only the later
                    ' processing of the sums differs.
                    P(1).X = AmslerBezierFeldV(i, j, 1).X
                    posX = CInt(Round((j + 1) * AFeldBreite + 0))

                    If P(1).X > posX + toleranz Or P(1).X < posX - toleranz Then
                        sizeX = Abs(P(1).X - (j + 1) * AFeldBreite)
                        If sizeX > ScotomWorstVert Then ScotomWorstVert = sizeX
                        ScotomSantaFactorVert = ScotomSantaFactorVert + sizeX
                        AmslerAreasHori = AmslerAreasHori + sizeX
                        sizeX = sizeX * 10.0 / (D ^ 2 + 50.0) * 5.0
                        'mit Abstand zum Zentrum
                        AmslerAreasVert = AmslerAreasVert + 10 / (D ^ 2 + 50) * 5.0
                        ScotomeAmslerVert = ScotomeAmslerVert + D
                        diameterA = diameterA + sizeX
                        AmslerScotomkount = AmslerScotomkount + 1.0
                        AfeldCountVert = AfeldCountVert + 1.0
                    End If

                    P(1).Y = AmslerBezierFeldH(i, j, 1).Y
                    posY = CInt(Round((j + 1) * AFeldBreite + 0))

                    If P(1).Y > posY + toleranz Or P(1).Y < posY - toleranz Then
                        sizeX = Abs(P(1).Y - (j + 1) * AFeldBreite)
                        If sizeX > ScotomWorstHori Then ScotomWorstHori = sizeX
                        ScotomSantaFactorHori = ScotomSantaFactorHori + sizeX
                        AmslerAreasHori = AmslerAreasHori + sizeX
                        sizeX = sizeX * 10.0 / (D ^ 2 + 50.0) * 5.0
                        'mit Abstand zum Zentrum
                        AmslerAreasVert = AmslerAreasVert + 10 / (D ^ 2 + 50) * 5.0
                        ScotomeAmslerHori = ScotomeAmslerHori + D
                        diameterB = diameterB + sizeX
                        AmslerScotomkount = AmslerScotomkount + 1.0
                        AfeldCountHori = AfeldCountHori + 1.0
                    End If
                Next
            Next

            ' Unlike CalculateAmsler_1, the sums are log-transformed here, with logAdd added so
            ' small sums stay finite. Zero sums are left at 0.
            If AmslerAreasHori > 0 Then AmslerAreasHori = Log(AmslerAreasHori + logAdd)
            If AmslerAreasVert > 0 Then AmslerAreasVert = Log(AmslerAreasVert + logAdd)
            ' The count becomes a percentage of AnzFelder² × 2 checks and then its log. This must
            ' happen before the total, which adds this logged value.
            If AmslerScotomkount > 0 Then
                AmslerScotomkount = AmslerScotomkount / (AnzFelder * AnzFelder * 2) * 100.0
                AmslerScotomkount = Log(AmslerScotomkount + logAdd)
            End If

            ' The total is the log of the weighted deviations plus the logged percentage, scaled
            ' by 1.3.
            ScorValueGesamt = (Log(diameterA + diameterB + logAdd) + AmslerScotomkount) * 1.3

            'experimental
            scoareaX = 0.0
            ' Below, the intersection term is multiplied by 500 against a factor of 5 for the
            ' ellipse area, so overlaps weigh far more than in CalculateAmsler_1.
            scoareaX = CalcEllipsenAreaIntersection(scotoma_Meta, True) + CalcEllipsenAreaIntersection(scotoma, False)

            For j = 0 To scotomaMax - 1
                ScotY = scotoma(j, 2)
                ScotX = scotoma(j, 3)
                If ScotY < 3 And ScotX < 3 Then
                    ScotY = 0 : ScotX = 0
                End If

                If ScotY > 0 Or ScotX > 0 Then
                    'mit Overlapcount
                    ScorValueAreas = ScotY * ScotX * PI * 5.0 - scoareaX / CDbl(scotomOverLapCount + 1) * 500.0 'Ellipsenfläche

                    'skaliert auf 1 Feld
                    ScorValueAreas = ScorValueAreas / (AFeldDim * AFeldDim) * 30

                    'mit Abstand zur Mitte
                    radius = AFeldDim / 2.0
                    ' The distance weight grows only logarithmically. Log(logAdd + distance)/10 is
                    ' floored at 0.15, which applies while logAdd + distance is below e^1.5, about
                    ' 4.48, so ellipses very close to the middle share one weight.
                    Scorinkoeff = Log(logAdd + Sqrt((scotoma(j, 0) - radius) ^ 2 + (scotoma(j, 1) - radius) ^ 2)) / 10.0
                    'langsame gewichtung nahe am fixpunkt
                    If Scorinkoeff < 0.15 Then Scorinkoeff = 0.15

                    ' Example with AFeldDim 400 and a log of 4.6 (sum about 100): 0.46/200 × 10 =
                    ' 0.023, inverted to about 4348, then divided by 250000 to about 0.0174.
                    Scorinkoeff = Scorinkoeff / (AFeldDim / 2) * 10.0

                    If Scorinkoeff > 0 Then
                        Scorinkoeff = 100 / Scorinkoeff
                    Else
                        Scorinkoeff = 50
                    End If
                    'damit näher am Fixpunkt großer Wert gibt
                    Scorinkoeff = Scorinkoeff / 250000

                    ScorValueAreas = ScorValueAreas * Scorinkoeff

                    ScorValueAreasStart = ScorValueAreasStart + ScorValueAreas
                End If
            Next

            If cbHori_CheckState And cbVert_CheckState Then calcDistance(False)

            ' Marker mode moves 1.5 times the ellipse score into the count field and zeroes the
            ' ellipse field. ScorValueGesamt was already computed at this point, so the total does
            ' not include it.
            If cbMark_CheckState = True Then
                AmslerScotomkount = AmslerScotomkount + ScorValueAreasStart * 1.5
                ScorValueAreasStart = 0
            End If

            ScotomArea = FormatLabel1_text(ScorValueGesamt, AmslerAreasHori, AmslerAreasVert, AmslerScotomkount, ScorValueAreasStart, 0, LabelTag, False, 0, 0, 0, 0, 0, 0, 0, 0, 0, WelchesAuge)

            'Ausgabe
            If calcAll Then
                ' The extra values get the same log treatment as in CalculateAmsler_1, with zeros
                ' left as 0.
                If ScotomWorstHori > 0 Then ScotomWorstHori = Log(ScotomWorstHori)
                If ScotomWorstVert > 0 Then ScotomWorstVert = Log(ScotomWorstVert)
                If ScotomSantaFactorHori > 0 Then ScotomSantaFactorHori = Log(ScotomSantaFactorHori)
                If ScotomSantaFactorVert > 0 Then ScotomSantaFactorVert = Log(ScotomSantaFactorVert)
                If ScotomeAmslerHori > 0 Then ScotomeAmslerHori = Log(ScotomeAmslerHori)
                If ScotomeAmslerVert > 0 Then ScotomeAmslerVert = Log(ScotomeAmslerVert)
                If AfeldCountHori > 0 Then AfeldCountHori = Log(AfeldCountHori)
                If AfeldCountVert > 0 Then AfeldCountVert = Log(AfeldCountVert)
                ScotomArea = FormatLabel1_text(ScorValueGesamt, AmslerAreasHori, AmslerAreasVert, AmslerScotomkount, ScorValueAreasStart, 0, LabelTag, True, ScotomWorstHori, ScotomWorstVert, ScotomSantaFactorHori, ScotomSantaFactorVert, ScotomeAmslerHori, ScotomeAmslerVert, AfeldCountHori, AfeldCountVert, 0, WelchesAuge)
            End If
        End If
        Return ScotomArea

fehler:
        WriteLog("ModLANLETRA.CalculateAmsler_2: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function
    '----------------------------------------------------------------------------------------
    Function CalculateAmsler_3(ByRef AmslerBezierFeldH(,,) As Point, ByRef AmslerBezierFeldV(,,) As Point, scotoma(,) As Integer, scotoma_Meta(,) As Integer,
                               ByRef strlbl As String, cbHori_CheckState As Boolean, cbVert_CheckState As Boolean, cbMark_CheckState As Boolean,
                               Optional onlyCalculation As Boolean = False, Optional calcAll As Boolean = False, Optional WelchesAuge As Integer = 0, Optional ByRef LabelTag As String = "") As String
        ' Variant that scores markers (scotoma_Meta) and scotomas separately. The marker area
        ' feeds into the cell percentage through SumdistDistRho, and marker distance weights go
        ' into AmslerAreasVert. It returns area, weight and summed-area figures in slots the other
        ' variants leave at 0, and the total is a single log over the weighted deviations and the
        ' two logged sums.
        On Error GoTo fehler
        WriteLog("Do CalculateAmsler_3", 1100, 0, 0, True)

        Dim i As Integer = 0, j As Integer = 0, k As Integer = 0
        Dim D As Double = 0
        Dim ScotX As Double = 0
        Dim ScotY As Double = 0
        Dim AmslerScotomkount As Double = 0
        Dim AmslerAreasHori As Double = 0
        Dim AmslerAreasVert As Double = 0
        Dim ScotomWorstHori As Double = 0
        Dim ScotomWorstVert As Double = 0
        Dim ScotomSantaFactorHori As Double = 0
        Dim ScotomSantaFactorVert As Double = 0
        Dim ScotomeAmslerHori As Double = 0
        Dim ScotomeAmslerVert As Double = 0
        Dim AfeldCountHori As Double = 0
        Dim AfeldCountVert As Double = 0
        Dim Scorinkoeff As Double = 0
        Dim ScorinkoeffAreas As Double = 0
        Dim ScorValueGesamt As Double = 0
        ' Half the field size, used as both centre coordinates for all distance weights below.
        Dim radius As Double = AFeldDim / 2.0
        Dim diameterA As Double = 0
        Dim diameterB As Double = 0
        Dim sizeX As Double = 0
        Dim ofY As Integer = 0, ofX As Integer = 0
        Dim posX As Integer = 0, posY As Integer = 0
        Dim toleranz As Integer = 1
        Dim ScotomArea As String = ""
        Dim ScotomAreas As Double = 0
        Dim MarkArea As Double = 0
        Dim SantaFactorAreas As Double = 0
        Dim ZellSumArea As Double = 0
        Dim ScorValueMark As Double = 0
        Dim SumdistDistRho As Double = 0
        Dim scoareaX As Double = 0
        Dim notEmpty As Boolean = False

        'prüfen ob leere felder
        For j = 0 To AnzFelder - 1
            For i = 0 To AnzFelder - 1
                k = 0
                ' Same empty-grid scan as the other variants.
                Do
                    If Not AmslerBezierFeldH(i, j, k).X = 0 Then notEmpty = True
                    If Not AmslerBezierFeldH(i, j, k).Y = 0 Then notEmpty = True
                    If Not AmslerBezierFeldV(i, j, k).X = 0 Then notEmpty = True
                    If Not AmslerBezierFeldV(i, j, k).Y = 0 Then notEmpty = True
                    If notEmpty Then Exit Do
                    k = k + 1
                Loop While k <= 3
                If notEmpty Then Exit For
            Next
            If notEmpty Then Exit For
        Next

        If Not notEmpty Then
            Return FormatLabel1_text(0, 0, 0, 0, 0, 0, LabelTag, False, 0, 0, 0, 0, 0, 0, 0, 0, 0, WelchesAuge)
        End If

        If AnzFelder <= MaxAnzFelder Then
            For j = 0 To AnzFelder - 1
                ofY = CInt(j - AnzFelder / 2 + 1)
                For i = 0 To AnzFelder - 1
                    ofX = CInt(i - AnzFelder / 2 + 1)
                    D = Sqrt(ofX ^ 2 + ofY ^ 2) + 1 'Abstand Amslerpunkt von zentralem Punkt

                    ' The deviation scan is identical to the other variants.
                    P(1).X = AmslerBezierFeldV(i, j, 1).X
                    posX = CInt(Round((j + 1) * AFeldBreite + 0))

                    If P(1).X > posX + toleranz Or P(1).X < posX - toleranz Then
                        sizeX = Abs(P(1).X - (j + 1) * AFeldBreite)
                        If sizeX > ScotomWorstVert Then ScotomWorstVert = sizeX
                        ScotomSantaFactorVert = ScotomSantaFactorVert + sizeX
                        AmslerAreasHori = AmslerAreasHori + sizeX
                        sizeX = sizeX * 10.0 / (D ^ 2 + 50.0) * 5.0
                        'mit Abstand zum Zentrum
                        AmslerAreasVert = AmslerAreasVert + 10 / (D ^ 2 + 50) * 5.0
                        ScotomeAmslerVert = ScotomeAmslerVert + D
                        diameterA = diameterA + sizeX
                        AmslerScotomkount = AmslerScotomkount + 1.0
                        AfeldCountVert = AfeldCountVert + 1.0
                    End If

                    P(1).Y = AmslerBezierFeldH(i, j, 1).Y
                    posY = CInt(Round((j + 1) * AFeldBreite + 0))

                    If P(1).Y > posY + toleranz Or P(1).Y < posY - toleranz Then
                        sizeX = Abs(P(1).Y - (j + 1) * AFeldBreite)
                        If sizeX > ScotomWorstHori Then ScotomWorstHori = sizeX
                        ScotomSantaFactorHori = ScotomSantaFactorHori + sizeX
                        AmslerAreasHori = AmslerAreasHori + sizeX
                        sizeX = sizeX * 10.0 / (D ^ 2 + 50.0) * 5.0
                        'mit Abstand zum Zentrum
                        AmslerAreasVert = AmslerAreasVert + 10 / (D ^ 2 + 50) * 5.0
                        ScotomeAmslerHori = ScotomeAmslerHori + D
                        diameterB = diameterB + sizeX
                        AmslerScotomkount = AmslerScotomkount + 1.0
                        AfeldCountHori = AfeldCountHori + 1.0
                    End If
                Next
            Next

            'Marker score
            ScorValueMark = 0.0
            For j = 0 To scotomaMax - 1
                ScotX = scotoma_Meta(j, 2)
                ScotY = scotoma_Meta(j, 3)
                ' Marker rows follow the scotoma layout, and rows with both extents below 3 are
                ' skipped. Columns 2 and 3 are read into X and Y in the opposite order to the
                ' other variants, which does not change the product.
                If ScotX < 3 And ScotY < 3 Then
                    ScotX = 0 : ScotY = 0
                Else
                    ' Area times 5, scaled to the field: for extents 20 and 10 with AFeldDim 400,
                    ' 20·10·π·5 ≈ 3142, then /160000 × 30 ≈ 0.59.
                    MarkArea = ScotX * ScotY * PI * 5.0 'Ellipsenfläche
                    MarkArea = MarkArea / (AFeldDim * AFeldDim) * 30
                    ScorValueMark = ScorValueMark + MarkArea
                    ' Each marker adds a distance weight to AmslerAreasVert, and 1.1001 keeps the
                    ' log above zero even at distance 0. With AFeldDim 400, the middle gives
                    ' Log(1.1001) ≈ 0.095, 100/0.095 ≈ 1048, /200 × 10 ≈ 52.4; distance 100 gives
                    ' Log(101.1) ≈ 4.62 and about 1.08.
                    AmslerAreasVert = AmslerAreasVert + 100 / Log(1.1001 + Sqrt((Abs(scotoma_Meta(j, 0) - radius)) ^ 2 + (Abs(scotoma_Meta(j, 1) - radius)) ^ 2)) / (AFeldDim / 2) * 10.0
                End If
            Next
            'abzuziehende Marker Flächen
            scoareaX = CalcEllipsenAreaIntersection(scotoma_Meta, True) / (AFeldDim * AFeldDim) * 100.0
            ' Marker intersections are scaled with factor 100 and subtracted once from the summed
            ' marker area.
            ScorValueMark = ScorValueMark - scoareaX

            For j = 0 To scotomaMax - 1
                ScotX = scotoma(j, 2)
                ScotY = scotoma(j, 3)
                If ScotX < 3 And ScotY < 3 Then
                    ScotX = 0 : ScotY = 0
                Else
                    ' Scotoma areas use the same scaling as markers, and the distance weight below
                    ' repeats the CalculateAmsler_2 formula.
                    ScotomAreas = ScotX * ScotY * PI * 5.0 'Ellipsenfläche

                    'skaliert auf 1 Feld
                    ScotomAreas = ScotomAreas / (AFeldDim * AFeldDim) * 30

                    'mit Abstand zur Mitte
                    Scorinkoeff = Log(logAdd + Sqrt((scotoma(j, 0) - radius) ^ 2 + (scotoma(j, 1) - radius) ^ 2)) / 10.0
                    If Scorinkoeff < 0.15 Then Scorinkoeff = 0.15

                    Scorinkoeff = Scorinkoeff / (AFeldDim / 2) * 10.0

                    If Scorinkoeff > 0 Then
                        Scorinkoeff = 100 / Scorinkoeff
                    Else
                        Scorinkoeff = 50
                    End If
                    'damit näher am Fixpunkt großer Wert gibt
                    Scorinkoeff = Scorinkoeff / 250000

                    ' Three sums are kept: the weights alone times 10, the unweighted areas, and
                    ' the areas times their weight.
                    ScorinkoeffAreas = ScorinkoeffAreas + Scorinkoeff * 10.0
                    SantaFactorAreas = SantaFactorAreas + ScotomAreas
                    ZellSumArea = ZellSumArea + ScotomAreas * Scorinkoeff
                End If
            Next

            'abzuziehende Flächen
            scoareaX = CalcEllipsenAreaIntersection(scotoma, True) / (AFeldDim * AFeldDim) * 10.0
            ' Scotoma intersections scaled with factor 10 are subtracted once from both area sums,
            ' so these sums can end below the plain sum of ellipses.
            ZellSumArea = ZellSumArea - scoareaX
            SantaFactorAreas = SantaFactorAreas - scoareaX

            '------------------------------------------
            If cbHori_CheckState And cbVert_CheckState Then calcDistance(False)

            ' SumdistDistRho starts at 0 and receives only the logged marker score, so without
            ' positive marker area the count below is unaffected.
            If ScorValueMark > 0 Then SumdistDistRho = SumdistDistRho + Log(logAdd + Abs(ScorValueMark) * 0.2)

            '------------------------------------------
            If AmslerAreasHori > 0 Then AmslerAreasHori = Log(AmslerAreasHori + logAdd)
            ' The logs must be applied before the total, which adds these logged values.
            If AmslerAreasVert > 0 Then AmslerAreasVert = Log(AmslerAreasVert + logAdd)

            '------------------------------------------
            If AmslerScotomkount + SumdistDistRho > 0 Then
                ' The condition lets markers alone trigger this step: with no deviating cells, the
                ' count becomes Log(0 + logAdd + SumdistDistRho).
                AmslerScotomkount = AmslerScotomkount / (AnzFelder * AnzFelder * 2) * 100.0
                AmslerScotomkount = Log(AmslerScotomkount + logAdd + SumdistDistRho)
            End If

            ' Unlike the other variants, there is no 1.3 factor, and the logged AmslerAreasVert
            ' and count are added inside the log rather than outside.
            ScorValueGesamt = Log(diameterA + diameterB + logAdd + AmslerAreasVert + AmslerScotomkount)

            'Ausgabe
            ScotomArea = FormatLabel1_text(ScorValueGesamt, AmslerAreasHori, AmslerAreasVert, AmslerScotomkount, ZellSumArea, ScorinkoeffAreas, LabelTag, False, 0, 0, 0, 0, 0, 0, 0, 0, SantaFactorAreas, WelchesAuge)
            ' calcAll adds the same logged extras as the other variants, alongside ZellSumArea,
            ' ScorinkoeffAreas and SantaFactorAreas.
            If calcAll Then
                If ScotomWorstHori > 0 Then ScotomWorstHori = Log(ScotomWorstHori)
                If ScotomWorstVert > 0 Then ScotomWorstVert = Log(ScotomWorstVert)
                If ScotomSantaFactorHori > 0 Then ScotomSantaFactorHori = Log(ScotomSantaFactorHori)
                If ScotomSantaFactorVert > 0 Then ScotomSantaFactorVert = Log(ScotomSantaFactorVert)
                If ScotomeAmslerHori > 0 Then ScotomeAmslerHori = Log(ScotomeAmslerHori)
                If ScotomeAmslerVert > 0 Then ScotomeAmslerVert = Log(ScotomeAmslerVert)
                If AfeldCountHori > 0 Then AfeldCountHori = Log(AfeldCountHori)
                If AfeldCountVert > 0 Then AfeldCountVert = Log(AfeldCountVert)
                ScotomArea = FormatLabel1_text(ScorValueGesamt, AmslerAreasHori, AmslerAreasVert, AmslerScotomkount, ZellSumArea, ScorinkoeffAreas, LabelTag, True, ScotomWorstHori, ScotomWorstVert, ScotomSantaFactorHori, ScotomSantaFactorVert, ScotomeAmslerHori, ScotomeAmslerVert, AfeldCountHori, AfeldCountVert, SantaFactorAreas, WelchesAuge)
            End If
        End If
        Return ScotomArea

fehler:
        WriteLog("ModLANLETRA.CalculateAmsler_3: " & Err.Description, logmode, Err.Number, 0, True)
        ' As in the other variants, a failing statement is logged and execution continues after
        ' it.
        Resume Next
    End Function

End Module
