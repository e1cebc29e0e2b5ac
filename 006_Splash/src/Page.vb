Imports System.Drawing.Drawing2D

''' <summary>
''' One page of a document: its size and paper, an optional background image and pixel layer, the
''' shapes on it (drawn in order, the last on top) and which of them are selected. Page coordinates
''' are millimetres, X from 0 to the width and Y from 0 down to -height. Views listen to Changed to
''' repaint.
''' </summary>
Public Class Page
    Inherits Datum
    Implements IShapeParent, IShapeContainer, IDisposable

    Public Shared ReadOnly A4 As New SizeF(210, 297)
    ''' <summary>
    ''' The page size of the old file format.
    ''' </summary>
    Public Shared ReadOnly AccessMaths4 As New SizeF(200, 280)
    ''' <summary>
    ''' The size (pixels) of the preview stored in document files.
    ''' </summary>
    Public Const FILEDOCUMENTTHUMBNAILSIZE As Integer = 128
    ''' <summary>
    ''' Resolution of the pixel layer (painting tools draw into it).
    ''' </summary>
    Public Const DPI As Single = 96

    Public Enum BackgroundImageModes
        FitWithin
        Stretch
        Tile
    End Enum

    ''' <summary>
    ''' What HitTest looks for: Selection takes the top shape whose outline is hit;
    ''' StartSelectionFilled also takes shapes within whose area the point lies.
    ''' </summary>
    Public Enum HitTestMode
        Selection
        StartSelectionFilled
    End Enum

    Private m_szSize As SizeF = A4
    Private m_sngMargin As Single = 0
    Public Paper As Paper = Paper.CreateNew(Paper.Papers.Plain, Nothing)
    Public BackgroundImage As SharedImage
    Public BackgroundImageMode As BackgroundImageModes = BackgroundImageModes.FitWithin
    Private m_bmpPixels As Bitmap
    Private ReadOnly m_colShapes As New List(Of Shape)
    Private ReadOnly m_colSelected As New List(Of Shape)
    ''' <summary>
    ''' True while the selection is being moved or transformed (so it is drawn as it moves).
    ''' </summary>
    Public MovingSelection As Boolean = False

    ''' <summary>
    ''' Something on the page changed: the area (page units) to repaint, Empty for all of it.
    ''' </summary>
    Public Event Changed(ByVal objPage As Page, ByVal eAffected As IShapeParent.ChangeAffects, ByVal rctArea As RectangleF)
    Public Event SelectionChanged(ByVal objPage As Page)

#Region " Size and paper "
    Public ReadOnly Property Size As SizeF
        Get
            Return m_szSize
        End Get
    End Property

    Public ReadOnly Property Margin As Single
        Get
            Return m_sngMargin
        End Get
    End Property

    ''' <summary>
    ''' Answers are typed into the worksheet's shapes (rather than drawn).
    ''' </summary>
    Public TypedAnswers As Boolean = False

    ''' <summary>
    ''' The page size as shown in lists, e.g. "A4 portrait" or "200 x 150 mm".
    ''' </summary>
    Public ReadOnly Property SizeName As String
        Get
            For Each objKnown As KeyValuePair(Of String, SizeF) In {New KeyValuePair(Of String, SizeF)("A4", A4), New KeyValuePair(Of String, SizeF)("A5", New SizeF(148, 210))}
                If Geometry.ApproxEqual(objKnown.Value, m_szSize) Then Return objKnown.Key & " " & Strings.Item("Page_Portrait", False)
                If Geometry.ApproxEqual(Geometry.Flip(objKnown.Value), m_szSize) Then Return objKnown.Key & " " & Strings.Item("Page_Landscape", False)
            Next
            Return CInt(m_szSize.Width).ToString & " x " & CInt(m_szSize.Height).ToString & " mm"
        End Get
    End Property

    Public Sub SetSize(ByVal sz As SizeF, ByVal sngMargin As Single)
        If sz.Width <= 0 OrElse sz.Height <= 0 Then sz = A4
        m_szSize = sz
        m_sngMargin = Math.Max(0, sngMargin)
        If m_bmpPixels IsNot Nothing Then
            m_bmpPixels.Dispose()
            m_bmpPixels = Nothing
        End If
        RaiseEvent Changed(Me, IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.Bounds, RectangleF.Empty)
    End Sub

    ''' <summary>
    ''' The page's area in page coordinates.
    ''' </summary>
    Public ReadOnly Property Bounds As RectangleF
        Get
            Return New RectangleF(0, -m_szSize.Height, m_szSize.Width, m_szSize.Height)
        End Get
    End Property

    Public Function SnapToGrid(ByVal pt As PointF) As PointF
        If Paper Is Nothing Then Return pt
        Return Paper.SnapPoint(pt)
    End Function

    ''' <summary>
    ''' Whether the user may put something at the point: inside the page (less the margin), and
    ''' not on a protected shape. intTolerance widens the page by that many units.
    ''' </summary>
    Public Function PointPermitted(ByVal pt As PointF, ByVal intTolerance As Integer) As Boolean
        Dim rct As RectangleF = Bounds
        rct.Inflate(intTolerance - m_sngMargin, intTolerance - m_sngMargin)
        If Not rct.Contains(pt) Then Return False
        For Each objShape As Shape In m_colShapes
            If objShape.IsProtected(Shape.ProtectOptions.Protect) AndAlso objShape.Filled AndAlso objShape.HitTest(pt, 1, True) Then Return False
        Next
        Return True
    End Function
