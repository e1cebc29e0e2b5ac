Public Class DatumList
End Class
