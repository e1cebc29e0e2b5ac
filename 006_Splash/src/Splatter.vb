' Fills a closed area where the user clicks, in one of two ways. On a page with pixels it floods
' the clicked bitmap region with the fill colour. Otherwise it walks an Ant around the enclosed
' vector region and then does one of three things: targets an existing shape through FillShape,
' reuses a matching splatter, or stores its own polygon plus any contained merged shapes. Links to
' the shapes on that boundary let the polygon be rebuilt from the saved click point when they
' change. Once the splatter is dynamic, the intersection overrides only flag RequiresLinkUpdate
' and never keep intersections; m_bolNewlyCreated mutes that flagging from a successful Start or
' Recalculate until PerformLinkedChanges.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class Splatter
    Inherits PolyPath

    ''' <summary>
    ''' Set only when Start returns VerbResult.Custom: the existing shape the click should fill
    ''' instead of adding this splatter as a new polygon.
    ''' </summary>
    Public FillShape As w = Nothing

    ''' <summary>
    ''' Click point in page coordinates; Recalculate restarts the ant from here, and it is copied,
    ''' saved, loaded and transformed with the shape. While it is empty the line parameters report
    ''' no style object.
    ''' </summary>
    Protected m_ptStart As PointF
    ''' <summary>
    ''' True from a successful Start or Recalculate until PerformLinkedChanges, so the intersection
    ''' checks caused by the splatter's own rebuilding do not flag it for yet another link update.
    ''' </summary>
    Private m_bolNewlyCreated As Boolean = False

    ''' <summary>
    ''' Set when the walked boundary included the temporary page rectangle; such a splatter gets no
    ''' links, carries AddAtBack and ignores intersections.
    ''' </summary>
    Private m_bolPageEdge As Boolean = False

#Region "Standard Shape Interface"

    Public Overrides ReadOnly Property Shape() As w.Shapes
        Get
            Return w.Shapes.Splatter
        End Get
    End Property

    Public Overrides Function SnapNext(eRequested As w.SnapModes) As w.SnapModes
        ' Never snaps to anything
        Return SnapModes.Off
    End Function

    Public Overrides Function DefaultStylesApplied() As Boolean
        ' Only a fully transparent fill colour is replaced. The line width is the first standard
        ' width divided by 100, so a stored 25 gives 0.25.
        If FillStyle.Colour.A = 0 Then FillStyle.Colour = FillStyleC.DEFAULTCOLOUR
        LineStyle.Width = ParameterSupport.StandardLineWidths(0) / 100
        Return MyBase.DefaultStylesApplied()
    End Function

    ''' <summary>Handle the fact that we don't have either linestyle or fillstyle if we don't have a start point</summary>
    Public Overrides Function StyleObjectForParameter(eParameter As Parameters, Optional bolApplyingDefault As Boolean = False) As StyleBase
        Select Case eParameter
            Case Parameters.LineColour, Parameters.LinePattern, Parameters.LineWidth
                ' Without a start point there is no line to style, so these three parameters get
                ' no style object.
                If m_ptStart.IsEmpty Then Return Nothing
        End Select
        Return MyBase.StyleObjectForParameter(eParameter, bolApplyingDefault)
    End Function

    Public Overrides ReadOnly Property Flags() As GeneralFlags
        Get
            Dim objF As GeneralFlags = MyBase.Flags Or GeneralFlags.NoSelectAfterCreate
            ' AddAtBack is only added for areas bounded partly by the page edge.
            If m_bolPageEdge Then objF = objF Or GeneralFlags.AddAtBack
            Return objF
        End Get
    End Property