#End Region

#Region " Shapes "
    Public ReadOnly Property Shapes As List(Of Shape)
        Get
            Return m_colShapes
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return m_colShapes.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As Shape
        Get
            Return m_colShapes(intIndex)
        End Get
    End Property

    ''' <summary>
    ''' Adds a shape on top (or at the back if it asks), recording it in the transaction.
    ''' </summary>
    Public Sub AddNew(ByVal objShape As Shape, ByVal objTransaction As Transaction)
        If objShape Is Nothing OrElse m_colShapes.Contains(objShape) Then Return
        If objTransaction IsNot Nothing Then objTransaction.Create(objShape)
        If (objShape.Flags And Shape.GeneralFlags.AddAtBack) <> 0 Then
            m_colShapes.Insert(0, objShape)
        Else
            m_colShapes.Add(objShape)
        End If
        objShape.Parent = Me
        If objShape.Status = Shape.StatusValues.Creating OrElse objShape.Status = Shape.StatusValues.Deleted Then objShape.Status = Shape.StatusValues.Complete
        UpdateIntersectionsWith(objShape, True)
        RaiseEvent Changed(Me, IShapeParent.ChangeAffects.RepaintNeeded, objShape.Bounds)
    End Sub

    ''' <summary>
    ''' Removes a shape, recording it in the transaction (undo puts it back).
    ''' </summary>
    Public Sub Delete(ByVal objShape As Shape, ByVal objTransaction As Transaction)
        If Not m_colShapes.Contains(objShape) Then Return
        If objTransaction IsNot Nothing Then objTransaction.Delete(objShape)
        Dim rct As RectangleF = objShape.Bounds
        If objShape.HasCaret Then objShape.CaretLose()
        m_colShapes.Remove(objShape)
        m_colSelected.Remove(objShape)
        For Each objOther As Shape In m_colShapes
            objOther.Intersections.RemoveAll(Function(X) X.ContainsShape(objShape))
        Next
        RaiseEvent Changed(Me, IShapeParent.ChangeAffects.RepaintNeeded, rct)
    End Sub

    ''' <summary>
    ''' Puts back a shape removed by Delete (for undo), at its old place if given.
    ''' </summary>
    Friend Sub Restore(ByVal objShape As Shape, ByVal intIndex As Integer)
        If m_colShapes.Contains(objShape) Then Return
        If intIndex < 0 OrElse intIndex > m_colShapes.Count Then intIndex = m_colShapes.Count
        m_colShapes.Insert(intIndex, objShape)
        objShape.Parent = Me
        objShape.Status = Shape.StatusValues.Complete
        UpdateIntersectionsWith(objShape, True)
        RaiseEvent Changed(Me, IShapeParent.ChangeAffects.RepaintNeeded, RectangleF.Empty)
    End Sub

    ''' <summary>
    ''' Works out again where objShape crosses the other shapes (bolRefresh: forgetting its old
    ''' intersections first).
    ''' </summary>
    Public Sub UpdateIntersectionsWith(ByVal objShape As Shape, ByVal bolRefresh As Boolean)
        If bolRefresh Then
            objShape.ClearIntersections()
            For Each objOther As Shape In m_colShapes
                If objOther IsNot objShape Then objOther.Intersections.RemoveAll(Function(X) X.ContainsShape(objShape))
            Next
        End If
        If (objShape.Flags And Shape.GeneralFlags.NonGeometric) <> 0 Then Return
        For Each objOther As Shape In m_colShapes.ToList
            If objOther Is objShape OrElse (objOther.Flags And Shape.GeneralFlags.NonGeometric) <> 0 Then Continue For
            If Not Geometry.Intersects(objShape.Bounds, objOther.Bounds) Then Continue For
            Try
                objShape.CheckIntersectionsWith(objOther)
            Catch ex As Exception
                Misc.LogSubError(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The top shape at the point, or Nothing (sngZoom: pixels per page unit).
    ''' </summary>
    Public Function HitTest(ByVal pt As PointF, ByVal sngZoom As Single, Optional ByVal eMode As HitTestMode = HitTestMode.Selection) As Shape
        For intIndex As Integer = m_colShapes.Count - 1 To 0 Step -1
            Dim objShape As Shape = m_colShapes(intIndex)
            If objShape.IsProtected(Shape.ProtectOptions.Protect) AndAlso eMode = HitTestMode.Selection Then Continue For
            If objShape.HitTest(pt, sngZoom, eMode = HitTestMode.StartSelectionFilled) Then Return objShape
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Every shape at the point, top first; only shapes of one kind unless eShape is Undefined.
    ''' </summary>
    Public Function HitTestAll(ByVal pt As PointF, ByVal sngZoom As Single, Optional ByVal eShape As Shape.Shapes = Shape.Shapes.Undefined, Optional ByVal bolTreatAsFilled As Boolean = False) As List(Of Shape)
        Dim col As New List(Of Shape)
        For intIndex As Integer = m_colShapes.Count - 1 To 0 Step -1
            Dim objShape As Shape = m_colShapes(intIndex)
            If eShape <> Shape.Shapes.Undefined AndAlso objShape.Shape <> eShape Then Continue For
            If objShape.HitTest(pt, sngZoom, bolTreatAsFilled) Then col.Add(objShape)
        Next
        Return col
    End Function
#End Region

#Region " Selection "
    Public ReadOnly Property SelectedShapes As List(Of Shape)
        Get
            Return New List(Of Shape)(m_colSelected)
        End Get
    End Property

    Public ReadOnly Property SelectedCount As Integer
        Get
            Return m_colSelected.Count
        End Get
    End Property

    Public Function IsShapeSelected(ByVal objShape As Shape) As Boolean
        Return m_colSelected.Contains(objShape)
    End Function

    Public Sub SelectOnly(ByVal objShape As Shape)
        SelectOnly(If(objShape Is Nothing, New List(Of Shape), New List(Of Shape) From {objShape}))
    End Sub

    Public Sub SelectOnly(ByVal colShapes As List(Of Shape))
        Dim colOld As New List(Of Shape)(m_colSelected)
        m_colSelected.Clear()
        For Each objShape As Shape In colShapes
            If objShape IsNot Nothing AndAlso HoldsShape(objShape) AndAlso Not m_colSelected.Contains(objShape) Then m_colSelected.Add(objShape)
        Next
        NotifySelection(colOld)
    End Sub

    ''' <summary>
    ''' Whether the shape can be selected here: it is on the page, or within a shape on it (as an
    ''' arc is within its number arc line, which selects it).
    ''' </summary>
    Private Function HoldsShape(ByVal objShape As Shape) As Boolean
        If m_colShapes.Contains(objShape) Then Return True
        Dim objParent As Shape = TryCast(objShape.Parent, Shape)
        Return objParent IsNot Nothing AndAlso TypeOf objParent Is IShapeContainer AndAlso HoldsShape(objParent)
    End Function

    Public Sub AddToSelection(ByVal objShape As Shape)
        If objShape Is Nothing OrElse m_colSelected.Contains(objShape) OrElse Not HoldsShape(objShape) Then Return
        Dim colOld As New List(Of Shape)(m_colSelected)
        m_colSelected.Add(objShape)
        NotifySelection(colOld)
    End Sub

    Public Sub RemoveFromSelection(ByVal objShape As Shape)
        If Not m_colSelected.Contains(objShape) Then Return
        Dim colOld As New List(Of Shape)(m_colSelected)
        m_colSelected.Remove(objShape)
        NotifySelection(colOld)
    End Sub

    Public Sub ClearSelection()
        SelectOnly(New List(Of Shape))
    End Sub

    Private Sub NotifySelection(ByVal colOld As List(Of Shape))
        For Each objShape As Shape In colOld.Except(m_colSelected)
            If TypeOf objShape Is BoundsDefines Then DirectCast(objShape, BoundsDefines).NotifySelectedChanged(False)
        Next
        For Each objShape As Shape In m_colSelected.Except(colOld)
            If TypeOf objShape Is BoundsDefines Then DirectCast(objShape, BoundsDefines).NotifySelectedChanged(True)
        Next
        RaiseEvent SelectionChanged(Me)
        RaiseEvent Changed(Me, IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.GrabSpots, RectangleF.Empty)
    End Sub

    ''' <summary>
    ''' The bounds of the selected shapes (bolIncludeHighlight: widened for their highlight).
    ''' </summary>
    Public Function SelectedBounds(ByVal bolIncludeHighlight As Boolean) As RectangleF
        Dim rct As RectangleF = RectangleF.Empty
        For Each objShape As Shape In m_colSelected
            Geometry.Extend(rct, objShape.Bounds)
        Next
        If bolIncludeHighlight AndAlso Not rct.IsEmpty Then rct.Inflate(2, 2)
        Return rct
    End Function
