''' <summary>
''' A pen made by a Canvas for that canvas.
''' </summary>
Public MustInherit Class Stroke
    Implements IDisposable

    Public MustOverride ReadOnly Property Color As Color
    Public MustOverride Property DashPattern As Single()
    Public MustOverride Property DashStyle As Drawing2D.DashStyle
    Public MustOverride Property EndCap As Drawing2D.LineCap
    Public MustOverride Property LineJoin As Drawing2D.LineJoin
    Public MustOverride Property MiterLimit As Single

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
