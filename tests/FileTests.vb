Public Class FileTests
    <Fact>
    Public Sub SavedResultOpensWithItsKeyOnly()
        StartFresh()
        Dim f As Form1 = MainForm()
        AmslerBezierFeldH(2, 3, 1) = New Point(11, 22)
        scotoma(0, 0) = 123 : scotoma(0, 2) = 40
        f.RTB1.Text = "blurred corner"
        f.CheckBox2.Checked = True
        Assert.True(SaveFile(f, , , , , Environment.UserDomainName, True))
        Dim file As String = GetSubFiles(MyDocFolder, "*.akf", 0, False)(0)
        f.initPatient()
        Assert.True(loadFile(f, file))
        Assert.Equal(New Point(11, 22), AmslerBezierFeldH(2, 3, 1))
        Assert.Equal(123, scotoma(0, 0))
        Assert.Equal("blurred corner", f.RTB1.Text.TrimEnd())
        Assert.True(CurrentInversStateRA)
        Assert.False(HasChanged)
        aesKey = Text.Encoding.UTF8.GetBytes("another key")
        Assert.False(loadFile(f, file))
        CloseMainForm()
    End Sub
End Class
