''' <summary>
''' Moves (or copies) the selected shapes by the vector dragged.
''' </summary>
Public Class TransformMove
    Inherits Transformation

    Public Sub New(ByVal eMode As Modes)
        MyBase.New(eMode)
    End Sub

    Public Overrides ReadOnly Property Shape As Shapes
        Get
            Return If(m_eMode = Modes.Copy, Shapes.TransformCopy, Shapes.TransformMove)
        End Get
    End Property
End Class
