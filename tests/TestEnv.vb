Imports System.Runtime.CompilerServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Set-up shared by the tests: a fresh documents folder with the program's own start (initProgram),
''' the main window as the program shows it, and answers for the modal dialogs a job opens.
''' </summary>
Public Module TestEnv
    Private ReadOnly pending As New Queue(Of Action(Of Form))
    Private WithEvents answerTimer As New Timer With {.Interval = 100}

    ''' <summary>A new user: empty documents folder, no password yet, then initProgram
    ''' (with the ini's ServerURL pointing at the server stand-in when asked).</summary>
    Public Sub StartFresh(Optional withServer As Boolean = False)
        If Application.OpenForms.OfType(Of Form1).Any() Then CloseMainForm()
        pending.Clear() ' answers a failed test left unused
        GetType(ModLANLETRA).TypeInitializer.Invoke(Nothing, Nothing) ' the program's globals as at its start
        EigeneDateienPfad = Path.Combine(Path.GetTempPath(), "lanletra-" & Guid.NewGuid.ToString("N")) & "/"
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\mellano", False)
        If withServer Then WriteToIniFile(EigeneDateienPfad & "LANLETRA-Dateien/LANLETRA-User.ini", "System", "ServerURL", ServerUrl())
        initProgram()
        aesKey = Text.Encoding.UTF8.GetBytes("test key of the day")
    End Sub

    ''' <summary>The default main window, shown, with the licence gate opened for the test.</summary>
    Public Function MainForm() As Form1
        AvailFunct(0) = True
        ReadIniValues()
        Dim f As Form1 = WindowsApplication1.My.MyProject.Forms.Form1
        f.Show()
        For i As Integer = 1 To 10 ' Mono sizes the new window a moment later
            Application.DoEvents() : Threading.Thread.Sleep(20)
        Next
        Return f
    End Function

    Private server As String = ""
    Public ServerData As String

    '''<summary>The web server stand-in (stubs/server), started once in this process on a free port,
    ''' serving a copy of its data folder (ServerData).</summary>
    Public Function ServerUrl() As String
        If server <> "" Then Return server
        Dim port As Integer = FreePort()
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        ServerData = Path.Combine(Path.GetTempPath(), "lanletra-www-" & Guid.NewGuid.ToString("N"))
        FileIO.FileSystem.CopyDirectory(Path.Combine(bin, "..", "..", "..", "..", "stubs", "server", "www"), ServerData, True)
        Dim t As New Threading.Thread(Sub() AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(bin, "StandInServer.exe"), {CStr(port), ServerData}))
        t.IsBackground = True
        t.Start()
        server = "http://127.0.0.1:" & port & "/"
        WaitForPort(port)
        Return server
    End Function

    Public Function FreePort() As Integer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
    End Function

    '''<summary>Waits up to five seconds until a listener answers on the port of 127.0.0.1.</summary>
    Public Sub WaitForPort(port As Integer)
        For i As Integer = 1 To 50
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", port) : Exit For : End Using
            Catch
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub CloseMainForm()
        forcePrgEnd = True
        WindowsApplication1.My.MyProject.Forms.Form1.Close()
        WindowsApplication1.My.MyProject.Forms.Form1 = Nothing
        Application.DoEvents()
    End Sub

    ''' <summary>Each action answers the next modal dialog that opens, in order.</summary>
    Public Sub Answer(ParamArray actions() As Action(Of Form))
        For Each a In actions : pending.Enqueue(a) : Next
        answerTimer.Start()
    End Sub

    ''' <summary>An answer that closes a dialog with the given result.</summary>
    Public Function Reply(result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = result
    End Function

    ''' <summary>The text of a MsgBox_ dialog; closes it with OK.</summary>
    Public Function Said(d As Form) As String
        d.DialogResult = DialogResult.OK
        Return d.Controls.OfType(Of Label).First().Text
    End Function

    '''<summary>An answer that types a password into frmLogin and presses OK.</summary>
    Public Function Typed(pwd As String) As Action(Of Form)
        Return Sub(f)
                   CType(f, frmLogin).PasswordTextBox.Text = pwd
                   CType(f, frmLogin).OK.PerformClick()
               End Sub
    End Function

    '''<summary>Raises a control's event the way WinForms does, through its protected On... method.</summary>
    Public Sub Raise(ctrl As Object, onMethod As String, args As EventArgs)
        ctrl.GetType().GetMethod(onMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance,
                                 Nothing, {args.GetType()}, Nothing).Invoke(ctrl, {args})
        Application.DoEvents()
    End Sub

    Private Sub answerTimer_Tick(sender As Object, e As EventArgs) Handles answerTimer.Tick
        Dim modal = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If modal Is Nothing OrElse pending.Count = 0 Then
            If pending.Count = 0 Then answerTimer.Stop()
            Return
        End If
        pending.Dequeue()(modal)
    End Sub
End Module
