Public Class frmWizard
    Inherits System.Windows.Forms.Form

End Class
