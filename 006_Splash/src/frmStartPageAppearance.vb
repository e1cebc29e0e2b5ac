Public Class frmStartPageAppearance
    Inherits System.Windows.Forms.Form

End Class
