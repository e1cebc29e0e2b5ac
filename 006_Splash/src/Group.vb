''' <summary>
''' Shapes which were kept together in the old file format; they are placed on the page as
''' separate shapes.
''' </summary>
Public Class Group

    Public ReadOnly Shapes As List(Of Shape)

    Public Sub New(ByVal colShapes As List(Of Shape))
        Shapes = colShapes
    End Sub

End Class
