Public Class frmStartFileAppearance
    Inherits System.Windows.Forms.Form

End Class
