Public Class ctrActionSelect
    Inherits System.Windows.Forms.TreeView

End Class
