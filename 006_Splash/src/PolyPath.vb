''' <summary>
''' The base of shapes whose outline is a path of lines and curves (splatter, jigsaw pieces).
''' </summary>
Public MustInherit Class PolyPath
    Inherits Shape
End Class
