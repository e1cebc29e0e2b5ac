Imports System.Drawing.Drawing2D

''' <summary>
''' The base of shapes whose outline is a path of lines and curves (m_objPath) rather than made from
''' their vertices: the splatter's filled area and the jigsaw pieces. Once on the page such a shape
''' is dynamic: its path stays as it is, and intersections with it only mark it for recalculation
''' through its links to the shapes it depends on.
''' </summary>
Public MustInherit Class PolyPath
    Inherits Shape

    ''' <summary>
    ''' The shapes this one depends on. Nothing when the shape has no link list at all, which Save
    ''' writes as -1 and Load restores as Nothing.
    ''' </summary>
    Protected m_colLinks As List(Of Link)

    ''' <summary>
    ''' True once the shape is on a page (its path then stays as it is).
    ''' </summary>
    Protected ReadOnly Property IsDynamic As Boolean
        Get
            ' True only when the shape has a parent and its status is anything other than
            ' Creating.
            Return Parent IsNot Nothing AndAlso Status <> StatusValues.Creating
        End Get
    End Property

    Public Overrides ReadOnly Property Allows As AllowedActions
        Get
            ' Adds Fill and Merge to whatever the base shape allows.
            Return MyBase.Allows Or AllowedActions.Fill Or AllowedActions.Merge
        End Get
    End Property

    Protected Overrides Sub CreatePath()
        ' Creates an empty path only when there is none, so an existing outline is never replaced
        ' here.
        If m_objPath Is Nothing Then m_objPath = New GraphicsPath
    End Sub

    ''' <summary>
    ''' The path is the shape: it is kept when vertices change.
    ''' </summary>
    Protected Overrides Sub DiscardPath()
        ' Only the cached bounds are cleared, so CalculateBounds recomputes them from the
        ' unchanged path.
        m_rctBounds = RectangleF.Empty
    End Sub

    Protected Overrides Function CalculateBounds() As RectangleF
        ' With a missing or empty path, the base calculation is used instead.
        If m_objPath Is Nothing OrElse m_objPath.PointCount = 0 Then Return MyBase.CalculateBounds
        Dim rct As RectangleF = m_objPath.GetBounds
        Dim sngWidth As Single = If(LineStyle Is Nothing, 0, LineStyle.Width)
        ' Grows the box by half the line width plus 0.5 on every side. For example, a 10×10 path
        ' with width 2 grows by 1.5 per side, to 13×13.
        rct.Inflate(sngWidth / 2 + 0.5!, sngWidth / 2 + 0.5!)
        Return rct
    End Function

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
        If m_objPath Is Nothing Then Return
        ' Draws the whole path in one call with the pen and brush chosen in PrepareDraw.
        gr.Path(m_objPath, objResources.MainPen, objResources.MainBrush)
    End Sub

    Protected Overrides Sub PrepareDraw(ByVal objResources As DrawResources)
        MyBase.PrepareDraw(objResources)
        ' A brush is created only when the fill colour is not fully transparent, so an alpha of 0
        ' leaves the shape unfilled. The result of PrepareShadow is not used here.
        If FillStyle IsNot Nothing AndAlso FillStyle.Colour.A > 0 Then objResources.MainBrush = FillStyle.CreateFill(objResources.Graphics, objResources.FillAlpha)
        PrepareShadow(objResources)
    End Sub

    ''' <summary>
    ''' Prepares the line only (no fill).
    ''' </summary>
    Protected Sub DefaultPrepareLineDraw(ByVal objResources As DrawResources)
        ' A line width of 0 leaves MainPen unset, so no outline is drawn.
        If LineStyle IsNot Nothing AndAlso LineStyle.Width > 0 Then objResources.MainPen = LineStyle.CreateStroke(objResources.Graphics, objResources.EdgeAlpha)
    End Sub

    ''' <summary>
    ''' Prepares a shadow beneath the shape; False if none is drawn.
    ''' </summary>
    Protected Overridable Function PrepareShadow(ByVal objResources As DrawResources) As Boolean
        ' By default there is no shadow. Derived shapes override this to draw one.
        Return False
    End Function

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        If m_objPath Is Nothing Then Return False
        ' A click inside the path's area counts as a hit before the outline is tested.
        If m_objPath.IsVisible(ptClick) Then Return True
        ' The pen is the line width (at least 0.1) plus HITTOLERANCE divided by the scale. The
        ' scale is floored at 0.01 to avoid dividing by zero, and at scale 2 the tolerance term is
        ' half what it is at scale 1.
        Using pn As New Pen(Color.Black, Math.Max(LineStyle.Width, 0.1!) + HITTOLERANCE / Math.Max(sngScale, 0.01!))
            Return m_objPath.IsOutlineVisible(ptClick, pn)
        End Using
    End Function

    ''' <summary>
    ''' Whether the path is (approximately) the same as another.
    ''' </summary>
    Public Function MatchesPath(ByVal objPath As GraphicsPath) As Boolean
        ' Paths with different point counts never match. Otherwise the points are compared one by
        ' one in order, and the point types are not compared.
        If m_objPath Is Nothing OrElse objPath Is Nothing OrElse m_objPath.PointCount <> objPath.PointCount Then Return False
        Dim aMine() As PointF = m_objPath.PathPoints, aOther() As PointF = objPath.PathPoints
        For intIndex As Integer = 0 To aMine.Length - 1
            If Not Geometry.ApproxEqual(aMine(intIndex), aOther(intIndex)) Then Return False
        Next
        Return True
    End Function

    Public Sub DeleteIntersections()
        ' Iterates a copy, so the loop does not rely on m_colIntersections staying unchanged while
        ' the other shapes remove their side. Self-intersections are only cleared locally.
        For Each objIntersection As Intersection In m_colIntersections.ToList
            Dim objOther As Shape = objIntersection.OtherShape(Me)
            If objOther IsNot Nothing AndAlso objOther IsNot Me Then objOther.RemoveIntersection(objIntersection)
        Next
        m_colIntersections.Clear()
    End Sub

#Region " Links "
    ''' <summary>
    ''' Links this shape to the shapes (when they change, it is recalculated).
    ''' </summary>
    Protected Sub AddLinks(ByVal colShapes As IEnumerable(Of Shape))
        If m_colLinks Is Nothing Then m_colLinks = New List(Of Link)
        For Each objShape As Shape In colShapes
            ' Skips this shape itself and any shape already linked, compared by reference, so each
            ' dependency appears once.
            If objShape Is Me OrElse m_colLinks.Any(Function(X) X.Shape Is objShape) Then Continue For
            m_colLinks.Add(New Link(objShape))
        Next
    End Sub

    ''' <summary>
    ''' One of the linked shapes changed.
    ''' </summary>
    Protected Overridable Sub OnLinkedChanged()
    End Sub

    Public Overrides Function PerformLinkedChanges(ByVal objTransaction As Transaction, ByVal frm As frmMain) As Boolean
        ' Does nothing, returning False, unless a linked shape has flagged this one.
        If Status <> StatusValues.RequiresLinkUpdate Then Return False
        ' The edit is recorded in the transaction before anything changes.
        If objTransaction IsNot Nothing Then objTransaction.Edit(Me)
        ' The status is reset before OnLinkedChanged runs, so a repeated call during that work
        ' returns False.
        Status = StatusValues.Complete
        OnLinkedChanged()
        Return True
    End Function

    Public Overrides Sub UpdateReferencesObjectsCreated(ByVal objDocument As Document, ByVal reader As DataReader)
        MyBase.UpdateReferencesObjectsCreated(objDocument, reader)
        If m_colLinks Is Nothing Then Return
        For Each objLink As Link In m_colLinks
            For Each objPage As Page In objDocument.Pages
                ' Resolves the stored ID to a shape by searching the pages in order; the first
                ' page holding it wins. If there are pages but none holds the ID, Shape ends as
                ' Nothing.
                objLink.Shape = objPage.Shapes.FirstOrDefault(Function(X) X.ID.Equals(objLink.ID))
                If objLink.Shape IsNot Nothing Then Exit For
            Next
        Next
    End Sub

    Public Overrides Sub UpdateReferencesIDsChanged(ByVal mapID As Mapping, ByVal objDocument As Document)
        MyBase.UpdateReferencesIDsChanged(mapID, objDocument)
        If m_colLinks Is Nothing Then Return
        For Each objLink As Link In m_colLinks
            ' The ID is remapped first. Shape is then cleared, so a failed lookup leaves Nothing
            ' rather than the old reference.
            objLink.ID = mapID.Map(objLink.ID)
            objLink.Shape = Nothing
            For Each objPage As Page In objDocument.Pages
                objLink.Shape = objPage.Shapes.FirstOrDefault(Function(X) X.ID.Equals(objLink.ID))
                If objLink.Shape IsNot Nothing Then Exit For
            Next
        Next
    End Sub
#End Region

#Region " Intersections "
    Public Overrides Sub CheckIntersectionsWith(ByVal objShape As Shape)
        ' Closing edges are included as lines, and figure starts are skipped. The element indexes
        ' here match those used by GetSegment and the other intersection methods, because all of
        ' them call WithinPath with the same flags.
        For Each objElement As PathElement In PathElement.WithinPath(m_objPath, True, True)
            If objElement.IsLine Then
                ' Ignoring the end point of each element's line avoids reporting a crossing at a
                ' shared vertex twice: once as the end of one element and once as the start of the
                ' next.
                objShape.CheckIntersectionsWithLine(Me, objElement.Index, 0, objElement.Points(0), objElement.Points(1), True)
            ElseIf objElement.IsBezier Then
                objShape.CheckIntersectionsWithBezier(Me, objElement.Index, objElement.Points)
            End If
        Next
    End Sub

    Public Overrides Sub CheckIntersectionsWithLine(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEndPoint As Boolean)
        ' Uses this shape's own path, numbers its elements from 0, and records every crossing (not
        ' test-only).
        CheckIntersectionsWithLineUsingPath(objShape, intShapeIndex, sngShapeParameter, ptA, ptB, bolIgnoreEndPoint, False, m_objPath, 0)
    End Sub

    Public Overrides Sub CheckIntersectionsWithBezier(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal Q() As PointF)
        For Each objElement As PathElement In PathElement.WithinPath(m_objPath, True, True)
            If objElement.IsLine Then
                DefaultCheckOneLineWithBezier(objElement.Points(0), objElement.Points(1), objElement.Index, objShape, intShapeIndex, Q, True)
            ElseIf objElement.IsBezier Then
                ' Each parameter pair gives Tp along this element and Tq along Q. The intersection
                ' is added to both shapes' lists.
                For Each objPair As Intersection.BezierParameterPair In Intersection.FatClip(objElement.Points, Q)
                    Dim objIntersection As New Intersection(Bezier.GetPoint(objElement.Points, objPair.Tp), Me, objElement.Index, objPair.Tp, objShape, intShapeIndex, objPair.Tq, objPair.Certainty)
                    m_colIntersections.Add(objIntersection)
                    objShape.AddIntersection(objIntersection)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The crossings of line A-B (of objShape) with the path (elements numbered from intIndexBase);
    ''' with bolTestOnly nothing is recorded and the answer says whether there is one.
    ''' </summary>
    Protected Function CheckIntersectionsWithLineUsingPath(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEndPoint As Boolean, ByVal bolTestOnly As Boolean, ByVal objPath As GraphicsPath, ByVal intIndexBase As Integer) As Boolean
        Dim bolFound As Boolean = False
        For Each objElement As PathElement In PathElement.WithinPath(objPath, True, True)
            If objElement.IsLine Then
                Dim sngT, sngU As Single
                ' T is the position along the path element and U the position along A-B, each from
                ' 0 to 1.
                If Not Intersection.SegmentIntersection(objElement.Points(0), objElement.Points(1), ptA, ptB, sngT, sngU) Then Continue For
                ' A crossing at T near 1 is left to the next element, which finds it at T = 0.
                ' With bolIgnoreEndPoint, crossings at B are also skipped.
                If sngT > 0.999999 OrElse (bolIgnoreEndPoint AndAlso sngU > 0.999999) Then Continue For
                bolFound = True
                ' In test-only mode the first crossing ends the search, and nothing is recorded.
                If bolTestOnly Then Return True
                ' The position is P0 + T·(P1 − P0). The other shape's parameter is offset by
                ' sngShapeParameter; for example, 3 plus U = 0.25 gives 3.25.
                Dim objIntersection As New Intersection(objElement.Points(0) + Geometry.MultiplyBy(Geometry.VectorTo(objElement.Points(0), objElement.Points(1)), sngT), Me, intIndexBase + objElement.Index, sngT, objShape, intShapeIndex, sngShapeParameter + sngU)
                m_colIntersections.Add(objIntersection)
                objShape.AddIntersection(objIntersection)
            ElseIf objElement.IsBezier Then
                For Each objPair As Intersection.BezierParameterPair In Intersection.Bezier_LineIntersection(objElement.Points, ptA, ptB)
                    ' For curves, only the line's end is filtered here.
                    If bolIgnoreEndPoint AndAlso objPair.Tq > 0.999999 Then Continue For
                    bolFound = True
                    If bolTestOnly Then Return True
                    Dim objIntersection As New Intersection(Bezier.GetPoint(objElement.Points, objPair.Tp), Me, intIndexBase + objElement.Index, objPair.Tp, objShape, intShapeIndex, sngShapeParameter + objPair.Tq, objPair.Certainty)
                    m_colIntersections.Add(objIntersection)
                    objShape.AddIntersection(objIntersection)
                Next
            End If
        Next
        Return bolFound
    End Function

    ''' <summary>
    ''' The part of the outline from an intersection to the next along one element.
    ''' </summary>
    Public Overrides Function GetSegment(ByVal objFrom As Intersection, ByVal bolForward As Boolean) As Segment
        Dim colElements As List(Of PathElement) = PathElement.WithinPath(m_objPath, True, True)
        ' The intersection holds the index of the element it lies on for this shape.
        Dim intIndex As Integer = objFrom(Me)
        Dim objElement As PathElement = colElements.FirstOrDefault(Function(X) X.Index = intIndex)
        ' Only line elements give a segment; a curve or an unknown index gives Nothing.
        If objElement Is Nothing OrElse Not objElement.IsLine Then Return Nothing
        Dim ptEnd As PointF = If(bolForward, objElement.Points(1), objElement.Points(0))
        ' An intersection that already sits at the chosen end would give a zero-length segment, so
        ' Nothing is returned.
        If Geometry.ApproxEqual(ptEnd, objFrom.Position) Then Return Nothing
        Return New Segment(Me, objFrom.Position, ptEnd, intIndex, bolForward, FindLineSegmentIntersection(intIndex, objFrom.Position, ptEnd))
    End Function
