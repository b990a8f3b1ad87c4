Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Runs while the splash screen shows: paths and language, then the disclaimer (its Help
        ''' button shows the help and keeps it open) and the login. The main window is not created
        ''' when the disclaimer is not accepted or the login fails.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim answer As DialogResult
            initProgram()
            HideSplashScreen()
            Do : answer = frmDisclaimer.ShowDialog() : Loop While answer = DialogResult.Yes
            Abbruch = answer <> DialogResult.OK
            e.Cancel = Abbruch OrElse Not loginUser()
            If Not e.Cancel Then ReadIniValues()
        End Sub
    End Class
End Namespace
