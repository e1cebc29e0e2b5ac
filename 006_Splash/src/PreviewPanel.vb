Public Class PreviewPanel
    Inherits System.Windows.Forms.Panel

End Class
