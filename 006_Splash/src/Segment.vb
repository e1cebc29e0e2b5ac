Imports System.Drawing.Drawing2D

''' <summary>
''' A piece of a shape's outline from one intersection to the next: a straight line (P has two
''' points) or a chain of Béziers (1 + 3n points), walked Forward or back along the shape. Used to
''' find the outline of an area enclosed by several shapes (Ant, Splatter, merging).
''' </summary>
Public Class Segment

    Public ReadOnly Shape As Shape
    Public P() As PointF
    ''' <summary>
    ''' The part of the shape (its index in intersections) along which the segment runs.
    ''' </summary>
    Public ReadOnly Index As Integer
    Public ReadOnly Forward As Boolean
    ''' <summary>
    ''' The intersection at the end, where other shapes may continue the walk.
    ''' </summary>
    Public EndIntersection As Intersection

    Public Sub New(ByVal objShape As Shape, ByVal ptFrom As PointF, ByVal ptTo As PointF, ByVal intIndex As Integer, ByVal bolForward As Boolean, ByVal objEnd As Intersection)
        Me.New(objShape, {ptFrom, If(objEnd Is Nothing, ptTo, objEnd.Position)}, intIndex, bolForward, objEnd)
    End Sub

    Public Sub New(ByVal objShape As Shape, ByVal aPoints() As PointF, ByVal intIndex As Integer, ByVal bolForward As Boolean, ByVal objEnd As Intersection)
        Shape = objShape
        P = aPoints
        Index = intIndex
        Forward = bolForward
        EndIntersection = objEnd
        If objEnd Is Nothing AndAlso aPoints.Length > 0 Then EndIntersection = New Intersection(aPoints(aPoints.Length - 1), objShape, intIndex, 0)
    End Sub

    Public ReadOnly Property IsLine As Boolean
        Get
            Return P.Length = 2
        End Get
    End Property

    Public ReadOnly Property IsBezier As Boolean
        Get
            Return P.Length >= 4
        End Get
    End Property

    Public ReadOnly Property EndPoint As PointF
        Get
            Return P(P.Length - 1)
        End Get
    End Property

    ''' <summary>
    ''' The direction in which the segment leaves its start.
    ''' </summary>
    Public ReadOnly Property StartAngle As Single
        Get
            For intIndex As Integer = 1 To P.Length - 1
                If Not Geometry.ApproxEqual(P(0), P(intIndex)) Then Return Geometry.VectorAngle(P(0), P(intIndex))
            Next
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The direction back into the segment from its end (so the turn onto the next segment is
    ''' measured from it).
    ''' </summary>
    Public Function EndAngle() As Single
        For intIndex As Integer = P.Length - 2 To 0 Step -1
            If Not Geometry.ApproxEqual(EndPoint, P(intIndex)) Then Return Geometry.VectorAngle(EndPoint, P(intIndex))
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Whether this segment ends where the other ends, along the same part of the same shape in
    ''' the same direction: a walk round an area has come back over its first segment (which began
    ''' part way along, where the ant's base line met it), and this one takes its place.
    ''' </summary>
    Public Function EndMatches(ByVal objOther As Segment) As Boolean
        Return objOther IsNot Nothing AndAlso objOther.Shape Is Shape AndAlso objOther.Index = Index AndAlso objOther.Forward = Forward AndAlso Geometry.ApproxEqual(EndPoint, objOther.EndPoint)
    End Function

    ''' <summary>
    ''' Whether this is the other segment walked the opposite way.
    ''' </summary>
    Public Function EqualButOpposite(ByVal objOther As Segment) As Boolean
        If objOther Is Nothing OrElse objOther.Shape IsNot Shape OrElse objOther.P.Length <> P.Length Then Return False
        For intIndex As Integer = 0 To P.Length - 1
            If Not Geometry.ApproxEqual(P(intIndex), objOther.P(P.Length - 1 - intIndex)) Then Return False
        Next
        Return True
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim objOther As Segment = TryCast(obj, Segment)
        If objOther Is Nothing OrElse objOther.Shape IsNot Shape OrElse objOther.P.Length <> P.Length Then Return False
        For intIndex As Integer = 0 To P.Length - 1
            If Not Geometry.ApproxEqual(P(intIndex), objOther.P(intIndex)) Then Return False
        Next
        Return True
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return P.Length
    End Function

    Public Function Clone() As Segment
        Return New Segment(Shape, DirectCast(P.Clone, PointF()), Index, Forward, EndIntersection)
    End Function

    Public Sub AddToPath(ByVal objPath As GraphicsPath)
        If IsLine Then
            objPath.AddLine(P(0), P(1))
        ElseIf IsBezier Then
            objPath.AddBeziers(P)
        End If
    End Sub

    Public Sub Draw(ByVal gr As Graphics, ByVal pn As Pen)
        If IsLine Then
            gr.DrawLine(pn, P(0), P(1))
        ElseIf IsBezier Then
            gr.DrawBeziers(pn, P)
        End If
    End Sub

    Public Sub Diagnostic(ByVal output As System.Text.StringBuilder)
        output.Append(If(IsLine, "Line", "Curve")).Append(" on ").Append(Shape.GetHashCode.ToString("x")).Append(" [").Append(Index.ToString).Append("] ")
        For Each pt As PointF In P
            output.Append("(").Append(pt.X.ToString("0.00")).Append(", ").Append(pt.Y.ToString("0.00")).Append(") ")
        Next
        output.AppendLine()
    End Sub

    ''' <summary>
    ''' The closed outline made of the segments, in order.
    ''' </summary>
    Public Shared Function CreatePathFromSegments(ByVal colSegments As IEnumerable(Of Segment)) As GraphicsPath
        Dim objPath As New GraphicsPath
        For Each objSegment As Segment In colSegments
            objSegment.AddToPath(objPath)
        Next
        objPath.CloseFigure()
        Return objPath
    End Function

    Public Shared Function GetInvolvedShapes(ByVal colSegments As IEnumerable(Of Segment)) As List(Of Shape)
        Dim col As New List(Of Shape)
        For Each objSegment As Segment In colSegments
            If objSegment.Shape IsNot Nothing AndAlso Not col.Contains(objSegment.Shape) Then col.Add(objSegment.Shape)
        Next
        Return col
    End Function

    ''' <summary>
    ''' If the outline is made wholly by one of the shapes (which then encloses the area itself),
    ''' that shape, else Nothing.
    ''' </summary>
    Public Shared Function TestForSingleShape(ByVal colSegments As IEnumerable(Of Segment), ByVal colShapes As IEnumerable(Of Shape)) As Shape
        Dim colInvolved As List(Of Shape) = GetInvolvedShapes(colSegments)
        If colInvolved.Count = 1 AndAlso (colShapes Is Nothing OrElse colShapes.Contains(colInvolved(0))) Then Return colInvolved(0)
        Return Nothing
    End Function

End Class
