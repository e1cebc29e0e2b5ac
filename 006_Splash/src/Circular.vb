Imports FreeShape = Splash.Shape
<Serializable()> Public MustInherit Class Circular
    Inherits Flat

#Region "Public Properties"

    Public MustOverride ReadOnly Property Radius() As Single
    Public Overrides ReadOnly Property Allows() As FreeShape.AllowedActions
        Get
            ' Not binds before And, and And before Or, so this reads (MyBase.Allows And Not Edit)
            ' Or Tidy: Edit is always removed and Tidy always added.
            Return MyBase.Allows And Not FreeShape.AllowedActions.Edit Or FreeShape.AllowedActions.Tidy
        End Get
    End Property

#End Region

#Region "Private Properties"

    Protected Overrides ReadOnly Property LineLogic() As LineLogics
        Get
            Return LineLogics.Custom
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Calculates intersections with another Shape
    ''' </summary>
    ''' <param name="objShape">The Shape to be checked for intersection</param>
    ''' <remarks>
    ''' Circular Shapes need their own intersection algorithms. Other Imaged Shapes
    ''' such as Ellipses are relatively simple to add if need be.
    ''' </remarks>
    Public Overrides Sub CheckIntersectionsWith(ByVal objShape As FreeShape)

        ' Arcs and circles are handled here. Most other shapes are handed back to run their own
        ' algorithm with this shape as the argument, while Markers and TextLines never produce
        ' intersections.
        Select Case objShape.Shape
            Case FreeShape.Shapes.Arc, FreeShape.Shapes.Circle
                CheckIntersectionsWithCircular(CType(objShape, Circular))

            Case FreeShape.Shapes.Semicircle, FreeShape.Shapes.Pie, _
                FreeShape.Shapes.Splatter, FreeShape.Shapes.Ant
                objShape.CheckIntersectionsWith(Me)

            Case FreeShape.Shapes.Ellipse
                objShape.CheckIntersectionsWith(Me)

            Case FreeShape.Shapes.Marker, FreeShape.Shapes.TextLine

            Case Else
                objShape.CheckIntersectionsWith(Me)

        End Select

    End Sub

    Protected Sub CheckIntersectionsWithCircular(ByVal objShape As Circular)

        Dim sngIntersectionAngle As Single
        ' A null result means the circles do not meet, and the loop is skipped.
        Dim arrPtIntersections As PointF() = Intersection.Circle_CircleIntersection(Me.Centre, Me.Radius, objShape.Centre, objShape.Radius, sngIntersectionAngle)

        If arrPtIntersections IsNot Nothing Then

            Dim index As Int32
            For index = 0 To UBound(arrPtIntersections)

                Dim ptIntersection As PointF = arrPtIntersections(index)

                ' The point must lie on the drawn part of both shapes, since the circle
                ' calculation treats each one as a whole circle.
                If IntersectionAcceptable(ptIntersection) AndAlso objShape.IntersectionAcceptable(ptIntersection) Then
                    Dim objIntersection As New Intersection(ptIntersection, _
                                                           Me, 0, 0.0!, _
                                                           objShape, 0, 0.0!, _
                                                           sngIntersectionAngle)
                    m_colIntersections.Add(objIntersection)
                    ' The same Intersection object is stored on both shapes, so a parameter cached
                    ' later on one is seen by the other.
                    objShape.AddIntersection(objIntersection)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Calculates and records the intersection between the <see cref="Circular">Shape</see>
    ''' the passed line.
    ''' </summary>
    ''' <param name="objShape">The Shape to be checked for intersections</param>
    ''' <param name="ptA">The startpoint of the line</param>
    ''' <param name="ptB">The endpoint of the line</param>
    ''' <remarks></remarks>
    Public Overrides Sub CheckIntersectionsWithLine(ByVal objShape As FreeShape, ByVal intShapeIndex As Int32, _
                                                    ByVal sngShapeParameter As Single, _
                                                    ByVal ptA As PointF, ByVal ptB As PointF, _
                                                    ByVal bolIgnoreEndPoint As Boolean)

        Dim parameter As Single = 0.0!
        Dim colIntersections As List(Of PointF) = Intersection.Circle_LineIntersection(Me.Centre, Me.Radius, ptA, ptB, bolIgnoreEndPoint, parameter)

        ' A null or empty list means the line misses the circle.
        If colIntersections IsNot Nothing AndAlso colIntersections.Count <> 0 Then

            For Each ptIntersection As PointF In colIntersections

                If IntersectionAcceptable(ptIntersection) Then
                    ' This shape's parameter is left at 0 so the angle is worked out lazily by
                    ' IntersectionAngle.
                    Dim objIntersection As New Intersection(ptIntersection, Me, 0, 0.0!, objShape, intShapeIndex, sngShapeParameter, parameter)
                    m_colIntersections.Add(objIntersection)
                    objShape.AddIntersection(objIntersection)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Calculates and records the intersections for the <see cref="Circular">Shape</see>
    ''' with the passed Bézier curve.
    ''' </summary>
    ''' <param name="objShape">The Shape to be checked for intersections</param>
    ''' <param name="Q">The Bézier defined as four control points</param>
    ''' <remarks></remarks>
    Public Overrides Sub CheckIntersectionsWithBezier(ByVal objShape As FreeShape, ByVal intShapeIndex As Int32, _
                                                      ByVal Q As PointF())

        'Check the conic against successive segments of the Bézier
        Dim P As PointF() = GetPathForArc()
        Dim Qt(3) As PointF
        Dim i As Integer
        ' The arc path is a chain of cubic Béziers sharing end points (1 + 3n points), so each
        ' piece starts at every third point. The bound keeps i + 3 inside the array, and fewer
        ' than four points means no pieces are checked.
        For i = 0 To P.Length - 4 Step 3

            'Form the current conic segment
            Qt(0) = P(i)
            Qt(1) = P(i + 1)
            Qt(2) = P(i + 2)
            Qt(3) = P(i + 3)

            'Calculate the intersections with this segment
            Dim colPairs As List(Of Intersection.BezierParameterPair) = Intersection.FatClip(Qt, Q)

            'Analyse results
            If colPairs IsNot Nothing AndAlso colPairs.Count > 0 Then
                For Each paramenterPair As Intersection.BezierParameterPair In colPairs

                    'Create the intersection
                    Dim ptIntersection As PointF = Bezier.GetPoint(Qt, paramenterPair.Tp)
                    If IntersectionAcceptable(ptIntersection) Then
                        ' The parameter on this shape is left at 0 so that IntersectionAngle fills
                        ' it in later. Tq is the position on the other curve, and the last
                        ' argument is a certainty taken from the clipping recursion depth.
                        Dim objIntersection As New Intersection(ptIntersection, Me, 0, 0.0!, objShape, intShapeIndex, paramenterPair.Tq, Intersection.CertaintyFromDepth(paramenterPair.Recursion))
                        m_colIntersections.Add(objIntersection)
                        objShape.AddIntersection(objIntersection)
                    End If

                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Checks for intersections between the <see cref="Circular">Shape</see>
    ''' and a <see cref="Line">Line</see> different to the <see cref="Stopper">Stoppers</see>.
    ''' </summary>
    ''' <param name="objShape">The Shape to check for intersection with Me</param>
    ''' <param name="intShapeIndex">The index of this segment in the Shape's array</param>
    ''' <param name="Q">The control points of the curve</param>
    ''' <param name="ptA">The startpoint of the line to be checked for intersection</param>
    ''' <param name="ptB">The endpoint of the line to be checked for intersection</param>
    ''' <param name="intLineIndex">The index of the line within the rotator</param>
    ''' <remarks></remarks>
    Protected Sub DoCheckIntersectionsLineWithBezier(ByVal objShape As FreeShape, ByVal intShapeIndex As Int32, _
                                                     ByVal Q As PointF(), _
                                                     ByVal ptA As PointF, ByVal ptB As PointF, _
                                                     ByVal intLineIndex As Int32)

        Dim colPairs As List(Of Intersection.BezierParameterPair)
        colPairs = Intersection.Bezier_LineIntersection(Q, ptA, ptB)

        'Analyse results
        If colPairs IsNot Nothing AndAlso colPairs.Count > 0 Then
            For Each paramenterPair As Intersection.BezierParameterPair In colPairs
                Dim sngBezierParameter As Single = paramenterPair.Tp
                Dim ptIntersection As PointF = Bezier.GetPoint(Q, sngBezierParameter)
                ' intLineIndex is stored as this shape's index, so the intersection records which
                ' straight line of this shape was hit.
                Dim objIntersection As New Intersection(ptIntersection, Me, intLineIndex, 0.0!, objShape, intShapeIndex, sngBezierParameter, Intersection.CertaintyFromDepth(paramenterPair.Recursion))
                m_colIntersections.Add(objIntersection)
                objShape.AddIntersection(objIntersection)
            Next

        End If

    End Sub

    ''' <summary>
    ''' The base class does nothing here, and only overriding types act on this check.
    ''' </summary>
    Friend Overridable Sub CheckStraightsAgainCircular(ByVal shpCircular As Circular)

        'Do nothing. Only Freehands and Lines can accept this check.

    End Sub

    ''' <summary>
    ''' Returns the angle from the perspective of the centre of the
    ''' Circular to the intersection point
    ''' </summary>
    ''' <param name="objIntersection">The Intersection to be checked</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function IntersectionAngle(ByVal objIntersection As Intersection) As Single

        Dim sngAngle As Single = objIntersection.Parameter(Me)
        ' A stored parameter of 0 means the angle has not been worked out yet, so it is computed
        ' once and cached on the Intersection. A true angle of exactly 0 is simply recomputed each
        ' time.
        If sngAngle = 0.0! Then
            sngAngle = Geometry.VectorAngle(Centre, objIntersection.Position)
            objIntersection.Parameter(Me) = sngAngle
        End If
        Return sngAngle

    End Function

    Protected Function GetPathPointsForArc(ByVal sngStartAngle As Single, ByVal sngEndAngle As Single, ByVal intDirection As Int32) As PointF()

        ' Equal angles give an empty array, never a full circle.
        If sngStartAngle = sngEndAngle Then
            Return New PointF() {}
        End If

        Using objPath As New Drawing2D.GraphicsPath
            If intDirection = 1 Then
                objPath.AddArc(CircleRectangle, Geometry.DotNetAngle(sngStartAngle), Geometry.Degrees(Geometry.AngleBetween(sngStartAngle, sngEndAngle, False)))
                Return objPath.PathPoints

            Else
                ' Other directions build the arc from the end angle and reverse the points, so the
                ' result still runs from sngStartAngle to sngEndAngle.
                objPath.AddArc(CircleRectangle, Geometry.DotNetAngle(sngEndAngle), Geometry.Degrees(Geometry.AngleBetween(sngEndAngle, sngStartAngle, False)))
                Dim arrPtPath As PointF() = objPath.PathPoints
                Array.Reverse(arrPtPath)
                Return arrPtPath
            End If
        End Using

    End Function

    Public Overrides Function GetRelevantAngles() As Single()
        Return Nothing
    End Function

    ''' <summary>
    ''' The rectangle containing the circle defined by the parameters
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CircleRectangle() As RectangleF

        Dim ptCentre As PointF = Me.Centre
        Dim sngRadius As Single = Me.Radius

        ' This is the bounding square of the circle. For example, centre (10, 20) with radius 5
        ' gives (5, 15, 10, 10).
        Return New RectangleF(ptCentre.X - sngRadius, ptCentre.Y - sngRadius, sngRadius * 2, sngRadius * 2)

    End Function

    ''' <summary>
    ''' Generates status information as a string
    ''' </summary>
    ''' <param name="bolOngoing">Whether the information refers to something currently on the board</param>
    ''' <returns>The status information</returns>
    ''' <remarks>
    ''' Override to display status information relating to a rotating shape.
    ''' The information string is usually supplied in the format "Quantity: Value",
    ''' with other information being on separate lines.
    ''' </remarks>
    Public Overrides Function StatusInformation(ByVal bolOngoing As Boolean) As String
        ' This follows the "Quantity: Value" format used for status lines.
        Return Strings.Item("Info_Radius", False) & ": " & Measure.FormatLength(Me.Radius)
    End Function

    ''' <summary>
    ''' Whether this object geometrically contains the passed Segment
    ''' </summary>
    ''' <param name="objSegment">The Segment to be checked</param>
    ''' <returns>True if the Segment is closer to the centre than 
    ''' the Shape's radius (within tolerance).</returns>
    ''' <remarks></remarks>
    Public Overrides Function ContainsSegment(ByVal objSegment As Segment) As Boolean

        'Only curved Segments may be within circular Shapes
        If objSegment.IsLine Then
            ' A straight Segment cannot lie along a circle.
            Return False
        End If

        'Check that all the Points of the Segment are on the arc
        Dim sngRadius As Single = Me.Radius

        For Each pt As PointF In objSegment.P
            ' Every point of the Segment must lie within 0.05 of the radius. For example, with
            ' radius 10, distances from 9.95 to 10.05 pass.
            If Math.Abs(Geometry.DistanceBetween(Me.Centre, pt) - sngRadius) > 0.05! Then
                Return False
            End If
        Next

        'Check that intersections are acceptable
        If Not IntersectionAcceptable(objSegment.P(0)) Then Return False
        ' P(3) is read as the end point, so the Segment is expected to hold four points. Both ends
        ' must be accepted by this shape.
        If Not IntersectionAcceptable(objSegment.P(3)) Then Return False

        'Success!
        Return True

    End Function

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Returns the location at angle sngAngle
    ''' </summary>
    ''' <param name="sngAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function PointAtAngle(ByVal sngAngle As Single) As PointF
        Return Me.Centre + Geometry.ScalarToVector(Me.Radius, sngAngle)
    End Function

    ''' <summary>
    ''' Draws as a lined shape does, with the circle's centre marked (with the centre pen, if
    ''' prepared).
    ''' </summary>
    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
        MyBase.InternalDraw(gr, objResources)
        DrawCentre(gr, objResources, Centre)
    End Sub

#End Region

#Region "MustOverride Methods"

    ''' <summary>
    ''' This filters points found on the full circle down to those that belong to this shape.
    ''' </summary>
    Public MustOverride Function IntersectionAcceptable(ByVal ptIntersection As PointF) As Boolean

    ''' <summary>
    ''' This must return Bézier control points chained as 1 + 3n points, as expected by
    ''' CheckIntersectionsWithBezier.
    ''' </summary>
    Protected MustOverride Function GetPathForArc() As PointF()

#End Region

End Class