#End Region

#Region " Pixels "
    ''' <summary>
    ''' The layer which painting tools paint into, the size of the page at DPI.
    ''' </summary>
    Public ReadOnly Property Pixels As Bitmap
        Get
            If m_bmpPixels Is Nothing Then
                m_bmpPixels = New Bitmap(Math.Max(1, CInt(m_szSize.Width / 25.4! * DPI)), Math.Max(1, CInt(m_szSize.Height / 25.4! * DPI)), Imaging.PixelFormat.Format32bppArgb)
                m_bmpPixels.SetResolution(DPI, DPI)
            End If
            Return m_bmpPixels
        End Get
    End Property

    Public ReadOnly Property HasPixels As Boolean
        Get
            Return m_bmpPixels IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Call before painting into the pixels: records the page in the transaction so that undo
    ''' restores the pixels.
    ''' </summary>
    Public Sub StartPixelDrawing(ByVal objTransaction As Transaction)
        If objTransaction IsNot Nothing Then objTransaction.Edit(Me)
        Dim bmp As Bitmap = Pixels
    End Sub

    ''' <summary>
    ''' The pixel of the layer at a page point.
    ''' </summary>
    Public Function PixelCoordinate(ByVal pt As PointF) As PointF
        Dim sngScale As Single = DPI / 25.4!
        Return New PointF(pt.X * sngScale, (pt.Y + m_szSize.Height) * sngScale)
    End Function

    ''' <summary>
    ''' Paints the shapes into the pixel layer (they are not added as shapes).
    ''' </summary>
    Public Sub DrawShapesInPixels(ByVal colShapes As IEnumerable(Of Shape), ByVal objTransaction As Transaction)
        StartPixelDrawing(objTransaction)
        Using gr As Graphics = Graphics.FromImage(Pixels)
            gr.SmoothingMode = SmoothingMode.AntiAlias
            Dim sngScale As Single = DPI / 25.4!
            gr.ScaleTransform(sngScale, sngScale)
            gr.TranslateTransform(0, m_szSize.Height)
            Using objCanvas As New NetCanvas(gr, False)
                For Each objShape As Shape In colShapes
                    objShape.Draw(objCanvas, sngScale, gr.DpiX / 25.4!, Nothing, StaticView.InvalidationBuffer.Base)
                Next
            End Using
        End Using
        RaiseEvent Changed(Me, IShapeParent.ChangeAffects.RepaintNeeded, RectangleF.Empty)
    End Sub
#End Region

#Region " Drawing "
    ''' <summary>
    ''' Draws the white page, its background image, paper and (bolPixels) the pixel layer.
    ''' bolPaper: draw the paper's grid; objPaper, if given, is drawn in place of the white.
    ''' </summary>
    Public Sub DrawBackground(ByVal gr As Canvas, ByVal sngZoom As Single, ByVal bolPixels As Boolean, ByVal bolPaper As Boolean, Optional ByVal objPaper As Fill = Nothing)
        gr.Rectangle(Bounds, Nothing, If(objPaper, gr.WhiteBrush))
        If BackgroundImage IsNot Nothing Then
            Dim szImage As SizeF = BackgroundImage.Size
            Dim rct As RectangleF = Bounds
            If BackgroundImageMode = BackgroundImageModes.FitWithin AndAlso szImage.Width > 0 AndAlso szImage.Height > 0 Then
                Dim sngScale As Single = Math.Min(rct.Width / szImage.Width, rct.Height / szImage.Height)
                rct = New RectangleF(rct.X, rct.Y, szImage.Width * sngScale, szImage.Height * sngScale)
            End If
            If BackgroundImage.IsLightweight Then
                gr.DrawImage(BackgroundImage.ResourceName, 256, rct)
            Else
                gr.DrawImage(BackgroundImage.MemoryImage, rct)
            End If
        End If
        If bolPaper AndAlso Paper IsNot Nothing Then Paper.Draw(gr, Me, sngZoom)
        If bolPixels AndAlso m_bmpPixels IsNot Nothing Then
            Dim objImage As New MemoryImage(m_bmpPixels)
            gr.DrawImage(objImage, Bounds)
        End If
    End Sub

    ''' <summary>
    ''' Draws every shape (sngScale: pixels per page unit; sngCoordScale: the canvas' own units,
    ''' pixels at its DPI or PDF points, per millimetre, which text sizes in points are divided by).
    ''' </summary>
    Public Sub DrawShapes(ByVal gr As Canvas, ByVal sngCoordScale As Single, ByVal sngScale As Single, ByVal pnlView As StaticView)
        For Each objShape As Shape In m_colShapes.ToList
            If MovingSelection AndAlso m_colSelected.Contains(objShape) Then Continue For
            Try
                objShape.Draw(gr, sngScale, sngCoordScale, pnlView, StaticView.InvalidationBuffer.Base)
            Catch ex As Exception
                Misc.LogSubError(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' A preview of the page, FILEDOCUMENTTHUMBNAILSIZE pixels on its longer side.
    ''' </summary>
    Public ReadOnly Property Thumbnail As Image
        Get
            If m_imgThumbnail Is Nothing Then EnsureThumbnail(FILEDOCUMENTTHUMBNAILSIZE)
            Return m_imgThumbnail
        End Get
    End Property

    Private m_imgThumbnail As Image

    ''' <summary>
    ''' Makes the preview again (at the given size) for Thumbnail.
    ''' </summary>
    Public Sub EnsureThumbnail(ByVal intSize As Integer)
        If m_imgThumbnail IsNot Nothing Then m_imgThumbnail.Dispose()
        m_imgThumbnail = GenerateThumbnail(intSize, 96)
    End Sub

    ''' <summary>
    ''' The whole page drawn to a bitmap (intSize: the longer side in pixels).
    ''' </summary>
    Public Function GenerateThumbnail(ByVal intSize As Integer, ByVal intDPI As Integer) As Bitmap
        Dim sngScale As Single = intSize / Math.Max(m_szSize.Width, m_szSize.Height)
        Dim bmp As New Bitmap(Math.Max(1, CInt(m_szSize.Width * sngScale)), Math.Max(1, CInt(m_szSize.Height * sngScale)))
        bmp.SetResolution(intDPI, intDPI)
        Using gr As Graphics = Graphics.FromImage(bmp)
            gr.SmoothingMode = SmoothingMode.AntiAlias
            gr.ScaleTransform(sngScale, sngScale)
            gr.TranslateTransform(0, m_szSize.Height)
            Using objCanvas As New NetCanvas(gr, False)
                DrawBackground(objCanvas, sngScale, True, True)
                DrawShapes(objCanvas, gr.DpiX / 25.4!, sngScale, Nothing)
            End Using
        End Using
        Return bmp
    End Function
