''' <summary>
''' Opens a topmost browser window at the saved WizardWin/WinSize position and loads the page whose
''' path is built from the shared wizardURL plus the help extension. When no internet connection is
''' found, it writes a small error page to the documents folder and shows that instead. Closing
''' writes the window bounds back to the local INI file.
''' </summary>
Public Class Wizard
    ''' <summary>
    ''' Must be set before the constructor runs, since New builds the page path from it.
    ''' </summary>
    Public Shared wizardURL As String = ""
    Public Sub New()
        ' Any failing step is skipped, so the window still sizes and navigates even if an earlier
        ' call fails.
        On Error Resume Next
        InitializeComponent()
        Me.Opacity = ModLANLETRA.WinOpacity
        ModLANLETRA.r2lControls(Me)
        Me.TopMost = True

        Dim winpos As Rectangle
        Dim f_html As String = wizardURL & BasicFunc.help_ext & ".html"

        winpos = GetWinSizePos("WizardWin", "WinSize", "10,10,350,600")
        Me.Top = winpos.Y
        Me.Left = winpos.X
        Me.Width = winpos.Width
        Me.Height = winpos.Height


        Me.Web1.ScriptErrorsSuppressed = True

        lastcheckTick = 0

        If Not clsNetwork.AvailInternetSync(False) Then
            Dim s As String
            s = "<!DOCTYPE html PUBLIC " & """" & "-//W3C//DTD HTML 4.01 Transitional//EN" & """" & " " & """" & "Http://www.w3.org/TR/html40/loose.dtd" & """>" & vbLf
            s = s & "<html lang=" & """de""" & ">" & vbLf
            s = s & "<head><title>LANLETRA-Hilfe</title></head>"
            s = s & "<body><h3>Fehler</h3><p>Kein Zugriff auf das Internet möglich</p></body></html>"
            s = BasicFunc.cvtTxt2html(s)
            BasicFunc.PutTextFile(MyDocFolder & "noInternet.html", s, False, 0, False)
            ' Navigation then targets this local file rather than the online page.
            f_html = MyDocFolder & "noInternet.html"
        End If

        Web1.Navigate(f_html)
    End Sub
    Private Sub Wizard_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim str As String
        str = MussGTInt(Me.Top, 10) & "," & MussGTInt(Me.Left, 10) & "," & Me.Width & "," & Me.Height
        BasicFunc.WriteToIniFile(ModLANLETRA.localinifile, "WizardWin", "WinSize", str, 3, False, "", 0)
    End Sub

    Private Sub Wizard_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub
End Class