#End Region

#Region " Transform, save and copy "
    Public Overrides Sub ApplyTransformation(ByVal objTransformation As Transformation)
        If m_objPath IsNot Nothing Then
            ' The path is rebuilt from its transformed points with the original types, and the old
            ' path is disposed.
            Dim aPoints() As PointF = m_objPath.PathPoints
            Dim aTypes() As Byte = m_objPath.PathTypes
            objTransformation.TransformPoints(aPoints)
            m_objPath.Dispose()
            m_objPath = New GraphicsPath(aPoints, aTypes)
        End If
        ' The vertices are transformed too, so they stay aligned with the path.
        If Vertices.Count > 0 Then
            Dim aVertices() As PointF = Vertices.ToArray
            objTransformation.TransformPoints(aVertices)
            Vertices = aVertices.ToList
        End If
        ' Clearing the bounds forces CalculateBounds to recompute them after the move.
        m_rctBounds = RectangleF.Empty
    End Sub

    Public Overrides Sub Load(ByVal reader As DataReader)
        Dim objPath As GraphicsPath = Nothing
        MyBase.Load(reader)
        Dim aPoints() As PointF = reader.ReadListPoints.ToArray
        Dim intTypes As Integer = reader.ReadInt32
        Dim aTypes() As Byte = reader.ReadBytes(intTypes)
        ' An empty point list, which Save writes both for no path and for an empty one, loads as
        ' no path.
        If aPoints.Length > 0 Then m_objPath = New GraphicsPath(aPoints, aTypes) Else m_objPath = Nothing
        Dim intLinks As Integer = reader.ReadInt32
        ' A count of -1 restores Nothing, which is distinct from an empty list.
        m_colLinks = If(intLinks < 0, Nothing, New List(Of Link))
        For intIndex As Integer = 1 To intLinks
            ' Only the IDs are read here; UpdateReferencesObjectsCreated later resolves them to
            ' shapes.
            m_colLinks.Add(New Link(reader.ReadGuid))
        Next
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        ' The point list and type count are written even when there is no path, keeping the layout
        ' that Load expects.
        If m_objPath Is Nothing OrElse m_objPath.PointCount = 0 Then
            writer.Write(New List(Of PointF))
            writer.Write(0)
        Else
            writer.Write(m_objPath.PathPoints.ToList)
            writer.Write(m_objPath.PointCount)
            writer.Write(m_objPath.PathTypes)
        End If
        writer.Write(If(m_colLinks Is Nothing, -1, m_colLinks.Count))
        If m_colLinks IsNot Nothing Then
            For Each objLink As Link In m_colLinks
                writer.Write(objLink.ID)
            Next
        End If
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Dim objPoly As PolyPath = DirectCast(objOther, PolyPath)
        ' The path is cloned, so the two shapes never share one GraphicsPath, which
        ' ApplyTransformation disposes.
        m_objPath = If(objPoly.m_objPath Is Nothing, Nothing, DirectCast(objPoly.m_objPath.Clone, GraphicsPath))
        ' The list is copied rather than shared, so adding links to one shape leaves the other's
        ' list unchanged.
        m_colLinks = If(objPoly.m_colLinks Is Nothing, Nothing, New List(Of Link)(objPoly.m_colLinks))
        m_rctBounds = RectangleF.Empty
    End Sub
#End Region

End Class
