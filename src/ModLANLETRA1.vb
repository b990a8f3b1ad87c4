Public Class ModLANLETRA1
End Class
