''' <summary>
''' A rectangle (used by the splatter as the edge of the page).
''' </summary>
Public Class RectangleShape
    Inherits Shape
End Class
