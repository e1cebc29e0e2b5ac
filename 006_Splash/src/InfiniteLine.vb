''' <summary>
''' Draws a straight line through two placed points and extends it far beyond both, so it reads as
''' unbounded. Vertices 0 and 1 hold the defining points, and vertices 2 and 3 hold the extended
''' ends. SetExtendedLine runs after completing, floating, tidying and grab moves to keep the
''' extended ends in step with the defining points. Drawing, hit testing, the path, labels, sockets,
''' intersections and cutting all use the extended pair, while snapping during a move uses only the
''' defining pair.
''' </summary>
Public Class InfiniteLine
  Inherits Line

  Public Overrides ReadOnly Property Shape() As Shapes
    Get
      Return Shapes.InfiniteLine
    End Get
  End Property
  
  Protected Overrides Function LineLabelGetPoints() As System.Drawing.PointF()
    Return New PointF() {Vertices(2), Vertices(3)}
  End Function

  Public Overrides Function StatusInformation(bolOngoing As Boolean) As String
    Return ""
  End Function

  Public Overrides ReadOnly Property Allows() As AllowedActions
    Get
      Return MyBase.Allows And Not (AllowedActions.LineArrows Or AllowedActions.Width Or AllowedActions.DoubleWidth)
    End Get
  End Property

  Protected Overrides Function FixedVerticesLength() As Integer
    Return 4
  End Function

  Protected Overrides ReadOnly Property LineLogic() As LineLogics
    Get
      Return LineLogics.Custom
    End Get
  End Property

  Public Overrides Function Start(objPosition As EditableView.ClickPosition) As VerbResult
    Dim ret As VerbResult = MyBase.Start(objPosition)
    ' Copies the first two vertices into slots 2 and 3 so the four slots that later steps index
    ' exist; SetExtendedLine overwrites them once the line floats or completes.
    Vertices.Add(Vertices(0))
    Vertices.Add(Vertices(1))
    Return ret
  End Function

  Public Overrides Function Complete(objPosition As EditableView.ClickPosition) As VerbResult
  ' Completion is accepted only while exactly one point has been placed; any other state is
  ' reported as unexpected.
  If m_intDefinedVertices <> 1 Then Return VerbResult.Unexpected
    Vertices(1) = objPosition.Snapped
    m_intDefinedVertices = 2
    m_rctBounds = RectangleF.Empty
    SetExtendedLine()
  Return VerbResult.Completed
  End Function

  Public Overrides Function Float(objPosition As EditableView.ClickPosition) As VerbResult
    Dim ret As VerbResult = MyBase.Float(objPosition)
    SetExtendedLine()
    Return ret
  End Function

  Public Overrides Function OtherVerb(objPosition As EditableView.ClickPosition, eVerb As frmMain.Verbs) As VerbResult
    Return VerbResult.Unexpected
  End Function

  Public Overrides Function Cancel(objPosition As EditableView.ClickPosition) As VerbResult
    Return VerbResult.Destroyed
  End Function

  Private Sub SetExtendedLine()
    ' Coinciding points give no direction to extend along, so the far ends collapse onto the
    ' points.
    If Geometry.ApproxEqual(Vertices(0), Vertices(1)) Then
      Vertices(2) = Vertices(0)
      Vertices(3) = Vertices(1)
    Else
      ' The vector from vertex 0 to vertex 1 is resized to length 10000 and pushed outward from
      ' each end. For example, points (0,0) and (3,4) give an extension of (6000,8000), so vertex
      ' 2 becomes (-6000,-8000) and vertex 3 becomes (6003,8004).
      Dim szdExtend As SizeF = Geometry.ChangeLength(Geometry.VectorTo(Vertices(0), Vertices(1)), 10000)
      Vertices(2) = Vertices(0) - szdExtend
      Vertices(3) = Vertices(1) + szdExtend
    End If
  End Sub

  Protected Overrides Sub InternalDraw(gr As Canvas, objResources As DrawResources)
    If objResources.MainPen Is Nothing Then Return
    ' A collapsed line would draw nothing, so a short horizontal stroke reaching 0.25 units either
    ' side is drawn to keep it visible.
    If (Geometry.ApproxEqual(Vertices(2), Vertices(3))) Then
      gr.DrawLine(New PointF(Vertices(0).X - 0.25, Vertices(0).Y), New PointF(Vertices(1).X + 0.25, Vertices(1).Y), objResources.MainPen)
    Else
      gr.DrawLine(Vertices(2), Vertices(3), objResources.MainPen)
    End If
  End Sub

  Public Overrides Sub Load(reader As DataReader)
    MyBase.Load(reader)
    ' A loaded line counts as finished, with both defining points placed.
    m_intDefinedVertices = 2
  End Sub

  Public Overrides Function HitTestDetailed(ptClick As System.Drawing.PointF, sngScale As Single, bolTreatAsFilled As Boolean) As Boolean
    ' The tolerance is the pen width plus two view units converted to page units; at scale 4 with
    ' width 0.5, a click within 1.0 of the extended line hits.
    Return Geometry.DistancePointToLine(Vertices(2), Vertices(3), ptClick) < LineStyle.Width + 2 / sngScale
  End Function

  Protected Overrides Sub CreatePath()
    m_objPath = Lined.GetLinearPath(New PointF() {Vertices(2), Vertices(3)}.ToList, False)
  End Sub

  Public Overrides Function Tidy(eMode As SnapModes, objPage As Page) As Boolean
    Tidy = MyBase.Tidy(eMode, objPage)
    SetExtendedLine()
  End Function

  Protected Overrides Sub DoGrabMove(objMove As GrabMovement)
    MyBase.DoGrabMove(objMove)
    SetExtendedLine()
  End Sub

  Public Overrides Function GetPointsWhichSnapWhenMoving() As System.Collections.Generic.List(Of UserSocket)
    Return New List(Of UserSocket)({UserSocket.CreateForPoint(Vertices(0)), UserSocket.CreateForPoint(Vertices(1))})
  End Function

  Public Overrides Function ContainsSegment(objSegment As Segment) As Boolean
  End Function

  Public Overrides Function GetSegment(objFrom As Intersection, bolForward As Boolean) As Segment
    m_intDefinedVertices = 4
    ' Starting on edge 2 when already at the far end in the direction of travel leaves nothing to
    ' follow.
    If objFrom(Me) = 2 AndAlso bolForward AndAlso Geometry.ApproxEqual(objFrom.Position, Vertices(3)) Then Return Nothing
    If objFrom(Me) = 2 AndAlso Not bolForward AndAlso Geometry.ApproxEqual(objFrom.Position, Vertices(2)) Then Return Nothing
    Return GetSegmentUsingLine(objFrom, bolForward)
  End Function

  Private Function GetSegmentUsingLine(objFrom As Intersection, bolForward As Boolean) As Segment
  Dim intIndex, intOpposite As Integer
  Dim ptEnd As PointF
  Dim objNewTerm As Intersection
    intIndex = objFrom(Me)
    ' The extended pair forms the only edge, addressed as index 2; any other index yields no
    ' segment.
    If intIndex <> 2 Then Return Nothing
    intOpposite = 3
    intIndex = 2
    If Not bolForward Then intOpposite = 2
    ptEnd = Vertices(intOpposite)
    If Geometry.ApproxEqual(ptEnd, objFrom.Position) Then Return Nothing
    ' Finds the next crossing between the start position and the chosen end; it becomes the new
    ' segment's termination.
    objNewTerm = FindLineSegmentIntersection(intIndex, objFrom.Position, ptEnd)
    If Not objFrom.Termination AndAlso Geometry.ApproxEqual(objFrom.Position, ptEnd) Then Return Nothing
    Return New Segment(Me, objFrom.Position, ptEnd, intIndex, bolForward, objNewTerm)
  End Function

  Public Overrides Sub CheckIntersectionsWith(objShape As Shape)
    Misc.Jabberwocky()
    ' Passes the extended edge as index 2 with parameter 0, which is the same numbering GetSegment
    ' expects.
    objShape.CheckIntersectionsWithLine(Me, 2, 0, Vertices(2), Vertices(3), False)
  End Sub

  Public Overrides Sub CheckIntersectionsWithLine(objShape As Shape, intShapeIndex As Integer, sngShapeParameter As Single, ptA As PointF, ptB As PointF, bolIgnoreEnd As Boolean)
    DefaultCheckIntersectionBetweenLines(objShape, Vertices(2), Vertices(3), True, 2, 0, ptA, ptB, bolIgnoreEnd, intShapeIndex, sngShapeParameter)
  End Sub

  Public Overrides Sub CheckIntersectionsWithBezier(objShape As Shape, intShapeIndex As Integer, Q() As PointF)
    DefaultCheckOneLineWithBezier(Vertices(2), Vertices(3), 2, objShape, intShapeIndex, Q, False)
  End Sub

  Public Overrides Function GetSockets() As List(Of Shape.Socket)
    Return New List(Of Shape.Socket) From {
      New Shape.Socket(Me, 4, Vertices(2)),
      New Shape.Socket(Me, 6, Vertices(3)),
      New Shape.Socket(Me, 5, Geometry.MidPoint(Vertices(2), Vertices(3)))}
  End Function

  Public Overrides Function Cut(objScissors As Scissors, objTransaction As Transaction) As System.Collections.Generic.List(Of Shape)
  Dim ptIL0 As PointF = Vertices(2)
  Dim ptIL1 As PointF = Vertices(3)
  Dim ptScissor0 As PointF = objScissors.CutStart
  Dim ptScissor1 As PointF = objScissors.CutEnd
  Dim sngParam As Single, ptX As PointF
  Dim lstNewShapes As List(Of Shape)

    sngParam = 0
    ptX = Intersection.Line_LineIntersection(ptIL0, ptIL1, ptScissor0, ptScissor1, sngParam)

    lstNewShapes = New List(Of Shape)
    ' Creates two copies inside the transaction: the first has vertex 0 moved to the cut point and
    ' the second has vertex 1 moved there, so each copy keeps one original defining point.
    For intIndex As Integer = 0 To 1
    Dim il As New InfiniteLine
      objTransaction.Create(il)
      il.CopyFrom(Me, Datum.CopyDepth.Duplicate, Mapping.Ignore)
      il.Vertices(intIndex) = ptX
      il.m_rctBounds = RectangleF.Empty
      lstNewShapes.Add(il)
    Next

    Cut = lstNewShapes
  End Function

End Class
