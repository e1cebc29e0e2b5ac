Public Class MemoryImage
End Class
