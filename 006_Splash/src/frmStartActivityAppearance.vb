Public Class frmStartActivityAppearance
    Inherits System.Windows.Forms.Form

End Class
