''' <summary>
''' A move restricted to one axis; Constrain drops the smaller component of each drag vector
''' before it is applied.
''' </summary>
Public Class TransformMoveVH
    Inherits TransformMove

#Region "Construction"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor, to be used before start of transformation steps.
    ''' </summary>
    ''' <param name="eMode">
    ''' Whether to transform existing shapes in xforms list (Mode.Move) 
    ''' or to create new shapes from originals (Mode.Copy)</param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------- 
    Public Sub New(ByVal eMode As Modes)
        MyBase.New(eMode)
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property Shape() As Shapes
        Get
            Return Shapes.TransformMoveVH
        End Get
    End Property

#End Region

#Region "Constrain"

    Protected Overrides Sub Constrain(ByRef szTransform As SizeF)
        ' Keeps only the larger of the two components, e.g. (5, -8) becomes (0, -8). When both
        ' have equal magnitude, including a zero vector, Width is cleared and the move is
        ' vertical.
        If Math.Abs(szTransform.Width) > Math.Abs(szTransform.Height) Then
            szTransform.Height = 0
        Else
            szTransform.Width = 0
        End If
    End Sub

#End Region

End Class
