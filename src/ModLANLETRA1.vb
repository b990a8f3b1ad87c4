''' <summary>Thread worker of getMozillaMailProvider: refreshes the cached mail provider list in fil.</summary>
Public Class ModLANLETRA1
    Public fil As String = ""

    Public Sub h2_main()
        getMailProvider(fil)
    End Sub
End Class
