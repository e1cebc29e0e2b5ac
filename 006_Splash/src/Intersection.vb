''' <summary>
''' A point where two shapes cross. For each shape it records which part of the shape (an index:
''' the line or curve of the outline) and where along that part (a parameter); the same object is
''' kept by both shapes. An intersection with only one shape marks the end of a part (a
''' termination), used when walking round outlines.
''' </summary>
Public Class Intersection

    Public Position As PointF
    Public ReadOnly ShapeA As Shape
    Public ReadOnly IndexA As Integer
    Private m_sngParameterA As Single
    Public ReadOnly ShapeB As Shape
    Public ReadOnly IndexB As Integer
    Private m_sngParameterB As Single
    ''' <summary>
    ''' How sure the calculation is that the shapes really cross here (1 for exact calculations).
    ''' </summary>
    Public ReadOnly Certainty As Single = 1

    ''' <summary>
    ''' A parameter pair found on two curves: Tp on the first, Tq on the second, found at the depth
    ''' of subdivision Recursion.
    ''' </summary>
    Public Structure BezierParameterPair
        Public Tp As Single
        Public Tq As Single
        Public Recursion As Integer

        Public ReadOnly Property Certainty As Single
            Get
                Return CertaintyFromDepth(Recursion)
            End Get
        End Property
    End Structure

    Public Sub New(ByVal ptPosition As PointF, ByVal objShapeA As Shape, ByVal intIndexA As Integer, ByVal sngParameterA As Single, ByVal objShapeB As Shape, ByVal intIndexB As Integer, ByVal sngParameterB As Single, Optional ByVal sngCertainty As Single = 1)
        Position = ptPosition
        ShapeA = objShapeA
        IndexA = intIndexA
        m_sngParameterA = sngParameterA
        ShapeB = objShapeB
        IndexB = intIndexB
        m_sngParameterB = sngParameterB
        Certainty = sngCertainty
    End Sub

    ''' <summary>
    ''' A termination: the end of part intIndex of one shape.
    ''' </summary>
    Public Sub New(ByVal ptPosition As PointF, ByVal objShape As Shape, ByVal intIndex As Integer, ByVal sngParameter As Single)
        Me.New(ptPosition, objShape, intIndex, sngParameter, objShape, intIndex, sngParameter)
    End Sub

    ''' <summary>
    ''' True for the end of a part of one shape, rather than a crossing of two.
    ''' </summary>
    Public ReadOnly Property Termination As Boolean
        Get
            Return ShapeA Is ShapeB AndAlso IndexA = IndexB
        End Get
    End Property

    ''' <summary>
    ''' The index of the part of objShape at which this lies.
    ''' </summary>
    Default Public ReadOnly Property Index(ByVal objShape As Shape) As Integer
        Get
            If objShape Is ShapeA Then Return IndexA
            If objShape Is ShapeB Then Return IndexB
            Return -1
        End Get
    End Property

    Public Property Parameter(ByVal objShape As Shape) As Single
        Get
            If objShape Is ShapeA Then Return m_sngParameterA
            Return m_sngParameterB
        End Get
        Set(ByVal value As Single)
            If objShape Is ShapeA Then m_sngParameterA = value
            If objShape Is ShapeB Then m_sngParameterB = value
        End Set
    End Property

    Public Function OtherShape(ByVal objShape As Shape) As Shape
        Return If(objShape Is ShapeA, ShapeB, ShapeA)
    End Function

    Public Function ContainsShape(ByVal objShape As Shape) As Boolean
        Return objShape Is ShapeA OrElse objShape Is ShapeB
    End Function

    ''' <summary>
    ''' For an intersection of a shape with itself, the same point seen from the other part.
    ''' </summary>
    Public Function FlipSameShape() As Intersection
        Return New Intersection(Position, ShapeB, IndexB, m_sngParameterB, ShapeA, IndexA, m_sngParameterA, Certainty)
    End Function

#Region " Calculations "
    ''' <summary>
    ''' The certainty of an intersection found by subdividing curves to this depth.
    ''' </summary>
    Public Shared Function CertaintyFromDepth(ByVal intDepth As Integer) As Single
        Return CSng(Math.Min(1, intDepth / 20.0))
    End Function

    ''' <summary>
    ''' Whether segments A1-A2 and B1-B2 cross, with the parameters along each (0 ... 1).
    ''' </summary>
    Public Shared Function SegmentIntersection(ByVal ptA1 As PointF, ByVal ptA2 As PointF, ByVal ptB1 As PointF, ByVal ptB2 As PointF, ByRef sngT As Single, ByRef sngU As Single) As Boolean
        Dim szA As SizeF = Geometry.VectorTo(ptA1, ptA2), szB As SizeF = Geometry.VectorTo(ptB1, ptB2)
        Dim dblDenominator As Double = CDbl(szA.Width) * szB.Height - CDbl(szA.Height) * szB.Width
        If Math.Abs(dblDenominator) < 0.0000001 Then Return False
        Dim szAB As SizeF = Geometry.VectorTo(ptA1, ptB1)
        sngT = CSng((CDbl(szAB.Width) * szB.Height - CDbl(szAB.Height) * szB.Width) / dblDenominator)
        sngU = CSng((CDbl(szAB.Width) * szA.Height - CDbl(szAB.Height) * szA.Width) / dblDenominator)
        Return sngT >= -0.000001 AndAlso sngT <= 1.000001 AndAlso sngU >= -0.000001 AndAlso sngU <= 1.000001
    End Function

    ''' <summary>
    ''' Where the infinite lines through A1-A2 and B1-B2 cross (NaN if parallel), with the parameter
    ''' along A.
    ''' </summary>
    Public Shared Function Line_LineIntersection(ByVal ptA1 As PointF, ByVal ptA2 As PointF, ByVal ptB1 As PointF, ByVal ptB2 As PointF, ByRef sngParameter As Single) As PointF
        Dim szA As SizeF = Geometry.VectorTo(ptA1, ptA2), szB As SizeF = Geometry.VectorTo(ptB1, ptB2)
        Dim dblDenominator As Double = CDbl(szA.Width) * szB.Height - CDbl(szA.Height) * szB.Width
        If Math.Abs(dblDenominator) < 0.0000001 Then Return New PointF(Single.NaN, Single.NaN)
        Dim szAB As SizeF = Geometry.VectorTo(ptA1, ptB1)
        sngParameter = CSng((CDbl(szAB.Width) * szB.Height - CDbl(szAB.Height) * szB.Width) / dblDenominator)
        Return ptA1 + Geometry.MultiplyBy(szA, sngParameter)
    End Function

    ''' <summary>
    ''' Where segments A1-A2 and B1-B2 cross (ends excluded where asked; lines extended beyond an
    ''' end where asked), or PointF.Empty if they do not. sngParameter is the position along B.
    ''' ptIgnore is a point at which a crossing is not reported.
    ''' </summary>
    Public Shared Function Line_LineIntersection(ByVal ptA1 As PointF, ByVal ptA2 As PointF, ByVal bolIgnoreEndA As Boolean, ByVal ptB1 As PointF, ByVal ptB2 As PointF, ByVal bolIgnoreEndB As Boolean, ByVal bolExtendA As Boolean, ByVal bolExtendB As Boolean, ByVal ptIgnore As PointF, ByRef sngParameter As Single) As PointF
        Dim sngT, sngU As Single
        Dim szA As SizeF = Geometry.VectorTo(ptA1, ptA2), szB As SizeF = Geometry.VectorTo(ptB1, ptB2)
        Dim dblDenominator As Double = CDbl(szA.Width) * szB.Height - CDbl(szA.Height) * szB.Width
        If Math.Abs(dblDenominator) < 0.0000001 Then Return PointF.Empty
        Dim szAB As SizeF = Geometry.VectorTo(ptA1, ptB1)
        sngT = CSng((CDbl(szAB.Width) * szB.Height - CDbl(szAB.Height) * szB.Width) / dblDenominator)
        sngU = CSng((CDbl(szAB.Width) * szA.Height - CDbl(szAB.Height) * szA.Width) / dblDenominator)
        If Not bolExtendA AndAlso (sngT < -0.000001 OrElse sngT > 1.000001) Then Return PointF.Empty
        If Not bolExtendB AndAlso (sngU < -0.000001 OrElse sngU > 1.000001) Then Return PointF.Empty
        If bolIgnoreEndA AndAlso sngT > 0.999999 Then Return PointF.Empty
        If bolIgnoreEndB AndAlso sngU > 0.999999 Then Return PointF.Empty
        Dim pt As PointF = ptA1 + Geometry.MultiplyBy(szA, sngT)
        If Not ptIgnore.IsEmpty AndAlso Geometry.ApproxEqual(pt, ptIgnore) Then Return PointF.Empty
        sngParameter = sngU
        Return pt
    End Function

    ''' <summary>
    ''' The parameter (0 at A, 1 at B) of a point on line A-B.
    ''' </summary>
    Public Shared Function LineParameter(ByVal ptA As PointF, ByVal ptB As PointF, ByVal pt As PointF) As Single
        Dim sz As SizeF = Geometry.VectorTo(ptA, ptB)
        Dim sngLength As Single = Geometry.Length(sz)
        If sngLength = 0 Then Return 0
        Return Geometry.ProjectionScalar(Geometry.VectorTo(ptA, pt), sz) / sngLength
    End Function

    ''' <summary>
    ''' The points where the segment A-B meets the circle (ends excluded where asked), or Nothing.
    ''' sngParameter is the position along the line of the last point found.
    ''' </summary>
    Public Shared Function Circle_LineIntersection(ByVal ptCentre As PointF, ByVal sngRadius As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEnd As Boolean, ByRef sngParameter As Single) As List(Of PointF)
        Dim sz As SizeF = Geometry.VectorTo(ptA, ptB)
        Dim szC As SizeF = Geometry.VectorTo(ptCentre, ptA)
        Dim a As Double = CDbl(sz.Width) * sz.Width + CDbl(sz.Height) * sz.Height
        If a = 0 Then Return Nothing
        Dim b As Double = 2 * (CDbl(sz.Width) * szC.Width + CDbl(sz.Height) * szC.Height)
        Dim c As Double = CDbl(szC.Width) * szC.Width + CDbl(szC.Height) * szC.Height - CDbl(sngRadius) * sngRadius
        Dim dblDiscriminant As Double = b * b - 4 * a * c
        If dblDiscriminant < 0 Then Return Nothing
        Dim col As New List(Of PointF)
        Dim dblRoot As Double = Math.Sqrt(dblDiscriminant)
        For Each t As Double In If(dblRoot = 0, {-b / (2 * a)}, {(-b - dblRoot) / (2 * a), (-b + dblRoot) / (2 * a)})
            If t < -0.000001 OrElse t > 1.000001 Then Continue For
            If bolIgnoreEnd AndAlso t > 0.999999 Then Continue For
            col.Add(ptA + Geometry.MultiplyBy(sz, CSng(t)))
            sngParameter = CSng(t)
        Next
        Return col
    End Function

    ''' <summary>
    ''' The points where two circles meet, or Nothing; sngAngle is the angle between the circles'
    ''' tangents there.
    ''' </summary>
    Public Shared Function Circle_CircleIntersection(ByVal ptCentreA As PointF, ByVal sngRadiusA As Single, ByVal ptCentreB As PointF, ByVal sngRadiusB As Single, ByRef sngAngle As Single) As PointF()
        Dim d As Double = Geometry.DistanceBetween(ptCentreA, ptCentreB)
        If d = 0 OrElse d > sngRadiusA + sngRadiusB OrElse d < Math.Abs(sngRadiusA - sngRadiusB) Then Return Nothing
        Dim a As Double = (CDbl(sngRadiusA) * sngRadiusA - CDbl(sngRadiusB) * sngRadiusB + d * d) / (2 * d)
        Dim h As Double = Math.Sqrt(Math.Max(0, CDbl(sngRadiusA) * sngRadiusA - a * a))
        Dim szUnit As SizeF = Geometry.MultiplyBy(Geometry.VectorTo(ptCentreA, ptCentreB), CSng(1 / d))
        Dim ptMid As PointF = ptCentreA + Geometry.MultiplyBy(szUnit, CSng(a))
        Dim szOffset As SizeF = Geometry.MultiplyBy(Geometry.Perpendicular(szUnit), CSng(h))
        sngAngle = CSng(Math.Acos(Math.Max(-1, Math.Min(1, (d * d - CDbl(sngRadiusA) * sngRadiusA - CDbl(sngRadiusB) * sngRadiusB) / (2 * CDbl(sngRadiusA) * sngRadiusB)))))
        If h < 0.0001 Then Return {ptMid}
        Return {ptMid + szOffset, ptMid - szOffset}
    End Function

    Private Const MAXDEPTH As Integer = 30
    Private Const FLATNESS As Single = 0.001!

    ''' <summary>
    ''' The crossings of the Bézier Q with the segment A-B: Tp is the parameter on the curve and Tq
    ''' along the line. Found by subdividing the curve until its pieces are flat.
    ''' </summary>
    Public Shared Function Bezier_LineIntersection(ByVal Q() As PointF, ByVal ptA As PointF, ByVal ptB As PointF) As List(Of BezierParameterPair)
        Dim col As New List(Of BezierParameterPair)
        BezierLineRecurse(Q, 0, 1, ptA, ptB, 0, col)
        Return col
    End Function

    Private Shared Sub BezierLineRecurse(ByVal Q() As PointF, ByVal t0 As Single, ByVal t1 As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal intDepth As Integer, ByVal col As List(Of BezierParameterPair))
        Dim rctCurve As RectangleF = Geometry.BoundsOfPoints(Q)
        Dim rctLine As RectangleF = Geometry.BoundsOfPoints({ptA, ptB})
        rctCurve.Inflate(FLATNESS, FLATNESS)
        If Not Geometry.Intersects(rctCurve, rctLine) Then Return
        If intDepth >= MAXDEPTH OrElse Bezier.IsFlat(Q, FLATNESS) Then
            Dim sngT, sngU As Single
            If SegmentIntersection(Q(0), Q(3), ptA, ptB, sngT, sngU) Then
                Dim sngTp As Single = t0 + (t1 - t0) * sngT
                If Not col.Any(Function(X) Math.Abs(X.Tp - sngTp) < 0.0001) Then col.Add(New BezierParameterPair With {.Tp = sngTp, .Tq = sngU, .Recursion = intDepth})
            End If
            Return
        End If
        Dim Q1(), Q2() As PointF
        Bezier.Split(Q, 0.5, Q1, Q2)
        Dim tm As Single = (t0 + t1) / 2
        BezierLineRecurse(Q1, t0, tm, ptA, ptB, intDepth + 1, col)
        BezierLineRecurse(Q2, tm, t1, ptA, ptB, intDepth + 1, col)
    End Sub

    ''' <summary>
    ''' The crossings of two Béziers P and Q: Tp on P and Tq on Q. Found by clipping both to the
    ''' areas where their hulls overlap, subdividing until the pieces are flat.
    ''' </summary>
    Public Shared Function FatClip(ByVal P() As PointF, ByVal Q() As PointF) As List(Of BezierParameterPair)
        Dim col As New List(Of BezierParameterPair)
        BezierBezierRecurse(P, 0, 1, Q, 0, 1, 0, col)
        Return col
    End Function

    Private Shared Sub BezierBezierRecurse(ByVal P() As PointF, ByVal sngP0 As Single, ByVal sngP1 As Single, ByVal Q() As PointF, ByVal sngQ0 As Single, ByVal sngQ1 As Single, ByVal intDepth As Integer, ByVal col As List(Of BezierParameterPair))
        Dim rctP As RectangleF = Geometry.BoundsOfPoints(P), rctQ As RectangleF = Geometry.BoundsOfPoints(Q)
        rctP.Inflate(FLATNESS, FLATNESS)
        If Not Geometry.Intersects(rctP, rctQ) Then Return
        Dim bolFlatP As Boolean = Bezier.IsFlat(P, FLATNESS), bolFlatQ As Boolean = Bezier.IsFlat(Q, FLATNESS)
        If intDepth >= MAXDEPTH OrElse (bolFlatP AndAlso bolFlatQ) Then
            Dim sngT, sngU As Single
            If SegmentIntersection(P(0), P(3), Q(0), Q(3), sngT, sngU) Then
                Dim sngTp As Single = sngP0 + (sngP1 - sngP0) * sngT, sngTq As Single = sngQ0 + (sngQ1 - sngQ0) * sngU
                If Not col.Any(Function(X) Math.Abs(X.Tp - sngTp) < 0.0001 AndAlso Math.Abs(X.Tq - sngTq) < 0.0001) Then col.Add(New BezierParameterPair With {.Tp = sngTp, .Tq = sngTq, .Recursion = intDepth})
            End If
            Return
        End If
        Dim P1(), P2(), Q1(), Q2() As PointF
        If Not bolFlatP Then
            Bezier.Split(P, 0.5, P1, P2)
        Else
            P1 = P : P2 = Nothing
        End If
        If Not bolFlatQ Then
            Bezier.Split(Q, 0.5, Q1, Q2)
        Else
            Q1 = Q : Q2 = Nothing
        End If
        Dim sngPm As Single = If(bolFlatP, sngP1, (sngP0 + sngP1) / 2), sngQm As Single = If(bolFlatQ, sngQ1, (sngQ0 + sngQ1) / 2)
        BezierBezierRecurse(P1, sngP0, sngPm, Q1, sngQ0, sngQm, intDepth + 1, col)
        If Q2 IsNot Nothing Then BezierBezierRecurse(P1, sngP0, sngPm, Q2, sngQm, sngQ1, intDepth + 1, col)
        If P2 IsNot Nothing Then
            BezierBezierRecurse(P2, sngPm, sngP1, Q1, sngQ0, sngQm, intDepth + 1, col)
            If Q2 IsNot Nothing Then BezierBezierRecurse(P2, sngPm, sngP1, Q2, sngQm, sngQ1, intDepth + 1, col)
        End If
    End Sub
#End Region

    Public Overrides Function ToString() As String
        Return "(" & Position.X.ToString("0.00") & ", " & Position.Y.ToString("0.00") & ")"
    End Function

End Class
