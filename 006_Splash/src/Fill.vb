''' <summary>
''' A brush made by a Canvas for that canvas.
''' </summary>
Public MustInherit Class Fill
    Implements IDisposable

    ''' <summary>
    ''' Whether anything beneath shows through the fill.
    ''' </summary>
    Public MustOverride ReadOnly Property IsTransparent As Boolean

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
