''' <summary>Program version and the check for a newer setup on the program's server.</summary>
Public Module clsUpdate
    ' Version file setupLocation & "version.txt": line 1 version (e.g. 1.2.0.0), line 2 setup file, line 3 notes file (names without "://" are relative to setupLocation).
    Public Function GetAssemblyVersion() As String
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' True when the server offers a newer version than the running one; setupExe then holds the
    ''' installer URL and comment the URL of the version notes. False when equal, older or
    ''' unreachable.
    ''' </summary>
    Public Function GetUpdate(ByRef setupExe As String, ByRef comment As String) As Boolean
        Dim txt As String = ""
        Dim served As Version = Nothing
        If clsNetwork.GetHttpFile(setupLocation & "version.txt", True, txt, 10000, "") = "" Then Return False
        Dim lines() As String = txt.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        If lines.Length < 3 OrElse Not Version.TryParse(lines(0).Trim(), served) Then Return False
        If served <= New Version(GetAssemblyVersion()) Then Return False
        setupExe = If(lines(1).Contains("://"), "", setupLocation) & lines(1).Trim()
        comment = If(lines(2).Contains("://"), "", setupLocation) & lines(2).Trim()
        Return True
    End Function
End Module
