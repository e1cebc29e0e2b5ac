''' <summary>
''' The base of shapes defined by a rectangle (their bounds), such as the number grid.
''' </summary>
Public MustInherit Class BoundsDefines
    Inherits Shape
End Class
