Imports System.Drawing.Drawing2D

''' <summary>
''' An arc of a circle: vertex 0 is the centre, vertex 1 the start (fixing the radius and start
''' angle) and vertex 2 the end. m_intDirection is 1 for an arc drawn clockwise on the screen from
''' start to end, -1 for anticlockwise and 0 while undecided. The base of the pie.
''' </summary>
Public Class Arc
    Inherits Circular

    ''' <summary>
    ''' The radius is the distance from the centre to vertex 1, set by SetInformation; while it is
    ''' 0, CreatePath draws only the line from the centre to the start.
    ''' </summary>
    Protected m_sngRadius As Single
    ''' <summary>
    ''' The angles are those Geometry.VectorAngle gives from the centre; Tidy keeps the sweep from
    ''' start to end when the start is moved.
    ''' </summary>
    Protected m_sngStartAngle As Single
    Protected m_sngEndAngle As Single
    Protected m_intDirection As Integer = 0
    ''' <summary>
    ''' False for shapes spawned from another (e.g. the later slices of a pie).
    ''' </summary>
    Protected m_bolFirst As Boolean = True

    Public Overrides ReadOnly Property Shape As Shapes
        Get
            Return Shapes.Arc
        End Get
    End Property

    Public Overrides ReadOnly Property Radius As Single
        Get
            Return m_sngRadius
        End Get
    End Property

    Public Overrides ReadOnly Property Centre As PointF
        Get
            ' Before the first click there is no centre, so an empty point stands in.
            If Vertices.Count = 0 Then Return PointF.Empty
            Return Vertices(0)
        End Get
    End Property

    Public Overrides ReadOnly Property Closed As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The three vertices are the centre, the start and the end.
    ''' </summary>
    Protected Overrides Function FixedVerticesLength() As Integer
        Return 3
    End Function

    ''' <summary>
    ''' Works out radius and angles from the vertices.
    ''' </summary>
    Protected Sub SetInformation()
        ' The centre and the start are both needed for a radius. While only two vertices exist,
        ' the end angle keeps its old value, which Float then sets to the start angle.
        If Vertices.Count < 2 Then Return
        m_sngRadius = Geometry.DistanceBetween(Vertices(0), Vertices(1))
        m_sngStartAngle = Geometry.VectorAngle(Vertices(0), Vertices(1))
        If Vertices.Count > 2 Then m_sngEndAngle = Geometry.VectorAngle(Vertices(0), Vertices(2))
        ' The cached path is dropped so it is rebuilt from the new radius and angles.
        DiscardPath()
    End Sub

    ''' <summary>
    ''' Puts vertices 1 and 2 on the circle at the start and end angles.
    ''' </summary>
    Protected Sub SetPointsFromAngles()
        ' Copies of the centre are added only so that indices 1 and 2 exist; both are overwritten
        ' at once.
        While Vertices.Count < 3
            Vertices.Add(Vertices(0))
        End While
        Vertices(1) = Vertices(0) + Geometry.ScalarToVector(m_sngRadius, m_sngStartAngle)
        Vertices(2) = Vertices(0) + Geometry.ScalarToVector(m_sngRadius, m_sngEndAngle)
        DiscardPath()
    End Sub

    ''' <summary>
    ''' The point on the arc halfway round it.
    ''' </summary>
    Public Function MidArcPoint() As PointF
        Dim sngSweep As Single
        ' A direction of 0 is measured like a clockwise arc. Each branch measures the sweep in the
        ' same sense, from whichever end it starts at, and adds half of it to that end's angle.
        If m_intDirection >= 0 Then
            sngSweep = Geometry.AngleBetween(m_sngStartAngle, m_sngEndAngle, False)
            Return PointAtAngle(m_sngStartAngle + sngSweep / 2)
        Else
            sngSweep = Geometry.AngleBetween(m_sngEndAngle, m_sngStartAngle, False)
            Return PointAtAngle(m_sngEndAngle + sngSweep / 2)
        End If
    End Function

    ''' <summary>
    ''' Whether an angle lies on the drawn part of the arc.
    ''' </summary>
    Protected Function AngleOnArc(ByVal sngAngle As Single) As Boolean
        ' While the direction is undecided nothing has been drawn, so no angle counts as on the
        ' arc.
        If m_intDirection = 0 Then Return False
        ' The small allowance lets an angle exactly at the far end count despite rounding.
        If m_intDirection > 0 Then Return Geometry.AngleBetween(m_sngStartAngle, sngAngle, False) <= Geometry.AngleBetween(m_sngStartAngle, m_sngEndAngle, False) + 0.0001
        Return Geometry.AngleBetween(m_sngEndAngle, sngAngle, False) <= Geometry.AngleBetween(m_sngEndAngle, m_sngStartAngle, False) + 0.0001
    End Function

    Public Overrides Function IntersectionAcceptable(ByVal ptIntersection As PointF) As Boolean
        ' The base class finds crossings with the whole circle; only those on the drawn part are
        ' kept.
        Return AngleOnArc(Geometry.VectorAngle(Centre, ptIntersection))
    End Function

    Protected Overrides Function GetPathForArc() As PointF()
        Using objPath As New GraphicsPath
            ' An undecided or zero-radius arc has no curve, so an empty array is returned.
            If m_intDirection = 0 OrElse m_sngRadius <= 0 Then Return New PointF() {}
            Return GetPathPointsForArc(m_sngStartAngle, m_sngEndAngle, m_intDirection)
        End Using
    End Function

    Protected Overrides Sub CreatePath()
        m_objPath = New GraphicsPath
        ' While the arc is being started, only the radius line from the centre to vertex 1 is
        ' shown.
        If m_sngRadius <= 0 OrElse m_intDirection = 0 Then
            If Vertices.Count > 1 Then m_objPath.AddLine(Vertices(0), Vertices(1))
            Return
        End If
        Dim aPoints() As PointF = GetPathPointsForArc(m_sngStartAngle, m_sngEndAngle, m_intDirection)
        ' AddBeziers needs a start point plus three points per curve, so fewer than four points
        ' give no path.
        If aPoints.Length >= 4 Then m_objPath.AddBeziers(aPoints)
    End Sub

    Protected Overrides Function CalculateBounds() As RectangleF
        If Vertices.Count = 0 Then Return RectangleF.Empty
        Dim rct As RectangleF = Geometry.BoundsOfPoints(Vertices)
        ' The whole circle's rectangle is included, so the bounds cover the arc whichever way it
        ' sweeps.
        If m_sngRadius > 0 Then rct = RectangleF.Union(rct, CircleRectangle)
        ' The line width plus half a unit is added on each side so the stroke is not clipped.
        rct.Inflate(LineStyle.Width + 0.5!, LineStyle.Width + 0.5!)
        Return rct
    End Function

    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        MyBase.Start(objPosition)
        ' A new drawing starts with no radius and no direction, which makes CreatePath show only
        ' the radius line.
        m_sngRadius = 0
        m_intDirection = 0
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' Before the start is chosen vertex 1 floats; after, vertex 2 floats round the circle and
    ''' the direction follows the way the pointer first moved.
    ''' </summary>
    Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If Vertices.Count = 0 Then Return VerbResult.Unexpected
        If m_intDefinedVertices <= 1 Then
            ' Only the centre is fixed, so vertex 1 follows the pointer, and the end angle is put
            ' on the start angle (zero sweep).
            Vertices(1) = objPosition.Snapped
            SetInformation()
            m_sngEndAngle = m_sngStartAngle
        Else
            If Vertices.Count < 3 Then Vertices.Add(Vertices(1))
            Dim sngAngle As Single = Geometry.VectorAngle(Vertices(0), objPosition.Snapped)
            ' The signed turn from the start angle to the pointer decides which way the arc runs.
            Dim sngTurn As Single = Geometry.AngleBetween(m_sngStartAngle, sngAngle, True)
            ' The direction is set on the first movement and chosen again whenever the pointer is
            ' within 0.2 of the start angle. For example, a turn of 0.1 gives 1, then -0.15 gives
            ' -1; further out than 0.2 it stays fixed even if the pointer goes on round.
            If m_intDirection = 0 OrElse Math.Abs(sngTurn) < 0.2 Then m_intDirection = If(sngTurn >= 0, 1, -1)
            m_sngEndAngle = sngAngle
            ' Vertex 2 is put on the circle at the pointer's angle rather than at the pointer
            ' itself.
            Vertices(2) = Vertices(0) + Geometry.ScalarToVector(m_sngRadius, m_sngEndAngle)
        End If
        DiscardPath()
        Return VerbResult.Continuing
    End Function

    Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        ' Float runs first so the clicked position itself is used.
        Float(objPosition)
        If m_intDefinedVertices <= 1 Then
            ' A click this close to the centre gives no usable radius.
            If m_sngRadius < 0.5 Then Return VerbResult.Rejected
            m_intDefinedVertices = 2
            If Vertices.Count < 3 Then Vertices.Add(Vertices(1))
            Return VerbResult.Continuing
        End If
        ' An end on top of the start would give an arc with no sweep.
        If Geometry.ApproxEqual(Vertices(1), Vertices(2)) Then Return VerbResult.Rejected
        m_intDefinedVertices = 3
        Return VerbResult.Completed
    End Function

    Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return Choose(objPosition)
    End Function

    Public Overrides Function CompleteRetrospective() As VerbResult
        ' An arc whose end was never chosen cannot stand, so it is discarded.
        If m_intDefinedVertices < 3 Then Return VerbResult.Destroyed
        Return VerbResult.Completed
    End Function

    ''' <summary>
    ''' Steps back one point: the end, then the start, then the whole shape.
    ''' </summary>
    Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If m_intDefinedVertices >= 2 Then
            m_intDefinedVertices = 1
            ' The direction is cleared so it is chosen afresh from the next movement; Float then
            ' lets vertex 1 follow the pointer again.
            m_intDirection = 0
            If Vertices.Count > 2 Then Vertices.RemoveAt(2)
            Float(objPosition)
            Return VerbResult.Continuing
        End If
        Return VerbResult.Destroyed
    End Function

    Public Overrides Function Tidy(ByVal eMode As SnapModes, ByVal objPage As Page) As Boolean
        Dim bolAcceptable As Boolean = TidyVertices(eMode, objPage, 1)
        If bolAcceptable Then
            ' The sweep is saved before SetInformation reads the snapped vertices, so the arc
            ' keeps its angle. For example, with start 0.5 and end 1.5, a start snapped to 0.6
            ' gives an end of 1.6.
            Dim sngSweep As Single = m_sngEndAngle - m_sngStartAngle
            SetInformation()
            m_sngEndAngle = Geometry.NormaliseAngle(m_sngStartAngle + sngSweep)
            ' Vertices 1 and 2 are moved back onto the circle at the new angles.
            SetPointsFromAngles()
        End If
        Return bolAcceptable
    End Function

    Public Overrides Sub ApplyTransformation(ByVal objTransformation As Transformation)
        MyBase.ApplyTransformation(objTransformation)
        Dim intDirection As Integer = m_intDirection
        ' TransformDirection updates the local copy, which is then stored; SetInformation rebuilds
        ' the radius and angles from the transformed vertices.
        objTransformation.TransformDirection(intDirection)
        m_intDirection = intDirection
        SetInformation()
    End Sub

    ''' <summary>
    ''' The part of the arc from an intersection on it to the next intersection (or the end of the
    ''' arc), going forward (from start to end) or back; Nothing at the end.
    ''' </summary>
    Protected Function GetSegmentInArc(ByVal objFrom As Intersection, ByVal bolForward As Boolean) As Segment
        ' The angle of the starting point, and the sense of travel: the arc's own direction going
        ' forward and the opposite going back.
        Dim sngFrom As Single = Geometry.VectorAngle(Centre, objFrom.Position)
        Dim intTurn As Integer = If(bolForward, m_intDirection, -m_intDirection)
        If intTurn = 0 Then Return Nothing
        Dim sngLimit As Single = If(bolForward, m_sngEndAngle, m_sngStartAngle)
        Dim sngSweepToLimit As Single = If(intTurn > 0, Geometry.AngleBetween(sngFrom, sngLimit, False), Geometry.AngleBetween(sngLimit, sngFrom, False))
        ' At the limit already, so there is no segment left in this direction.
        If sngSweepToLimit < 0.0001 Then Return Nothing
        Dim objNearest As Intersection = Nothing
        ' The nearest intersection strictly ahead and before the limit is looked for; if there is
        ' none, the segment runs on to the limit.
        Dim sngBest As Single = sngSweepToLimit
        For Each objIntersection As Intersection In m_colIntersections
            If objIntersection(Me) <> 0 Then Continue For
            Dim sngAngle As Single = IntersectionAngle(objIntersection)
            Dim sngSweep As Single = If(intTurn > 0, Geometry.AngleBetween(sngFrom, sngAngle, False), Geometry.AngleBetween(sngAngle, sngFrom, False))
            If sngSweep > 0.0001 AndAlso sngSweep < sngBest Then
                sngBest = sngSweep
                objNearest = objIntersection
            End If
        Next
        Dim sngTo As Single = If(intTurn > 0, sngFrom + sngBest, sngFrom - sngBest)
        ' The points are always built in direction 1 and then reversed when travelling the other
        ' way. For example, from 2.0 with turn -1 and nearest at 0.5, they run from 1.5 to 2.0 and
        ' are then reversed so the segment starts at objFrom.
        Dim aPoints() As PointF = GetPathPointsForArc(If(intTurn > 0, sngFrom, sngTo), If(intTurn > 0, sngTo, sngFrom), 1)
        If intTurn < 0 Then Array.Reverse(aPoints)
        Return New Segment(Me, aPoints, 0, bolForward, objNearest)
    End Function

    Public Overrides Function GetSegment(ByVal objFrom As Intersection, ByVal bolForward As Boolean) As Segment
        Return GetSegmentInArc(objFrom, bolForward)
    End Function

    Public Overrides Sub CheckIntersectionsWithLine(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEndPoint As Boolean)
        ' Crossings are looked for only once there is a real arc to test against.
        If m_sngRadius > 0 AndAlso m_intDirection <> 0 Then MyBase.CheckIntersectionsWithLine(objShape, intShapeIndex, sngShapeParameter, ptA, ptB, bolIgnoreEndPoint)
    End Sub

    Public Overrides Function StatusInformation(ByVal bolOngoing As Boolean) As String
        ' Only the absolute size of the sweep is shown.
        Return MyBase.StatusInformation(bolOngoing) & vbCrLf & Strings.Item("Info_Angle", False) & ": " & Geometry.FormatAngle(Math.Abs(Geometry.AngleBetween(m_sngStartAngle, m_sngEndAngle, m_intDirection < 0)))
    End Function

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        ' The direction follows the base data, in the order Save writes it; the radius and angles
        ' are not saved and are rebuilt from the vertices.
        m_intDirection = reader.ReadInt32
        SetInformation()
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(m_intDirection)
    End Sub

    Public Overrides Sub LegacyLoad(ByVal objFile As LegacyReader)
        ' No direction is read from legacy data.
        Dim objStruct As LegacyReader.ShapeStructure = LegacyReader.ShapeStructure.LoadShape(objFile)
        FillStyle = FillStyleC.LegacyLoad(objFile, objStruct)
        LegacyLoadLineData(objFile, objStruct)
        SetInformation()
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Dim objArc As Arc = DirectCast(objOther, Arc)
        ' The derived values are copied directly, so the copy needs no SetInformation.
        m_sngRadius = objArc.m_sngRadius
        m_sngStartAngle = objArc.m_sngStartAngle
        m_sngEndAngle = objArc.m_sngEndAngle
        m_intDirection = objArc.m_intDirection
        m_bolFirst = objArc.m_bolFirst
    End Sub

    Public Overrides Function GetGrabSpots(ByVal sngScale As Single) As List(Of GrabSpot)
        ' The list is empty, so an arc offers no spots to drag.
        Return New List(Of GrabSpot)
    End Function

End Class
