Public Class NullLogger
End Class
