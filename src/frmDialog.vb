Public Class frmDialog
    Inherits System.Windows.Forms.Form
End Class
