Public Class Transaction
End Class
