Public Class frmModifyPaletteShape
    Inherits System.Windows.Forms.Form

End Class
