Public Class SelectionPanel
    Inherits System.Windows.Forms.Panel

End Class
