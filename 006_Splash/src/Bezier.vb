''' <summary>
''' Cubic Bézier curves given as four control points.
''' </summary>
Public NotInheritable Class Bezier

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The point at parameter t (0 ... 1) of the curve.
    ''' </summary>
    Public Shared Function GetPoint(ByVal Q() As PointF, ByVal t As Single) As PointF
        Dim u As Single = 1 - t
        Dim a As Single = u * u * u, b As Single = 3 * u * u * t, c As Single = 3 * u * t * t, d As Single = t * t * t
        Return New PointF(a * Q(0).X + b * Q(1).X + c * Q(2).X + d * Q(3).X, a * Q(0).Y + b * Q(1).Y + c * Q(2).Y + d * Q(3).Y)
    End Function

    ''' <summary>
    ''' The direction (angle) of the curve at parameter t.
    ''' </summary>
    Public Shared Function GetAngle(ByVal Q() As PointF, ByVal t As Single) As Single
        Dim u As Single = 1 - t
        Dim dx As Single = 3 * u * u * (Q(1).X - Q(0).X) + 6 * u * t * (Q(2).X - Q(1).X) + 3 * t * t * (Q(3).X - Q(2).X)
        Dim dy As Single = 3 * u * u * (Q(1).Y - Q(0).Y) + 6 * u * t * (Q(2).Y - Q(1).Y) + 3 * t * t * (Q(3).Y - Q(2).Y)
        If dx = 0 AndAlso dy = 0 Then Return Geometry.VectorAngle(Q(0), Q(3))
        Return Geometry.VectorAngle(New SizeF(dx, dy))
    End Function

    ''' <summary>
    ''' Splits the curve at t into two curves (each of four control points).
    ''' </summary>
    Public Shared Sub Split(ByVal Q() As PointF, ByVal t As Single, ByRef Q1() As PointF, ByRef Q2() As PointF)
        Dim p01 As PointF = Lerp(Q(0), Q(1), t), p12 As PointF = Lerp(Q(1), Q(2), t), p23 As PointF = Lerp(Q(2), Q(3), t)
        Dim p012 As PointF = Lerp(p01, p12, t), p123 As PointF = Lerp(p12, p23, t)
        Dim p0123 As PointF = Lerp(p012, p123, t)
        Q1 = {Q(0), p01, p012, p0123}
        Q2 = {p0123, p123, p23, Q(3)}
    End Sub

    Private Shared Function Lerp(ByVal ptA As PointF, ByVal ptB As PointF, ByVal t As Single) As PointF
        Return New PointF(ptA.X + (ptB.X - ptA.X) * t, ptA.Y + (ptB.Y - ptA.Y) * t)
    End Function

    ''' <summary>
    ''' Whether the control points are so close to a line that the curve can be taken as one.
    ''' </summary>
    Public Shared Function IsFlat(ByVal Q() As PointF, ByVal sngTolerance As Single) As Boolean
        Return Geometry.DistancePointToLine(Q(0), Q(3), Q(1)) < sngTolerance AndAlso Geometry.DistancePointToLine(Q(0), Q(3), Q(2)) < sngTolerance
    End Function

End Class
