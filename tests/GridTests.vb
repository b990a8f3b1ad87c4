Public Class GridTests
    <Fact>
    Public Sub StartGivesReadyGridForBothEyes()
        StartFresh()
        Dim f As Form1 = MainForm()
        Assert.True(ChgIsFree)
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
        Dim before As Point(,,) = CType(AmslerBezierFeldH.Clone(), Point(,,))
        Dim p As Point = AmslerBezierFeldH(3, 2, 1)
        Raise(f.PicB1, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y + 4, 0))
        Assert.NotEqual(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        Assert.True(HasChanged)
        Assert.True(f.cmdSave.Enabled)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub EyeSwitchKeepsEachEyesGrid()
        StartFresh()
        Dim f As Form1 = MainForm()
        AmslerBezierFeldH(1, 1, 1) = New Point(7, 9)
        f.LA.Checked = True
        Assert.Equal(New Point(7, 9), AmslerBezierFeldHrA(1, 1, 1))
        Assert.NotEqual(New Point(7, 9), AmslerBezierFeldH(1, 1, 1))
        f.RA.Checked = True
        Assert.Equal(New Point(7, 9), AmslerBezierFeldH(1, 1, 1))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub InvertIsKeptPerEye()
        StartFresh()
        Dim f As Form1 = MainForm()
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
        Raise(f.PicB1, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y + 4, 0))
        f.cmdNull.PerformClick()
        Assert.Equal(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        Raise(f.PicB1, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y + 4, 0))
        f.NewExamToolStripMenuItem.PerformClick()
        Assert.Equal(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        Assert.Equal(St(25), f.RTB1.Text)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub OwnEmailIsCheckedAndStored()
        StartFresh()
        Dim f As Form1 = MainForm()
        Dim shown As String = ""
        f.EMail1.Text = "no address"
        Answer(Sub(d)
                   shown = d.Controls.OfType(Of Label).Select(Function(l) l.Text).FirstOrDefault()
                   d.DialogResult = DialogResult.OK
               End Sub)
        Raise(f.EMail1, "OnValidated", EventArgs.Empty)
        Assert.Equal(St(175), shown)
        f.EMail1.Text = "me@example.org"
        Raise(f.EMail1, "OnValidated", EventArgs.Empty)
        Assert.Equal("me@example.org", ReadFromIniFile(iniFile, "System", "MyMail", "", IniRetVal.Text))
        CloseMainForm()
    End Sub
End Class
