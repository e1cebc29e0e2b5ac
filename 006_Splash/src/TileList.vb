''' <summary>
''' A wrapping grid of image tiles. Tiles can be dragged within the list (unless NoRearrange) and
''' between lists.
''' </summary>
Public Class TileList
    Inherits System.Windows.Forms.Panel
    Implements IEnumerable(Of Tile)

    ''' <summary>
    ''' One entry in the list
    ''' </summary>
    Public Class Tile
        ''' <summary>
        ''' The picture drawn centred in the tile, shrunk to fit inside the tile less 4 pixels each
        ''' side but never enlarged; Nothing leaves the cell blank apart from any highlight.
        ''' </summary>
        Public Image As Image
    End Class

    ''' <summary>
    ''' Display order: tiles fill each row left to right, then the next row down.
    ''' </summary>
    Private ReadOnly m_colTiles As New List(Of Tile)
    ''' <summary>
    ''' The tile last clicked, which is also the tile a drag carries; it is cleared when that tile
    ''' is removed or the list emptied.
    ''' </summary>
    Private m_objSelected As Tile
    Private m_szTile As New Size(48, 48)
    ''' <summary>
    ''' Where a left press on a tile happened; Point.Empty means no drag is pending.
    ''' </summary>
    Private m_ptDragStart As Point = Point.Empty
    ''' <summary>
    ''' The insertion position shown by a line while a drag is over the list, or -1 when none is
    ''' shown.
    ''' </summary>
    Private m_intDropIndex As Integer = -1

    ''' <summary>
    ''' Raised on the lists involved when a tile is added, removed or moved by dragging
    ''' </summary>
    Public Event TileMoved(sender As Object, e As EventArgs)

    ''' <summary>
    ''' False if the selected tile is not highlighted
    ''' </summary>
    Public Property AllowSelection As Boolean = True
    ''' <summary>
    ''' True if tiles cannot be dragged to another position within this list
    ''' </summary>
    Public Property NoRearrange As Boolean = False

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
    End Sub

