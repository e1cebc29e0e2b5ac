Public MustInherit Class Datum
End Class
