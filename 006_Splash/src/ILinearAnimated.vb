''' <summary>
''' A control with a value that an AnimationLinear can move.
''' </summary>
Public Interface ILinearAnimated
    Property VariableValue As Integer
End Interface
