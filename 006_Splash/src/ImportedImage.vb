''' <summary>
''' The base of shapes showing an image (the stamp): vertices 0-3 are the corners, clockwise from
''' the top left.
''' </summary>
Public MustInherit Class ImportedImage
    Inherits Shape
End Class
