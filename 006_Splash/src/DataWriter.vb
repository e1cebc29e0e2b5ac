Public Class DataWriter
End Class
