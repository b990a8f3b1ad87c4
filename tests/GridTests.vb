''' <summary>
''' Drives the main form through synthetic mouse, key and lifecycle events and checks the shared
''' grid and scotoma state that the events change. ClickAt and WheelAt turn a grid point into the
''' events the form expects: a click goes to PicB1 in its own coordinates, and a wheel turn goes to
''' the form, shifted by PicB1's position. Every test starts with StartFresh and then MainForm, and
''' ends with CloseMainForm. This order matters because the arrays AmslerBezierFeldH/V, scotoma,
''' scotoma_Meta and flags such as HasChanged are module-wide and would otherwise carry over from
''' one test to the next. Assertions read those globals straight after each raised event.
''' </summary>
Friend Module GridActions
    '''<summary>A left click on the grid as WinForms raises it: press, click, release.</summary>
    Sub ClickAt(f As Form1, x As Integer, y As Integer)
        ' The three events follow each other in the order WinForms raises them, so handlers that
        ' start work on the press and finish it on the release see a complete click.
        For Each ev In {"OnMouseDown", "OnMouseClick", "OnMouseUp"}
            ' The coordinates are relative to the picture box, so points read from the
            ' AmslerBezierFeld arrays can be passed unchanged.
            Raise(f.PicB1, ev, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Next
    End Sub

    '''<summary>A wheel turn over the grid point (x, y) as Mono delivers it: to the form, in its coordinates.</summary>
    Sub WheelAt(f As Form1, x As Integer, y As Integer, delta As Integer)
        ' The grid point is shifted by PicB1's offset. For example, with PicB1 at Left 10, Top 20,
        ' the grid point (100, 50) arrives as form point (110, 70).
        Raise(f, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, x + f.PicB1.Left, y + f.PicB1.Top, delta))
    End Sub
End Module

Public Class GridTests
    <Fact>
    Public Sub StartGivesReadyGridForBothEyes()
        StartFresh()
        Dim f As Form1 = MainForm()
        Assert.True(ChgIsFree)
        ' The arrays are zero-based, so an upper bound of AnzFelder - 1 means both eye stores have
        ' AnzFelder entries along the checked dimension.
        Assert.Equal(AnzFelder - 1, UBound(AmslerBezierFeldHrA, 1))
        Assert.Equal(AnzFelder - 1, UBound(AmslerBezierFeldVlA, 2))
        Assert.Equal(St(21), f.RA.Text)
        Assert.Equal(St(99), f.EMail1.Text)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub ClickOnHorizontalLineBendsItAndEnablesSave()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True
        ' Point is a value type, so the shallow Clone still gives independent values that the
        ' click cannot alter.
        Dim before As Point(,,) = CType(AmslerBezierFeldH.Clone(), Point(,,))
        Dim p As Point = AmslerBezierFeldH(3, 2, 1)
        ' Four pixels below the grid point, the click lands next to the line rather than exactly
        ' on it.
        ClickAt(f, p.X, p.Y + 4)
        ' Cast(Of Point) flattens both 3-D arrays in element order, so the assert compares them
        ' element by element.
        Assert.NotEqual(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        Assert.True(HasChanged)
        Assert.True(f.cmdSave.Enabled)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub VerticalClickBendsTheVerticalLineUnderThePointer()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbVert.Checked = True
        Dim before As Point(,,) = CType(AmslerBezierFeldV.Clone(), Point(,,))
        ClickAt(f, AmslerBezierFeldV(4, 2, 1).X + 3, AmslerBezierFeldV(4, 2, 1).Y + 3)
        Assert.NotEqual(before(4, 2, 1), AmslerBezierFeldV(4, 2, 1))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub StartWithTodaysResultIsLaidOutLikeAFirstStart()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True
        ClickAt(f, AmslerBezierFeldH(3, 2, 1).X, AmslerBezierFeldH(3, 2, 1).Y + 4)
        f.cmdSave.PerformClick()
        ' The point is captured after saving and before closing, so the reopened form is checked
        ' against what was saved.
        Dim bent As Point = AmslerBezierFeldH(3, 2, 1)
        CloseMainForm()
        f = MainForm()
        Assert.Equal(bent, AmslerBezierFeldH(3, 2, 1))
        ' The grid box is one pixel wider than AFeldDim, and the buttons and labels must lie right
        ' of it or below it, whether or not a result was loaded.
        Assert.Equal(AFeldDim + 1, f.PicB1.Width)
        Assert.True(f.cmdSave.Left > f.PicB1.Right And f.lblValues.Top > f.PicB1.Bottom And f.lblInfo1.Top > f.PicB1.Bottom)
        Assert.True(f.RA.Left >= f.LA.Right) ' both eye buttons readable
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub EyeSwitchKeepsEachEyesGrid()
        StartFresh()
        Dim f As Form1 = MainForm()
        ' Editing the working array while the right eye is active. The switch to the left eye must
        ' copy this into AmslerBezierFeldHrA and load the left eye's own grid.
        AmslerBezierFeldH(1, 1, 1) = New Point(7, 9)
        scotoma(10, 0) = 124 : scotoma(10, 2) = 30 ' the eleventh scotoma
        f.LA.Checked = True
        Assert.Equal(New Point(7, 9), AmslerBezierFeldHrA(1, 1, 1))
        Assert.NotEqual(New Point(7, 9), AmslerBezierFeldH(1, 1, 1))
        Assert.NotEqual(124, scotoma(10, 0))
        ' Switching back must restore both the bent grid point and the eleventh scotoma entry from
        ' the right eye's store.
        f.RA.Checked = True
        Assert.Equal(New Point(7, 9), AmslerBezierFeldH(1, 1, 1))
        Assert.Equal(124, scotoma(10, 0))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub InvertIsKeptPerEye()
        StartFresh()
        Dim f As Form1 = MainForm()
        ' Inversion is recorded for the right eye in CurrentInversStateRA and turns bkcol white.
        ' The left eye then starts with its own, unticked state.
        f.CheckBox2.Checked = True
        Assert.True(CurrentInversStateRA)
        Assert.Equal(Color.White, bkcol)
        f.LA.Checked = True
        Assert.False(f.CheckBox2.Checked)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub IndexToggleShortensTheValues()
        StartFresh()
        Dim f As Form1 = MainForm()
        Dim full As String = f.lblValues.Text
        ' Clicking the label toggles between two texts, so a second click must restore the full
        ' text exactly.
        Raise(f.lblValues, "OnClick", EventArgs.Empty)
        Assert.NotEqual(full, f.lblValues.Text)
        Raise(f.lblValues, "OnClick", EventArgs.Empty)
        Assert.Equal(full, f.lblValues.Text)
        CloseMainForm()
    End Sub
    <Fact>
    Public Sub ResetAndNewExamGiveStraightLinesAgain()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True
        Dim before As Point(,,) = CType(AmslerBezierFeldH.Clone(), Point(,,))
        Dim p As Point = AmslerBezierFeldH(3, 2, 1)
        ClickAt(f, p.X, p.Y + 4)
        ' cmdNull returns the grid to the copy taken before the bend.
        f.cmdNull.PerformClick()
        Assert.Equal(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        ClickAt(f, p.X, p.Y + 4)
        ' A new exam must also reset the stored right-eye marks. The test expects 1 in the cell
        ' that was set to 40, and St(25) in RTB1.
        scotomaRA(12, 2) = 40 ' a stored thirteenth mark
        f.NewExamToolStripMenuItem.PerformClick()
        Assert.Equal(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        Assert.Equal(1, scotomaRA(12, 2))
        Assert.Equal(St(25), f.RTB1.Text)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub OwnDataIsCheckedStoredAndBackOnNextStart()
        StartFresh()
        Dim f As Form1 = MainForm()
        Dim shown As String = ""
        f.EMail1.Text = "no address"
        ' The handler keeps the dialog's text in shown, so the assert can check which message the
        ' validation raised.
        Answer(Sub(d) shown = Said(d))
        Raise(f.EMail1, "OnValidated", EventArgs.Empty)
        Assert.Equal(St(175), shown)
        f.EMail1.Text = "me@example.org"
        Raise(f.EMail1, "OnValidated", EventArgs.Empty)
        ' A valid address is written to the ini file under System/MyMail, which is where the next
        ' start reads EMail1 from.
        Assert.Equal("me@example.org", ReadFromIniFile(iniFile, "System", "MyMail", "", IniRetVal.Text))
        f.cmbPatientText.Text = "anna"
        Raise(f.cmbPatientText, "OnLostFocus", EventArgs.Empty)
        ' The name is read back after LostFocus, so the later comparison uses whatever text the
        ' handler left, not the typed one.
        Dim name As String = f.cmbPatientText.Text
        CloseMainForm()
        f = MainForm()
        Assert.Equal("me@example.org", f.EMail1.Text)
        Assert.Equal(name, f.cmbPatientText.Text)
        CloseMainForm()
    End Sub
End Class

Public Class GridInputTests
    <Fact>
    Public Sub WheelBendsTheLineUnderThePointer()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True
        Dim values As String = f.lblValues.Text
        Dim before As Point(,,) = CType(AmslerBezierFeldH.Clone(), Point(,,))
        Dim p As Point = AmslerBezierFeldH(3, 2, 1)
        ' A delta of 120 is one wheel notch upward, aimed 4 pixels below the same grid point the
        ' click tests use.
        WheelAt(f, p.X, p.Y + 4, 120)
        Assert.NotEqual(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        Assert.NotEqual(values, f.lblValues.Text)
        Assert.True(f.cmdSave.Enabled)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub PageDownBendsAndArrowMovesToTheNextLine()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True
        Dim p As Point = AmslerBezierFeldH(3, 2, 1)
        WheelAt(f, p.X, p.Y + 4, 120)
        ' Focus is captured after the wheel turn, so the key events go to the control the form
        ' itself focused.
        Dim focused As Control = f.ActiveControl
        Dim before As Point(,,) = CType(AmslerBezierFeldH.Clone(), Point(,,))
        ' The screen pointer is placed over the grid point the wheel used, since the key handlers
        ' work from Cursor.Position rather than from event coordinates.
        Cursor.Position = New Point(f.Left + f.PicB1.Left + p.X, f.Top + f.PicB1.Top + p.Y + 4)
        Raise(focused, "OnKeyUp", New KeyEventArgs(Keys.PageDown))
        Assert.NotEqual(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        Dim y As Integer = Cursor.Position.Y
        Raise(focused, "OnKeyUp", New KeyEventArgs(Keys.Down))
        ' The Down arrow must move the pointer to the next line below, so its screen Y grows.
        Assert.True(Cursor.Position.Y > y)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub DrawnOutlineBecomesScotomaThatKeysClearAndFill()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.CheckBox1.Checked = True
        Raise(f.PicB1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 200, 150, 0))
        ' There are nineteen points from 0 to 360 degrees, tracing an ellipse centred on (150,
        ' 150) that spans 100 pixels across and 60 down. Both the first and last points are (200,
        ' 150), matching the press and the release.
        For a As Integer = 0 To 360 Step 20
            Dim x As Integer = 150 + CInt(50 * Math.Cos(a * Math.PI / 180))
            Dim y As Integer = 150 + CInt(30 * Math.Sin(a * Math.PI / 180))
            Raise(f.PicB1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x, y, 0))
        Next
        Raise(f.PicB1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 200, 150, 0))
        ' The recorded mark must sit near the outline's centre, with its size near the 100-pixel
        ' width, within a ±20 tolerance.
        Assert.InRange(scotoma(scotomaCur, 0), 140, 160)
        Assert.InRange(scotoma(scotomaCur, 1), 140, 160)
        Assert.InRange(scotoma(scotomaCur, 2), 80, 120)
        Assert.True(HasChanged)
        ' Ctrl+A sets the size column to AFeldDim and Delete sets it to 1, both acting on the
        ' current mark.
        Raise(f.cmdNull, "OnKeyUp", New KeyEventArgs(Keys.Control Or Keys.A))
        Assert.Equal(AFeldDim, scotoma(scotomaCur, 2))
        Raise(f.cmdNull, "OnKeyUp", New KeyEventArgs(Keys.Delete))
        Assert.Equal(1, scotoma(scotomaCur, 2))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub BothDirectionsClickPlacesTheDistortionAreaAndWheelSizesIt()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True : f.cbVert.Checked = True
        ClickAt(f, 120, 130)
        ' The last argument is a precision of two decimal places for the Double comparison.
        Assert.Equal(120, scotoma_Meta(scotomaCur_Meta, 0), 2)
        Assert.Equal(130, scotoma_Meta(scotomaCur_Meta, 1), 2)
        ' The wheel turn is 100 pixels to the right of the placed centre, and the area must grow
        ' beyond 100.
        WheelAt(f, 220, 130, 120)
        Assert.True(scotoma_Meta(scotomaCur_Meta, 2) > 100)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub TiltedBlindSpotLeavesTheWatermarkUpright()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.CheckBox1.Checked = True
        ' AvailFunct(0) is cleared before drawing, as in the zeroed-index test further down.
        AvailFunct(0) = False
        scotoma(0, 0) = 150 : scotoma(0, 1) = 150 : scotoma(0, 2) = 60 : scotoma(0, 3) = 30
        f.PicB1.Refresh()
        ' The bitmap is cloned because the next Refresh redraws into Picb1Bitmap itself.
        Dim upright As Bitmap = CType(Picb1Bitmap.Clone(), Bitmap)
        scotoma(0, 4) = 90
        f.PicB1.Refresh()
        ' The expected mark centre is scaled by ZoomFaktorAmsler, the same factor applied to the
        ' exclusion radius below.
        Dim c As Double = 150 * ZoomFaktorAmsler
        For x As Integer = 0 To upright.Width - 1 Step 3
            For y As Integer = 0 To upright.Height - 1 Step 3
                ' Only pixels farther than 40 × ZoomFaktorAmsler from the centre are compared,
                ' sampling every third pixel each way. The mark may therefore turn with the tilt,
                ' but everything else, including the watermark, must stay identical.
                If (x - c) ^ 2 + (y - c) ^ 2 > (40 * ZoomFaktorAmsler) ^ 2 Then Assert.Equal(upright.GetPixel(x, y), Picb1Bitmap.GetPixel(x, y))
            Next
        Next
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub OldFormatMarkersInEverySlotBecomeBlindSpots()
        StartFresh()
        Dim f As Form1 = MainForm()
        ' These settings put the form in the old-format state. Slot 12 of scotoma_Meta is then
        ' converted into scotoma while painting, so Refresh must run before the assert.
        CalcMethod = 1 : LastLoadFileFormat = 4 : MetaMarkRA = "+"
        scotoma_Meta(12, 0) = 300 : scotoma_Meta(12, 1) = 300 : scotoma_Meta(12, 2) = 200 : scotoma_Meta(12, 3) = 200
        f.PicB1.Refresh()
        Assert.Equal(200, scotoma(12, 2))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub EachOverlapOfTwoBlindSpotsCountsItsOwnArea()
        StartFresh()
        MainForm()
        scotoma(0, 0) = 150 : scotoma(0, 1) = 150 : scotoma(0, 2) = 100 : scotoma(0, 3) = 100
        scotoma(1, 0) = 150 : scotoma(1, 1) = 150 : scotoma(1, 2) = 100 : scotoma(1, 3) = 100
        ' Both marks are identical with size 100. The combined intersection area is expected to be
        ' about two areas of a circle of radius 50 × ZoomFaktorAmsler, within ±5%.
        Dim circle As Double = Math.PI * (50 * ZoomFaktorAmsler) ^ 2
        Assert.InRange(CalcEllipsenAreaIntersection(scotoma, True), 1.9 * circle, 2.1 * circle)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub WithoutLicenceTheIndexIsZeroed()
        StartFresh()
        Dim f As Form1 = MainForm()
        AvailFunct(0) = False
        f.PicB1.Refresh()
        ' DoEvents lets queued label updates run before the text is read.
        Application.DoEvents()
        ' deciDelim supplies the decimal separator, so the expected "0.000" form holds under any
        ' culture.
        Assert.Contains(St(97) & ": 0" & deciDelim & "000", f.lblValues.Text)
        CloseMainForm()
    End Sub
End Class
