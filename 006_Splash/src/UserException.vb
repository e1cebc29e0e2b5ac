Public Class UserException
End Class
