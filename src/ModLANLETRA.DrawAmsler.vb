' Turns mouse-wheel input into edits of an Amsler grid, redraws the grid and evaluates it.
' CtrlMouseWheel maps wheel movement plus the held modifier key onto the current scotoma or
' metamorphopsia ellipse (size, width, height, rotation). When a grid direction is hidden or
' calibration mode is on, it instead bends the line under the mouse through GetMouseLine and
' ChgAmslerFeldWerteSub, then refreshes the form. DrawAmsler paints everything into the shared
' mygraphics surface and ends by calling CalculateAmsler. CalculateAmsler picks an evaluation
' routine by CalcMethod, shows the result in lblValues and stores it per eye. Module-level arrays
' (scotoma, scotoma_Meta, AmslerBezierFeldH/V) and flags such as bDrawScotom, Abbruch and
' bRedrawActiv carry state between these calls.
Partial Module ModLANLETRA

    'WindowsID

    Public Sub CtrlMouseWheel(ByRef frm As Form1, ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Stays 0 when Delta is 0, so ChgAmslerFeldWerteSub then receives a step of zero.
        Dim ichStep As Integer
        Try
            WriteLog("ModLANLETRA.CtrlMouseWheel, value notChangeable: " & notChangeable, 1000, 0, 0, True)


            ' The log line above still records wheel events that notChangeable blocks; nothing
            ' below runs while it is True.
            If notChangeable = True Then Exit Sub
            WriteLog("ModLANLETRA.CtrlMouseWheel (sender: " & sender.ToString & ") e.X/e.Y: " & e.X & " / " & e.Y, 500, 0, 0, True)

            Dim mStr As String
            mStr = sender.ToString
            Dim X As Integer = 0
            Dim Y As Integer = 0

            ' Below the lWinOSThres threshold, events whose sender text contains ".Picturebox" are
            ' ignored. The negated Left/Top of PicB1 is kept in X/Y and added to the mouse
            ' position below.
            If lWinOs < lWinOSThres Then
                Application.DoEvents()
                Dim ifound As Integer

                ifound = InStr(mStr, ".Picturebox", CompareMethod.Text)
                If ifound > 0 Then
                    Exit Sub
                End If
                X = -frm.PicB1.Left
                Y = -frm.PicB1.Top
            End If

            'processing mousewheel

            Dim mouseX As Integer
            ' The calibration offsets have opposite signs: MouseCalibY is subtracted from Y while
            ' MouseCalibX is added to X.
            Y = e.Y - MouseCalibY + Y
            mouseX = e.X + MouseCalibX + X
            ' Higher ClickSensitivity gives smaller steps. Example: one notch, e.Delta 120,
            ' ClickSensitivity 0.5 gives 120*0.51*10 = 612; with ClickSensitivity 1.0 it gives
            ' 120*0.01*10 = 12.
            Dim Delta As Integer = e.Delta * (1.01 - ClickSensitivity) * 10
            Dim keyStr As String = ""
            Dim chkL As Integer = 0
            Dim chkT As Integer = 0
            ' Leaving here happens before any shape or flag is touched, so a busy change cycle
            ' simply drops this wheel event.
            If ChgIsFree = False Then Exit Sub

            'mousewheel with key combination defined by shift/ctrl/alt key
            If mouseX > frm.PicB1.Width Or Y > frm.PicB1.Height Then Exit Sub
            ' The bounds check above uses the calibrated position, so points right of or below
            ' PicB1's size are ignored.
            WriteLog("ModLANLETRA.CtrlMouseWheel x(h)/y(v): " & mouseX & " / " & Y & " / mouseCalibX/Y: " & MouseCalibX & " / " & MouseCalibY, 999, 0, 0, True)

            ' Later tests overwrite earlier ones, so Ctrl beats Shift and Alt beats both when
            ' several keys are held; only one action runs per event.
            If GetAsyncKeyState(Keys.ShiftKey) <> 0 Then keyStr = "SHIFT"
            If GetAsyncKeyState(Keys.ControlKey) <> 0 Then keyStr = "CTRL"
            If (GetAsyncKeyState(Keys.Menu) Or GetAsyncKeyState(Keys.Alt)) <> 0 Then keyStr = "AALT"
            ' HasChanged is set for every event that reaches this point, even if no value below
            ' ends up changing, so cmdSave becomes enabled unless AutoSave is on.
            HasChanged = True

            If AutoSave Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = HasChanged
            End If
            'Scotoma by mouse
            If frm.CheckBox1.Checked = True Then
                ' With a modifier held, the step is scaled once more, e.g. 612 * 0.5 = 306.
                If (keyStr = "SHIFT") Or (keyStr = "AALT") Or (keyStr = "CTRL") Then
                    Delta = ClickSensitivity * Delta
                End If

                ' Without a modifier, the ellipse size follows the mouse distance from the centre,
                ' not the wheel direction. Example: centre x 200, mouse x 300 gives chkL 100,
                ' Int(100 - 2 - 10) * 2 = 176. Distances up to 12 end at the minimum of 2.
                If keyStr = "" Then
                    chkL = Math.Abs(Int(scotoma(scotomaCur, 0)) - mouseX)
                    scotoma(scotomaCur, 2) = (Int(chkL - chkL / 50 - 10)) * 2
                    If scotoma(scotomaCur, 2) < 2 Then scotoma(scotomaCur, 2) = 2


                    chkT = Math.Abs(Int(scotoma(scotomaCur, 1)) - Y)
                    scotoma(scotomaCur, 3) = (Int(chkT - chkT / 50 - 10)) * 2
                    If scotoma(scotomaCur, 3) < 2 Then scotoma(scotomaCur, 3) = 2

                End If

                ' Column 4 is the rotation angle that DrawAmsler passes to RotateTransform; a
                ' positive wheel Delta turns it the negative way by a quarter of Delta.
                If keyStr = "CTRL" Then scotoma(scotomaCur, 4) = scotoma(scotomaCur, 4) + (-Delta) / 4
                If keyStr = "AALT" Then
                    ' The step is applied only if the new width stays strictly between 0 and
                    ' AFeldDim; otherwise it is dropped whole, not clamped.
                    If scotoma(scotomaCur, 2) + (Delta) > 0 And scotoma(scotomaCur, 2) + Delta < AFeldDim Then
                        scotoma(scotomaCur, 2) = scotoma(scotomaCur, 2) + Delta
                    End If
                End If
                ' Same rule as the Alt branch, applied to the height in column 3.
                If keyStr = "SHIFT" Then
                    If scotoma(scotomaCur, 3) + (Delta) > 0 And scotoma(scotomaCur, 3) + Delta < AFeldDim Then
                        scotoma(scotomaCur, 3) = scotoma(scotomaCur, 3) + Delta
                    End If
                End If
                ' Keeps the centre in the field: values above AFeldDim become AFeldDim - 1, values
                ' at or below 0 become 1.
                If scotoma(scotomaCur, 0) > AFeldDim Then scotoma(scotomaCur, 0) = AFeldDim - 1
                If scotoma(scotomaCur, 0) <= 0 Then scotoma(scotomaCur, 0) = 1
                If scotoma(scotomaCur, 1) > AFeldDim Then scotoma(scotomaCur, 1) = AFeldDim - 1
                If scotoma(scotomaCur, 1) <= 0 Then scotoma(scotomaCur, 1) = 1
                ' Refresh repaints the form immediately so the edited ellipse shows before the
                ' next wheel event.
                frm.Refresh()
            Else
                'change amsler field
                If (keyStr = "SHIFT") Or (keyStr = "AALT") Or (keyStr = "CTRL") Then
                    Delta = ClickSensitivity * Delta
                End If

                ' Metamorphopsia areas are sized from the mouse only when both line directions are
                ' shown, using the same distance formula and minimum of 2 as the scotoma branch.
                If keyStr = "" And frm.cbHori.Checked = True And frm.cbVert.Checked = True Then
                    chkL = Math.Abs(Int(scotoma_Meta(scotomaCur_Meta, 0)) - mouseX)
                    scotoma_Meta(scotomaCur_Meta, 2) = (Int(chkL - chkL / 50 - 10)) * 2
                    If scotoma_Meta(scotomaCur_Meta, 2) < 2 Then scotoma_Meta(scotomaCur_Meta, 2) = 2

                    chkT = Math.Abs(Int(scotoma_Meta(scotomaCur_Meta, 1)) - Y)
                    scotoma_Meta(scotomaCur_Meta, 3) = (Int(chkT - chkT / 50 - 10)) * 2
                    If scotoma_Meta(scotomaCur_Meta, 3) < 2 Then scotoma_Meta(scotomaCur_Meta, 3) = 2
                End If

                ' Ctrl, Alt and Shift act on scotoma_Meta exactly as on scotoma above, including
                ' the all-or-nothing range test for width and height.
                If keyStr = "CTRL" Then scotoma_Meta(scotomaCur_Meta, 4) = scotoma_Meta(scotomaCur_Meta, 4) + (-Delta) / 4
                If keyStr = "AALT" Then
                    If scotoma_Meta(scotomaCur_Meta, 2) + (Delta) > 0 And scotoma_Meta(scotomaCur_Meta, 2) + Delta < AFeldDim Then
                        scotoma_Meta(scotomaCur_Meta, 2) = scotoma_Meta(scotomaCur_Meta, 2) + Delta
                    End If
                End If
                If keyStr = "SHIFT" Then
                    If scotoma_Meta(scotomaCur_Meta, 3) + (Delta) > 0 And scotoma_Meta(scotomaCur_Meta, 3) + Delta < AFeldDim Then
                        scotoma_Meta(scotomaCur_Meta, 3) = scotoma_Meta(scotomaCur_Meta, 3) + Delta
                    End If
                End If
                If scotoma_Meta(scotomaCur_Meta, 0) > AFeldDim Then scotoma_Meta(scotomaCur_Meta, 0) = AFeldDim - 1
                If scotoma_Meta(scotomaCur_Meta, 0) <= 0 Then scotoma_Meta(scotomaCur_Meta, 0) = 1
                If scotoma_Meta(scotomaCur_Meta, 1) > AFeldDim Then scotoma_Meta(scotomaCur_Meta, 1) = AFeldDim - 1
                If scotoma_Meta(scotomaCur_Meta, 1) <= 0 Then scotoma_Meta(scotomaCur_Meta, 1) = 1

                'change bezier curve
                If (frm.cbHori.Checked = False Or frm.cbVert.Checked = False) Or CalibrationMode = True Then
                    ' Reached when a direction is hidden or in calibration mode. Wheel up (Delta >
                    ' 0) sends step -1 and wheel down sends +1 for the line GetMouseLine found. In
                    ' calibration mode with both directions and no modifier, both the ellipse
                    ' resize above and this line change run.
                    GetMouseLine(frm, mouseX, Y)
                    If Delta > 0 Then
                        ichStep = -1
                    End If
                    If Delta < 0 Then
                        ichStep = +1
                    End If
                    ChgAmslerFeldWerteSub(frm, ichStep, Y, mouseX)
                End If
                frm.Refresh()
            End If

        Catch ex As Exception
            ' Errors are only logged; control still falls through to the focus step below.
            WriteLog("ModLANLETRA.CtrlMouseWheel: " & ex.Message, logmode, 0, 0, True)
        End Try
        Try
            ' Windows Forms sends wheel messages to the focused control, so focus goes back to
            ' PicB1 for the next wheel event.
            frm.PicB1.Focus()
        Catch ex As Exception
            WriteLog("ModLANLETRA.CtrlMouseWheel.PicB1.Focus(): " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' The checkbox states come in as parameters and steer lines and scotomas, while the
    ''' metamorphopsia block and the ellipse fills read the form's checkboxes directly. Pic is
    ''' refreshed only when RefreshPic is True.
    ''' </summary>
    Public Sub DrawAmsler(ByRef frm As Form1, ByVal Pic As System.Windows.Forms.PictureBox, ByVal Form1_cbHori_Checked As Boolean, ByVal Form1_cbVert_Checked As Boolean, ByVal Form1_CheckBox1_Checked As Boolean, ByRef tv As TreeView, Optional ByVal RefreshPic As Boolean = False)
        Dim p1 As Point
        Dim p2 As Point
        ' Any error jumps to ErrHandler, which usually resumes at the next statement, so one
        ' failed draw call skips only that step.
        On Error GoTo ErrHandler
        WriteLog("Do ModLANLETRA.DrawAmsler", 1100, 0, 0, True)
        ' Marks a redraw in progress; it is cleared just before the normal exit.
        bRedrawActiv = True
        Dim circleD As Single
        Dim stepFactor As Integer
        Dim errNum As Integer = 0
        Dim fieldWidth As Single
        Dim sizeH, i As Integer
        Dim bkBrush As SolidBrush
        Dim linePen, scotPen As Pen
        Dim iScot, iCol As Integer
        Dim penWidth As Single
        Dim sizeW, whichEye As Integer
        Dim posX, ellW As Single
        Dim posY As Single = 0
        posX = 0
        ellW = 0
        Dim ellH As Single = 0
        penWidth = 0.5
        iScot = 0
        Dim iRow, calibPos As Integer
        Dim markFont As Font
        Dim markRect As Rectangle
        Dim markSize As Size
        Dim fontSize As Integer

        ' Raises every stored width and height to at least 1 so no ellipse below has a zero or
        ' negative size.
        For iScot = 0 To scotomaMax - 1
            If scotoma(iScot, 2) < 1 Then scotoma(iScot, 2) = 1
            If scotoma(iScot, 3) < 1 Then scotoma(iScot, 3) = 1
            If scotoma_Meta(iScot, 2) < 1 Then scotoma_Meta(iScot, 2) = 1
            If scotoma_Meta(iScot, 3) < 1 Then scotoma_Meta(iScot, 3) = 1
        Next

        ' Pens are rebuilt from focol on each call so colour or SelLineThick changes take effect
        ' on the next redraw.
        myBezPen = New Pen(focol, penWidth)
        myBezPen.Width = penWidth
        myBezPenFat = New Pen(focol, SelLineThick)
        linePen = New Pen(focol, 1)
        mygraphics.Clear(bkcol)
        mygraphics.SmoothingMode = SmoothMode
        ' The field is square. Example: AFeldDim 400 at zoom 1.5 gives a 600 by 600 frame.
        sizeH = CInt(AFeldDim * ZoomFaktorAmsler)
        sizeW = sizeH
        mygraphics.DrawRectangle(linePen, 0, 0, sizeW, sizeH)

        'concentric circles around the centre
        posX = AFeldDim / 2 * ZoomFaktorAmsler
        ' Draws 21 rings around the field centre with diameters 0 to 10 units times zoom in steps
        ' of 0.5. After the loop circleD holds the largest ring, 10 * zoom, which the calibration
        ' marker reuses.
        For i = 0 To 100 Step 5
            circleD = i / 10 * ZoomFaktorAmsler
            mygraphics.DrawEllipse(linePen, posX - circleD / 2, posX - circleD / 2, circleD, circleD)
        Next
        stepFactor = 1
        fieldWidth = Math.Round(AFeldDim / AnzFelder * stepFactor * ZoomFaktorAmsler, roundFact)

        ' Distorted Bezier lines are drawn unless a manual outline is being drawn; keepMetaDraw
        ' forces them even then. Otherwise a straight grid is drawn.
        If Not bDrawScotom Or keepMetaDraw Then
            'bezier lines of the amsler field
            For iRow = 0 To AnzFelder - 1
                For iCol = 0 To AnzFelder - 1
                    penWidth = 0.5
                    ' Each (iCol, iRow) pair is one cubic Bezier segment with four stored control
                    ' points. A row is drawn thick if it is SelHori with hFett, or the last edited
                    ' line while horizontal lines are shown (both 1-based).
                    If iRow = SelHori - 1 Then
                        If hFett Then
                            penWidth = SelLineThick
                        End If
                    End If
                    If LastEditLineH > 0 Then
                        If Form1_cbHori_Checked Then
                            If iRow = LastEditLineH - 1 Then
                                penWidth = SelLineThick
                            End If
                        End If
                    End If
                    ' The shared P array is refilled for each segment with control points scaled
                    ' by ZoomFaktorAmsler and rounded by CInt.
                    P(0).X = CInt(AmslerBezierFeldH(iCol, iRow, 0).X * ZoomFaktorAmsler)
                    P(0).Y = CInt(AmslerBezierFeldH(iCol, iRow, 0).Y * ZoomFaktorAmsler)
                    P(1).X = CInt(AmslerBezierFeldH(iCol, iRow, 1).X * ZoomFaktorAmsler)
                    P(1).Y = CInt(AmslerBezierFeldH(iCol, iRow, 1).Y * ZoomFaktorAmsler)
                    P(2).X = CInt(AmslerBezierFeldH(iCol, iRow, 2).X * ZoomFaktorAmsler)
                    P(2).Y = CInt(AmslerBezierFeldH(iCol, iRow, 2).Y * ZoomFaktorAmsler)
                    P(3).X = CInt(AmslerBezierFeldH(iCol, iRow, 3).X * ZoomFaktorAmsler)
                    P(3).Y = CInt(AmslerBezierFeldH(iCol, iRow, 3).Y * ZoomFaktorAmsler)
                    If Form1_cbHori_Checked Then
                        DrawBezierCurve(mygraphics, P, 7, penWidth)
                    End If

                    penWidth = 0.5
                    ' The vertical highlight also compares iRow, so the outer index is the line
                    ' number in both arrays.
                    If iRow = SelVert - 1 Then
                        If vFett Then
                            penWidth = SelLineThick
                        End If
                    End If
                    If LastEditLineV > 0 Then
                        If Form1_cbVert_Checked Then
                            If iRow = LastEditLineV - 1 Then
                                penWidth = SelLineThick
                            End If
                        End If
                    End If
                    P(0).X = CInt(AmslerBezierFeldV(iCol, iRow, 0).X * ZoomFaktorAmsler)
                    P(0).Y = CInt(AmslerBezierFeldV(iCol, iRow, 0).Y * ZoomFaktorAmsler)
                    P(1).X = CInt(AmslerBezierFeldV(iCol, iRow, 1).X * ZoomFaktorAmsler)
                    P(1).Y = CInt(AmslerBezierFeldV(iCol, iRow, 1).Y * ZoomFaktorAmsler)
                    P(2).X = CInt(AmslerBezierFeldV(iCol, iRow, 2).X * ZoomFaktorAmsler)
                    P(2).Y = CInt(AmslerBezierFeldV(iCol, iRow, 2).Y * ZoomFaktorAmsler)
                    P(3).X = CInt(AmslerBezierFeldV(iCol, iRow, 3).X * ZoomFaktorAmsler)
                    P(3).Y = CInt(AmslerBezierFeldV(iCol, iRow, 3).Y * ZoomFaktorAmsler)
                    If Form1_cbVert_Checked Then
                        DrawBezierCurve(mygraphics, P, 7, penWidth)
                    End If
                    ' Abbruch ends both loops, leaving the rest of the lines undrawn.
                    If Abbruch Then Exit For
                Next
                If Abbruch Then Exit For
            Next
        Else
            'plain grid
            For i = 1 To AnzFelder
                ' The same posX serves as the x of the vertical line and the y of the horizontal
                ' line, giving AnzFelder lines each way at multiples of AFeldBreite.
                posX = i * AFeldBreite * ZoomFaktorAmsler
                posY = AFeldDim * ZoomFaktorAmsler
                mygraphics.DrawLine(linePen, posX, 1, posX, posY)
                mygraphics.DrawLine(linePen, 1, posX, posY, posX)
            Next
        End If

        bkBrush = New SolidBrush(bkcol)
        'scotomas
        If Form1_CheckBox1_Checked And Not bDrawScotom Then
            ' Slot 0 is always considered. Other slots are drawn only if width + height exceeds 4,
            ' so slots left at the 2-by-2 minimum stay hidden.
            For iScot = 0 To scotomaMax - 1
                If scotoma(iScot, 2) + scotoma(iScot, 3) > 4 Or iScot = 0 Then
                    ' Top-left corner is centre minus half size, then scaled. Example: centre
                    ' (200,150), size 176 by 40, zoom 1 gives (112,130).
                    posX = Int((scotoma(iScot, 0) - scotoma(iScot, 2) / 2) * ZoomFaktorAmsler)
                    posY = Int((scotoma(iScot, 1) - scotoma(iScot, 3) / 2) * ZoomFaktorAmsler)
                    ' The current slot gets a 2-pixel outline and the others 1 pixel.
                    If iScot = scotomaCur Then
                        linePen = New Pen(focol, 2)
                    Else
                        linePen = New Pen(focol, 1)
                    End If
                    ellW = scotoma(iScot, 2) * ZoomFaktorAmsler
                    ellH = scotoma(iScot, 3) * ZoomFaktorAmsler
                    If ellW > 1 Or ellH > 1 Then
                        ' Rotates about the ellipse centre: move the centre to the origin, rotate
                        ' by column 4 in degrees, move back. Append keeps that order.
                        mygraphics.ResetTransform()
                        mygraphics.TranslateTransform(-scotoma(iScot, 0) * ZoomFaktorAmsler, -scotoma(iScot, 1) * ZoomFaktorAmsler, System.Drawing.Drawing2D.MatrixOrder.Append)
                        mygraphics.RotateTransform(scotoma(iScot, 4), System.Drawing.Drawing2D.MatrixOrder.Append)
                        mygraphics.TranslateTransform(scotoma(iScot, 0) * ZoomFaktorAmsler, scotoma(iScot, 1) * ZoomFaktorAmsler, System.Drawing.Drawing2D.MatrixOrder.Append)
                        mygraphics.DrawEllipse(linePen, posX, posY, ellW, ellH)
                        ' Filling with the background brush hides the grid lines inside the
                        ' ellipse.
                        If frm.CheckBox1.Checked Then
                            mygraphics.FillEllipse(bkBrush, New Rectangle(CInt(posX), CInt(posY), CInt(scotoma(iScot, 2) * ZoomFaktorAmsler), CInt(scotoma(iScot, 3) * ZoomFaktorAmsler)))
                        End If
                    End If
                End If
            Next
        End If

        'metamorphopsia areas
        If Not Form1_CheckBox1_Checked And Not bDrawScotom Then
            ' Metamorphopsia areas are drawn only outside scotoma mode and with both directions
            ' shown, using the same geometry, slot filter and rotation as the scotoma block.
            If frm.cbHori.Checked And frm.cbVert.Checked Then
                For iScot = 0 To scotomaMax - 1
                    If scotoma_Meta(iScot, 2) + scotoma_Meta(iScot, 3) > 4 Or iScot = 0 Then
                        posX = Int((scotoma_Meta(iScot, 0) - scotoma_Meta(iScot, 2) / 2) * ZoomFaktorAmsler)
                        posY = Int((scotoma_Meta(iScot, 1) - scotoma_Meta(iScot, 3) / 2) * ZoomFaktorAmsler)
                        If iScot = scotomaCur_Meta Then
                            linePen = New Pen(focol, 2)
                        Else
                            linePen = New Pen(focol, 1)
                        End If
                        ellW = scotoma_Meta(iScot, 2) * ZoomFaktorAmsler
                        ellH = scotoma_Meta(iScot, 3) * ZoomFaktorAmsler
                        If ellW > 1 Or ellH > 1 Then
                            mygraphics.ResetTransform()
                            mygraphics.TranslateTransform(-scotoma_Meta(iScot, 0) * ZoomFaktorAmsler, -scotoma_Meta(iScot, 1) * ZoomFaktorAmsler, System.Drawing.Drawing2D.MatrixOrder.Append)
                            mygraphics.RotateTransform(scotoma_Meta(iScot, 4), System.Drawing.Drawing2D.MatrixOrder.Append)
                            mygraphics.TranslateTransform(scotoma_Meta(iScot, 0) * ZoomFaktorAmsler, scotoma_Meta(iScot, 1) * ZoomFaktorAmsler, System.Drawing.Drawing2D.MatrixOrder.Append)
                            mygraphics.DrawEllipse(linePen, posX, posY, ellW, ellH)
                            If frm.CheckBox1.Checked Then
                                mygraphics.FillEllipse(bkBrush, New Rectangle(CInt(posX), CInt(posY), CInt(scotoma_Meta(iScot, 2) * ZoomFaktorAmsler), CInt(scotoma_Meta(iScot, 3) * ZoomFaktorAmsler)))
                            End If
                        End If
                    End If
                Next
            End If
        End If
        ' Clears the last ellipse rotation so later drawing is not rotated.
        mygraphics.ResetTransform()

        'manually drawn scotoma
        If bDrawScotom Then
            linePen = New Pen(bkcol, 2)
            scotPen = New Pen(focol, 2)
            mygraphics.ResetTransform()
            ' Joins consecutive outline points into a polyline; with fewer than two points nothing
            ' is drawn.
            For i = 1 To iDrawScotomCount - 1
                p1.X = CInt(scotmanuell(i - 1).X * ZoomFaktorAmsler)
                p1.Y = CInt(scotmanuell(i - 1).Y * ZoomFaktorAmsler)
                p2.X = CInt(scotmanuell(i).X * ZoomFaktorAmsler)
                p2.Y = CInt(scotmanuell(i).Y * ZoomFaktorAmsler)
                mygraphics.DrawLine(scotPen, p1, p2)
            Next
        End If

        If CalibrationMode Then
            mygraphics.SmoothingMode = SmoothMode
            ' The reference marker takes the size of the largest centre ring and uses
            ' CalibReferenzPunkt.X for both coordinates, so it sits on the diagonal.
            calibPos = Int(CalibReferenzPunkt.X - circleD / 2)
            mygraphics.DrawEllipse(CalibPen, CSng(calibPos), CSng(calibPos), circleD, circleD)
            mygraphics.FillEllipse(CalibBrush, CSng(calibPos), CSng(calibPos), circleD, circleD)
            ' The second calibration point is drawn only when both coordinates are positive, with
            ' CalibP2 as its top-left corner and CalibPointD as its size.
            If CalibP2.X > 0 And CalibP2.Y > 0 Then
                mygraphics.DrawEllipse(CalibPen, CalibP2.X, CalibP2.Y, CalibPointD, CalibPointD)
                mygraphics.FillEllipse(CalibBrush, CalibP2.X, CalibP2.Y, CalibPointD, CalibPointD)
            End If
        End If

        'test version watermark
        If AvailFunct(0) = False Then
            ' When AvailFunct(0) is False, the text in St(328) is drawn over the field. A built-in
            ' text is used if it is shorter than 20 characters.
            markRect = New Rectangle(25, CInt(frm.PicB1.Height / 4), frm.PicB1.Width - 25, frm.PicB1.Height)
            fontSize = 40
            markFont = New Font("Century Gothic", fontSize)
            If St(328).Length < 20 Then
                St(328) = "TESTVERSION" & vbCrLf & "TESTVERSION" & vbCrLf & "TESTVERSION" & vbCrLf & "TESTVERSION" & vbCrLf & "TESTVERSION" & vbCrLf
            End If
            markSize = TextRenderer.MeasureText(St(328), markFont)
            ' The font shrinks by 2 from 40 until the text plus 20 pixels fits PicB1's width, or
            ' until size 8 is reached.
            While markSize.Width + 20 > frm.PicB1.Width And fontSize > 8
                fontSize = fontSize - 2
                markFont = New Font("Century Gothic", fontSize)
                markSize = TextRenderer.MeasureText(St(328), markFont)
            End While
            Using markFont
                TextRenderer.DrawText(mygraphics, St(328), markFont, markRect, Color.LightGray)
            End Using
        End If

        ' 0 means neither eye option is checked; LA overrides RA if both are.
        whichEye = 0
        If frm.RA.Checked Then
            whichEye = 2
        End If
        If frm.LA.Checked Then
            whichEye = 1
        End If
        ' Each redraw re-evaluates the field for the chosen eye, with onlyCalculation False so the
        ' label is refreshed.
        CalculateAmsler(frm, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, tv, False, False, whichEye)
        If RefreshPic Then
            Pic.Refresh()
        End If
        bRedrawActiv = False
        Exit Sub
' Logs the error. Unless Abbruch is set, execution resumes at the next statement, with one
' exception. For error 9, when AnzFelder exceeds the first dimension of AmslerBezierFeldH,
' AnzFelder is cut to that size and the sub returns. With Abbruch set, the sub ends after logging.
ErrHandler:
        errNum = Err.Number
        WriteLog("modLANLETRA.DrawAmsler: " & Err.Description, logmode, Err.Number, 0, True)
        If Not Abbruch Then
            If errNum = 9 Then
                If UBound(AmslerBezierFeldH, 1) + 1 < AnzFelder Then
                    WriteLog("Error in AnzFelder > Ubound(Field): " & AnzFelder & " > " & UBound(AmslerBezierFeldH, 1), 0, 0, 0, True)
                    AnzFelder = UBound(AmslerBezierFeldH, 1) + 1
                    Exit Sub
                End If
            End If
            Resume Next
        End If
    End Sub

#Region "Calculate Amsler"

    ''' <summary>
    ''' Computes the grid evaluation for the label and stores it as the value of the current or
    ''' given eye.
    ''' </summary>
    Public Sub CalculateAmsler(ByRef frm As Form1, ByRef AmslerBezierFeldH As Point(,,), ByRef AmslerBezierFeldV As Point(,,),
                        ByVal scotoma As Integer(,), ByVal scotomaMeta As Integer(,), ByVal TV As TreeView,
                        Optional ByVal onlyCalculation As Boolean = False, Optional ByVal calcAll As Boolean = False, Optional ByVal WelchesAuge As Integer = 0)
        ' Errors are logged and execution resumes at the next statement, so later storage steps
        ' still run.
        On Error GoTo ErrHandler
        WriteLog("Do CalculateAmsler", 1100, 0, 0, True)

        ' WelchesAuge: 0 means default (current eye, also updates the selected tree node)
        '              1 for LA or 2 for RA
        Dim ResultString As String
        Dim VA_Result_Scotoma As String

        VA_Result_Scotoma = ""
        ResultString = ""


        ' CalcMethod 0 passes the scotoma checkbox state, 1 passes a per-eye meta mark, and any
        ' other value passes False. Each branch keeps the returned text in lblValues.Text and
        ' ResultString in its Tag.
        Select Case CalcMethod
            Case 0
                frm.lblValues.Text = CalculateAmsler_1(AmslerBezierFeldH,
                                                   AmslerBezierFeldV,
                                                   scotoma, scotomaMeta, VA_Result_Scotoma,
                                                   frm.cbHori.Checked, frm.cbVert.Checked, frm.CheckBox1.Checked,
                                                   onlyCalculation, calcAll, WelchesAuge, ResultString)
                frm.lblValues.Tag = ResultString
            Case 1
                Dim metaMarked As Boolean = False
                ' The flag is set only when the eye's mark is "+"; with WelchesAuge 0 it stays
                ' False.
                If WelchesAuge = 2 And MetaMarkRA = "+" Then metaMarked = True
                If WelchesAuge = 1 And MetaMarkLA = "+" Then metaMarked = True
                frm.lblValues.Text = CalculateAmsler_2(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotomaMeta, VA_Result_Scotoma,
                                                            frm.cbHori.Checked, frm.cbVert.Checked, metaMarked,
                                                            onlyCalculation, calcAll, WelchesAuge, ResultString)
                frm.lblValues.Tag = ResultString

            Case Else
                frm.lblValues.Text = CalculateAmsler_3(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotomaMeta, VA_Result_Scotoma,
                                                            frm.cbHori.Checked, frm.cbVert.Checked, False,
                                                            onlyCalculation, calcAll, WelchesAuge, ResultString)
                frm.lblValues.Tag = ResultString

        End Select

        ' When AvailFunct(0) is False, the label piece found by GetPartStr after St(97) is
        ' replaced with a zero value built with deciDelim. Replace changes every occurrence of
        ' that piece.
        If AvailFunct(0) = False Then
            Dim tmpStr As String
            tmpStr = GetPartStr(frm.lblValues.Text, St(97), "|", True, False, False, False, 1, False, False, False)
            frm.lblValues.Text = Replace(frm.lblValues.Text, tmpStr, ": 0" & deciDelim & "000 ")

        End If

        If Not onlyCalculation Then
            'refresh statusdisplay only if not onlyCalculation mode set
            frm.lblValues.Refresh()
        End If

        ' For WelchesAuge 0 the result goes to slot 0 if LA is checked, else slot 1. A selected
        ' level-2 tree node labelled St(46) or St(47) is then rewritten with slot 1 or slot 0.
        If WelchesAuge = 0 Then
            'calculate default field (display, storing in current eye var)
            If frm.LA.Checked Then
                chgCurrentPatValues(0, ResultString)
            Else
                chgCurrentPatValues(1, ResultString)
            End If
            If Not IsNothing(TV.SelectedNode) Then
                If TV.SelectedNode.Level = 2 Then
                    If InStr(TV.SelectedNode.Text, St(46) & dDelim) > 0 Then
                        TV.SelectedNode.Text = St(46) & dDelim & getCurrentPatValues(1)
                    End If
                    If InStr(TV.SelectedNode.Text, St(47) & dDelim) > 0 Then
                        TV.SelectedNode.Text = St(47) & dDelim & getCurrentPatValues(0)
                    End If
                End If
            End If

        Else
            'store the value of the given eye only
            chgCurrentPatValues(WelchesAuge - 1, ResultString)
        End If
        ' Slot 2 always receives the patient text from cmbPatient.
        chgCurrentPatValues(2, frm.cmbPatient.Text)
        Exit Sub
ErrHandler:
        WriteLog("modLANLETRA.CalculateAmsler: " & Err.Description, logmode, Err.Number, 0, True)
        ' Resume Next continues after the failing statement, so one error does not stop the
        ' remaining label and storage steps.
        Resume Next
    End Sub
#End Region
End Module
