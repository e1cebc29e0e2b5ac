''' <summary>
''' Shapes kept together, from the old file format.
''' </summary>
Public Class Group
End Class
