Public Class frmNewUser
    Inherits System.Windows.Forms.Form

End Class
