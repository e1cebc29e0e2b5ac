Public Class frmNumberLine
    Inherits System.Windows.Forms.Form

End Class
