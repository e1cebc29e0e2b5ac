Public Class Speech2

End Class
