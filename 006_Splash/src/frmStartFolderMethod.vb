Public Class frmStartFolderMethod
    Inherits System.Windows.Forms.Form

End Class
