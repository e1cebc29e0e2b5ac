Public Class frmJigsaw
    Inherits System.Windows.Forms.Form

End Class
