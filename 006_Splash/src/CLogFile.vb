Public Class CLogFile
End Class
