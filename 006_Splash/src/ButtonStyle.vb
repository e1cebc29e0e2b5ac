''' <summary>
''' How the buttons of the palettes look.
''' </summary>
Public Class ButtonStyle
    Inherits Datum
End Class
