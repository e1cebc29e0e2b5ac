Public Class Mapping
End Class
