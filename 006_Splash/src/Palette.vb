''' <summary>
''' A palette of buttons shown beside the drawing (tools, colours, verbs...).
''' </summary>
Public Class Palette
End Class
