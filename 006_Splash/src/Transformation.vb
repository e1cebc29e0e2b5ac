''' <summary>
''' The base of the transform tools (move, rotate, scale...): they act on the selected shapes of
''' the page, moving them or copies of them through a matrix.
''' </summary>
Public MustInherit Class Transformation
    Inherits Shape

    Public Enum Modes
        Move
        Copy
    End Enum

    Protected m_eMode As Modes
    Protected m_ptInitial As PointF
    Protected m_objTransformation As Drawing2D.Matrix
    Protected m_colShapes As New List(Of Shape)

    Protected Sub New(ByVal eMode As Modes)
        m_eMode = eMode
    End Sub
End Class
