' Builds a jigsaw puzzle document from an image the user picks, cuts it into pieces and defines
' how those pieces snap and link once they are on the page. Create runs in a fixed order. It
' places the vertical cuts first, because the horizontal cuts need their coordinates. The vertical
' cuts then copy their crossing points from the finished horizontal cuts. Next every Edge gets its
' curved tab, and finally the grid is walked to assemble each piece from four sides and crop the
' image to its outline. StartCreate scales the pieces onto an A4 page in one transaction and can
' shuffle them. Each Piece keeps four grid-keyed sockets, and neighbours whose sockets coincide
' get Intersection links, which ExpandSelection follows.
Imports ScalableGraphic = Splash.Shape
Imports System.Drawing.Drawing2D

Public Class Jigsaw

Public Const MAXIMUMPIECES As Integer = 200
  ''' <summary>
  ''' Horizontal cuts, one per interior row boundary (row count minus one), appended by Create.
  ''' </summary>
  Private ReadOnly Lines As New List(Of CutLine)
  ''' <summary>
  ''' Vertical cuts, one per interior column boundary (column count minus one), appended by Create
  ''' before any horizontal cut is built.
  ''' </summary>
  Private ReadOnly Columns As New List(Of CutLine)
  ''' <summary>
  ''' Source image size in pixels, set by Create; VerticalAt and HorizontalAt return it for the
  ''' right and bottom borders.
  ''' </summary>
  Private Width As Integer
  Private Height As Integer
  ''' <summary>
  ''' Divisor that caps tab size relative to piece size: 200x200 pixel pieces give a cap of 40, and
  ''' an edge only 60 long is capped again at 12 in Edge.Complete.
  ''' </summary>
  Private Const ZRATIO As Single = 5.0!
  ''' <summary>
  ''' One generator shared by Edge, Variation and Chance, so every random choice in a build draws
  ''' from the same sequence.
  ''' </summary>
  Private Shared ReadOnly g_Random As New Random

  ''' <summary>
  ''' Only StartCreate makes instances, and it uses each one for a single Create, because Lines and
  ''' Columns are appended to and never cleared.
  ''' </summary>
  Private Sub New()
  End Sub

#Region "Static Jigsaw creation method"

  ''' <summary>
  ''' Creates a jigsaw puzzle from an image selected by the user
  ''' </summary>
  ''' <returns>The newly-created Document</returns>
  Public Shared Function StartCreate() As Document
    ' Get an image
    Dim strFilename As String = FileDialog.ShowOpen(FileDialog.Context.Image, "[Filter_Image1]", "")
    ' An empty name means the dialog was cancelled.
    If strFilename = "" Then Return Nothing
    ' The original is disposed when this block ends; that is fine because each piece gets its own
    ' new cropped Bitmap in Finish, built while the original is still open.
    Using objOriginal As Image = Image.FromFile(strFilename)
      Dim objForm As New frmJigsaw
      If objForm.Display(objOriginal) <> DialogResult.OK Then Return Nothing
      Dim objPieces As List(Of ConstructionPiece) = (New Jigsaw).Create(objForm.Columns, objForm.Lines, CType(objOriginal, Bitmap))

      ' Both orientations start as A4 minus a fixed border and footer; the orientation with the
      ' wider fitted result is chosen below, so the image is placed as large as the page allows.
      Const border As Integer = 44, footer As Integer = 37
      Dim BOUNDSPORTRAIT As Size = Page.A4.ToSize - New Size(border, footer)
      Dim BOUNDSLANDSCAPE As Size = Geometry.Flip(Page.A4).ToSize - New Size(border, footer)
      Call GUIUtilities.CalcDestSize(objOriginal.Size, BOUNDSPORTRAIT, 1.0!)
      Call GUIUtilities.CalcDestSize(objOriginal.Size, BOUNDSLANDSCAPE, 1.0!)

      Dim objDocument As New Document(False)  ' Empty piece list
      objDocument.ActivityID = Activities.JigsawID
      Dim objPage As Page = objDocument(0)
      objPage.Paper = Paper.CreateNew(Paper.Papers.Plain, objPage.Paper)
      objDocument.SnapMode = ScalableGraphic.SnapModes.Shape

      Dim BOUNDS As SizeF
      If BOUNDSPORTRAIT.Width > BOUNDSLANDSCAPE.Width Then
        BOUNDS = BOUNDSPORTRAIT
        objPage.SetSize(Page.A4, 7.0!)
      Else
        BOUNDS = BOUNDSLANDSCAPE
        objPage.SetSize(Geometry.Flip(Page.A4), 7.0!)
      End If
      ' Scales source pixels to the chosen bounds, then moves by minus the page height. Because
      ' Append applies the move after the scale, the offset is in page units, not pixels.
      Dim objTransform As New Matrix
      objTransform.Scale(BOUNDS.Width / objOriginal.Width, BOUNDS.Height / objOriginal.Height)
      objTransform.Translate(0, -objPage.Size.Height, MatrixOrder.Append)
      ' Every piece's creation goes into this one transaction, which is stored only after any
      ' shuffling, so the stored state holds the final positions.
      Dim objTransaction As New Transaction
      For Each objPiece As ConstructionPiece In objPieces
        objPiece.ApplyTransformation(objTransform)
        objTransaction.Create(objPiece)
        objPage.AddNew(objPiece, objTransaction)
      Next

      ' Preserve the (transformed) piece coordinates in case the user wants a random layout
      If objForm.Shuffle Then
        ' Grid locations are captured in construction order before sorting, so each one can be
        ' handed to a different piece afterwards.
        Dim arrStartLocation(objPieces.Count - 1) As PointF
        For K As Integer = 0 To objPieces.Count - 1
          arrStartLocation(K) = objPieces(K).Bounds.Location
          ' A random key per piece; Sort uses CompareTo on these keys, so the sorted order is a
          ' random permutation. Equal keys simply leave their relative order unspecified.
          objPieces(K).Random = g_Random.Next
        Next
        ' For example, pieces A, B, C at locations a, b, c may sort to C, A, B. Then C is moved to
        ' a, A to b and B to c. Only the top-left corners of the bounds are matched, so pieces
        ' with different tab bulges do not line up exactly.
        objPieces.Sort()  ' Random order
        For K As Integer = 0 To objPieces.Count - 1
          objTransform.Reset()
          objTransform.Translate(CSng(arrStartLocation(K).X - objPieces(K).Bounds.Location.X), _
                                 CSng(arrStartLocation(K).Y - objPieces(K).Bounds.Location.Y))  ' Move to the grid position of another piece
          objPieces(K).ApplyTransformation(objTransform)
          ' After the move a piece's sockets no longer meet its grid neighbours, so any links
          ' recorded between pieces are cleared.
          objPieces(K).DeleteIntersections()
        Next
      End If
      Call Misc.AM.StoreNewTransaction(objTransaction, False)
      Return objDocument
    End Using
  End Function

#End Region

#Region "Local Support Structures"

  ''' <summary>
  ''' One side shared by two adjacent pieces: 16 points forming five cubic Bezier segments (3×5+1
  ''' points). Segment 0-3 is a flat lead-in, 3-6 the tab neck, 6-9 the tab head, 9-12 the neck back
  ''' down, and 12-15 the flat lead-out.
  ''' </summary>
  Private Class Edge
    Public Const LAST As Integer = 15
    Private Const STARTNOBBLE As Integer = 3
    Private Const ENDNOBBLE As Integer = 12
    Private Const FIRSTNOBBLE As Integer = 6
    Private Const SECONDNOBBLE As Integer = 9
    Public ReadOnly Points(LAST) As PointF
    ''' <summary>
    ''' The side the tab bulges toward; Next(10) yields 0 to 9, so each direction has an even
    ''' chance.
    ''' </summary>
    Public ReadOnly NobbleDirection As Integer
    Public ReadOnly Vertical As Boolean
    ''' <summary>
    ''' Midpoint of the tab head, set by Complete; it stays empty until Complete runs.
    ''' </summary>
    Public Socket As PointF

    ''' <summary>
    ''' Only the end points are set here; Complete must run before Points or Socket is used as a
    ''' shape.
    ''' </summary>
    Public Sub New(ByVal bolVertical As Boolean, ByVal ptStart As PointF, ByVal ptEnd As PointF)
      NobbleDirection = If(g_Random.Next(10) >= 5, 1, -1)  ' Either 1 or -1
      Vertical = bolVertical
      Points(0) = ptStart
      Points(LAST) = ptEnd
    End Sub

    ''' <summary>
    ''' Z arrives as the puzzle-wide cap from Create and is reduced per edge. The whole tab is laid
    ''' out from the edge vector and a perpendicular of length Z on the NobbleDirection side.
    ''' </summary>
    Public Sub Complete(ByVal Z As Single)
      ' Set the upper limit of the drastic coefficient to a fifth of the distance between
      ' the start and end points.  This will keep the shape the same for all
      ' longitudinal cuts across a grid.
      Dim szVector As SizeF = Geometry.VectorTo(Points(0), Points(LAST))
      ' Example: Z = 16 on an edge 60 long gives Min(16, 12) = 12, so edges shortened by jitter
      ' get proportionally smaller tabs.
      Z = Math.Min(Z, Geometry.Length(szVector) / ZRATIO)

      ' Create a base coefficient and restrict the coefficients to normal proportions.
      Dim sngBaseCoefficient As Single = Variation(0.2!)   ' Slight random change to shape
      ' The smaller the absolute variation the higher the nobble.
      Z *= Variation(CSng(0.75 - Math.Abs(sngBaseCoefficient) * 0.4), CSng(1.05 - Math.Abs(sngBaseCoefficient)))

      Dim szPerpendicular As SizeF = Geometry.ChangeLength(Geometry.Perpendicular(szVector, NobbleDirection), Z)
      ' Offset of the tab from the edge midpoint: up to ±Z/2 along the edge plus the base
      ' coefficient times the perpendicular sideways.
      Dim szNobbleCentre As SizeF = Geometry.ChangeLength(szVector, Variation(Z / 2!)) + _
                                    Geometry.MultiplyBy(szPerpendicular, sngBaseCoefficient)  ' Distorted towards one end
      ' Keeps only one axis component of the perpendicular: the vertical component for vertical
      ' edges and the horizontal one for horizontal edges. Points 1 and 14 are nudged by a tenth
      ' of this.
      Dim szNobbleSide As SizeF = szPerpendicular : If Vertical Then szNobbleSide.Width = 0 Else szNobbleSide.Height = 0

      ' Base coefficient and drastic should keep the four points in nice nobble positions.
      Dim szNobbleEnds As SizeF = Geometry.ChangeLength(szVector, Z / 2!)

      ' The start and end points of the nobble
      Points(STARTNOBBLE) = Geometry.MidPoint(Points(0), Points(LAST)) - szNobbleEnds + szNobbleCentre
      ' Set the ends of the line flush
      Points(1) = Points(0) + Geometry.MultiplyBy(szNobbleSide, 0.1!)
      Points(ENDNOBBLE) = Geometry.MidPoint(Points(0), Points(LAST)) + szNobbleEnds + szNobbleCentre
      ' Do the same at the other end of the line
      Points(LAST - 1) = Points(LAST) - Geometry.MultiplyBy(szNobbleSide, 0.1!)

      ' Need to set the bezier bulges, to preserve the shape
      Dim sngAdjustment As Single = Variation(0.75!, 1.75!) ' Width of up-bulges (random)
      ' There is a 90 degree drop from direction-of-end-line to perpendicular to nobble side.
      ' Find a compromise by going 45 degrees plus the normal extra bulge.
      Dim szBulgeVector As SizeF = Geometry.MultiplyBy(szNobbleEnds, CSng(0.25 * sngAdjustment)) + Geometry.MultiplyBy(szPerpendicular, 0.1! * sngAdjustment)
      ' The control points on each side of point 3 lie on one line through it (factors -1 and
      ' +2.5), which keeps the curve's direction continuous at that join.
      Points(STARTNOBBLE - 1) = Points(STARTNOBBLE) - Geometry.MultiplyBy(szBulgeVector, 1.0!)
      Points(STARTNOBBLE + 1) = Points(STARTNOBBLE) + Geometry.MultiplyBy(szBulgeVector, 2.5!)
      ' A 135 degree vector is needed for the second bulge
      szBulgeVector = Geometry.MultiplyBy(szPerpendicular, CSng(0.1 * sngAdjustment)) - _
                      Geometry.MultiplyBy(szNobbleEnds, 0.25! * sngAdjustment)
      ' The mirrored vector does the same for point 12, with its control points 11 and 13
      ' collinear through it.
      Points(ENDNOBBLE + 1) = Points(ENDNOBBLE) - Geometry.MultiplyBy(szBulgeVector, 1.0!)
      Points(ENDNOBBLE - 1) = Points(ENDNOBBLE) + Geometry.MultiplyBy(szBulgeVector, 2.5!)

      ' Along the central nobble axis
      Dim szRandomVariation As SizeF = Geometry.MultiplyBy(szVector, Variation(0.03!, 0.07!))
      Dim szVariation1 As SizeF = If(Chance(0.5!), Geometry.MultiplyBy(szVector, Variation(0.025!)), SizeF.Empty)
      ' The head points sit a full perpendicular out from the base points. Pulling point 6 back
      ' and point 9 forward by the same along-edge amount makes the head wider than the neck; the
      ' optional shift moves both the same way.
      Points(FIRSTNOBBLE) = Points(STARTNOBBLE) + szPerpendicular - szRandomVariation + szVariation1
      ' Control points 5 and 7 lie on the perpendicular through point 6, on opposite sides, so the
      ' neck joins the head smoothly. Points 8 and 10 do the same through point 9.
      Points(FIRSTNOBBLE - 1) = Points(FIRSTNOBBLE) - Geometry.MultiplyBy(szPerpendicular, 0.5!)
      Points(SECONDNOBBLE) = Points(ENDNOBBLE) + szPerpendicular + szRandomVariation + szVariation1
      Points(SECONDNOBBLE + 1) = Points(SECONDNOBBLE) - Geometry.MultiplyBy(szPerpendicular, 0.5!)

      Dim sngAranVariableCoefficient As Single = Variation(0.5!, 1.0!)
      Points(FIRSTNOBBLE + 1) = Points(FIRSTNOBBLE) + Geometry.MultiplyBy(szPerpendicular, sngAranVariableCoefficient)
      ' Half the time the second head control is re-rolled, so the two halves of the head bulge
      ' differently.
      If Chance(0.5!) Then sngAranVariableCoefficient = Variation(0.5!, 1.0!)
      Points(SECONDNOBBLE - 1) = Points(SECONDNOBBLE) + Geometry.MultiplyBy(szPerpendicular, sngAranVariableCoefficient)

      ' Record the middle of the nobble; used as the snapping socket for the pieces on either side.
      Me.Socket = Geometry.MidPoint(Points(FIRSTNOBBLE), Points(SECONDNOBBLE))
    End Sub

  End Class

  ''' <summary>
  ''' One straight-ish cut right across the picture, holding one Edge per piece boundary along it.
  ''' Coordinate is the nominal x of a vertical cut or y of a horizontal cut; jittered junctions may
  ''' stray from it.
  ''' </summary>
  Private Class CutLine
    Private m_colEdges() As Edge
    Public ReadOnly Coordinate As Single

    Public Sub New(ByVal sngTransverseCoordinate As Single)
      Coordinate = sngTransverseCoordinate
    End Sub

    ''' <summary>
    ''' Edges run left to right, and each edge's end is reused as the next edge's start, so the cut
    ''' is continuous. Interior junctions start at a vertical cut's x, and each axis is jittered
    ''' with 40% chance by up to ±5% of the mean width. For example, width 1000 with 4 pieces gives
    ''' up to ±12.5.
    ''' </summary>
    Public Sub CreateHorizontalCuts(ByVal intPieces As Integer, ByVal colVertical As List(Of CutLine), ByVal sngTotalLength As Single)
      ReDim m_colEdges(intPieces - 1)

      Dim sngWidth As Single = sngTotalLength / intPieces
      Dim ptEnd As PointF
      For intIndex As Integer = 0 To intPieces - 1
        Dim ptStart As PointF = If(intIndex = 0, New PointF(0.0!, Coordinate), ptEnd)
        If intIndex < intPieces - 1 Then
          ptEnd = New PointF(colVertical(intIndex).Coordinate, Coordinate)
          If Chance(0.4!) Then ptEnd.X += Variation(sngWidth * 0.05!)
          If Chance(0.4!) Then ptEnd.Y += Variation(sngWidth * 0.05!)
        Else
          ptEnd = New PointF(sngTotalLength, Coordinate)
        End If
        m_colEdges(intIndex) = New Edge(False, ptStart, ptEnd)
      Next
    End Sub

    ''' <summary>
    ''' Crossing points are read from the horizontal cuts, taking the last point of the edge just
    ''' left of this vertical cut, so both cuts meet at exactly the same jittered point. The
    ''' horizontal cuts must therefore exist first. Only the top and bottom ends are fresh points on
    ''' the border.
    ''' </summary>
    Public Sub CopyCoordinatesFromTransverse(ByVal intPieces As Integer, ByVal colHorizontal As List(Of CutLine), ByVal intMyIndex As Integer, ByVal sngTotalLength As Single)
      ReDim m_colEdges(intPieces - 1)

      For intIndex As Integer = 0 To intPieces - 1
        Dim ptStart As PointF = If(intIndex > 0, colHorizontal(intIndex - 1)(intMyIndex).Points(Edge.LAST), New PointF(Coordinate, 0.0!))
        Dim ptEnd As PointF = If(intIndex < intPieces - 1, colHorizontal(intIndex)(intMyIndex).Points(Edge.LAST), New PointF(Coordinate, sngTotalLength))
        m_colEdges(intIndex) = New Edge(True, ptStart, ptEnd)
      Next
    End Sub

    Public Sub Complete(ByVal colCuts As List(Of CutLine), ByVal Z As Single)
      ' The crossing cuts must number one fewer than this cut's edges; a horizontal cut with 4
      ' edges needs 3 vertical cuts, and any mismatch throws.
      If colCuts.Count <> m_colEdges.Length - 1 Then Throw New ArgumentException

      ' Build all edges
      For Each objEdge As Edge In m_colEdges
        objEdge.Complete(Z)
      Next
    End Sub

    ''' <summary>
    ''' Default property, so cut(i) returns the i-th edge, counted left to right or top to bottom.
    ''' </summary>
    Default Public ReadOnly Property GetEdge(ByVal intIndex As Integer) As Edge
      Get
        Return m_colEdges(intIndex)
      End Get
    End Property
  End Class

#End Region

#Region "Jigsaw Piece"

  ''' <summary>
  ''' A placed piece: the inherited outline path, a cropped image, and four sockets in the order top
  ''' (0), right (1), bottom (2), left (3). A border side has an empty socket and never snaps.
  ''' </summary>
  Public Class Piece : Inherits PolyPath

    Protected m_img As MemoryImage
    Protected m_aSockets(3) As PointF
    ''' <summary>
    ''' Grid column and row of the piece; they are stored as bytes, which is why Finish rejects
    ''' indices above 255.
    ''' </summary>
    Protected XIndex As Byte
    Protected YIndex As Byte

    ' Location before layout was shuffled
    Protected m_ptOriginal As PointF

    Public Overrides ReadOnly Property Shape() As ScalableGraphic.Shapes
      Get
        Return ScalableGraphic.Shapes.JigsawPiece
      End Get
    End Property

    Public Overrides ReadOnly Property Allows() As ScalableGraphic.AllowedActions
      Get
        Return ScalableGraphic.AllowedActions.TransformMove
      End Get
    End Property

    Public Overrides ReadOnly Property LabelMode() As ScalableGraphic.LabelModes
      Get
        Return ScalableGraphic.LabelModes.NotSupported
      End Get
    End Property

    ' Display info about the jigsaw piece
    Public Overrides Function DoubleClickText() As String
      Return Strings.Item("Jigsaw_Cheat", False)
    End Function

    Public Overrides Sub DoDoubleClick(ByVal objView As EditableView, ByVal eSource As EditableView.ClickPosition.Sources)
      ' Column and row are shown 1-based.
      MsgBox(Strings.Item("Jigsaw_Answer", False).Replace("%0", (XIndex + 1).ToString).Replace("%1", (YIndex + 1).ToString))
    End Sub

    ''' <summary>
    ''' The read order must match Save exactly: base data, image, four sockets, column, row,
    ''' original location.
    ''' </summary>
    Public Overrides Sub Load(ByVal reader As DataReader)
      MyBase.Load(reader)
      m_img = New MemoryImage(reader)
      For intEdge As Integer = 0 To 3
        m_aSockets(intEdge) = reader.ReadPointF
      Next
      XIndex = reader.ReadByte
      YIndex = reader.ReadByte
      m_ptOriginal = reader.ReadPointF
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
      MyBase.Save(writer)
      m_img.Save(writer)
      For intEdge As Integer = 0 To 3
        writer.Write(m_aSockets(intEdge))
      Next
      writer.WriteByte(XIndex)
      writer.WriteByte(YIndex)
      writer.Write(m_ptOriginal)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As Datum.CopyDepth, ByVal mapID As Mapping)
      MyBase.CopyFrom(objOther, eDepth, mapID)
      With DirectCast(objOther, Piece)
        m_img = .m_img
        For intEdge As Integer = 0 To 3
          m_aSockets(intEdge) = .m_aSockets(intEdge)
        Next
        XIndex = .XIndex
        YIndex = .YIndex
        ' The pre-shuffle location is copied only at depth 1 or more; the image, sockets and grid
        ' indices are always taken.
        If eDepth >= 1 Then m_ptOriginal = .m_ptOriginal
      End With
    End Sub

    ' Draw line around edge of piece
    Protected Overrides Sub PrepareDraw(ByVal objResources As DrawResources)
      Me.DefaultPrepareLineDraw(objResources)
    End Sub

    ' JigsawPiece cannot have a shadow
    Protected Overrides Function PrepareShadow(ByVal objResources As DrawResources) As Boolean
      Return False  ' don't draw
    End Function

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
      ' The image is skipped when fill is fully transparent, and in wireframe mode unless the
      ' buffer is NotApplicable. Full opacity draws directly; anything else uses alpha image
      ' attributes.
      If objResources.FillAlpha > 0 Then
        If Not Lined.WireFrame OrElse objResources.Buffer = StaticView.InvalidationBuffer.NotApplicable Then
          If objResources.FillAlpha = 255 Then
            gr.DrawImage(m_img, Bounds)
          Else
            gr.DrawImage(m_img, Bounds, GUIUtilities.GetImageAttrForAlpha(objResources.FillAlpha))
          End If
        End If
      End If
      ' The base outline is drawn only for real invalidation buffers, never for NotApplicable.
      If objResources.Buffer <> StaticView.InvalidationBuffer.NotApplicable Then MyBase.InternalDraw(gr, objResources)
    End Sub

    Public Overrides Sub Diagnostic(ByVal output As System.Text.StringBuilder)
      MyBase.Diagnostic(output)
    End Sub

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
      ' Always treat the piece as filled
      Return MyBase.HitTestDetailed(ptClick, sngScale, True)
    End Function

    ' Transform the anchor points after applying the base transform.
    Public Overrides Sub ApplyTransformation(ByVal objTransformation As Transformation)
      MyBase.ApplyTransformation(objTransformation)
      For intEdge As Integer = 0 To 3
        ' Empty sockets are left alone, so border sides stay marked as empty after a move.
        If Not m_aSockets(intEdge).IsEmpty Then objTransformation.TransformPoint(m_aSockets(intEdge))
      Next
    End Sub

    ' Return the four sockets which snap when moving
    Public Overrides Function GetPointsWhichSnapWhenMoving() As List(Of UserSocket)
      Dim colItems As New List(Of UserSocket)
      For intIndex As Integer = 0 To 3
        If Not m_aSockets(intIndex).IsEmpty Then
          Dim objFloat As UserSocket = UserSocket.CreateForPoint(m_aSockets(intIndex))
          objFloat.Options = UserSocket.OptionsEnum.ShapeSnap Or UserSocket.OptionsEnum.Explicit
          ' Top and right sockets get EdgeSnap, bottom and left get EdgeSnapOpposite; the
          ' classification limits which sockets may meet.
          If intIndex <= 1 Then
            objFloat.Options += UserSocket.OptionsEnum.EdgeSnap
          Else
            objFloat.Options += UserSocket.OptionsEnum.EdgeSnapOpposite
          End If
          objFloat.Classification = SocketClass(intIndex)
          colItems.Add(objFloat)
        End If
      Next
      Return colItems
    End Function

    Public Overrides Function GenerateTargets(ByVal objFloat As UserSocket) As List(Of Target)
      ' Only explicit shape-snap floats are handled here. They target just the sockets of this
      ' piece whose class matches the float's, so a piece can drop only onto the side it really
      ' borders.
      If (objFloat.Options And UserSocket.OptionsEnum.Explicit) = UserSocket.OptionsEnum.Explicit AndAlso (objFloat.Options And UserSocket.OptionsEnum.ShapeSnap) = UserSocket.OptionsEnum.ShapeSnap Then
        ' Match only against similar sides
        Dim colTargets As New List(Of Target)
        For intIndex As Integer = 0 To 3
          If Not m_aSockets(intIndex).IsEmpty Then
            Dim strThisClass As String = SocketClass(intIndex)
            If objFloat.Classification = strThisClass Then
              colTargets.Add(New Target(Me, m_aSockets(intIndex), Target.Types.Vertex, objFloat, Target.Priorities.Standard, CSng(Math.PI / 2), -1))  ' Socket
            End If
          End If
        Next
        Return colTargets
      Else
        Return MyBase.GenerateTargets(objFloat)
      End If
    End Function

    ' Return the correct classification for one of the four snap points.
    ' Pieces will only be dropped if they have a matching side with their neighbours
    Private Function SocketClass(ByVal intIndex As Integer) As String
      Select Case intIndex
        Case 0 : Return "H_" & XIndex.ToString & "_" & YIndex.ToString
        Case 1 : Return "V_" & (XIndex + 1).ToString & "_" & YIndex.ToString
        Case 2 : Return "H_" & XIndex.ToString & "_" & (YIndex + 1).ToString
        Case 3 : Return "V_" & XIndex.ToString & "_" & YIndex.ToString
        Case Else : Throw New ArgumentException
      End Select
    End Function

    Public Overrides Sub CheckIntersectionsWith(ByVal objShape As ScalableGraphic)
      If objShape.Shape = ScalableGraphic.Shapes.JigsawPiece Then
        ' Only link between horizontal or vertical neighbours, but not diagonal
        With DirectCast(objShape, Piece)
          Dim X As Integer = CInt(.XIndex) - CInt(Me.XIndex)
          Dim Y As Integer = CInt(.YIndex) - CInt(Me.YIndex)
          ' A sum of absolute offsets equal to 1 admits only the four direct neighbours; diagonal
          ' pieces and the piece itself are excluded.
          If Math.Abs(X) + Math.Abs(Y) = 1 Then
            ' Have found a horizontal or vertical neighbour.
            Dim intMyIndex As Integer = SocketIndexFromOffset(X, Y)
            Dim intOtherIndex As Integer = SocketIndexFromOffset(-X, -Y)
            If Geometry.ApproxEqual(Me.m_aSockets(intMyIndex), .m_aSockets(intOtherIndex)) Then
              Dim objIntersection As New Intersection(Me.m_aSockets(intMyIndex), Me, intMyIndex, 0.0!, objShape, intOtherIndex, 0.0!, 1.0!)
              Me.m_colIntersections.Add(objIntersection)
              objShape.AddIntersection(objIntersection)
            End If
          End If
        End With
      End If
      MyBase.CheckIntersectionsWith(objShape)
    End Sub

    ''' <summary>
    ''' Meant only for unit offsets: +X maps to right (1), -X to left (3), -Y to top (0), and
    ''' anything else, meaning +Y, to bottom (2).
    ''' </summary>
    Private Shared Function SocketIndexFromOffset(ByVal X As Integer, ByVal Y As Integer) As Integer
      If X = 1 Then Return 1
      If X = -1 Then Return 3
      If Y = -1 Then Return 0
      Return 2
    End Function

    Public Sub ExpandSelection(ByVal objPage As Page)
      ' Selects all pieces connected to this one.  Could be slow for large jigsaws (eg 150 pieces etc)
      Dim colSelected As New HashSet(Of ScalableGraphic)  ' Prevents circular loops
      Call AddConnectedPieces(colSelected)
      Dim colItems As New List(Of ScalableGraphic)
      colItems.AddRange(colSelected)
      ' If the connected group is already exactly the current selection (same count and every
      ' member selected), nothing changes.
      If colItems.Count = objPage.SelectedCount Then
        Dim colCurrent As List(Of ScalableGraphic) = objPage.SelectedShapes
        If Not colItems.Any(Function(objSelected As ScalableGraphic) Not colCurrent.Contains(objSelected)) Then Exit Sub
      End If
      objPage.SelectOnly(colItems)
    End Sub

    ' Recurse for connected jigsaw pieces
    Private Sub AddConnectedPieces(ByVal colSelected As HashSet(Of ScalableGraphic))
      colSelected.Add(Me)
      For Each objInts As Intersection In m_colIntersections
        Dim objOtherShape As ScalableGraphic = objInts.OtherShape(Me)
        If objOtherShape.Shape = ScalableGraphic.Shapes.JigsawPiece AndAlso Not colSelected.Contains(objOtherShape) Then
          DirectCast(objOtherShape, Piece).AddConnectedPieces(colSelected)
        End If
      Next
    End Sub

    ''' <summary>
    ''' These empty overrides give pieces no curve, line or self intersections; only the socket
    ''' links made in CheckIntersectionsWith connect them.
    ''' </summary>
    Public Overrides Sub CheckIntersectionsWithBezier(ByVal objShape As ScalableGraphic, ByVal intShapeIndex As Integer, ByVal q() As PointF)
    End Sub
    Public Overrides Sub CheckIntersectionsWithLine(ByVal objShape As ScalableGraphic, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEnd As Boolean)
    End Sub
    Public Overrides Sub CheckIntersectionsWithSelf()
    End Sub

  End Class

#End Region

#Region "Construction Piece"

  ' ConstructionPiece is the class used during the construction phase for pieces in the puzzle.
  Private Class ConstructionPiece : Inherits Piece : Implements System.IComparable(Of Jigsaw.ConstructionPiece)
    Private m_intIndex As Integer = 0
    Public Random As Integer

    Public Sub New()
      MyBase.New()
      m_objPath = New Drawing2D.GraphicsPath
    End Sub

    Public Sub AddLine(ByVal ptA As PointF, ByVal ptB As PointF)
      m_objPath.AddLine(ptA, ptB)
      ' A straight border side leaves its socket empty, so nothing snaps there.
      m_aSockets(m_intIndex) = PointF.Empty
      m_intIndex += 1
    End Sub

    ''' <summary>
    ''' Each Edge is shared by two pieces. Bottom and left sides are added reversed so the outline
    ''' runs as one continuous loop. The points are cloned first so the neighbour that uses the edge
    ''' forward still sees the original order.
    ''' </summary>
    Public Sub AddEdge(ByVal objEdge As Edge, Optional ByVal bolReverse As Boolean = False)
      Dim arrPoints() As PointF = objEdge.Points
      If bolReverse Then
        arrPoints = DirectCast(arrPoints.Clone, PointF())
        Array.Reverse(arrPoints)
      End If
      m_objPath.AddBeziers(arrPoints)
      m_aSockets(m_intIndex) = objEdge.Socket
      m_intIndex += 1
    End Sub

    ''' <summary>
    ''' Crops the source to the outline's bounding box, clipped by the outline. For example, bounds
    ''' (240,180,130,110) give a 130x110 bitmap and a clip path moved by (-240,-180), so only pixels
    ''' inside the piece are copied and the rest stays transparent.
    ''' </summary>
    Public Sub Finish(ByVal imgOriginal As Bitmap, ByVal intColumn As Integer, ByVal intLine As Integer)
      ' Grid indices are stored as bytes.
      If intColumn > 255 Or intLine > 255 Then Throw New InvalidOperationException("Jigsaws cannot be more than 255 pieces wide or high")
      m_objPath.CloseAllFigures()
      Dim rctSource As Rectangle = Geometry.ToRectangle(m_objPath.GetBounds)
      Dim imgCropped As New Bitmap(rctSource.Width, rctSource.Height)
      ' Copy the part of the image which lies within the piece outline
      Using gr As Graphics = Graphics.FromImage(imgCropped)
        gr.Clear(Color.Transparent)
        Dim objClip As Drawing2D.GraphicsPath = DirectCast(m_objPath.Clone, GraphicsPath)
        Dim maxt As Matrix = New Matrix(1.0!, 0.0!, 0.0!, 1.0!, -rctSource.X, -rctSource.Y)
        objClip.Transform(maxt)
        gr.SetClip(objClip)
        gr.DrawImage(imgOriginal, New RectangleF(0.0!, 0.0!, imgCropped.Width, imgCropped.Height), _
                     rctSource, GraphicsUnit.Pixel)
      End Using
      m_img = New MemoryImage(imgCropped)

      ' Now create the bounds
      m_rctBounds = CalculateBounds()
      LineStyle = New LineStyleC
      LineStyle.Width = 0.2!
      LineStyle.Colour = Color.Gray
      XIndex = CByte(intColumn)
      YIndex = CByte(intLine)
    End Sub

    ''' <summary>
    ''' A Matrix overload used only during construction, separate from the Transformation override.
    ''' </summary>
    Public Sub ApplyTransformation(ByVal objTransformation As Drawing2D.Matrix)
      m_objPath.Transform(objTransformation)
      m_rctBounds = Geometry.TransformRectangle(objTransformation, m_rctBounds)
      ' Transform the anchor points (which may be empty) with the rest of the shape, keeping empty ones empty
      Dim arrEmpty(3) As Boolean
      For intEdge As Integer = 0 To 3
        arrEmpty(intEdge) = m_aSockets(intEdge).IsEmpty
      Next
      objTransformation.TransformPoints(m_aSockets)
      For intEdge As Integer = 0 To 3
        If arrEmpty(intEdge) Then m_aSockets(intEdge) = PointF.Empty
      Next
    End Sub

    Public Function CompareTo(ByVal other As ConstructionPiece) As Integer Implements IComparable(Of ConstructionPiece).CompareTo

      Return Random.CompareTo(other.Random)
    End Function

  End Class

