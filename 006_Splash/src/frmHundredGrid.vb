Public Class frmHundredGrid
    Inherits System.Windows.Forms.Form

End Class
