''' <summary>
''' The base of the number lines: a baseline from vertex 0 to vertex 1 divided at intervals.
''' </summary>
Public MustInherit Class BaseLine
    Inherits Shape
End Class
