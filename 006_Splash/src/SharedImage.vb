Public Class SharedImage
End Class
