''' <summary>
''' The states in which button images are drawn.
''' </summary>
Public Class ButtonShape

    Public Enum States
        Normal
        Highlight
        Selected
    End Enum

    Private Sub New()
    End Sub

End Class