#End Region

#Region " IShapeParent and IShapeContainer "
    Public Sub NotifyIndirectChange(ByVal objShape As Shape, ByVal eAffected As IShapeParent.ChangeAffects) Implements IShapeParent.NotifyIndirectChange
        NotifyIndirectChange(objShape, eAffected, If(objShape Is Nothing, RectangleF.Empty, objShape.Bounds))
    End Sub

    Public Sub NotifyIndirectChange(ByVal objShape As Shape, ByVal eAffected As IShapeParent.ChangeAffects, ByVal rctArea As RectangleF) Implements IShapeParent.NotifyIndirectChange
        If (eAffected And IShapeParent.ChangeAffects.Intersections) <> 0 AndAlso objShape IsNot Nothing Then UpdateIntersectionsWith(objShape, True)
        RaiseEvent Changed(Me, eAffected, rctArea)
    End Sub

    Public Function MoveWithin(ByVal colShapes As List(Of Shape), ByVal ptTarget As PointF, ByVal objMove As Shape.GrabMovement, ByVal objTransaction As Transaction) As Boolean Implements IShapeContainer.MoveWithin
        Return False
    End Function

    Public ReadOnly Property Reverse As IEnumerable(Of Shape) Implements IShapeContainer.Reverse
        Get
            Return Enumerable.Reverse(m_colShapes)
        End Get
    End Property

    Public ReadOnly Property Contents As List(Of Shape) Implements IShapeContainer.Contents
        Get
            Return m_colShapes
        End Get
    End Property

    Public Sub FinishedModifyingContents(ByVal objTransaction As Transaction, Optional ByVal objMove As Shape.GrabMovement = Nothing) Implements IShapeContainer.FinishedModifyingContents
        RaiseEvent Changed(Me, IShapeParent.ChangeAffects.RepaintNeeded, RectangleF.Empty)
    End Sub

    Public Function AllowClick(ByVal ptTarget As PointF) As Boolean Implements IShapeContainer.AllowClick
        Return True
    End Function

    Public Function GetEnumerator() As IEnumerator(Of Shape) Implements IEnumerable(Of Shape).GetEnumerator
        Return m_colShapes.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_colShapes.GetEnumerator
    End Function
