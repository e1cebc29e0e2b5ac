Public Class wizAccessBoth
    Inherits System.Windows.Forms.UserControl

End Class