#Region "Contents"
    Public Property TileSize As Size
        Get
            Return m_szTile
        End Get
        Set(value As Size)
            m_szTile = value
            UpdateScroll()
        End Set
    End Property

    Public ReadOnly Property Selected As Tile
        Get
            Return m_objSelected
        End Get
    End Property

    Public Sub Add(objTile As Tile)
        ' Going through Insert means adding also raises TileMoved and updates scrolling.
        Insert(m_colTiles.Count, objTile)
    End Sub

    Private Sub Insert(intIndex As Integer, objTile As Tile)
        ' Clamping lets an index past the end append, as a drop below the last tile gives.
        m_colTiles.Insert(Math.Min(intIndex, m_colTiles.Count), objTile)
        UpdateScroll()
        RaiseEvent TileMoved(Me, EventArgs.Empty)
    End Sub

    Public Sub Remove(objTile As Tile)
        ' A tile not in this list changes nothing and raises no event.
        If Not m_colTiles.Remove(objTile) Then Exit Sub
        If m_objSelected Is objTile Then m_objSelected = Nothing
        UpdateScroll()
        RaiseEvent TileMoved(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Empties the list, without raising TileMoved
    ''' </summary>
    Public Sub Clear()
        m_colTiles.Clear()
        m_objSelected = Nothing
        UpdateScroll()
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Tile) Implements IEnumerable(Of Tile).GetEnumerator
        Return m_colTiles.GetEnumerator
    End Function

    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_colTiles.GetEnumerator
    End Function
#End Region

#Region "Layout"
    Private ReadOnly Property Columns As Integer
        Get
            ' A 2-pixel margin each side leaves width - 4 for tiles, and at least one column is
            ' kept. Example: width 200, tiles 48 wide gives 196 \ 48 = 4 columns.
            Return Math.Max(1, (ClientSize.Width - 4) \ m_szTile.Width)
        End Get
    End Property

    Private Function TileBounds(intIndex As Integer) As Rectangle
        ' AutoScrollPosition.Y is zero or negative, so scrolling down moves tiles up. Example with
        ' 4 columns of 48: index 5 is column 1, row 1, at (50, 50) when not scrolled.
        Return New Rectangle(2 + (intIndex Mod Columns) * m_szTile.Width, 2 + (intIndex \ Columns) * m_szTile.Height + AutoScrollPosition.Y, m_szTile.Width, m_szTile.Height)
    End Function

    ''' <summary>
    ''' Index of the tile at the point, or -1
    ''' </summary>
    Private Function IndexAt(pt As Point) As Integer
        For intIndex As Integer = 0 To m_colTiles.Count - 1
            If TileBounds(intIndex).Contains(pt) Then Return intIndex
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Position where a tile dropped at the point would be inserted
    ''' </summary>
    Private Function InsertIndexAt(pt As Point) As Integer
        ' Adding half a tile width rounds to the nearest gap between tiles, so a drop on a tile's
        ' right half inserts after it. Example: x = 80 with width 48 gives (80 - 2 + 24) \ 48 = 2,
        ' before the third column; the column may reach Columns, the place after a row's last
        ' tile.
        Dim intRow As Integer = Math.Max(0, (pt.Y - 2 - AutoScrollPosition.Y) \ m_szTile.Height)
        Dim intColumn As Integer = Math.Max(0, Math.Min(Columns, (pt.X - 2 + m_szTile.Width \ 2) \ m_szTile.Width))
        ' Anything beyond the last tile appends.
        Return Math.Min(m_colTiles.Count, intRow * Columns + intColumn)
    End Function

    Private Sub UpdateScroll()
        ' Rounds up to whole rows: 5 tiles in 4 columns need 2 rows, so 100 pixels with margins
        ' for 48-high tiles.
        Dim intRows As Integer = (m_colTiles.Count + Columns - 1) \ Columns
        ' Only the height follows the tiles; the width is kept, so tiles never cause horizontal
        ' scrolling.
        AutoScrollMinSize = New Size(AutoScrollMinSize.Width, intRows * m_szTile.Height + 4)
        Invalidate()
    End Sub

    Protected Overrides Sub OnResize(eventargs As EventArgs)
        MyBase.OnResize(eventargs)
        UpdateScroll()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        For intIndex As Integer = 0 To m_colTiles.Count - 1
            Dim rct As Rectangle = TileBounds(intIndex)
            If Not e.ClipRectangle.IntersectsWith(rct) Then Continue For
            If m_colTiles(intIndex) Is m_objSelected AndAlso AllowSelection Then
                ' The highlight is the system selection colour only while the list has focus.
                e.Graphics.FillRectangle(If(Focused, SystemBrushes.Highlight, SystemBrushes.ControlLight), rct)
            End If
            Dim img As Image = m_colTiles(intIndex).Image
            If img IsNot Nothing Then
                rct.Inflate(-4, -4)
                ' The scale is capped at 1, so small images keep their size. Example: an 80x40
                ' image in a 40x40 area scales by 0.5 to 40x20, centred vertically.
                Dim sngScale As Single = Math.Min(1, Math.Min(rct.Width / img.Width, rct.Height / img.Height))
                Dim szDraw As New SizeF(img.Width * sngScale, img.Height * sngScale)
                e.Graphics.DrawImage(img, New RectangleF(rct.X + (rct.Width - szDraw.Width) / 2, rct.Y + (rct.Height - szDraw.Height) / 2, szDraw.Width, szDraw.Height))
            End If
        Next
        If m_intDropIndex >= 0 Then
            Dim rct As Rectangle = TileBounds(m_intDropIndex)
            ' The mark is the left edge of the cell at the drop index; when it equals the tile
            ' count this is the first free cell.
            e.Graphics.DrawLine(SystemPens.Highlight, rct.Left, rct.Top, rct.Left, rct.Bottom)
        End If
    End Sub
#End Region

#Region "Mouse and drag"
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        Dim intIndex As Integer = IndexAt(e.Location)
        m_objSelected = If(intIndex >= 0, m_colTiles(intIndex), Nothing)
        ' A drag can start only from a left press on a tile; other presses just select.
        m_ptDragStart = If(intIndex >= 0 AndAlso e.Button = MouseButtons.Left, e.Location, Point.Empty)
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' AllowDrop must be set on the source list too for dragging to start.
        If m_ptDragStart.IsEmpty OrElse m_objSelected Is Nothing OrElse Not AllowDrop Then Exit Sub
        If Math.Abs(e.X - m_ptDragStart.X) < SystemInformation.DragSize.Width AndAlso Math.Abs(e.Y - m_ptDragStart.Y) < SystemInformation.DragSize.Height Then Exit Sub
        ' Cleared before DoDragDrop so moves after the drag ends do not start another one.
        m_ptDragStart = Point.Empty
        DoDragDrop(New DragData With {.Source = Me, .Tile = m_objSelected}, DragDropEffects.Move)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        m_ptDragStart = Point.Empty
    End Sub

    ''' <summary>
    ''' What is dragged between lists
    ''' </summary>
    Private Class DragData
        Public Source As TileList
        Public Tile As Tile
    End Class

    Private Function DraggedData(e As DragEventArgs) As DragData
        If Not e.Data.GetDataPresent(GetType(DragData)) Then Return Nothing
        Dim objData As DragData = CType(e.Data.GetData(GetType(DragData)), DragData)
        ' With NoRearrange a list refuses its own tiles but still accepts tiles from other lists.
        If objData.Source Is Me AndAlso NoRearrange Then Return Nothing
        Return objData
    End Function

    Protected Overrides Sub OnDragOver(e As DragEventArgs)
        MyBase.OnDragOver(e)
        If DraggedData(e) Is Nothing Then
            e.Effect = DragDropEffects.None
            m_intDropIndex = -1
        Else
            e.Effect = DragDropEffects.Move
            ' Drag event coordinates are screen points, so they are converted before finding the
            ' cell.
            m_intDropIndex = InsertIndexAt(PointToClient(New Point(e.X, e.Y)))
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnDragLeave(e As EventArgs)
        MyBase.OnDragLeave(e)
        m_intDropIndex = -1
        Invalidate()
    End Sub

    Protected Overrides Sub OnDragDrop(e As DragEventArgs)
        MyBase.OnDragDrop(e)
        m_intDropIndex = -1
        Dim objData As DragData = DraggedData(e)
        If objData Is Nothing Then Exit Sub
        Dim intIndex As Integer = InsertIndexAt(PointToClient(New Point(e.X, e.Y)))
        If objData.Source Is Me Then
            ' Removing the tile first moves the later positions down by one
            If m_colTiles.IndexOf(objData.Tile) < intIndex Then intIndex -= 1
            ' Removed directly rather than through Remove, so a move within the list keeps its
            ' selection and raises TileMoved only once, from Insert.
            m_colTiles.Remove(objData.Tile)
        Else
            ' The source list raises its own TileMoved and drops its selection if it held this
            ' tile.
            objData.Source.Remove(objData.Tile)
        End If
        Insert(intIndex, objData.Tile)
        ' Insert has already invalidated the list, so the next paint shows the dropped tile
        ' selected.
        m_objSelected = objData.Tile
    End Sub
#End Region

End Class
