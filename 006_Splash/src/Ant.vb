Imports System.Drawing.Drawing2D

Public Class Ant
    Inherits Shape

    ''' <summary>
    ''' Half-transparent trace pens. The thick red one, dotted by the shared constructor, marks dead
    ''' ends.
    ''' </summary>
    Private Shared ReadOnly pnLine As New Pen(Color.FromArgb(128, Color.Green), 0.5)
    Private Shared ReadOnly pnCurrent As New Pen(Color.FromArgb(128, Color.Blue), 0.5)
    Private Shared ReadOnly pnContinue As New Pen(Color.FromArgb(128, Color.Yellow), 0.2)
    Private Shared ReadOnly pnBestContinue As New Pen(Color.FromArgb(128, Color.Cyan), 0.4)
    Private Shared ReadOnly pnDeadEnd As New Pen(Color.FromArgb(128, Color.Red), 1.2)

    Private m_ptStart As PointF
    Protected m_ptLineEnd As PointF = PointF.Empty
    Private ReadOnly m_colIntersectionsWithBaseLine As New List(Of Intersection) ' sorted according to closeness to m_ptStart
    Private ReadOnly m_colContinuations As New List(Of Segment)
    Private m_objBestContinuation As Segment
    Protected m_colSegments As New List(Of Segment)
    Private ReadOnly m_colDeadEnds As New List(Of Segment)
    Private m_objCurrent As Segment
    Protected m_bolSuccess As Boolean = False, m_bolFailed As Boolean = False
    Private m_intSteps As Integer = 0
    Private Const MAXIMUMSTEPS As Integer = 100 ' just in case
    Private ReadOnly m_bolIndependent, m_bolRequireContainment As Boolean
    Private ReadOnly m_objIgnoreShape As Shape
    Public Shared WalkNow As Boolean = False

    Shared Sub New()
        pnDeadEnd.DashStyle = DashStyle.Dot
    End Sub

    ''' <summary>
    ''' bolIndependent shows each status message in a message box. bolRequireContainment rejects
    ''' outlines that do not surround the start point. Base-line hits and continuations on
    ''' objIgnoreShape are skipped.
    ''' </summary>
    Public Sub New(ByVal bolIndependent As Boolean, ByVal bolRequireContainment As Boolean, _
                    Optional ByVal objIgnoreShape As Shape = Nothing)
        m_bolIndependent = bolIndependent
        m_bolRequireContainment = bolRequireContainment
        m_objIgnoreShape = objIgnoreShape
    End Sub

    Public Overrides ReadOnly Property Shape() As Shapes
        Get
            Return Shapes.Ant
        End Get
    End Property

    Public ReadOnly Property Segments() As List(Of Segment)
        Get
            Return m_colSegments
        End Get
    End Property

    ''' <summary>
    ''' Shape snapping is turned off so the start point, and with it the base line, is not pulled
    ''' onto a shape outline. Other modes pass through unchanged.
    ''' </summary>
    Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes ' Change the snap mode while drawing this shape
        If eRequested = SnapModes.Shape Then Return SnapModes.Off
        Return eRequested
    End Function

    ''' <summary>
    ''' The base line is never offered as a continuation of the walk.
    ''' </summary>
    Public Overrides Function [GetSegment](ByVal objFrom As Intersection, ByVal bolForward As Boolean) As Segment
        Return Nothing
    End Function

    Protected Sub ShowStatus(ByVal strMessage As String)
        If m_bolIndependent Then MsgBox(strMessage)
    End Sub

    ''' <summary>
    ''' Writes the result when finished, otherwise the walk's current state.
    ''' </summary>
    Public Overrides Sub Diagnostic(ByVal output As System.Text.StringBuilder)
        output.Append("Start: ")

        If m_bolSuccess Then
            output.AppendLine("**Finished**")
            output.AppendLine("Segments: ")
            For ixSeg As Integer = 0 To m_colSegments.Count - 1
                output.Append("[").Append(ixSeg.ToString()).Append("] ")
                Dim objSeg = m_colSegments(ixSeg)
                output.Append("(").Append(objSeg.P(0).X.ToString(DiagnosticFormat)).Append(", ").Append(objSeg.P(0).Y.ToString(DiagnosticFormat)).Append(")")

                If objSeg.IsLine Then
                    output.Append("-")
                Else
                    output.Append("...")
                End If

                Dim ptEnd As PointF = objSeg.P(objSeg.P.Length - 1)
                output.Append("(").Append(ptEnd.X.ToString(DiagnosticFormat)).Append(", ").Append(ptEnd.Y.ToString(DiagnosticFormat)).Append(")")

                ' Shapes are identified by their hash code in hex.
                output.Append(" in ").AppendLine(objSeg.Shape.GetHashCode().ToString("x"))
            Next
        Else
            If Not m_objCurrent Is Nothing Then
                output.AppendLine(m_colIntersectionsWithBaseLine.Count.ToString() & " Intersections: ")
                For Each objIntersection As Intersection In m_colIntersectionsWithBaseLine
                    output.Append(objIntersection.ShapeB.GetHashCode().ToString("x") & " (IndexB=" & objIntersection.IndexB.ToString() & ") @ ")
                Next
                output.AppendLine("-------")
            End If

            output.AppendLine(m_colDeadEnds.Count.ToString() + " dead end segments")

            output.AppendLine("Current segment: ")

            If m_objCurrent Is Nothing Then
                output.AppendLine("Nothing")
            Else
                m_objCurrent.Diagnostic(output)
                output.AppendLine("EndAngle=" & m_objCurrent.EndAngle().ToString())
            End If

            output.AppendLine("-------")
            output.AppendLine(m_colContinuations.Count.ToString() + " Continuations: ")
            For Each seg As Segment In m_colContinuations
                If Not seg Is Nothing Then
                    If seg Is m_objBestContinuation Then output.Append("* ")
                    seg.Diagnostic(output)
                Else
                    output.AppendLine("[Nothing]")
                End If
                output.AppendLine()
            Next
        End If
    End Sub

    ''' <summary>
    ''' One click completes the tool. With an empty Exact position nothing is collected and
    ''' m_objCurrent stays Nothing, so the first Walk fails.
    ''' </summary>
    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        m_ptStart = objPosition.Snapped
        If Not objPosition.Exact.IsEmpty Then InitialStep(objPosition.Page)
        Return VerbResult.Completed
    End Function

    ''' <summary>
    ''' The ant is placed with a single click, so every other verb is unexpected.
    ''' </summary>
    Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Unexpected
    End Function

    Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Unexpected
    End Function

    Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Unexpected
    End Function

    Public Overrides Function CompleteRetrospective() As VerbResult
        Return VerbResult.Unexpected
    End Function

    Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Unexpected
    End Function

    ''' <summary>
    ''' The ant is a transient tool and cannot be persisted.
    ''' </summary>
    Public Overrides Sub Load(ByVal reader As DataReader)
        Throw New InvalidOperationException("The ant cannot be loaded or saved")
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        Throw New InvalidOperationException("The ant cannot be loaded or saved")
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        With CType(objOther, Ant)
            m_rctBounds = .m_rctBounds
        End With
    End Sub

    Protected Overrides Function CalculateBounds() As System.Drawing.RectangleF
        ' The base line from the start point to its end, widened to cover the 8x8 tool icon.
        Dim ptEnd As PointF = If(m_ptLineEnd.IsEmpty, m_ptStart, m_ptLineEnd)
        Return New RectangleF(m_ptStart.X - 4, m_ptStart.Y - 4, ptEnd.X - m_ptStart.X + 8, 8)
    End Function

    ''' <summary>
    ''' A hit counts only within 10 units of the start point; the scale is ignored.
    ''' </summary>
    Public Overloads Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        Return DistanceBetween(ptClick, m_ptStart) < 10
    End Function

    Protected Overrides Sub InternalDraw(ByVal grX As Canvas, ByVal objResources As DrawResources)
        ' The trace draws straight onto the GDI+ Graphics, so nothing is drawn on other canvas
        ' types.
        If TypeOf grX Is NetCanvas Then
            Dim grUnderlying As Graphics = CType(grX, NetCanvas).Underlying
            With grUnderlying
                ' 8x8 tool icon centred on the start point.
                Dim rctTool As New RectangleF(m_ptStart.X - 4, m_ptStart.Y - 4, 8, 8)
                .DrawImage(My.Resources.AM.TOOLIMG_ANT, rctTool)

                If Not m_ptLineEnd.IsEmpty Then
                    .DrawLine(pnLine, m_ptStart, m_ptLineEnd)
                End If

                If m_bolSuccess Then
                    For Each seg As Segment In m_colSegments
                        seg.Draw(grUnderlying, pnBestContinue)
                    Next
                End If

                If Not m_objCurrent Is Nothing Then
                    m_objCurrent.Draw(grUnderlying, pnCurrent)
                End If

                ' Dead ends are drawn in a first pass so that the live continuations drawn next
                ' lie on top of them.
                For Each seg As Segment In m_colContinuations
                    If Not (seg Is Nothing) Then
                        If Not seg Is m_objBestContinuation Then
                            If SegmentInDeadEnds(seg) Then
                                seg.Draw(grUnderlying, pnDeadEnd)
                            End If
                        End If
                    End If
                Next

                For Each seg As Segment In m_colContinuations
                    If Not (seg Is Nothing) Then
                        If seg Is m_objBestContinuation Then
                            seg.Draw(grUnderlying, pnBestContinue)
                        Else
                            If Not SegmentInDeadEnds(seg) Then
                                seg.Draw(grUnderlying, pnContinue)
                            End If
                        End If
                    End If
                Next
            End With
        End If
    End Sub

    Public Function WalkToEnd() As Boolean
        ' Ends within MAXIMUMSTEPS calls, because every unfinished call increments m_intSteps and
        ' fails at the limit.
        Do Until m_bolFailed OrElse m_bolSuccess
            Walk()
        Loop
        Return m_bolSuccess
    End Function

    Private Sub InitialStep(ByVal objPage As Page)
        ' The base line extends 1000 units to the right, and shapes crossed only beyond that are
        ' never found. For example, a start at (10, 20) gives a line to (1010, 20).
        m_ptLineEnd = New PointF(m_ptStart.X + 1000, m_ptStart.Y)
        m_rctBounds = CalculateBounds()

        ' Cleared first because the intersection overrides below only append.
        m_colIntersectionsWithBaseLine.Clear()
        objPage.UpdateIntersectionsWith(Me, False)
        ' The base line runs horizontally to the right of m_ptStart, so ascending X is ascending
        ' distance. For example, a start at X=50 with hits at X=80 and X=60 gives the order 60,
        ' 80.
        m_colIntersectionsWithBaseLine.Sort(Function(a As Intersection, b As Intersection) a.Position.X.CompareTo(b.Position.X))

        StartFromBaseLineIntersection()
    End Sub

    ''' <summary>
    ''' Restarts from the nearest remaining base-line hit. The first segment belongs to the ant and
    ''' runs from m_ptStart to that hit; it is not put in m_colSegments. m_intSteps is not reset, so
    ''' all restarts share one MAXIMUMSTEPS budget.
    ''' </summary>
    Private Sub StartFromBaseLineIntersection()
        m_colSegments.Clear()
        m_colDeadEnds.Clear()

        ' Ignore any on the ignore shape
        Do While m_colIntersectionsWithBaseLine.Count > 0 _
           AndAlso m_colIntersectionsWithBaseLine(0).OtherShape(Me) Is m_objIgnoreShape
            m_colIntersectionsWithBaseLine.RemoveAt(0)
        Loop

        If m_colIntersectionsWithBaseLine.Count > 0 Then
            Dim objFirst As Intersection = m_colIntersectionsWithBaseLine(0)
            m_objCurrent = New Segment(Me, m_ptStart, objFirst.Position, 0, True, objFirst)
            CheckContinuations()
        Else
            m_objBestContinuation = Nothing
            m_objCurrent = Nothing
            m_colContinuations.Clear()
        End If
    End Sub

    ''' <summary>
    ''' The involved shapes must be read before StartFromBaseLineIntersection clears m_colSegments.
    ''' They are the shapes of the attempt that just failed, and base-line hits on them are skipped
    ''' so the same loop is not walked again.
    ''' </summary>
    Private Sub TryNextIntersection()
        ' The start of the shape - try the next intersection to we don't just go around the same little loop forever

        Dim colShapesInvolved As List(Of Shape) = Segment.GetInvolvedShapes(Me.Segments)

        ' Remove first intersection
        If m_colIntersectionsWithBaseLine.Count > 0 Then
            m_colIntersectionsWithBaseLine.RemoveAt(0)
        End If

        ' Remove any initial duplicates
        Do Until m_colIntersectionsWithBaseLine.Count <= 0
            If colShapesInvolved.Contains(m_colIntersectionsWithBaseLine(0).OtherShape(Me)) _
             OrElse (Not m_objIgnoreShape Is Nothing AndAlso m_colIntersectionsWithBaseLine(0).OtherShape(Me) Is m_objIgnoreShape) Then
                m_colIntersectionsWithBaseLine.RemoveAt(0)
            Else
                Exit Do
            End If
        Loop

        ' Defer to the "Run Twice" theory ;-)  That is, start from the next intersection if we haven't tried it before
        If m_colIntersectionsWithBaseLine.Count > 0 Then
            StartFromBaseLineIntersection()
        Else
            ShowStatus("No more intersections - failed.")
            ' m_bolFailed is not set here. With no current segment, the next Walk call reports the
            ' failure.
            m_objCurrent = Nothing
            m_colSegments.Clear()
        End If
    End Sub

    Protected Sub Walk()
        If Not (m_bolSuccess Or m_bolFailed) Then

            m_intSteps += 1
            ' The message appears only on the step that reaches the limit; after that, m_bolFailed
            ' blocks further steps. Only 99 calls do real work.
            If m_intSteps = MAXIMUMSTEPS Then ShowStatus("Sanity check failed - excessive number of steps")
            If m_intSteps >= MAXIMUMSTEPS Then
                m_bolFailed = True
                Exit Sub
            End If

            If m_objCurrent Is Nothing Then
                ShowStatus("No current segment")
                m_bolFailed = True
                Exit Sub
            End If

            If m_objBestContinuation Is Nothing Then
                ' With one segment or none there is nothing to back up to. Removing the only
                ' segment would empty the list, and the index below would then be -1.
                If m_colSegments.Count <= 1 Then
                    If ApproxEqual(m_objCurrent.EndPoint, m_objCurrent.P(0)) AndAlso m_objCurrent.P.Length > 2 Then
                        ' Just a line loops back to self - it's a shape?
                        ' (Must actually have >2 points - two points appearing approximately equal is more likely a fluke)
                        m_bolSuccess = True
                        ShowStatus("Appears to be single segment looping back to self")
                    Else
                        ShowStatus("No best continuation, and have rewound effectively to start - shape does not appear to be closed.  Trying next intersection")
                        ' the start of the shape - try the next intersection
                        TryNextIntersection()
                    End If
                Else
                    ' move this segment to the dead ends list
                    m_colDeadEnds.Add(m_objCurrent)

                    ' No best continuation, so backtrack
                    m_colSegments.RemoveAt(m_colSegments.Count - 1)
                    ' The segment just recorded as a dead end is rejected by
                    ' ChooseBestContinuation through SegmentInDeadEnds. Recomputing from the
                    ' previous segment therefore picks another branch or backs up further.
                    m_objCurrent = m_colSegments(m_colSegments.Count - 1)
                    CheckContinuations()
                End If
            Else
                ' Check for loop collapse - shouldn't happen if Lightning is working perfectly, but best be on the safe side
                If m_colSegments.Count > 1 AndAlso _
                        m_objBestContinuation.EqualButOpposite(m_colSegments(0)) Then
                    m_colSegments.Add(m_objBestContinuation)
                    ' Trim out-and-back pairs from both ends. For example, [A, B, C, A'] with A'
                    ' being A reversed becomes [B, C]. At least two segments always remain.
                    Do While m_colSegments.Count > 2 AndAlso _
                                m_colSegments(m_colSegments.Count - 1).EqualButOpposite(m_colSegments(0))
                        m_colSegments.RemoveAt(0)
                        m_colSegments.RemoveAt(m_colSegments.Count - 1)
                    Loop
                    m_bolSuccess = True
                    m_objCurrent = m_colSegments(m_colSegments.Count - 1)
                    ShowStatus("Arrived at start after tidying up internal dead end")
                Else
                    ' make the best continuation the current segment
                    m_objCurrent = m_objBestContinuation

                    ' Add this onto the list of segments
                    m_colSegments.Add(m_objCurrent)

                    If m_colSegments.Count > 1 AndAlso m_objCurrent.EndMatches(m_colSegments(0)) Then
                        ' success
                        ShowStatus("Shape closed.")
                        m_colSegments.RemoveAt(0)
                        m_bolSuccess = True
                    Else
                        CheckContinuations()
                    End If
                End If
            End If

            If m_bolSuccess Then
                m_colContinuations.Clear()
                m_objBestContinuation = Nothing

                If m_bolRequireContainment Then
                    Using pthShape As GraphicsPath = Segment.CreatePathFromSegments(m_colSegments)
                        ' IsOutlineVisible with a 1-wide pen also accepts a start point lying on the
                        ' boundary, not only strictly inside it.
                        If Not pthShape.IsVisible(m_ptStart) AndAlso Not pthShape.IsOutlineVisible(m_ptStart, Pens.Black) Then
                            ' Not in the shape, so try again
                            ShowStatus("Original point not within the shape, try again.")
                            m_bolSuccess = False
                            TryNextIntersection()
                        End If
                    End Using
                End If
            End If

            ' Repaint after every step so the on-screen trace follows the walk.
            If Not Parent Is Nothing Then
                Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.Bounds)
            End If
        End If
    End Sub

    Public Overrides Sub ConcurrentIntersections(ByVal ptIntersection As System.Drawing.PointF, ByVal objList As System.Collections.Generic.List(Of Intersection))
        For Each objIntersection As Intersection In m_colIntersectionsWithBaseLine
            ' Only hits at approximately the same point are taken, each added once.
            If ApproxEqual(ptIntersection, objIntersection.Position) AndAlso Not objList.Contains(objIntersection) Then
                Dim bolAlreadyPresent As Boolean = False
                Dim objOtherShape As Shape = objIntersection.OtherShape(Me)
                ' If intersections involving the same other shape are already present, they are not conclusive (the other shape likely crosses this multiple times at this point tangentially, so this would have been an internal dead end)
                For Each objOther As Intersection In objList
                    If objOther.OtherShape(Me) Is objOtherShape Then bolAlreadyPresent = True
                Next
                If Not bolAlreadyPresent Then objList.Add(objIntersection)
            End If
        Next
    End Sub

    Private Sub CheckContinuations()
        m_colContinuations.Clear()

        Dim colConcurrentIntersections As New List(Of Intersection)
        ' Without an end intersection no continuations are collected. No best continuation is then
        ' found, and Walk backs up.
        If Not m_objCurrent.EndIntersection Is Nothing Then
            colConcurrentIntersections.Add(m_objCurrent.EndIntersection)
            Dim ptIntersection As PointF = m_objCurrent.EndIntersection.Position
            If Not (m_objCurrent.EndIntersection.ShapeA Is m_objCurrent.EndIntersection.ShapeB) Then
                ' If shapeA=shapeB, then this is a touch (tangential) intersection, so doesn't necessarily have intersections considered concurrent with it 
                If Not m_objCurrent.EndIntersection.ShapeA Is Nothing Then m_objCurrent.EndIntersection.ShapeA.ConcurrentIntersections(ptIntersection, colConcurrentIntersections)
                If Not m_objCurrent.EndIntersection.ShapeB Is Nothing Then m_objCurrent.EndIntersection.ShapeB.ConcurrentIntersections(ptIntersection, colConcurrentIntersections)
                ' For each intersection in colConcurrentIntersections, include it in collection, and add intersecting shapes to colShapes
            End If

            '----COPY AND EDIT------------------------------------------------------
            ' take the current segment's other end - the end which is not attached
            ' to the segment before.   At this end, check which other segments attach
            ' to the shape.  Note that the current "end" may be a point isolated from
            ' the shape on which it lies (i.e. a bend in a line drawn at the end)

            ' Add the continuation of the same shape, in both directions (except
            ' at bends)
            m_colContinuations.Add(m_objCurrent.Shape.[GetSegment](m_objCurrent.EndIntersection, m_objCurrent.Forward))

            ' then for every other segment attached to the shape
            For intPos As Integer = 0 To colConcurrentIntersections.Count - 1

                Dim objIntersection As Intersection = colConcurrentIntersections(intPos)
                If objIntersection.ContainsShape(m_objCurrent.Shape) Then
                    If Not objIntersection.Termination Then ' bends are safe if terminations are here
                        ' it's not a bend, so this is just a push off or
                        ' something - take the other shape
                        Dim objOther As Shape = objIntersection.OtherShape(m_objCurrent.Shape)
                        ' Add the continuation of the other shape, in both directions
                        If objOther IsNot m_objIgnoreShape Then
                            AddContinuation(objOther.[GetSegment](objIntersection.FlipSameShape, True))
                            AddContinuation(objOther.[GetSegment](objIntersection.FlipSameShape, False))
                        End If
                    End If
                Else
                    ' this is not a push off or split into one same shape.
                    ' it must be one or more other shapes which join to this
                    ' semgent at the end of the current semgent
                    ' ==> check both directions from both shapes

                    ' append the two directions of both segments of the new shape, with the out
                    If objIntersection.ShapeA IsNot m_objIgnoreShape Then
                        AddContinuation(objIntersection.ShapeA.[GetSegment](objIntersection, True))
                        AddContinuation(objIntersection.ShapeA.[GetSegment](objIntersection, False))
                    End If

                    If objIntersection.ShapeB IsNot m_objIgnoreShape Then
                        AddContinuation(objIntersection.ShapeB.[GetSegment](objIntersection, True))
                        AddContinuation(objIntersection.ShapeB.[GetSegment](objIntersection, False))
                    End If
                End If
            Next
            '----COPY AND EDIT------------------------------------------------------
        End If

        ChooseBestContinuation()
    End Sub

    Private Sub AddContinuation(ByVal objContinuation As Segment)
        m_colContinuations.Add(objContinuation)
    End Sub

    Private Sub ChooseBestContinuation()
        ' Find the segment attached at the end of the current segment, which leaves at the smallest angle.
        ' In potential, in the CCW direction - but i a dead end is hit, try CW direction

        Const intMAXPASSES As Integer = 2

        Dim sngEndAngle As Single = m_objCurrent.EndAngle()
        Dim sngVectorAngle As Single = VectorAngle(m_objCurrent.P(0), m_objCurrent.EndPoint)
        Dim intSmallestAngleIndex As Integer = -1
        Dim sngSmallestAngle As Single = Single.MaxValue
        Dim intPass As Integer = 1
        ' Pass 1 needs a difference above 0.01. Pass 2 flips the bound to -0.01, so a difference
        ' of 0 becomes acceptable, and pass 2 also skips the vector-angle test below.
        Dim sngTightest As Single = 0.01
        Do

            For intPos As Integer = 0 To m_colContinuations.Count - 1
                If Not (m_colContinuations(intPos) Is Nothing) AndAlso _
                        Not SegmentInDeadEnds(m_colContinuations(intPos)) Then
                    Dim sngAngleDiff As Single
                    Dim sngNewAngle As Single = m_colContinuations(intPos).StartAngle

                    sngAngleDiff = AngleBetween(sngEndAngle, sngNewAngle, False)
                    ' The 2π penalty applies only on pass 1. It ranks such a candidate after any
                    ' candidate whose difference is below 2π.
                    If intPass = 1 AndAlso sngAngleDiff < 0.1 AndAlso DirtyDistance(m_objCurrent.P(0), m_colContinuations(intPos).EndPoint) < 0.05 Then
                        ' On the first pass, accept segments which go back to the start only if they are noticeably longer - rules out spurious segments which correcpond (approximately) to PURE loops
                        sngAngleDiff += 2 * PI
                    End If

                    If sngAngleDiff > sngTightest AndAlso sngAngleDiff < sngSmallestAngle Then
                        ' This is the smallest angular change so far (for one passes the segment can even double back on itself, for two it can't!)
                        ' (unless only option)

                        Dim sngSegmentVectorAngle As Single = VectorAngle(m_objCurrent.P(0), m_colContinuations(intPos).P(0))
                        If intPass = 2 OrElse sngAngleDiff > AbsoluteAngularDifference(sngVectorAngle, sngSegmentVectorAngle) + sngTightest Then
                            ' Difference in angle to next point on the shape is likely to be bigger than the angle of the next segment
                            ' - or else accept it if we've no other option
                            sngSmallestAngle = sngAngleDiff
                            intSmallestAngleIndex = intPos
                        End If
                    End If
                End If
            Next

            intPass += 1
            ' Pass 2 runs only when pass 1 chose nothing. sngSmallestAngle is then still
            ' Single.MaxValue and needs no reset.
            sngTightest = -1.0F * sngTightest
        Loop While intPass <= intMAXPASSES AndAlso intSmallestAngleIndex < 0

        If intSmallestAngleIndex >= 0 Then
            m_objBestContinuation = m_colContinuations(intSmallestAngleIndex)
        Else
            m_objBestContinuation = Nothing
        End If
    End Sub

    Private Function SegmentInDeadEnds(ByVal objSegment As Segment) As Boolean
        For Each objDeadEnd As Segment In m_colDeadEnds
            If objDeadEnd Is objSegment Then Return True
            ' Equals as well as identity, so a distinct Segment object equal to a dead end is
            ' rejected too.
            If objDeadEnd.Equals(objSegment) Then Return True
        Next

        Return False
    End Function

    Public Overrides Sub CheckIntersectionsWith(ByVal objShape As Shape)
        objShape.CheckIntersectionsWithLine(Me, 0, 0, m_ptStart, m_ptLineEnd, False)
    End Sub

    Friend Overrides Sub AddIntersection(ByVal objIntersection As Intersection)
        m_colIntersectionsWithBaseLine.Add(objIntersection)
        ' The base line is temporary. The intersection is kept only in the ant's list and
        ' withdrawn from the other shape.
        objIntersection.OtherShape(Me).RemoveIntersection(objIntersection)
    End Sub

    Public Overrides Sub CheckIntersectionsWithLine(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEnd As Boolean)
        Dim sngParameter As Single = 0
        Dim ptIntersection As PointF = Intersection.Line_LineIntersection(ptA, ptB, bolIgnoreEnd, m_ptStart, m_ptLineEnd, False, False, False, PointF.Empty, sngParameter)
        ' An empty point means the lines do not cross.
        If Not ptIntersection.IsEmpty Then
            ' Not set control points as no need for extents of line to be identical
            m_colIntersectionsWithBaseLine.Add(New Intersection(ptIntersection, Me, 0, 0, objShape, intShapeIndex, sngShapeParameter, sngParameter))
        End If
    End Sub

    Public Overrides Sub CheckIntersectionsWithBezier(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal Q() As PointF)
        Dim colLocalIntersections As List(Of Intersection.BezierParameterPair) = Intersection.Bezier_LineIntersection(Q, m_ptStart, m_ptLineEnd)
        If Not colLocalIntersections Is Nothing AndAlso colLocalIntersections.Count > 0 Then
            For Each objIntersection As Intersection.BezierParameterPair In colLocalIntersections
                Dim sngParameter As Single = objIntersection.Tp
                Dim ptIntersection As PointF = Bezier.GetPoint(Q, sngParameter)
                ' Set control points only to required segment's intersection point

                m_colIntersectionsWithBaseLine.Add(New Intersection(ptIntersection, Me, 0, 0, objShape, intShapeIndex, sngParameter, objIntersection.Certainty))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the merged outline, or Nothing with strError set to a message key. The work is done
    ''' on clones held in a temporary page that is disposed at the end.
    ''' </summary>
    Public Shared Function MergeShapes(ByVal colShapes As System.Collections.Generic.IEnumerable(Of Shape), ByRef strError As String) As GraphicsPath
        strError = ""

        Using pgMerge As New Page

            ' First check shapes are allowed to be merged
            Dim colClones As New List(Of Shape)
            Dim bolDisallowed As Boolean = False
            For Each objSegment As Shape In colShapes
                ' A single shape without the Merge permission stops the whole merge.
                If (objSegment.Allows And AllowedActions.Merge) = 0 Then
                    bolDisallowed = True
                    Exit For
                Else
                    Dim objClone As Shape = CType(objSegment.Clone(Splash.Mapping.Ignore), Shape)
                    colClones.Add(objClone)
                    pgMerge.AddNew(objClone, Nothing)
                End If
            Next
            If bolDisallowed Then
                strError = "Merge_DisallowedShape"
                Return Nothing
            End If

            pgMerge.SelectOnly(colClones)
            Dim rctBounds As RectangleF = pgMerge.SelectedBounds(False)

            ' Start with an ant somewhere in the bounds of the clones, shooting off to the right, with only the clones included
            Dim ptAntBase As New PointF(rctBounds.X - 10, rctBounds.Y + rctBounds.Height / 2)
            ' Not independent, so no message boxes appear. No containment check is made, because
            ' the start point lies outside every shape.
            Using objAnt As New Ant(False, False, Nothing)
                objAnt.Start(New EditableView.ClickPosition(ptAntBase, pgMerge, 1, SnapModes.Off, SnapModes.Off, Nothing, EditableView.ClickPosition.Sources.Irrelevant))

                If objAnt.WalkToEnd Then
                    ' Check that shapes are entirely enclosed - i.e. all shapes which are not involved in the shape are separated from the base line
                    Dim colIncluded As List(Of Shape) = Segment.GetInvolvedShapes(objAnt.Segments)
                    Dim rctIncluded As RectangleF = RectangleF.Empty
                    For Each objShape In colIncluded
                        Extend(rctIncluded, objShape.Bounds)
                    Next

                    Dim pthFinal As GraphicsPath = Segment.CreatePathFromSegments(objAnt.Segments)

                    ' A clone off the outline is accepted only if all its sample points fall
                    ' inside the outline; otherwise merging would lose it. Shapes with no sample
                    ' points pass.
                    For Each objShape In colClones
                        If Not colIncluded.Contains(objShape) Then
                            Dim colPoints As IEnumerable(Of PointF) = objShape.GetSamplePoints
                            If Not colPoints Is Nothing AndAlso Not colPoints.All(Function(X As PointF) pthFinal.IsVisible(X)) Then
                                strError = "Merge_ShapeNotIncluded"
                                Return Nothing
                            End If
                        End If
                    Next

                    Return pthFinal
                Else
                    strError = "Merge_OutlineFailed"
                    Return Nothing
                End If
            End Using
        End Using
        Return Nothing

    End Function

End Class
