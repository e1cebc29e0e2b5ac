Public Class frmActivityRename
    Inherits System.Windows.Forms.Form

End Class
