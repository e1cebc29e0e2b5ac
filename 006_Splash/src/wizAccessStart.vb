Public Class wizAccessStart
    Inherits System.Windows.Forms.UserControl

End Class
