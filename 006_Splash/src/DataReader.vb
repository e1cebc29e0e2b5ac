Public Class DataReader
End Class
