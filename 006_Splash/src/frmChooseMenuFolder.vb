Public Class frmChooseMenuFolder
    Inherits System.Windows.Forms.Form

End Class
