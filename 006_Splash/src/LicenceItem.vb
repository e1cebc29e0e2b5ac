Public Class LicenceItem
End Class
