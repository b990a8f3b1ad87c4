''' <summary>
''' Holds one process-wide shared Boolean flag, False at startup, which any code can read or set.
''' </summary>
Public Class StammPat
    Public Shared DatahasChanged As Boolean = False
End Class