#End Region

#Region "Construction Methods"

  ''' <summary>
  ''' Works in source pixel coordinates and returns pieces in row-major order. Example: a 1000x800
  ''' image cut into 5 columns and 4 lines gives mean piece sizes of 200 by 200 and a tab cap of 40.
  ''' </summary>
  Private Function Create(ByVal intColumns As Integer, ByVal intLines As Integer, ByVal objImage As Bitmap) As List(Of ConstructionPiece)
    Me.Width = objImage.Width
    Me.Height = objImage.Height

    ' Calculate mean piece sizes for x and y directions
    Dim sngMeanCoefficientX As Single = CSng(Me.Width / intColumns)
    Dim sngMeanCoefficientY As Single = CSng(Me.Height / intLines)
    Dim sngMaxCoefficient As Single = Math.Min(sngMeanCoefficientX, sngMeanCoefficientY) / ZRATIO

    ' Create the vertical cutting lines with an even distribution plus a small random variation
    For intColumn As Integer = 1 To intColumns - 1
      Columns.Add(New CutLine(sngMeanCoefficientX * intColumn + _
                              Variation(sngMeanCoefficientX / 10.0!)))
    Next

    ' Create the horizontal cuts, with their edges from left to right
    For Line As Integer = 1 To intLines - 1
      Dim objXCut As New CutLine(sngMeanCoefficientY * Line + Variation(sngMeanCoefficientY / 10.0!))
      objXCut.CreateHorizontalCuts(intColumns, Columns, Me.Width)
      Lines.Add(objXCut)
    Next

    ' Run down the vertical cuts and copy the coordinates where they meet the horizontal cuts.
    For intColumn As Integer = 1 To intColumns - 1
      ' Vertical cut i-1 reads edge i-1 of each horizontal cut, that is, the edge ending where the
      ' two cuts cross.
      Columns(intColumn - 1).CopyCoordinatesFromTransverse(intLines, Lines, intColumn - 1, Me.Height)
    Next

    ' Complete each level of the puzzle
    For Each objCut As CutLine In Lines
      objCut.Complete(Columns, sngMaxCoefficient)
    Next

    For Each objCut As CutLine In Columns
      objCut.Complete(Lines, sngMaxCoefficient)
    Next

    ' Now begin work to build the pieces
    Dim lstPieces As New List(Of ConstructionPiece)
    ' Sides go top, right, bottom, left. Shared edges are used forward on the top and right and
    ' reversed on the bottom and left. Outer borders use the nominal coordinates, which match the
    ' fresh border end points the cuts received.
    For Line As Integer = 0 To intLines - 1
      For X As Integer = 0 To intColumns - 1
        ' Process each piece.  Start from the top left, working X within Y as we work down

        ' Build up the jigsaw piece by referring back with line and column coordinates
        Dim objPiece As New ConstructionPiece

        If Line = 0 Then
          ' Straight line along the outer edge
          objPiece.AddLine(New PointF(VerticalAt(X), 0.0!), New PointF(VerticalAt(X + 1), 0.0!))
        Else
          objPiece.AddEdge(Lines(Line - 1)(X))
        End If

        If X = intColumns - 1 Then
          objPiece.AddLine(New PointF(VerticalAt(X + 1), HorizontalAt(Line)), New PointF(VerticalAt(X + 1), HorizontalAt(Line + 1)))
        Else
          objPiece.AddEdge(Columns(X)(Line))
        End If

        If Line = intLines - 1 Then
          objPiece.AddLine(New PointF(VerticalAt(X + 1), HorizontalAt(Line + 1)), New PointF(VerticalAt(X), HorizontalAt(Line + 1)))
        Else
          objPiece.AddEdge(Lines(Line)(X), True)
        End If

        If X = 0 Then
          objPiece.AddLine(New PointF(0.0!, HorizontalAt(Line + 1)), New PointF(0.0!, HorizontalAt(Line)))
        Else
          objPiece.AddEdge(Columns(X - 1)(Line), True)
        End If

        objPiece.Finish(objImage, X, Line)
        lstPieces.Add(objPiece)
      Next
    Next
    Return lstPieces
  End Function

  ''' <summary>
  ''' Index 0 is the left border and Columns.Count+1 the right border. With 5 columns, VerticalAt(5)
  ''' returns Width, and indices 1 to 4 return cut coordinates.
  ''' </summary>
  Private Function VerticalAt(ByVal intIndex As Integer) As Single
    If intIndex = 0 Then Return 0.0!
    If intIndex = Columns.Count + 1 Then Return Width
    Return Columns(intIndex - 1).Coordinate
  End Function

  ''' <summary>
  ''' The same mapping for rows: 0 is the top border, Lines.Count+1 is Height.
  ''' </summary>
  Private Function HorizontalAt(ByVal intIndex As Integer) As Single
    If intIndex = 0 Then Return 0.0!
    If intIndex = Lines.Count + 1 Then Return Height
    Return Lines(intIndex - 1).Coordinate
  End Function

  Private Shared Function Variation(ByVal sngMaximum As Single) As Single
    ' Uniform value in the range from minus the maximum up to, but not including, the maximum.
    Return CSng(g_Random.NextDouble * sngMaximum * 2.0 - sngMaximum)
  End Function

  Private Shared Function Variation(ByVal sngMinimum As Single, ByVal sngMaximum As Single) As Single
    ' Uniform value from the minimum up to, but not including, the maximum.
    Return CSng(g_Random.NextDouble * (sngMaximum - sngMinimum) + sngMinimum)
  End Function

  Private Shared Function Chance(ByVal sngChance As Single) As Boolean
    ' True with the given probability; 0.4 is true on about 40% of calls.
    Return g_Random.NextDouble < sngChance
  End Function

#End Region

End Class