#End Region

#Region " Datum "
    Public Overrides ReadOnly Property TypeByte As Byte
        Get
            Return FileMarkers.Page
        End Get
    End Property

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        m_szSize = New SizeF(reader.ReadSingle, reader.ReadSingle)
        m_sngMargin = reader.ReadSingle
        TypedAnswers = reader.ReadBoolean
        Paper = DirectCast(reader.ReadData(FileMarkers.Undetermined), Paper)
        If Paper Is Nothing Then Paper = Paper.CreateNew(Paper.Papers.Plain, Nothing)
        BackgroundImageMode = CType(reader.ReadInt32, BackgroundImageModes)
        Dim idBackground As Guid = reader.ReadGuid
        m_idBackground = idBackground
        Dim bmp As Bitmap = reader.ReadOptionalPNG
        If bmp IsNot Nothing Then m_bmpPixels = New Bitmap(bmp)
        m_colShapes.Clear()
        For Each objShape As Shape In reader.ReadShapeList
            m_colShapes.Add(objShape)
            objShape.Parent = Me
        Next
    End Sub

    ''' <summary>
    ''' The ID of the background image while loading (the images are held by the document).
    ''' </summary>
    Private m_idBackground As Guid = Guid.Empty

    Public Overrides Sub UpdateReferencesObjectsCreated(ByVal objDocument As Document, ByVal reader As DataReader)
        If Not m_idBackground.Equals(Guid.Empty) Then BackgroundImage = objDocument.FindSharedImage(m_idBackground)
        For Each objShape As Shape In m_colShapes
            objShape.UpdateReferencesObjectsCreated(objDocument, reader)
        Next
        For Each objShape As Shape In m_colShapes
            UpdateIntersectionsWith(objShape, True)
        Next
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(m_szSize.Width)
        writer.Write(m_szSize.Height)
        writer.Write(m_sngMargin)
        writer.Write(TypedAnswers)
        writer.Write(Paper)
        writer.Write(CInt(BackgroundImageMode))
        writer.Write(If(BackgroundImage Is Nothing, Guid.Empty, BackgroundImage.ID))
        writer.WriteOptionalPNG(m_bmpPixels)
        writer.Write(m_colShapes.Where(Function(X) X.Shape <> Shape.Shapes.Ant).Cast(Of Datum).ToList)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Dim objPage As Page = DirectCast(objOther, Page)
        m_szSize = objPage.m_szSize
        m_sngMargin = objPage.m_sngMargin
        TypedAnswers = objPage.TypedAnswers
        Paper = DirectCast(objPage.Paper.Clone(mapID), Paper)
        BackgroundImage = objPage.BackgroundImage
        BackgroundImageMode = objPage.BackgroundImageMode
        If m_bmpPixels IsNot Nothing Then m_bmpPixels.Dispose()
        m_bmpPixels = If(objPage.m_bmpPixels Is Nothing, Nothing, New Bitmap(objPage.m_bmpPixels))
        If eDepth = CopyDepth.Undo OrElse eDepth = CopyDepth.UndoRedo Then Return ' the shapes are undone themselves
        m_colShapes.Clear()
        m_colSelected.Clear()
        If eDepth >= CopyDepth.Copy Then
            For Each objShape As Shape In objPage.m_colShapes
                Dim objNew As Shape = DirectCast(objShape.Clone(If(mapID, Mapping.Ignore)), Shape)
                objNew.Parent = Me
                m_colShapes.Add(objNew)
            Next
        End If
    End Sub

    Public Overrides Sub Iterate(ByVal fn As DatumFunction)
        MyBase.Iterate(fn)
        For Each objShape As Shape In m_colShapes
            objShape.Iterate(fn)
        Next
    End Sub

    Public Overrides Function IdenticalTo(ByVal objOther As Datum) As Boolean
        If Not MyBase.IdenticalTo(objOther) Then Return False
        Dim objPage As Page = DirectCast(objOther, Page)
        If Not m_szSize.Equals(objPage.m_szSize) OrElse m_colShapes.Count <> objPage.m_colShapes.Count Then Return False
        If Not Paper.IdenticalTo(objPage.Paper) Then Return False
        For intIndex As Integer = 0 To m_colShapes.Count - 1
            If Not m_colShapes(intIndex).IdenticalTo(objPage.m_colShapes(intIndex)) Then Return False
        Next
        Return True
    End Function
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_bmpPixels IsNot Nothing Then m_bmpPixels.Dispose()
        m_bmpPixels = Nothing
    End Sub

End Class
