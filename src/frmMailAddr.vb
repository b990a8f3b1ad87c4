Public Class frmMailAddr
    Inherits System.Windows.Forms.Form
End Class
