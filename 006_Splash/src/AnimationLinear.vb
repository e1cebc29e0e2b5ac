''' <summary>
''' Moves a value of a control from one number to another over a time.
''' </summary>
Public Class AnimationLinear
End Class
