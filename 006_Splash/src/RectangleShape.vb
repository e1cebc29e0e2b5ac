''' <summary>
''' A rectangle (the splatter uses one for the edge of the page when finding the area to fill).
''' </summary>
Public Class RectangleShape
    Inherits Lined

    Public Sub New()
    End Sub

    Public Sub New(ByVal rct As RectangleF)
        ' The corners are listed from the top left round to the bottom left, and edge i runs from
        ' vertex i to vertex (i + 1) Mod 4, so edge 3 closes the rectangle back to vertex 0.
        Vertices = New List(Of PointF) From {rct.Location, New PointF(rct.Right, rct.Top), New PointF(rct.Right, rct.Bottom), New PointF(rct.Left, rct.Bottom)}
        m_intDefinedVertices = 4
        Status = StatusValues.Complete
    End Sub

    Public Overrides ReadOnly Property Shape As Shapes
        Get
            Return Shapes.Undefined
        End Get
    End Property

    Public Overrides ReadOnly Property Closed As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function FixedVerticesLength() As Integer
        Return 4
    End Function

    Public Overrides Sub CheckIntersectionsWith(ByVal objShape As Shape)
        For intIndex As Integer = 0 To 3
            ' Each edge is offered to the other shape as a line tagged with this shape's edge
            ' index; True is passed for bolIgnoreEndPoint because each edge's end is the next
            ' edge's start.
            objShape.CheckIntersectionsWithLine(Me, intIndex, 0, Vertices(intIndex), Vertices((intIndex + 1) Mod 4), True)
        Next
    End Sub

    Public Overrides Sub CheckIntersectionsWithLine(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEndPoint As Boolean)
        For intIndex As Integer = 0 To 3
            DefaultCheckIntersectionBetweenLines(objShape, Vertices(intIndex), Vertices((intIndex + 1) Mod 4), True, intIndex, 0, ptA, ptB, bolIgnoreEndPoint, intShapeIndex, sngShapeParameter)
        Next
    End Sub

    Public Overrides Sub CheckIntersectionsWithBezier(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal Q() As PointF)
        For intIndex As Integer = 0 To 3
            DefaultCheckOneLineWithBezier(Vertices(intIndex), Vertices((intIndex + 1) Mod 4), intIndex, objShape, intShapeIndex, Q, True)
        Next
    End Sub

    Public Overrides Function GetSegment(ByVal objFrom As Intersection, ByVal bolForward As Boolean) As Segment
        ' The intersection records, for this shape, the edge it lies on; any index outside 0 to 3
        ' gives no segment.
        Dim intIndex As Integer = objFrom(Me)
        If intIndex < 0 OrElse intIndex > 3 Then Return Nothing
        ' Walking forward heads for the edge's far corner (vertex index + 1), and walking back
        ' heads for its own start vertex.
        Dim ptEnd As PointF = If(bolForward, Vertices((intIndex + 1) Mod 4), Vertices(intIndex))
        If Geometry.ApproxEqual(ptEnd, objFrom.Position) Then
            ' Starting exactly on the corner being headed for, the walk restarts from that corner
            ' on the neighbouring edge; going back, (index + 3) Mod 4 is index - 1 wrapped, so
            ' edge 0 goes to edge 3.
            Dim intNext As Integer = If(bolForward, (intIndex + 1) Mod 4, (intIndex + 3) Mod 4)
            Return GetSegment(New Intersection(ptEnd, Me, intNext, 0), bolForward)
        End If
        Dim objEnd As Intersection = FindLineSegmentIntersection(intIndex, objFrom.Position, ptEnd)
        ' Without a crossing on the way, the segment runs to the corner, and its end intersection
        ' names the next edge so the walk can carry on round the rectangle.
        If objEnd Is Nothing Then objEnd = New Intersection(ptEnd, Me, If(bolForward, (intIndex + 1) Mod 4, (intIndex + 3) Mod 4), 0)
        Return New Segment(Me, objFrom.Position, ptEnd, intIndex, bolForward, objEnd)
    End Function

End Class
