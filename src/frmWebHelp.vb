Public Class frmWebHelp
    Inherits System.Windows.Forms.Form
End Class
