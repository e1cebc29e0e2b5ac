''' <summary>
''' Where a palette is shown.
''' </summary>
Public Class PalettePosition
End Class