#End Region

    Public Overrides Function Start(objPosition As EditableView.ClickPosition) As VerbResult
        ' Pages with pixels use the bitmap flood fill exclusively; none of the vector code below
        ' runs.
        If objPosition.Page.HasPixels Then Return FloodFill(objPosition)

        FillStyle.SetDefaults()
        LineStyle.SetDefaults()
        ' Main code for finding an edge
        Dim P As Page = objPosition.Page
        ' With the Splatter_ShapeOnly setting on, only an existing filled shape hit at the click
        ' can be the target, and no polygon is ever built.
        If AM.CurrentConfig.ReadBoolean("Splatter_ShapeOnly", False) Then
            ' Single shape fill
            FillShape = P.HitTest(objPosition.Exact, objPosition.Zoom, Page.HitTestMode.StartSelectionFilled)
            If FillShape Is Nothing Then Return VerbResult.Destroyed
            ' A shape with no first style object cannot take the fill, so the splatter is
            ' discarded.
            If FillShape.StyleObjectForParameter(Parameters.FirstStyle) Is Nothing Then Return VerbResult.Destroyed
            ' Say we want to fill this shape
            Return VerbResult.Custom
        Else
            ' Temporary rectangle just inside the page, spanning y from minus the page height to
            ' zero, intersected with everything so a walk through an area open to the page edge
            ' can still close. The Finally deletes it on every return below, including Custom and
            ' Destroyed.
            Dim prctPage As New RectangleShape(New RectangleF(0.01, -P.Size.Height, P.Size.Width - 0.01, P.Size.Height))
            prctPage.LineStyle.Width = 0.1
            P.AddNew(prctPage, Nothing)
            P.UpdateIntersectionsWith(prctPage, True)
            Try
                Using aA As New Ant(False, True, Me)
                    aA.Start(objPosition)
                    ' A False result counts as failure to enclose the click.
                    Dim bolWalked As Boolean = aA.WalkToEnd
                    Dim objShape As w = Nothing
                    If bolWalked Then
                        ' The page rectangle is removed first so only real shapes can be reported
                        ' as the single shape whose boundary the segments follow.
                        Dim colShapes As List(Of w) = P.HitTestAll(objPosition.Exact, objPosition.Zoom)
                        colShapes.Remove(prctPage) ' Don't consider the page edge
                        objShape = Segment.TestForSingleShape(aA.Segments, colShapes)
                    End If
                    If Not bolWalked OrElse objShape Is prctPage Then
                        ' AndAlso means the prompt only appears at Distributor level or above;
                        ' whatever the answer, the splatter is destroyed.
                        If Licence.CurrentLevel >= LicenceBlock.Levels.Distributor AndAlso _
                        MsgBox("Failed to fill area.  If you clicked in a closed area which should have been filled, please click OK to send an automatic error report; cancel will continue without sending anything." & vbCrLf & _
                        "This message is only displayed since you have a distributor level license", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                            frmErrorReport.ProcessErrorReport("Splatter failed.  Page = " & AM.CurrentPageIndex.ToString & ".  X = " & objPosition.Exact.X.ToString & ".  Y = " & objPosition.Exact.Y.ToString, _
                                                              "", True)
                        End If
                        Return VerbResult.Destroyed
                    End If
                    ' When the walk traced exactly one fillable shape's outline, that shape is
                    ' filled instead of adding a duplicate polygon.
                    If objShape IsNot Nothing AndAlso objShape.StyleObjectForParameter(Parameters.FirstStyle) IsNot Nothing Then
                        ' Single shape fill (coincident with shape boundary)
                        FillShape = objShape
                        ' Say we want to fill this shape
                        Return VerbResult.Custom
                    End If
                    If AM.CurrentConfig.ReadBoolean("Splatter_ShapeOnly", False) Then Return VerbResult.Destroyed
                    FillStyle.SetDefaults()
                    LineStyle.SetDefaults()
                    ' If the first style parameter's value is zero the splatter is discarded
                    ' rather than added.
                    If ParameterValue(Parameters.FirstStyle) = 0 Then Return VerbResult.Destroyed

                    ' Create polygon from the ant shape
                    Dim objPath As GraphicsPath = Segment.CreatePathFromSegments(aA.Segments)
                    ' Are we matching an existing splatter?
                    Dim objOSs As List(Of w) = objPosition.Page.HitTestAll(objPosition.Exact, objPosition.Zoom, Shapes.Splatter, True)
                    ' A splatter already at the click with the same outline is reused; the new
                    ' path is disposed because nothing else keeps it.
                    For Each C As PolyPath In objOSs
                        If C.MatchesPath(objPath) Then
                            ' Yes
                            FillShape = C
                            objPath.Dispose()
                            ' Say we want to fill this shape
                            Return VerbResult.Custom
                        End If
                    Next

                    ' FindContainedShapes also appends the shapes it found inside the area to
                    ' colInvolvedShapes, so AddLinks links both boundary shapes and contained
                    ' ones.
                    Dim colInvolvedShapes As List(Of w) = Segment.GetInvolvedShapes(aA.Segments)
                    Dim colPaths As List(Of GraphicsPath) = FindContainedShapes(objPath, colInvolvedShapes, objPosition.Page)
                    For Each objSubPath As GraphicsPath In colPaths
                        ' Contained outlines are added unconnected, as separate figures in the
                        ' same path.
                        objPath.AddPath(objSubPath, False)
                    Next
                    m_objPath = objPath
                    m_ptStart = objPosition.Exact
                    m_bolNewlyCreated = True
                    ' No links are made for page-edge areas because the page rectangle is deleted
                    ' in the Finally below.
                    If colInvolvedShapes.Contains(prctPage) Then
                        ' It's an area on the page edge
                        m_bolPageEdge = True
                    Else
                        AddLinks(colInvolvedShapes)
                    End If
                    Return VerbResult.Completed
                End Using
            Finally
                P.Delete(prctPage, Nothing)
            End Try
        End If
    End Function

    Public Overrides Sub DoDoubleClick(objView As EditableView, eSource As EditableView.ClickPosition.Sources)
        ' Edit records the splatter before Recalculate changes it; the transaction is stored only
        ' if the walk succeeded, otherwise it is dropped.
        Dim objTransaction As New Transaction
        objTransaction.Edit(Me)
        If Recalculate() Then AM.StoreNewTransaction(objTransaction, False)
    End Sub
    ''' <summary>Recalculate the splatter polygon</summary>
    Private Function Recalculate() As Boolean
        If m_colIntersections.Count > 0 Then DeleteIntersections()
        Using aA As New Ant(False, True, Me)
            aA.Parent = Parent
            ' Rebuilds a click at the stored start point with zoom 1 and snapping off, on the page
            ' found by FindPage.
            Dim objPosition As New EditableView.ClickPosition(m_ptStart, FindPage, 1, SnapModes.Off, SnapModes.Off, Nothing, EditableView.ClickPosition.Sources.Irrelevant)
            aA.Start(objPosition)
            ' A failed walk keeps the previous path untouched and returns False, so no undo step
            ' is stored.
            If aA.WalkToEnd = False Then
                Status = StatusValues.Complete
                Return False
            End If
            ' Have to force redraw of parent page for resize grab spot
            Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)

            Dim colInvolvedShapes As List(Of w) = Segment.GetInvolvedShapes(aA.Segments)
            Dim objPath As GraphicsPath = Segment.CreatePathFromSegments(aA.Segments)
            Dim colPaths As List(Of GraphicsPath) = FindContainedShapes(objPath, colInvolvedShapes, objPosition.Page)
            For Each objSubPath As GraphicsPath In colPaths
                objPath.AddPath(objSubPath, False)
            Next
            ' The old path is disposed only after the new one is complete.
            If m_objPath IsNot Nothing Then m_objPath.Dispose()
            m_objPath = objPath
            ' Links are cleared and rebuilt from the fresh boundary; m_bolNewlyCreated is set
            ' again so the resulting intersection checks do not flag another update.
            m_colLinks = Nothing
            m_bolNewlyCreated = True
            AddLinks(colInvolvedShapes)
            Status = StatusValues.Moved
            m_rctBounds = CalculateBounds()
            Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.Bounds Or IShapeParent.ChangeAffects.GrabSpots)
            Return True
        End Using
    End Function

    Public Overrides Function DoubleClickText() As String
        Return Strings.Item("Recalculate_Splatter_Fill", False)
    End Function
    ''' <summary>Automatic update of path if a linked shape has changed</summary>
    ''' <remarks>This mechanism provides the intersections which would otherwise not be found</remarks>
    Protected Overrides Sub OnLinkedChanged()
        ' The Boolean result is ignored; on failure the previous path stays.
        Recalculate()
    End Sub

    ''' <summary>Do housekeeping when link-changes are complete</summary>
    Public Overrides Function PerformLinkedChanges(ByVal objTransaction As Transaction, ByVal frmEditor As frmMain) As Boolean
        m_bolNewlyCreated = False
        ' The flag is cleared both before and after the base call, so checks run during and after
        ' the base call all respond to intersections.
        PerformLinkedChanges = MyBase.PerformLinkedChanges(objTransaction, frmEditor)
        m_bolNewlyCreated = False
    End Function

    ''' <summary>
    ''' Finds page shapes lying wholly inside objPath without touching its boundary, groups each
    ''' with the shapes intersecting it, and returns one merged outline per group that
    ''' Ant.MergeShapes can merge. As a side effect every accepted shape, merged or not, is appended
    ''' to colInvolvedShapes.
    ''' </summary>
    Private Function FindContainedShapes(objPath As GraphicsPath, _
                                         colInvolvedShapes As List(Of w), _
                                         objPage As Page) As List(Of GraphicsPath)
        ' Lookup all splatters wholly contained within the one being added
        Dim colMergeShapes As New List(Of w)
        Dim rctBounds As RectangleF = objPath.GetBounds
        Dim colMergesPaths As New List(Of GraphicsPath)
        For Each objShape As w In objPage.Shapes
            ' Record arrays of involved items in the path for this shape
            ' (shapes with intersection points on them)
            ' Quick check that shape's bounds within this path's bounds
            If objShape.Allows And AllowedActions.Merge AndAlso rctBounds.Contains(objShape.Bounds) AndAlso _
            Not colInvolvedShapes.Contains(objShape) AndAlso Not colMergeShapes.Contains(objShape) AndAlso _
            Not colInvolvedShapes.Any(Function(X) objShape.HasIntersectionWith(X)) Then
                Dim colSamplePoints As IEnumerable(Of PointF) = objShape.GetSamplePoints
                ' Null sample points skip this test, so such a shape is accepted on bounds alone;
                ' a single sample outside the path rejects it.
                If colSamplePoints IsNot Nothing AndAlso Not colSamplePoints.All(Function(X) objPath.IsVisible(X)) Then Continue For

                Dim colMergeList As New List(Of w)
                w.AddIntersectingShapes(objShape, colMergeList)
                Dim strMerge As String = ""
                Dim objMergePath As GraphicsPath = Ant.MergeShapes(colMergeList, strMerge)
                If objMergePath IsNot Nothing Then
                    ' It was merge-able
                    colMergeShapes.AddRange(colMergeList)
                    colMergesPaths.Add(objMergePath)
                Else
                    ' Unmergeable shapes are still recorded so they get linked and are not
                    ' revisited.
                    colMergeShapes.Add(objShape)
                End If
            End If
        Next
        colInvolvedShapes.AddRange(colMergeShapes)
        Return colMergesPaths
    End Function


    Public Overrides Sub CopyFrom(objOther As Datum, eDepth As CopyDepth, mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        ' objOther must be a Splatter. FillShape and m_bolNewlyCreated are not copied.
        With CType(objOther, Splatter)
            m_ptStart = .m_ptStart
            m_bolPageEdge = .m_bolPageEdge
        End With
    End Sub

    Public Overrides Sub Load(reader As DataReader)
        MyBase.Load(reader)
        ' Read order must mirror Save: base data, then start point, then page-edge flag.
        m_ptStart = reader.ReadPointF
        m_bolPageEdge = reader.ReadBoolean
    End Sub


    Public Overrides Sub Save(writer As DataWriter)
        MyBase.Save(writer)

        writer.Write(m_ptStart)
        writer.Write(m_bolPageEdge)
    End Sub

    Public Overrides Sub UpdateReferencesIDsChanged(mapID As Mapping, objDocument As Document)
        MyBase.UpdateReferencesIDsChanged(mapID, objDocument)
        ' Gets rid of bad links
        If m_colLinks IsNot Nothing Then
            Dim bolFound As Boolean = False
            For Each objLink As Link In m_colLinks
                ' One link whose shape is gone after remapping drops the whole link list, not just
                ' that link; Recalculate rebuilds it.
                If objLink.Shape Is Nothing Then bolFound = True
            Next
            If bolFound Then m_colLinks = Nothing
        End If
    End Sub

    ''' <summary>Establish links of intersection with specified shape returning points</summary>
    Public Overrides Sub CheckIntersectionsWith(objShape As w)
        ' Before the splatter is dynamic the base class works out intersections immediately.
        ' Afterwards it only matters while Complete: each line or Bezier of its own path is passed
        ' to the other shape, which calls back into the two methods below, where a hit just flags
        ' RequiresLinkUpdate. Ants and other splatters are ignored, and any other element type
        ' throws.
        If m_bolNewlyCreated OrElse m_bolPageEdge Then Exit Sub
        If Not IsDynamic Then
            ' Not added yet - want to run in immediate intersection mode
            MyBase.CheckIntersectionsWith(objShape)
        ElseIf objShape.Shape <> w.Shapes.Ant AndAlso objShape.Shape <> w.Shapes.Splatter AndAlso _
        Status = StatusValues.Complete Then
            ' Don't respond to ant path and only need update if not finished it yet
            For Each objE As PathElement In PathElement.WithinPath(m_objPath, True, False)
                Select Case objE.Type
                    Case CInt(PathPointType.Line)
                        objShape.CheckIntersectionsWithLine(Me, objE.Index, 0, objE.Points(0), objE.Points(1), True)
                    Case CInt(PathPointType.Bezier)
                        objShape.CheckIntersectionsWithBezier(Me, objE.Index, objE.Points)
                    Case Else
                        Throw New System.InvalidOperationException
                End Select
            Next
        End If
    End Sub

    ''' <summary>Establish links of intersection with specified shape passing in the relevent bezier</summary>
    Public Overrides Sub CheckIntersectionsWithBezier(objShape As w, intShapeIndex As Integer, Q() As PointF)
        ' Scans the path by the type of the next point: a Line tests points i and i+1 and advances
        ' 1, a Bezier tests the four points from i and advances 3. For types Start, Line, Bezier,
        ' Bezier, Bezier: i=0 tests 0–1, i=1 tests the curve 1–4, then i=4 ends the loop. The
        ' first hit flags an update and stops; nothing is stored.
        If IsDynamic Then
            If objShape.Shape = Shapes.Ant OrElse m_bolNewlyCreated Then Exit Sub
            Dim intPoint As Integer = 0
            With m_objPath
                Dim aptP() As PointF = .PathPoints
                Do While intPoint < aptP.Length - 1
                    ' Masking drops the flag bits, such as the close-subpath flag, so a closing
                    ' point still reads as Line or Bezier.
                    Select Case .PathTypes(intPoint + 1) And CInt(Drawing2D.PathPointType.PathTypeMask)
                        Case Drawing2D.PathPointType.Line
                            Dim colI As List(Of Intersection.BezierParameterPair) = Intersection.Bezier_LineIntersection(Q, aptP(intPoint), aptP(intPoint + 1))
                            If colI IsNot Nothing AndAlso colI.Count > 0 Then
                                Status = StatusValues.RequiresLinkUpdate
                                Exit Sub
                            End If
                            intPoint += 1
                        Case Drawing2D.PathPointType.Bezier
                            ' Now do the compare
                            Dim colI As List(Of Intersection.BezierParameterPair) = Intersection.FatClip(Misc.GetSingleCurve(m_objPath, intPoint), Q)
                            If colI IsNot Nothing AndAlso colI.Count > 0 Then
                                Status = StatusValues.RequiresLinkUpdate
                                Exit Sub
                            End If
                            intPoint += 3
                        Case Else
                            ' An unexpected point type ends the scan without flagging.
                            Exit Sub
                    End Select
                Loop
            End With
        ElseIf Not m_bolPageEdge Then
            ' A page-edge splatter that is not yet dynamic takes no intersections.
            MyBase.CheckIntersectionsWithBezier(objShape, intShapeIndex, Q)
        End If
    End Sub

    ''' <summary>Establish links of intersection with specified shape passing in the relevent line</summary>
    Public Overrides Sub CheckIntersectionsWithLine(objShape As w, intShapeIndex As Integer, sngShapeParameter As Single, ptA As PointF, ptB As PointF, bolIgnoreEnd As Boolean)
        If objShape.Shape = w.Shapes.Ant OrElse m_bolPageEdge Then Exit Sub
        If Not IsDynamic Then
            ' Not added yet - want to run in immediate intersection mode
            MyBase.CheckIntersectionsWithLine(objShape, intShapeIndex, sngShapeParameter, ptA, ptB, bolIgnoreEnd)
        Else
            ' Hits are tested against the stored path and only flag an update; nothing is kept.
            If Not m_bolNewlyCreated AndAlso CheckIntersectionsWithLineUsingPath(objShape, intShapeIndex, sngShapeParameter, ptA, ptB, bolIgnoreEnd, True, m_objPath, 0) Then Status = StatusValues.RequiresLinkUpdate
        End If
    End Sub

    Friend Overrides Sub AddIntersection(objIntersection As Intersection) ' Don't check for start/end hits - poly always this way
        If IsDynamic Then
            If Not m_bolNewlyCreated Then Status = StatusValues.RequiresLinkUpdate
            ' Removing the intersection from the other shape keeps both sides consistent, since
            ' this side never stores it.
            objIntersection.OtherShape(Me).RemoveIntersection(objIntersection)
        ElseIf Not m_bolPageEdge Then
            MyBase.AddIntersection(objIntersection)
        Else
            objIntersection.OtherShape(Me).RemoveIntersection(objIntersection)
        End If
    End Sub

    Public Overrides Sub ApplyTransformation(objTransformation As Transformation)
        MyBase.ApplyTransformation(objTransformation)
        ' The start point goes through the same transformation as the path.
        objTransformation.TransformPoint(m_ptStart)
    End Sub

    Public Overrides Sub DrawHighlight(gr As Canvas, sngScale As Single, sngCoordScale As Single)
        Dim objResources As New w.DrawResources(gr, sngScale, sngCoordScale)
        PrepareHighlight(objResources)
        Try
            Dim sngSize As Single = 1
            If IsDynamic Then
                ' Waving highlight
                Dim intThickness As Integer = CInt(CurrentHighlightColour.G) - HIGHLIGHTCOLOUR2.G
                ' The spot pulses with the highlight colour: a green difference of 30 gives size
                ' 1.5 (a 3-unit circle), 0 gives 0.5. Non-dynamic splatters use 1.
                sngSize = 0.5 + intThickness / 30 ' Thickens the spot
            End If
            gr.Ellipse(New RectangleF(m_ptStart.X - sngSize, m_ptStart.Y - sngSize, sngSize * 2, sngSize * 2), objResources.MainPen, Nothing)
            InternalDraw(gr, objResources)
        Finally
            ' Always paired with PrepareHighlight, even if drawing throws.
            objResources.Dispose()
            ReleaseDraw()
        End Try
    End Sub

    Public Overrides Function GetGrabSpots(sngScale As Single) As System.Collections.Generic.List(Of GrabSpot)
        ' No grabbing once everything set
        If IsDynamic Then Return New List(Of GrabSpot) Else Return MyBase.GetGrabSpots(sngScale)
    End Function

    Public Overrides Function StartGrabMove(objGrab As GrabMovement) As Boolean
        MyBase.StartGrabMove(objGrab)
        ' Snapping is turned off and True is returned whatever the base call returned.
        objGrab.SnapMode = SnapModes.Off
        Return True
    End Function

    ''' <summary>
    ''' Renders the whole page (background, shapes, then pixel layer) into a context bitmap the size
    ''' of the pixel layer, and reads the seed colour there. A scanline fill then compares against
    ''' the context and writes the fill colour into both the context and a copy of the layer. Only
    ''' the layer copy is written back.
    ''' </summary>
    Private Function FloodFill(objPosition As EditableView.ClickPosition) As VerbResult
        Dim objPage As Page = objPosition.Page
        Dim objLayerPixels As Bitmap = objPage.Pixels
        objPage.StartPixelDrawing(objPosition.Transaction)

        Dim intStart As Integer = Environment.TickCount
        Dim intTest As Integer = 0

        ' Main code for finding an edge
        Dim ptZero As Point = Geometry.ToPoint(objPage.PixelCoordinate(objPosition.Exact))
        ' Clicks outside the pixel bitmap are rejected.
        If Not Misc.Bounds(objLayerPixels).Contains(ptZero) Then Return VerbResult.Rejected

        ' Draw a bitmap of the entire page context
        Using bmpContext As New Bitmap(objLayerPixels.Width, objLayerPixels.Height, PixelFormat.Format32bppArgb)
            bmpContext.SetResolution(objLayerPixels.HorizontalResolution, objLayerPixels.VerticalResolution)
            Using gr As Graphics = Graphics.FromImage(bmpContext)
                Using ncan As New NetCanvas(gr, False)
                    ' Page width maps to bitmap width; translating by the bitmap height after
                    ' scaling moves page y from minus height to 0 onto rows 0 to height, when the
                    ' bitmap has the page's aspect ratio.
                    Dim sngZoom As Single = objLayerPixels.Width / objPage.Size.Width
                    gr.ScaleTransform(sngZoom, sngZoom)
                    gr.TranslateTransform(0, objLayerPixels.Height, Drawing2D.MatrixOrder.Append)
                    ' Antialiasing is off so boundaries come out as hard-edged pixels.
                    gr.SmoothingMode = Drawing2D.SmoothingMode.None
                    gr.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel

                    objPage.DrawBackground(ncan, sngZoom, True, False)
                    objPage.DrawShapes(ncan, 1, sngZoom, objPosition.View)
                    ' Resetting the transform draws the pixel layer 1:1 at the origin over the
                    ' rendered shapes.
                    gr.ResetTransform()

                    ' Overdraw with pixel layers
                    gr.DrawImage(objLayerPixels, Point.Empty)
                End Using
                Dim colFill As Color = Color.FromArgb(ParameterValue(Parameters.FirstStyle))
                Dim colTest As Color = bmpContext.GetPixel(ptZero.X, ptZero.Y)

                ' Lock bitmaps
                Dim objDataPixels As BitmapData = objLayerPixels.LockBits(Misc.Bounds(objLayerPixels), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                ' The context buffer uses the same length since both bitmaps share size and
                ' format.
                Dim intLength As Integer = objDataPixels.Stride * objLayerPixels.Height
                Dim aby(intLength - 1) As Byte
                Marshal.Copy(objDataPixels.Scan0, aby, 0, intLength)

                Dim objDataContext As BitmapData = bmpContext.LockBits(Misc.Bounds(bmpContext), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                Dim abyContext(intLength - 1) As Byte
                Marshal.Copy(objDataContext.Scan0, abyContext, 0, intLength)

                ' If the seed pixel is already within tolerance of the fill colour nothing is
                ' done. That check also means filled pixels never match the seed colour again, so
                ' no span is filled twice.
                If Compatible(abyContext, objDataContext.Stride, colFill, ptZero.X, ptZero.Y) Then
                    ' Pixel already that fill colour
                    objLayerPixels.UnlockBits(objDataPixels)
                    Return VerbResult.Destroyed
                End If

                Dim colPending As New Queue(Of PendingFill)
                ' The seed span is one pixel; a FromY of MaxValue matches no row, so both
                ' neighbouring rows are scanned in full.
                colPending.Enqueue(New PendingFill With {.X1 = ptZero.X, .X2 = ptZero.X, .Y = ptZero.Y, .FromY = Integer.MaxValue})
                Do While colPending.Count > 0
                    intTest += 1
                    Dim objFill As PendingFill = colPending.Dequeue
                    Dim pX1 As Integer = objFill.X1
                    Do While pX1 <= objFill.X2
                        ' Find left hand end
                        Dim pX2 As Integer = pX1
                        ' Extends left to column 0 while both this pixel and its left neighbour
                        ' match, so a start on a boundary pixel does not step past it.
                        Do While pX2 > 0 AndAlso Compatible(abyContext, objDataContext.Stride, colTest, pX2, objFill.Y) AndAlso Compatible(abyContext, objDataContext.Stride, colTest, pX2 - 1, objFill.Y)
                            pX2 -= 1
                        Loop
                        ' Skips boundary pixels inside the requested span; running past X2 means
                        ' the rest of the span has nothing to fill.
                        Do While pX2 <= objFill.X2 AndAlso Not Compatible(abyContext, objDataContext.Stride, colTest, pX2, objFill.Y)
                            pX2 += 1
                        Loop
                        If pX2 > objFill.X2 Then
                            ' No more fill in nest
                            pX1 = Integer.MaxValue
                        Else
                            ' pX2 ON non-fill pixel
                            Dim pX3 As Integer = Math.Max(pX1, pX2)
                            ' Find right hand end
                            Do While pX3 < bmpContext.Width - 1 AndAlso Compatible(abyContext, objDataContext.Stride, colTest, pX3 + 1, objFill.Y)
                                pX3 += 1
                            Loop

                            ' Pixels in byte array
                            Dim pAddress As Integer = objDataContext.Stride * objFill.Y + pX2 * 4
                            For pX As Integer = pX2 To pX3
                                abyContext(pAddress) = colFill.B
                                abyContext(pAddress + 1) = colFill.G
                                abyContext(pAddress + 2) = colFill.R
                                abyContext(pAddress + 3) = colFill.A
                                aby(pAddress) = colFill.B
                                aby(pAddress + 1) = colFill.G
                                aby(pAddress + 2) = colFill.R
                                aby(pAddress + 3) = colFill.A
                                pAddress += 4
                            Next

                            ' Column pX3+1 is either non-matching or past the edge, so scanning
                            ' resumes one beyond it.
                            pX1 = pX3 + 2
                            ' Visits row Y+1 then Y-1; rows outside the bitmap are skipped.
                            For pY2 As Integer = objFill.Y + 1 To objFill.Y - 1 Step -2
                                If pY2 < 0 Or pY2 >= objLayerPixels.Height Then Continue For
                                Dim intX1 As Integer = Math.Min(pX2, objFill.X1)
                                Dim intX2 As Integer = Math.Max(pX3, objFill.X2)
                                ' For the row this span came from, only parts beyond the parent's
                                ' covered range are queued. With the parent range 5..20 and a fill
                                ' of 3..25, the spans 3..4 and 21..25 go back; the other row gets
                                ' all of 3..25.
                                If pY2 <> objFill.FromY Then
                                    ' Add event scanning in other direction
                                    colPending.Enqueue(New PendingFill With {.X1 = pX2, .X2 = pX3, .Y = pY2, .FromX1 = intX1, .FromX2 = intX2, .FromY = objFill.Y})
                                Else
                                    If pX2 < objFill.FromX1 Then
                                        colPending.Enqueue(New PendingFill With {.X1 = pX2, .X2 = objFill.FromX1 - 1, .Y = pY2, .FromX1 = intX1, .FromX2 = intX2, .FromY = objFill.Y})
                                    End If
                                    If pX3 > objFill.FromX2 Then
                                        colPending.Enqueue(New PendingFill With {.X1 = objFill.FromX2 + 1, .X2 = pX3, .Y = pY2, .FromX1 = intX1, .FromX2 = intX2, .FromY = objFill.Y})
                                    End If
                                End If

                            Next
                        End If
                    Loop
                Loop

                Marshal.Copy(aby, 0, objDataPixels.Scan0, intLength)
                objLayerPixels.UnlockBits(objDataPixels)
            End Using
        End Using
        objPage.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, objPage.Bounds)
        Return VerbResult.Substitute
    End Function

    Private Function Compatible(colTest As Byte(), intStride As Integer, colReplace As Color, X As Integer, Y As Integer) As Boolean
        ' No bounds check; callers keep X and Y inside the bitmap.
        Dim intAddress As Integer = X * 4 + Y * intStride
        ' Sum of absolute R, G, B differences below 20, alpha ignored: (100,100,100) against
        ' (105,110,102) gives 17, which matches.
        Return Math.Abs(CInt(colTest(intAddress + 2)) - colReplace.R) + Math.Abs(CInt(colTest(intAddress + 1)) - colReplace.G) + Math.Abs(CInt(colTest(intAddress)) - colReplace.B) < 20
    End Function

    Public Overrides Function Spawn() As w
        ' Too complex a shape for movement effect
        Return Nothing
    End Function

    ''' <summary>
    ''' Queued work: columns X1..X2 of row Y, the parent row FromY (MaxValue for the seed), and
    ''' FromX1..FromX2, the range already covered on that parent row.
    ''' </summary>
    Private Structure PendingFill
        Public X1 As Integer
        Public X2 As Integer
        Public Y As Integer
        Public FromX1 As Integer
        Public FromX2 As Integer
        Public FromY As Integer
    End Structure
End Class
