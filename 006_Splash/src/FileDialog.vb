Public Class FileDialog

End Class
