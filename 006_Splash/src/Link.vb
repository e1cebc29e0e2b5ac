''' <summary>
''' A link from one shape to another which it follows when that changes.
''' </summary>
Public Class Link
End Class
