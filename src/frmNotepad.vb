Public Class frmNotepad
    Inherits System.Windows.Forms.Form
End Class
