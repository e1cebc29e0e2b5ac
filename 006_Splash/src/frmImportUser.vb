Public Class frmImportUser
    Inherits System.Windows.Forms.Form

End Class
