Public Class FolderTree
    Inherits System.Windows.Forms.TreeView

End Class
