''' <summary>
''' Runs the animations of controls on a timer.
''' </summary>
Public Class AnimationController
End Class
