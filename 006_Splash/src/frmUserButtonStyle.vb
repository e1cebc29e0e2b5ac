Public Class frmUserButtonStyle
    Inherits System.Windows.Forms.Form

End Class
