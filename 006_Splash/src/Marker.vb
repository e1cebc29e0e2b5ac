''' <summary>
''' A point marked by a small symbol (cross, dot...).
''' </summary>
Public Class Marker
    Inherits Shape
End Class
