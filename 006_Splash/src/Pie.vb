' Defines a pie slice: an arc inherited from Arc plus two straight sides joining the centre
' (vertex 0) to the arc ends at vertices 1 and 2, closed and optionally filled. CreatePath builds
' the outline in the order set by m_intDirection, and Tidy keeps the angles, radius and vertex 2
' consistent before the path is rebuilt. Slices are drawn as a chain: Choose records the first
' slice's start angle and direction as the reference and returns Spawn, Spawn starts a new slice
' at the previous one's end, and completing a spawned slice closes it at the reference angle.
' Intersection, segment and target code numbers the arc as side 0 and the straights as sides 1 and
' 2.
Option Strict On
Option Explicit On
Option Infer Off

Imports w = Splash.Shape
Imports u = Splash.Utilities

''' <summary>
''' An arc with lines from the centre to the ends
''' </summary>
<Serializable()> _
Public Class Pie

  Inherits Arc


  ''' <summary>
  ''' Start angle of the first slice in a chain; a negative value means not yet recorded. It is
  ''' copied to each spawned slice and becomes the closing end angle in CompleteRetrospective.
  ''' </summary>
  Dim m_sngReferenceAngle As Single = -1
  ''' <summary>
  ''' Direction of the first slice in a chain, with 0 meaning not yet recorded; it is restored into
  ''' m_intDirection when a spawned slice is closed.
  ''' </summary>
  Dim m_intReferenceDirection As Integer = 0

  Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As Shape.VerbResult
    ' A spawned slice is discarded outright on cancel; only the first slice defers to Arc.
    If Not m_bolFirst Then
      Return w.VerbResult.Destroyed
    Else
      Return MyBase.Cancel(objPosition)
    End If
  End Function

  Protected Overrides Sub CreatePath()
    m_objPath = New Drawing2D.GraphicsPath()
    m_objPath.StartFigure()
    EnsureBounds()
    ' Direction 1 traces the arc from start to end angle, then vertex 2 to the centre and the
    ' centre to vertex 1; a negative direction traces the same outline in reverse; 0 gives only
    ' the radius line.
    If m_intDirection = 1 Then
      ' The arc is skipped when the start and end angles are within 0.01 of each other.
      If Math.Abs(m_sngStartAngle - m_sngEndAngle) > 0.01 Then
        m_objPath.AddArc(CircleRectangle, _
        Geometry.DotNetAngle(m_sngStartAngle), _
        Geometry.Degrees(Geometry.AngleBetween(m_sngStartAngle, _
        m_sngEndAngle, False)))
      End If
      ' Vertex 2 exists only once the arc end is defined; before that, only the radius to vertex 1
      ' is added.
      If Me.Vertices.Count > 2 Then m_objPath.AddLine(Me.Vertices(2), Me.Vertices(0))
      If m_intDirection > 0 Or Me.Vertices.Count <= 2 Then m_objPath.AddLine(Me.Vertices(0), Me.Vertices(1))
    ElseIf m_intDirection = 0 Then
      m_objPath.AddLine(Me.Vertices(0), Me.Vertices(1))
    Else
      If Math.Abs(m_sngStartAngle - m_sngEndAngle) > 0.01 Then
        m_objPath.AddArc(CircleRectangle, _
        Geometry.DotNetAngle(m_sngEndAngle), _
        Geometry.Degrees(Geometry.AngleBetween(m_sngEndAngle, _
        m_sngStartAngle, False)))
      End If
      If m_intDirection < 0 Or Me.Vertices.Count <= 2 Then m_objPath.AddLine(Me.Vertices(1), Me.Vertices(0))
      If Me.Vertices.Count > 2 Then m_objPath.AddLine(Me.Vertices(0), Me.Vertices(2))
    End If
    ' Closing the figure joins the last line back to the start, so the outline can be filled.
    m_objPath.CloseFigure()
  End Sub

  Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As Shape.DrawResources)
    InternalDrawFromPath(gr, objResources)
    DrawCentre(gr, objResources, Centre)
  End Sub


  Protected Overrides Sub PrepareDraw(ByVal objResources As Shape.DrawResources)
    MyBase.PrepareDraw(objResources)
    DefaultPrepareFillDraw(FillStyle, objResources, Me(True))
  End Sub

  ''' <summary>
  ''' Ensure that all line distance/angles consistent and tidy
  ''' </summary>
  ''' <returns>Whether or not line is acceptable to MagLength</returns>
  Public Overrides Function Tidy( _
      ByVal eMode As SnapModes, ByVal objPage As Page) As Boolean
    Dim bolAcceptable As Boolean
    bolAcceptable = MyBase.TidyVertices(eMode, objPage, 1)

    If bolAcceptable Then
      ' Rotates the end angle by the same amount that snapping moved the start angle, keeping the
      ' sweep: start 0.5, end 1.5 and a snapped start of 0.6 give an end of 1.6.
      m_sngEndAngle = Geometry.NormaliseAngle _
      (m_sngEndAngle - m_sngStartAngle _
      + Geometry.VectorAngle(Me.Vertices(0), Me.Vertices(1)))
      m_sngStartAngle = Geometry.VectorAngle( _
      Me.Vertices(0), Me.Vertices(1))
      m_sngRadius = Geometry.DistanceBetween(Me.Vertices(0), Me.Vertices(1))
    End If
    If bolAcceptable Then
      ' Vertex 2 is rebuilt from the centre, radius and end angle, and the path is discarded so
      ' that CreatePath runs again.
      Me.Vertices(2) = Me.Vertices(0) + _
       Geometry.ScalarToVector(m_sngRadius, m_sngEndAngle)
      DiscardPath()
    End If
    Return bolAcceptable

  End Function

  Public Overrides ReadOnly Property Filled() As Boolean
    Get
      ' A direction of 0, which is only a radius line, is never filled, whatever the fill colour.
      Return Me.m_intDirection <> 0 And Not Me.FillStyle.Colour.IsEmpty
    End Get
  End Property

  Public Overrides ReadOnly Property Shape() As w.Shapes
    Get
      Return w.Shapes.Pie
    End Get
  End Property


  Public Overrides Sub Diagnostic(ByVal output As System.Text.StringBuilder)
    MyBase.Diagnostic(output)
    output.AppendLine("Reference angle = " & Me.m_sngReferenceAngle.ToString("0.###"))
    output.AppendLine("Reference direction = " & Me.m_intReferenceDirection.ToString)
  End Sub

  Public Overrides Function GetPrompts() As System.Collections.Generic.List(Of Shape.Prompt)
    Dim objOutput As New List(Of w.Prompt)
    ' With only the centre placed, the prompts offer completion or cancelling everything.
    If m_intDefinedVertices = 1 Then
      objOutput.Add(New w.Prompt(w.ShapeVerbs.Complete, _
          "Pie_Choose1", _
          "Pie_Choose1", ""))
      objOutput.Add(New w.Prompt(w.ShapeVerbs.Cancel, _
          "CancelAll", _
          "CancelAll", ""))
    Else
      objOutput.Add(New w.Prompt(w.ShapeVerbs.Choose, _
          "Pie_ChooseN", _
          "Pie_ChooseN", ""))
      objOutput.Add(New w.Prompt(w.ShapeVerbs.Increment Or w.ShapeVerbs.Decrement, _
          "Pie_IncDec", _
          "Pie_IncDec", ""))
      ' Finish and the chain cancel prompt appear only after Choose has recorded a reference
      ' angle.
      If m_sngReferenceAngle >= 0 Then
        objOutput.Add(New w.Prompt(w.ShapeVerbs.Complete, _
            "Pie_Finish", _
            "Pie_Finish", ""))
        objOutput.Add(New w.Prompt(w.ShapeVerbs.Cancel, _
            "Pie_CancelN", _
            "Pie_CancelN", ""))
      Else
        objOutput.Add(New w.Prompt(w.ShapeVerbs.Cancel, _
            "Pie_Cancel1", _
            "Pie_Cancel1", ""))
      End If
    End If
    Return objOutput
  End Function

  Public Overrides Function Middle() As System.Drawing.PointF
    ' The point halfway between the centre and the arc midpoint lies inside the slice rather than
    ' on its edge.
    Return Geometry.MidPoint(Me.Centre, Me.MidArcPoint)
  End Function

  Public Overrides ReadOnly Property Allows() As AllowedActions
    Get
      ' Not binds tighter than And, and And binds tighter than Or, so this removes Scale from the
      ' base actions and adds Tidy.
      Return MyBase.Allows And Not AllowedActions.Scale Or AllowedActions.Tidy
    End Get
  End Property

  Public Overrides Function GenerateTargets(ByVal objFloat As UserSocket) As System.Collections.Generic.List(Of Target)
    Dim colTargets As List(Of Target)
    colTargets = MyBase.GenerateTargets(objFloat)
    colTargets.Add(New Target(Me, Me.Centre, Target.Types.Centre, objFloat, Target.Priorities.Vertex, PI / 2, -1))
    colTargets.Add(New Target(Me, Me.Vertices(1), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, PI / 2, -1))
    colTargets.Add(New Target(Me, Me.Vertices(2), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, PI / 2, -1))
    ' The side number, 1 or 2, becomes the target's shape index, which DrawLineTarget reads back.
    For i As Integer = 1 To 2
      Dim T As Target = Lined.GenerateTargetOnOneLine( _
       Me, objFloat, _
       Vertices(0), Vertices(i), colTargets, i)
      If T IsNot Nothing Then
        colTargets.Add(T)
      End If
    Next
    Return colTargets
  End Function

  Public Overrides Sub DrawLineTarget(ByVal objTarget As Splash.Target, ByVal gr As System.Drawing.Graphics, ByVal pn As System.Drawing.Pen, ByVal intActivePhase As Integer)
    ' A negative shape index marks a target from Arc; otherwise the index picks the side that runs
    ' from the centre to that vertex.
    If objTarget.ShapeIndex < 0 Then
      MyBase.DrawLineTarget(objTarget, gr, pn, intActivePhase)
    Else
      Lined.DrawLineTargetGivenPoints( _
       gr, pn, intActivePhase, _
       objTarget.Position, Me.Vertices(0), Me.Vertices(objTarget.ShapeIndex))
    End If
  End Sub


  Public Overrides Function GetSockets() As System.Collections.Generic.List(Of Shape.Socket)
    Dim colOutput As New List(Of w.Socket)
    colOutput.Add(New w.Socket(Me, 0, Me.Centre))
    colOutput.Add(New w.Socket(Me, 1, Me.Vertices(1)))
    colOutput.Add(New w.Socket(Me, 2, Me.Vertices(2)))
    ' The arc midpoint socket (3) appears only for a sweep above PI/6, and the side midpoint
    ' sockets (4, 5) only for a radius above 20.
    If Geometry.AngleBetween(Me.m_sngStartAngle, Me.m_sngEndAngle, False) > PI / 6 Then colOutput.Add(New w.Socket(Me, 3, Me.MidArcPoint))
    If m_sngRadius > 20 Then
      colOutput.Add(New w.Socket(Me, 4, Geometry.MidPoint(Me.Centre, Me.Vertices(1))))
      colOutput.Add(New w.Socket(Me, 5, Geometry.MidPoint(Me.Centre, Me.Vertices(2))))
    End If
    Return colOutput
  End Function

  Public Overrides Sub CheckIntersectionsWith(ByVal objShape As Shape)
    With objShape
      Select Case .Shape
        ' For circular shapes, CheckIntersectionsWithCircular tests the curve, each straight is
        ' handed to the other shape as a line, and the other shape then tests its own straights
        ' against this one.
        Case w.Shapes.Arc, w.Shapes.Circle, w.Shapes.Semicircle, w.Shapes.Pie
          Me.CheckIntersectionsWithCircular(DirectCast(objShape, Circular))
          ' Side 2 runs from vertex 2 to the centre with its end ignored; that end is the centre,
          ' where side 1 begins.
          If Vertices.Count >= 3 Then objShape.CheckIntersectionsWithLine(Me, 2, 0, Vertices(2), Vertices(0), True)
          objShape.CheckIntersectionsWithLine(Me, 1, 0, Vertices(0), Vertices(1), False)
          DirectCast(objShape, Circular).CheckStraightsAgainCircular(Me)
        Case w.Shapes.Marker
        Case Else
          ' Any other shape type does the work itself, with this pie passed back to it.
          objShape.CheckIntersectionsWith(Me)
      End Select
    End With
  End Sub

  Public Overrides Sub CheckIntersectionsWithLine(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As System.Drawing.PointF, ByVal ptB As System.Drawing.PointF, ByVal bolIgnoreEnd As Boolean)
    MyBase.CheckIntersectionsWithLine(objShape, intShapeIndex, sngShapeParameter, ptA, ptB, bolIgnoreEnd)
    ' Arc's call covers the curve; these two calls add sides 1 and 2, both with parameter 0.
    Me.DefaultCheckIntersectionBetweenLines(objShape, Me.Vertices(0), Me.Vertices(1), True, 1, 0, ptA, ptB, bolIgnoreEnd, intShapeIndex, sngShapeParameter)
    Me.DefaultCheckIntersectionBetweenLines(objShape, Me.Vertices(2), Me.Vertices(0), True, 2, 0, ptA, ptB, bolIgnoreEnd, intShapeIndex, sngShapeParameter)
  End Sub

  Friend Overrides Sub CheckStraightsAgainCircular(ByVal shpCircular As Splash.Circular)
    ' Side 1 runs from the centre to vertex 1, and side 2 from vertex 2 to the centre, the same
    ' orientation used in CheckIntersectionsWith.
    For intSide As Integer = 1 To 2
      Dim sngParameter As Single = 0.0
      Dim colPts As List(Of System.Drawing.PointF)
      If intSide = 1 Then
        colPts = Intersection.Circle_LineIntersection(shpCircular.Centre, _
               shpCircular.Radius, Me.Vertices(0), Me.Vertices(1), False, sngParameter)
      Else
        colPts = Intersection.Circle_LineIntersection(shpCircular.Centre, _
               shpCircular.Radius, Me.Vertices(2), Me.Vertices(0), True, sngParameter)
      End If
      If colPts IsNot Nothing AndAlso colPts.Count > 0 Then
        For Each ptP As PointF In colPts
          ' Each accepted point is recorded on both shapes, so segments can later be walked from
          ' either one.
          If shpCircular.IntersectionAcceptable(ptP) Then
            Dim objIntersection As New Intersection(ptP, Me, intSide, 0, shpCircular, 0, 0, sngParameter)
            m_colIntersections.Add(objIntersection)
            shpCircular.AddIntersection(objIntersection)
          End If
        Next
      End If
    Next
  End Sub

  Public Overrides Sub CheckIntersectionsWithBezier(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal Q() As System.Drawing.PointF)
    MyBase.CheckIntersectionsWithBezier(objShape, intShapeIndex, Q)
    DoCheckIntersectionsLineWithBezier(objShape, intShapeIndex, Q, Vertices(0), Vertices(1), 1)
    DoCheckIntersectionsLineWithBezier(objShape, intShapeIndex, Q, Vertices(2), Vertices(0), 2)
  End Sub

  Public Overrides Function GetSegment(ByVal objFrom As Intersection, ByVal bolForward As Boolean) As Segment
    Dim objSegment As Segment
    ' Index 0 on this shape means the intersection lies on the arc; 1 and 2 are the straight
    ' sides.
    If objFrom(Me) = 0 Then
      Dim objArcSegment As Segment = GetSegmentInArc(objFrom, bolForward)
      ' If no arc segment starts here, the walk continues on the straight that joins the arc in
      ' the travel direction: side 2 going forward, side 1 going backward.
      If objArcSegment Is Nothing Then
        Return GetSegment( _
      New Intersection( _
      objFrom.Position, Me, _
      If(bolForward, 2, 1), 0), bolForward)
      Else
        ' An arc segment that runs to the arc's end is given an end intersection on the adjoining
        ' side, so the next call continues around the outline.
        If objArcSegment.EndIntersection Is Nothing Then
          objArcSegment.EndIntersection = _
                New Intersection( _
      objArcSegment.EndPoint, Me, _
      If(bolForward, 2, 1), 0)
        End If
        Return objArcSegment
      End If
    Else
      Dim intSide As Integer = objFrom(Me)
      Dim ptP As PointF
      ' ptP is the end of the side in the travel direction.
      If intSide = 1 Then
        If bolForward Then
          ptP = Vertices(1)
        Else
          ptP = Vertices(0)
        End If
      Else
        If bolForward Then
          ptP = Vertices(0)
        Else
          ptP = Vertices(2)
        End If
      End If
      Dim objNearest As Intersection _
      = FindLineSegmentIntersection(intSide, objFrom.Position, ptP)
      If objNearest Is Nothing Then
        Dim intNextVertex As Integer
        ' Forward order is arc, side 2, side 1 and back to the arc, so going forward the next
        ' index is one less (2 to 1, 1 to 0); going backward it is one more, with Mod 3 wrapping 2
        ' to 0.
        If bolForward Then
          intNextVertex = intSide - 1
        Else
          intNextVertex = (intSide + 1) Mod 3
        End If
        objNearest = New Intersection( _
         ptP, _
         Me, intNextVertex, 0)
      End If
      ' Starting exactly at the side's end would give an empty segment, so unless objFrom is a
      ' termination the walk moves on from the next intersection.
      If Not objFrom.Termination AndAlso Geometry.ApproxEqual(objFrom.Position, ptP) Then
        If objNearest Is Nothing Then
          Return Nothing
        Else
          Return Me.GetSegment(objNearest, bolForward)
        End If
      End If
      objSegment = New Segment(Me, objFrom.Position, ptP, intSide, bolForward, objNearest)
    End If

    Return objSegment
  End Function

  Public Overrides Function ContainsSegment(ByVal objSegment As Splash.Segment) As Boolean
    ' Curved segments belong to the arc and go to Arc; a straight segment must match a side's
    ' endpoints exactly, in either order.
    If objSegment.IsBezier Then
      Return MyBase.ContainsSegment(objSegment)
    ElseIf objSegment.P(0).Equals(Vertices(0)) AndAlso objSegment.P(1).Equals(Vertices(1)) Then
      Return True
    ElseIf objSegment.P(0).Equals(Vertices(0)) AndAlso objSegment.P(1).Equals(Vertices(2)) Then
      Return True
    ElseIf objSegment.P(0).Equals(Vertices(1)) AndAlso objSegment.P(1).Equals(Vertices(0)) Then
      Return True
    ElseIf objSegment.P(0).Equals(Vertices(2)) AndAlso objSegment.P(1).Equals(Vertices(0)) Then
      Return True
    Else
      Return False
    End If
  End Function

  Public Overrides Function GetSamplePoints() As System.Collections.Generic.IEnumerable(Of System.Drawing.PointF)
    ' The arc ends are computed from the radius and the stored angles, not read from vertices 1
    ' and 2.
    Return New PointF() {Vertices(0), _
                         Vertices(0) + Geometry.ScalarToVector(m_sngRadius, m_sngStartAngle), _
                         Vertices(0) + Geometry.ScalarToVector(m_sngRadius, m_sngEndAngle)}
  End Function

  Public Overrides Function Spawn() As Splash.Shape
    Dim objNew As New Pie
    objNew.CopyFrom(Me, Datum.CopyDepth.Duplicate, Mapping.Ignore)
    ' The new slice starts where this one ends and carries the chain's reference angle and
    ' direction.
    objNew.Vertices(1) = objNew.Vertices(2)
    objNew.SetInformation()
    objNew.m_sngReferenceAngle = Me.m_sngReferenceAngle
    objNew.m_intReferenceDirection = Me.m_intReferenceDirection
    ' Two defined vertices and m_bolFirst set to False mark it as spawned, which changes how
    ' Cancel, Complete and CompleteRetrospective behave.
    objNew.m_intDefinedVertices = 2
    objNew.m_bolFirst = False
    Return objNew
  End Function

  Public Overrides Function Choose(ByVal objPosition As Splash.EditableView.ClickPosition) As Shape.VerbResult
    Dim objResult As w.VerbResult = MyBase.Choose(objPosition)
    ' Arc's Substitute result is refused for a pie.
    If objResult = w.VerbResult.Substitute Then
      Return w.VerbResult.Rejected
    ElseIf objResult = w.VerbResult.Completed Or objResult = w.VerbResult.Spawn Then
      ' Only the first completion records the reference; later slices keep the copied value. Every
      ' completion returns Spawn to start the next slice.
      If m_sngReferenceAngle < 0 Then m_sngReferenceAngle = m_sngStartAngle
      If m_intReferenceDirection = 0 Then m_intReferenceDirection = m_intDirection
      Return w.VerbResult.Spawn
    Else
      Return objResult
    End If
  End Function

  Public Overrides Function Complete(ByVal objPosition As Splash.EditableView.ClickPosition) As Shape.VerbResult
    If Not m_bolFirst Then
      m_intDefinedVertices = 3
      Return CompleteRetrospective()
    Else
      Return MyBase.Complete(objPosition)
    End If
  End Function

  Public Overrides Function CompleteRetrospective() As Shape.VerbResult
    If m_intDefinedVertices < 3 Then
      Return w.VerbResult.Destroyed
    ElseIf Not m_bolFirst Then
      EnsureBounds()
      ' The last slice ends at the first slice's start angle and takes its direction: with a
      ' reference of 0, its arc ends at angle 0, closing the circle.
      m_sngEndAngle = m_sngReferenceAngle
      m_intDirection = m_intReferenceDirection
      SetPointsFromAngles()
      m_intDefinedVertices = 3
      m_rctBounds = RectangleF.Empty
      Return w.VerbResult.Completed
    Else
      Return MyBase.CompleteRetrospective
    End If
  End Function

  Public Overrides Sub LegacyLoad(ByVal objFile As LegacyReader)
    MyBase.LegacyLoad(objFile)
    ' Slices read by LegacyLoad are always given direction 1.
    m_intDirection = 1
  End Sub
End Class 'Pie
