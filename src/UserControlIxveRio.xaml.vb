''' <summary>
''' Interaktionslogik für UserControlIxveRio.xaml
''' </summary>
Public Class UserControlIxveRio


End Class
