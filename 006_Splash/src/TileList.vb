Public Class TileList
    Inherits System.Windows.Forms.Panel

End Class
