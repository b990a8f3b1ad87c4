Public Class frmDownloadFile
    Inherits System.Windows.Forms.Form
End Class
