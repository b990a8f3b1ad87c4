Imports System.Xml.Linq

Public Class SendTests
    Private Const Doctor As String = "dr.lens@clinic.example"

    <Fact>
    Public Sub SentResultOpensWithTheDoctorsKey()
        ' The doctor's program makes his key pair and posts the public key to the server.
        StartFresh(True)
        MyMailAddress = Doctor
        PublicPrivateKeyHandling()
        ' The next StartFresh resets every program global, so the doctor's private key file and
        ' AES key are kept here. They are put back before the bundle is opened.
        Dim doctorsKey As String = PrivateKeyFile, doctorsAes As Byte() = aesKey, posted As String = Path.Combine(ServerData, "AMDDB", "pubkeys", Doctor)
        ' Polls up to 50 times at 100 ms, about five seconds, until the server holds exactly the
        ' doctor's public key under his address.
        For i As Integer = 1 To 50
            If File.Exists(posted) AndAlso File.ReadAllText(posted) = GetTextFile(PublicKeyFile) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Threading.Thread.Sleep(300)
        ' A new patient logs in and sends today's result to the doctor's address from the ini.
        StartFresh(True)
        ' The folder is fresh, so this first login sets Jane's password rather than checking it.
        Answer(Typed("jane's secret"))
        Assert.True(loginUser())
        WriteToIniFile(iniFile, "System", "MyMail", "jane@home.example")
        WriteToIniFile(iniFile, "System", "DrMail", Doctor)
        Dim f As Form1 = MainForm()
        f.cmbPatientText.Text = "Jane Doe"
        ' A marker point that must come back unchanged on the doctor's side, through
        ' AmslerBezierFeldHrA after loading.
        AmslerBezierFeldH(2, 3, 1) = New Point(11, 22)
        Dim shown As String = ""
        ' The single queued answer catches the message box the send shows, records its text and
        ' closes it with OK.
        Answer(Sub(d) shown = Said(d))
        f.btnSendMess.PerformClick()
        Assert.Equal(St(176) & vbNewLine & """" & Doctor & """", shown)
        ' Single fails if the upload produced no bundle or more than one for this sender.
        Dim bundle As String = Directory.GetFiles(Path.Combine(ServerData, "uploads"), "jane@home.example_*").Single()
        Assert.EndsWith(".akf.RSA", bundle)
        ' The encrypted bundle must not stay behind in the sender's documents folder.
        Assert.Empty(Directory.GetFiles(MyDocFolder, "*.RSA"))
        ' The doctor opens it with his own private key.
        PrivateKeyFile = doctorsKey : aesKey = doctorsAes
        Assert.Equal("Jane Doe", GetPatNameFromMeasurement(bundle))
        f.initPatient()
        Assert.True(loadFile(f, Unwrapped(bundle)))
        Assert.Equal(New Point(11, 22), AmslerBezierFeldHrA(2, 3, 1))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub ReceiverWithoutKeyGetsNothing()
        StartFresh(True)
        WriteToIniFile(iniFile, "System", "MyMail", "joe@home.example")
        Dim f As Form1 = MainForm()
        Dim shown As String = ""
        ' The answers run in order: first the address dialog gets a receiver with no posted key,
        ' then the error message box is read.
        Answer(Sub(d)
                   CType(d, frmMailAddr).txtMailAddr.Text = "nokey@clinic.example"
                   CType(d, frmMailAddr).OK_Button.PerformClick()
               End Sub, Sub(d) shown = Said(d))
        f.btnSendMess.PerformClick()
        Assert.Equal(St(197), shown)
        ' The typed address is remembered as the last receiver even though nothing is sent.
        Assert.Equal("nokey@clinic.example", ReadFromIniFile(iniFile, "System", "LastReceiver", "", IniRetVal.Text))
        ' Passes whether the uploads folder was never created or just holds no file from this
        ' sender.
        Assert.False(Directory.Exists(Path.Combine(ServerData, "uploads")) AndAlso
                     Directory.GetFiles(Path.Combine(ServerData, "uploads"), "joe@*").Any())
        Assert.Empty(Directory.GetFiles(MyDocFolder, "*.akf*"))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub DiaryHasOneTabPerContainerWithItsFields()
        StartFresh(True)
        Dim f As Form1 = MainForm()
        ' The form makes itself visible while it builds, so ShowDialog fails (swallowed) and it stays open modeless.
        f.ToolStripMenuItem5.PerformClick()
        Dim d As frmDiary = Application.OpenForms.OfType(Of frmDiary).Single()
        Assert.True(d.Visible)
        Dim tabs = d.TabC.TabPages.Cast(Of TabPage).Select(
            Function(t) t.Text & ": " & String.Join(", ", t.Controls(0).Controls.Cast(Of Control).Select(AddressOf Shown))).ToList()
        d.Close()
        Dim want = XDocument.Load(Path.Combine(ServerData, "AMDDB", "DiaryStruct.xml")).Root.Elements("container").Select(
            Function(c) c.@en & ": " & String.Join(", ", c.Elements().Select(AddressOf Expected)))
        Assert.Equal(want, tabs)
        ' Opening the diary creates the user's own DiaryDB.xml in the documents folder.
        Assert.True(File.Exists(MyDocFolder & "DiaryDB.xml"))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub DiaryOkWritesTheDaysEntriesAndCloses()
        StartFresh(True)
        Dim f As Form1 = MainForm()
        f.ToolStripMenuItem5.PerformClick()
        Dim d As frmDiary = Application.OpenForms.OfType(Of frmDiary).Single()
        ' The bottom edge of the fifth Day field must lie inside the group box, so the field fits
        ' without being cut off.
        Assert.True(d.tb(4).Top + d.tb(4).Height < d.gp(0).Height) ' the fifth field of the Day tab
        d.DateTimePicker1.Value = New Date(2024, 3, 9)
        ' The masked field turns the typed "075" into "07.5", as the saved file shows.
        d.tb(0).Text = "075" : d.tb(4).Text = "fine" : d.tb(5).Text = "a cat"
        d.lb(0).Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "Glare").Checked = True
        d.btnOK.PerformClick()
        Assert.False(d.Visible)
        ' The day's file is named by its date and holds one caption;value line per filled entry;
        ' the checked list item is written as "true".
        Assert.Equal({"Sleep (hours);07.5", "Remark;fine", "Glare;true", "What the picture shows;a cat"}, File.ReadAllLines(MyDocFolder & "Diary\2024-03-09"))
        CloseMainForm()
    End Sub

    <Fact>
    Public Sub DiaryBuildsTheTabsAfterAPictureBeforeAnyField()
        StartFresh()
        ' A hand-made diary whose first container holds only a picture, placed before StartFresh's
        ' default can be used.
        File.WriteAllText(MyDocFolder & "DiaryDB.xml", "<DiaryDB><container index=""0"" en=""Photo""><picture type=""image""/></container>" &
                          "<container index=""1"" en=""Day""><caption en=""Remark""/><field type=""single""/></container></DiaryDB>")
        Dim f As Form1 = MainForm()
        f.ToolStripMenuItem5.PerformClick()
        Dim d As frmDiary = Application.OpenForms.OfType(Of frmDiary).Single()
        Dim tabs = d.TabC.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToList()
        d.Close()
        Assert.Equal({"Photo", "Day"}, tabs)
        CloseMainForm()
    End Sub

    ''' <summary>
    ''' Reduces a control to the same wording as Expected: a masked box becomes its mask, a list its
    ''' item texts joined by "|", a picture box "picture", and anything else its text.
    ''' </summary>
    Private Function Shown(c As Control) As String
        If TypeOf c Is MaskedTextBox Then Return "field " & CType(c, MaskedTextBox).Mask
        If TypeOf c Is ListView Then Return "list " & String.Join("|", CType(c, ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Return If(TypeOf c Is PictureBox, "picture", c.Text)
    End Function

    Private Function Expected(e As XElement) As String
        Select Case e.Name.LocalName
            ' A missing mask attribute expects an empty mask, and an empty one expects
            ' "###,###,##0.000"; VB compares Nothing equal to "", hence the inner test.
            Case "field" : Return "field " & If(e.@mask = "", If(e.@mask Is Nothing, "", "###,###,##0.000"), e.@mask)
            ' Items are sorted by their en text, so the form's list must show them in that order.
            Case "list" : Return "list " & String.Join("|", e.Elements().Select(Function(i) i.@en).OrderBy(Function(s) s))
            Case "picture" : Return "picture"
        End Select
        Return e.@en
    End Function

    ''' <summary>The doctor's side of a bundle: the one-time key unwrapped with the private key
    ''' (as GetPatNameFromMeasurement reads it) becomes aesKey; returns the measurement part as an .akf.</summary>
    Private Function Unwrapped(bundle As String) As String
        Dim s As Byte() = File.ReadAllBytes(bundle)
        ' Offset in the bundle where the RSA-wrapped one-time key begins.
        Dim start As Integer = RSAAttached(s)
        ' The doctor's private key is stored AES-encrypted and base64-encoded; it is decrypted
        ' with the doctor's aesKey, so that key must be set first.
        Dim priv As String = clsCrypto.DecryptStringFromBytes_Aes(Convert.FromBase64String(GetTextFile(PrivateKeyFile, 8, True, vbCrLf)), aesKey, 256)
        Dim wrapped As String = ByteArray2TextString(s.Skip(start).ToArray(), 1, CodePages._Default)
        aesKey = TextString2ByteArray(crypt.RSADecryptMessage(wrapped, priv, clsCrypto.EncFromOS.Java), CodePages.ASCII)
        Dim akf As String = Path.ChangeExtension(Path.GetTempFileName(), ".akf")
        ' The measurement part ends before the separator: with start 1000 and EncFrom 2 the first
        ' 990 bytes are kept, otherwise 985.
        File.WriteAllBytes(akf, s.Take(start - If(EncFrom = 2, 10, 15)).ToArray())
        Return akf
    End Function
End Class
