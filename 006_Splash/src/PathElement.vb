''' <summary>
''' One element (line, Bézier or figure start) of a GraphicsPath.
''' </summary>
Public Class PathElement
End Class
