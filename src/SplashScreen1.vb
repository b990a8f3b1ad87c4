Partial Public NotInheritable Class SplashScreen1
    Public Shared ProgressVal As Integer

    Private Sub SplashScreen1_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        BasicFunc.ScreenMousePointer(Me, MousePointer.hourglass)
    End Sub

    Private Sub SplashScreen1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim str As String
        ' Stored as Top,Left,Width,Height, for example "200,500,600,339", under the same section
        ' and key that Load passes to SetWinSizePos.
        str = Me.Top & "," & Me.Left & "," & Me.Width & "," & Me.Height
        BasicFunc.WriteToIniFile(localinifile, "SplashScreen", "WinSize", str, 3, False, "", 0)
        BasicFunc.ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    Private Sub SplashScreen1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.BringToFront()
        Me.TopMost = True ' mache Splash sichtbar
 
        SetWinSizePos(Me, "SplashScreen", "WinSize", "50,50,600,339", False)

        TitleLabel1.Font = mellanoFontBig

        If Not My.Application.Info.Title = "" Then
            TitleLabel1.Text = My.Application.Info.Title
        Else
            TitleLabel1.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        If MyShortTitle.Length > 0 Then
            TitleLabel1.Text = MyShortTitle
        End If

        ' This assignment comes last, so the displayed title is always
        ' ModLANLETRA.SplashScreenTitle, whichever text the checks above chose.
        TitleLabel1.Text = ModLANLETRA.SplashScreenTitle
        TitleLabel2.Font = mellanoFont
        TitleLabel2.Text = SplashScreenMotto

        ' Set the text of the version label.
        Version.Text = "Version {0}.{1:0}.{2:0}"
        ' Fills the template from the assembly version, so Major 2, Minor 3 and Build 145 give
        ' "Version 2.3.145".
        Version.Text = System.String.Format(Version.Text, _
            My.Application.Info.Version.Major, _
            My.Application.Info.Version.Minor, _
            My.Application.Info.Version.Build)

        internet.Text = "http://www.vendor.example"
        lblLizenz.Text = ""
        ' The label stays empty unless a licensee is set; vbLf puts the name on its own line.
        If Lizenz.Length > 0 Then lblLizenz.Text = "Licensed to:" & vbLf & Lizenz

        ' Set the text of the copyright label.
        Copyright.Text = My.Application.Info.Copyright

        ' Stretches the panel over the whole form so its MouseDown offsets are also offsets from
        ' the form's top-left corner, which the drag code depends on.
        MainLayoutPanel.Top = 0
        MainLayoutPanel.Left = 0
        MainLayoutPanel.Width = Width
        MainLayoutPanel.Height = Height

        SplashProgressBar.Minimum = 0
        SplashProgressBar.Maximum = 100
        SplashProgressBar.Value = 0
        BasicFunc.ScreenMousePointer(Me, MousePointer.hourglass)

        BasicFunc.Pause2(100)
    End Sub
    ''' <summary>
    ''' Press offset inside the panel, set on MouseDown and subtracted from the screen cursor
    ''' position while dragging.
    ''' </summary>
    Dim dx As Integer = 0
    Dim dy As Integer = 0
    Private Sub SplashScreen1_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Pressed at (30,20) in the panel with the cursor now at screen (530,220), this gives
            ' Left 500 and Top 200, so the grabbed point stays under the cursor.
            Me.Top = Control.MousePosition.Y - dy
            Me.Left = Control.MousePosition.X - dx
            BasicFunc.ScreenMousePointer(Me, MousePointer.hourglass)
        End If
    End Sub
    Private Sub MainLayoutPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles MainLayoutPanel.MouseDown
        dx = e.X
        dy = e.Y
    End Sub

    Private Sub MainLayoutPanel_MouseMove(sender As Object, e As MouseEventArgs) Handles MainLayoutPanel.MouseMove
        ' Panel moves are forwarded because the panel covers the form and receives the mouse moves
        ' instead of it.
        SplashScreen1_MouseMove(sender, e)
    End Sub
End Class
