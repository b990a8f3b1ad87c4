''' <summary>
''' Tests saving and opening results through the main form: round trips of the grid, scotomas and
''' remark; a file encrypted with another key; earlier results that are shown and printed but never
''' saved over today's; auto-save; and flicker through saved days. Further tests cover the
''' encryption, history, master data, diary and report helpers. Result files are named from the user
''' domain and the day, so SaveAsDay moves today's file to an earlier day's name. Choose answers the
''' open-file dialog by filling its name box and pressing Open.
''' </summary>
Public Class FileTests
    '''<summary>Answers the open-file dialog (Mono's own form) with the given file.</summary>
    Private Shared Function Choose(file As String) As Action(Of Form)
        Return Sub(d)
                   ' The name box is the plain ComboBox whose text has no "*". The exact type
                   ' check leaves out derived combo boxes, and the "*" test leaves out the filter
                   ' box.
                   d.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = file
                   d.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub SaveThenOpenThroughTheButtonsGivesTheResultBack()
        StartFresh()
        Dim f As Form1 = MainForm()
        ' Values are written straight into the shared arrays so that the save and open show
        ' whether they survive the round trip.
        AmslerBezierFeldH(2, 3, 1) = New Point(11, 22)
        scotoma(0, 0) = 123 : scotoma(0, 2) = 40
        scotoma(10, 0) = 124 : scotoma(10, 2) = 30 ' the eleventh scotoma
        f.RTB1.Text = "blurred corner"
        ' A ticked CheckBox2 must come back as CurrentInversStateRA being True.
        f.CheckBox2.Checked = True
        f.cmdSave.PerformClick()
        ' The expected name is the user domain, an underscore, today's date as yyyy-MM-dd and
        ' ".akf".
        Dim file As String = MyDocFolder & Environment.UserDomainName & "_" & Today.ToString("yyyy-MM-dd") & ".akf"
        Assert.True(FileEx(file))
        Assert.True(FileEx(AccFile))
        Assert.True(FileEx(StammDatenFile))
        Assert.NotEmpty(Directory.GetFiles(HistoryFolder, "*.rtf"))
        ' After a save the button stays off until something changes.
        Assert.False(f.cmdSave.Enabled)
        ' initPatient runs before the file is opened, so the checks below read what the open
        ' restores.
        f.initPatient()
        Answer(Choose(file))
        f.cmdOpen.PerformClick()
        Assert.Equal(New Point(11, 22), AmslerBezierFeldH(2, 3, 1))
        Assert.Equal(123, scotoma(0, 0))
        Assert.Equal(124, scotoma(10, 0))
        Assert.Equal("blurred corner", f.RTB1.Text.TrimEnd())
        Assert.True(CurrentInversStateRA)
        Assert.False(HasChanged)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub FileOfAnotherKeyIsReportedAndTheGridStaysUsable()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cmdSave.PerformClick()
        ' Replacing aesKey after the save leaves the saved file unreadable with the current key.
        aesKey = Text.Encoding.UTF8.GetBytes("another key")
        Dim shown As String = ""
        Answer(Choose(GetSubFiles(MyDocFolder, "*.akf", 0, False)(0)),
               Sub(d) shown = Said(d))
        f.cmdOpen.PerformClick()
        Assert.Equal(St(41), shown)
        f.cbHori.Checked = True
        Dim before As Point(,,) = CType(AmslerBezierFeldH.Clone(), Point(,,))
        ' With horizontal lines on, a click four pixels below a grid point must still bend the
        ' grid after the failed open.
        ClickAt(f, AmslerBezierFeldH(3, 2, 1).X, AmslerBezierFeldH(3, 2, 1).Y + 4)
        Assert.NotEqual(before.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub NameDialogAnsweredNotToGoOnWithoutANameReturnsNone()
        StartFresh()
        Dim f As Form1 = MainForm()
        seperateName = True
        Dim p As New frmPatient With {.formUse = 1} ' as SaveFile opens it
        ' OK is posted with BeginInvoke, so the question it raises can take the second answer, No.
        Answer(Sub(d) d.BeginInvoke(Sub() CType(d, frmPatient).btnOK.PerformClick()),
               Reply(DialogResult.No))
        p.ShowDialog(f)
        Assert.Equal("", p.strResult)
        ' With no name confirmed, the name built from St(235) and St(236) must not enter the
        ' patient list.
        Assert.DoesNotContain(getName(St(235), St(236)), f.Patienten)
        CloseMainForm()
    End Sub

    ''' <summary>Saves the shown result as the file of an earlier day.</summary>
    Private Shared Sub SaveAsDay(f As Form1, remark As String, day As Date)
        f.RTB1.Text = remark
        ' The menu save writes today's file. It is then moved to the given day's name, and its
        ' write time is set to that day as well.
        f.SpeichernToolStripMenuItem.PerformClick()
        Dim today As String = MyDocFolder & Environment.UserDomainName & "_" & Date.Today.ToString("yyyy-MM-dd") & ".akf"
        Dim other As String = MyDocFolder & Environment.UserDomainName & "_" & day.ToString("yyyy-MM-dd") & ".akf"
        File.Move(today, other)
        File.SetLastWriteTime(other, day)
    End Sub

    <Fact>
    Public Sub FlickerCyclesThroughTheSavedDaysAndStopsOnToday()
        StartFresh()
        Dim f As Form1 = MainForm()
        For Each d As Date In {#11/29/2025#, #11/30/2025#, #12/1/2025#}
            SaveAsDay(f, d.ToString("yyyy-MM-dd"), d)
        Next
        f.RTB1.Text = "today"
        f.FlickerToolStripMenuItem.PerformClick()
        Assert.True(f.TimerFlicker.Enabled)
        ' The timer is stopped so that each PageDown steps the cycle by hand, one result per key
        ' press.
        f.TimerFlicker.Enabled = False
        Dim seen As New List(Of String)
        For i As Integer = 1 To 3
            seen.Add(f.RTB1.Text.TrimEnd())
            Raise(f.cmdNull, "OnKeyUp", New KeyEventArgs(Keys.PageDown))
        Next
        ' Only which results appear is checked, not their order. With three steps over three saved
        ' days plus today, the oldest saved day is left out.
        Assert.Equal({"2025-11-30", "2025-12-01", "today"}, seen.OrderBy(Function(t) t)) ' the newest three
        f.FlickerToolStripMenuItem.PerformClick()
        Assert.False(f.TimerFlicker.Enabled)
        ' Switching flicker off returns to today's remark.
        Assert.Equal("today", f.RTB1.Text.TrimEnd())
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub AnEarlierResultIsShownAndPrintedButNeverSavedOverToday()
        StartFresh()
        Dim f As Form1 = MainForm()
        SaveAsDay(f, "earlier", #12/1/2025#)
        f.cbHori.Checked = True
        Dim p As Point = AmslerBezierFeldH(3, 2, 1)
        ClickAt(f, p.X, p.Y + 4)
        ' Today's file is saved after a change, and its bytes are kept to show that nothing
        ' afterwards writes over it.
        f.cmdSave.PerformClick()
        Dim todays() As Byte = File.ReadAllBytes(UserDateiname)
        Answer(Choose(MyDocFolder & Environment.UserDomainName & "_2025-12-01.akf"))
        f.cmdOpen.PerformClick()
        Assert.Equal("earlier", f.RTB1.Text)
        Raise(f.CheckBox2, "OnClick", EventArgs.Empty) ' inverting the colours counts as a change
        Dim preview As New Printing.PreviewPrintController
        ' The preview controller collects the pages instead of printing them, so their count can
        ' be checked.
        f.PrintDocument1.PrintController = preview
        f.cmdPrint.PerformClick()
        Assert.Equal(4, preview.GetPreviewPageInfo().Length)
        Assert.Equal(#12/1/2025#, CDate(exDate)) ' printed with its own date
        ' Even after the inversion change, printing the earlier result has not written over
        ' today's file.
        Assert.Equal(todays, File.ReadAllBytes(UserDateiname))
        Dim shown As Point(,,) = CType(AmslerBezierFeldH.Clone(), Point(,,))
        ' While the earlier result is shown, a click leaves the grid unchanged. After New exam the
        ' same click bends it again.
        ClickAt(f, p.X, p.Y + 4)
        Assert.Equal(shown.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        f.NewExamToolStripMenuItem.PerformClick()
        ClickAt(f, p.X, p.Y + 4)
        Assert.NotEqual(shown.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        CloseMainForm()
        File.Delete(UserDateiname) ' a restart with only the earlier result: a fresh, editable grid
        f = MainForm()
        f.cbHori.Checked = True
        shown = CType(AmslerBezierFeldH.Clone(), Point(,,))
        ClickAt(f, p.X, p.Y + 4)
        Assert.NotEqual(shown.Cast(Of Point), AmslerBezierFeldH.Cast(Of Point))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub WithAutoSaveARestartKeepsTodaysMarksAndTheRemarkAsTyped()
        StartFresh()
        ' AutoSave in the ini makes each close save today's result and each start open it again.
        WriteToIniFile(iniFile, "System", "AutoSave", "True")
        Dim f As Form1 = MainForm()
        f.cbHori.Checked = True
        ClickAt(f, AmslerBezierFeldH(3, 2, 1).X, AmslerBezierFeldH(3, 2, 1).Y + 4)
        Dim bent As Point = AmslerBezierFeldH(3, 2, 1)
        f.RTB1.Text = "blurred corner"
        For cycle As Integer = 1 To 2 ' each close saves, each start opens
            CloseMainForm()
            f = MainForm()
            Assert.Equal(bent, AmslerBezierFeldH(3, 2, 1))
            Assert.Equal("blurred corner", f.RTB1.Text)
            ' The whole remark is selected so its colour can be checked: it must come back black,
            ' as typed.
            f.RTB1.SelectAll()
            Assert.Equal(Color.Black, f.RTB1.SelectionColor)
        Next
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub FlickerNeedsTwoResults()
        StartFresh()
        Dim f As Form1 = MainForm()
        Dim shown As String = ""
        ' With no saved result, Flicker shows St(338) and leaves the timer off.
        Answer(Sub(d) shown = Said(d))
        f.FlickerToolStripMenuItem.PerformClick()
        Assert.Equal(St(338), shown)
        Assert.False(f.TimerFlicker.Enabled)
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub AutoSaveFromTheIniSavesOnTheFiveMinuteTimer()
        StartFresh()
        WriteToIniFile(iniFile, "System", "AutoSave", "True")
        Dim f As Form1 = MainForm()
        ' Today's file is deleted first, so only the timer tick can have written it again.
        If FileEx(UserDateiname) Then File.Delete(UserDateiname)
        f.RTB1.Text = "saved by the timer"
        ' Raise calls the timer's OnTick directly instead of waiting five minutes.
        Raise(f.Timer5min, "OnTick", EventArgs.Empty)
        Assert.True(loadFile(f, UserDateiname))
        Assert.Equal("saved by the timer", f.RTB1.Text.TrimEnd())
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub EncryptedFileWhoseCipherHoldsTheMarkerComesBackWhole()
        StartFresh()
        Dim key() As Byte = Text.Encoding.UTF8.GetBytes("k")
        Dim plain As String = "exam 199549" & vbCrLf ' its cipher holds the bytes "=|=" at a block boundary
        For k As Integer = 1 To 40 : plain &= "row " & k & ": 0.000" & vbCrLf : Next
        File.WriteAllText(EigeneDateienPfad & "plain.txt", plain)
        ' A round trip through files must give back every byte, even though the cipher contains
        ' the marker.
        Assert.True(clsCrypto.EncryptAESFile(EigeneDateienPfad & "plain.txt", EigeneDateienPfad & "plain.aes", key))
        Assert.True(clsCrypto.DecryptAESFile(EigeneDateienPfad & "plain.aes", EigeneDateienPfad & "back.txt", key))
        Assert.Equal(plain, File.ReadAllText(EigeneDateienPfad & "back.txt"))
    End Sub

    <Fact>
    Public Sub EncryptRoutinesGiveCipherAndTheObjectPairRoundTrips()
        Dim key() As Byte = Text.Encoding.UTF8.GetBytes("k")
        Assert.Equal(8, crypt.EncryptRC2(Text.Encoding.ASCII.GetBytes("0123456789abcdef"), "1.206").Length) ' one RC2 block
        Dim data() As Byte = Text.Encoding.UTF8.GetBytes("right eye 1.206")
        Dim sealed As MemoryStream = crypt.EncryptAESObj(data, key)
        ' The stream from EncryptAESObj must decrypt to the same bytes through the shared
        ' DecryptAESObj.
        Assert.Equal(data, CType(clsCrypto.DecryptAESObj(sealed.ToArray(), key), MemoryStream).ToArray())
        ' A String instead of a byte array gives Nothing.
        Assert.Null(crypt.EncryptAESObj("right eye 1.206", key))
    End Sub

    <Fact>
    Public Sub HistoryThatCannotBeWrittenIsNotReportedAsSaved()
        StartFresh()
        CreateDir(HistoryFolder & "1000.rtf") ' a folder where the history file belongs
        ' saveRTBHistory must return False when the history file cannot be written.
        Assert.False(saveRTBHistory("1000", "{\rtf1 seen today}"))
    End Sub

    <Fact>
    Public Sub ACancelledOrFailedSaveKeepsTheSavedResultAndTheSaveButton()
        StartFresh()
        Dim f As Form1 = MainForm()
        f.cmdSave.PerformClick()
        Dim saved() As Byte = File.ReadAllBytes(UserDateiname)
        f.cbHori.Checked = True
        ClickAt(f, AmslerBezierFeldH(3, 2, 1).X, AmslerBezierFeldH(3, 2, 1).Y + 4)
        UserVersion = "P" : f.cmbPatient.Text = "" ' the patient version asks for the patient
        ' Cancel at the patient question stops the save, and the button stays on because the
        ' change is still unsaved.
        Answer(Reply(DialogResult.Cancel))
        f.cmdSave.PerformClick()
        Assert.True(f.cmdSave.Enabled)
        UserVersion = "S"
        aesKey = Nothing ' the encryption fails
        f.cmdSave.PerformClick()
        ' Neither the cancelled save nor the failed one changed the file saved earlier.
        Assert.Equal(saved, File.ReadAllBytes(UserDateiname))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub PatientListsHoldEveryStoredPatient()
        StartFresh()
        SaveMasterData(New StammPatDataStrk With {.NachName = "Doe", .Vorname = "Jan"})
        SaveMasterData(New StammPatDataStrk With {.NachName = "Roe", .Vorname = "Max"})
        Dim tv As New TreeView, cmb As New ComboBox
        tv.Nodes.Add(getName("Doe", "Janet"))
        ' The tree holds only a Doe with another first name, so Jan Doe must still be added to the
        ' combo box from the stored master data.
        addPatfromTree(cmb, tv, New ToolStripProgressBar)
        Assert.Contains(getName("Doe", "Jan"), cmb.Items.Cast(Of String))
        SaveMasterData(New StammPatDataStrk With {.KdNr = "2000", .NachName = "Doe", .Vorname = "Jan"}) ' another Jan Doe
        ' The second Jan Doe must be returned as well, told apart by KdNr 2000.
        Assert.Contains("2000", GetAllMasterdata(10, True).Select(Function(x) x.KdNr))
    End Sub

    <Fact>
    Public Sub DiaryContentKeepsTheFieldsAfterAList()
        Dim page As New Panel, list As New ListView With {.CheckBoxes = True}, box As New GroupBox
        list.Items.Add("Headache").Checked = True : list.Items.Add("Glare")
        box.Controls.Add(New MaskedTextBox With {.Text = "7"})
        page.Controls.AddRange({list, box})
        ' The masked box sits in a group box after the checked list, and its text must still
        ' appear in the collected content.
        Assert.Contains("7", GetControlsContent(page))
    End Sub

    <Fact>
    Public Sub ReportFileStartsWithTheHeaderItsFirstRecordChainsTo()
        StartFresh()
        ProtocolEnabled = True
        Dim report As String = MyDocFolder & "report.txt"
        writeReportRecord(report, "first", "key")
        ' A new report begins with a header line starting "_origin0_:" ahead of the first record,
        ' and checkReportBlockchain is expected to return False for this file.
        Assert.StartsWith("_origin0_:", File.ReadAllLines(report)(0))
        Assert.False(checkReportBlockchain(report))
    End Sub
End Class
