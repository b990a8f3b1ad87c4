Public Class clsNTP
End Class

Public Class clsNTPThread
End Class
