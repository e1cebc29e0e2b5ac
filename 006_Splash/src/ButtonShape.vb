''' <summary>
''' A shape drawn as a button.
''' </summary>
Public Class ButtonShape
End Class
