''' <summary>
''' The base of the number lines: a horizontal baseline from vertex 0 (the first click) to vertex 1
''' (the second), divided at intervals (SetIntervalWidth) and showing a value (Reset puts it back to
''' its start).
''' </summary>
Public MustInherit Class BaseLine
    Inherits Shape

    ''' <summary>
    ''' The shortest baseline accepted (page units).
    ''' </summary>
    Protected Const MINIMUMLENGTH As Single = 10

    ''' <summary>
    ''' Works out the intervals along the line (after it is made or resized).
    ''' </summary>
    Protected Overridable Sub SetIntervalWidth()
    End Sub

    ''' <summary>
    ''' Puts the value shown back to its start.
    ''' </summary>
    Protected Overridable Function Reset() As VerbResult
        Return VerbResult.Unchanged
    End Function

    Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If Vertices.Count < 2 Then Return VerbResult.Unexpected
        If m_intDefinedVertices < 2 Then Vertices(1) = New PointF(objPosition.Snapped.X, Vertices(0).Y)
        m_rctBounds = RectangleF.Empty
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' The second click fixes the end (the line runs left to right); too short a line is refused.
    ''' </summary>
    Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If m_intDefinedVertices >= 2 Then Return VerbResult.Unexpected
        Float(objPosition)
        If Math.Abs(Vertices(1).X - Vertices(0).X) < MINIMUMLENGTH Then Return VerbResult.Rejected
        If Vertices(1).X < Vertices(0).X Then
            Dim pt As PointF = Vertices(0)
            Vertices(0) = Vertices(1)
            Vertices(1) = pt
        End If
        m_intDefinedVertices = 2
        Status = StatusValues.Complete
        SetIntervalWidth()
        Reset()
        m_rctBounds = RectangleF.Empty
        Return VerbResult.Completed
    End Function

    Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return Choose(objPosition)
    End Function

    Public Overrides Function CompleteRetrospective() As VerbResult
        If m_intDefinedVertices >= 2 Then Return VerbResult.Completed
        Return VerbResult.Destroyed
    End Function

    Public Overrides ReadOnly Property Allows As AllowedActions
        Get
            Return AllowedActions.TransformMove Or AllowedActions.Typing
        End Get
    End Property

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        Return Bounds.Contains(ptClick)
    End Function

    ''' <summary>
    ''' The ends move along the line only (it stays horizontal), and not past each other.
    ''' </summary>
    Protected Overrides Sub DoGrabMove(ByVal objMove As GrabMovement)
        If objMove.ShapeIndex < 0 OrElse objMove.ShapeIndex > 1 Then Return
        Dim sngX As Single = objMove.Current.Snapped.X
        If objMove.ShapeIndex = 0 Then sngX = Math.Min(sngX, Vertices(1).X - MINIMUMLENGTH) Else sngX = Math.Max(sngX, Vertices(0).X + MINIMUMLENGTH)
        Vertices(objMove.ShapeIndex) = New PointF(sngX, Vertices(objMove.ShapeIndex).Y)
        SetIntervalWidth()
        m_rctBounds = RectangleF.Empty
    End Sub

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        m_intDefinedVertices = Vertices.Count
    End Sub

End Class
