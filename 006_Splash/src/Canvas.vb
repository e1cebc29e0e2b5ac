Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' The surface that shapes draw on, so that one drawing routine can render to the screen
''' (NetCanvas, through GDI+) or to a PDF report (PDFCanvas). Pens and brushes are made by the
''' canvas itself (CreateStroke, CreateFill...) as the two kinds of surface need different objects.
''' Every transform call must be matched by one EndTransform, and every IntersectClip by one
''' RestoreClip, in reverse order.
''' </summary>
Public MustInherit Class Canvas
    Implements IDisposable

    ''' <summary>
    ''' Backing store for PageUnit, starting as Pixel.
    ''' </summary>
    Private m_ePageUnit As GraphicsUnit = GraphicsUnit.Pixel

#Region " Pens and brushes "
    Public MustOverride Function CreateStroke(ByVal col As Color, Optional ByVal sngWidth As Single = 1.0F) As Stroke
    Public MustOverride Function CreateFill(ByVal col As Color) As Fill
    Public MustOverride Function CreateLinearGradientFill(ByVal ptA As PointF, ByVal ptB As PointF, ByVal colA As Color, ByVal colB As Color) As Fill
    Public MustOverride Function CreateTextureBrush(ByVal objImage As SharedImage, ByVal sngScale As Single) As Fill
    Public MustOverride Function CreateHatchBrush(ByVal colForeground As Color, ByVal colBackground As Color, ByVal ePattern As Shape.FillStyleC.Patterns) As Fill
    Public MustOverride Function CreateRadialGradientBrush(ByVal ptCentre As PointF, ByVal sngRadius As Single, ByVal colCentre As Color, ByVal colEdge As Color, ByVal rctBounds As RectangleF) As Fill
    Public MustOverride ReadOnly Property WhiteBrush As Fill
    Public MustOverride ReadOnly Property BlackBrush As Fill
    Public MustOverride ReadOnly Property BlueBrush As Fill
#End Region

#Region " Page and transforms "
    ''' <summary>
    ''' Resolution of the surface along each axis.
    ''' </summary>
    Public MustOverride ReadOnly Property DpiX As Single
    Public MustOverride ReadOnly Property DpiY As Single

    ''' <summary>
    ''' Overridable so a surface can act on a change of unit; the base only stores the value.
    ''' </summary>
    Public Overridable Property PageUnit As GraphicsUnit
        Get
            Return m_ePageUnit
        End Get
        Set(ByVal value As GraphicsUnit)
            m_ePageUnit = value
        End Set
    End Property

    Public MustOverride Sub TranslateTransform(ByVal X As Single, ByVal Y As Single)
    ''' <summary>
    ''' eOrder decides, as in GDI+, whether objMatrix is applied before (Prepend) or after (Append)
    ''' the transform already in place.
    ''' </summary>
    Public MustOverride Sub MultiplyTransform(ByVal objMatrix As Matrix, ByVal eOrder As MatrixOrder)
    Public MustOverride Sub EndTransform()

    ''' <summary>
    ''' Bounds of the clip now in force.
    ''' </summary>
    Public MustOverride ReadOnly Property ClipBounds As RectangleF
    ''' <summary>
    ''' The new clip is the intersection with the current one, so nested calls can only shrink it
    ''' until RestoreClip undoes them.
    ''' </summary>
    Public MustOverride Sub IntersectClip(ByVal rct As RectangleF)
    Public MustOverride Sub RestoreClip()

    ''' <summary>
    ''' Marks the start of drawing that belongs together (one shape); a surface may keep it as
    ''' one item. Must be matched by EndGroup.
    ''' </summary>
    Public Overridable Sub StartGroup()
    End Sub

    ''' <summary>
    ''' Does nothing here, like StartGroup, so a surface without grouping need override neither.
    ''' </summary>
    Public Overridable Sub EndGroup()
    End Sub
#End Region

#Region " Text "
    ''' <summary>
    ''' Text placed at a start point, with an optional format; the next overload lays the text out
    ''' inside a rectangle with a required format.
    ''' </summary>
    Public MustOverride Sub DrawString(ByVal strText As String, ByVal objFont As Font, ByVal objFill As Fill, ByVal ptStart As PointF, Optional ByVal objFormat As StringFormat = Nothing)
    Public MustOverride Sub DrawString(ByVal strText As String, ByVal objFont As Font, ByVal objFill As Fill, ByVal rctLayout As RectangleF, ByVal objFormat As StringFormat)
    ''' <summary>
    ''' The default width of 100000 serves as a wrap width wide enough that ordinary text is
    ''' measured on one line.
    ''' </summary>
    Public MustOverride Function MeasureString(ByVal strText As String, ByVal objFont As Font, Optional ByVal sngWidth As Single = 100000, Optional ByVal format As StringFormat = Nothing) As SizeF
    ''' <summary>
    ''' The bounds of the ink of (the first intIncludeCharacters characters of) the text laid out in
    ''' rctBounds.
    ''' </summary>
    Public MustOverride Function MeasureTextExact(ByVal strText As String, ByVal objFont As Font, ByVal rctBounds As RectangleF, ByVal objFormat As StringFormat, Optional ByVal intIncludeCharacters As Integer = Integer.MaxValue) As RectangleF
#End Region

#Region " Lines and areas "
    Public MustOverride Sub DrawArc(ByVal rctBounds As RectangleF, ByVal sngStartAngle As Single, ByVal sngEndAngle As Single, Optional ByVal objStroke As Stroke = Nothing)
    ''' <summary>
    ''' pt0 and pt3 are the ends and pt1 and pt2 the control points, the same order as the four
    ''' points the Bezier class works with.
    ''' </summary>
    Public MustOverride Sub DrawBezier(ByVal pt0 As PointF, ByVal pt1 As PointF, ByVal pt2 As PointF, ByVal pt3 As PointF, ByVal objStroke As Stroke)
    Public MustOverride Sub DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal objStroke As Stroke)
    Public MustOverride Sub DrawLine(ByVal ptA As PointF, ByVal ptB As PointF, ByVal objStroke As Stroke)
    Public MustOverride Sub DrawLines(ByVal aPoints() As PointF, ByVal objStroke As Stroke)
    Public MustOverride Sub Ellipse(ByVal rct As RectangleF, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)
    Public MustOverride Sub FillPie(ByVal rctBounds As RectangleF, ByVal sngStartAngle As Single, ByVal sngEndAngle As Single, Optional ByVal objFill As Fill = Nothing)
    ''' <summary>
    ''' Strokes and fills a whole GraphicsPath, the form BoundsDefines builds for its outline.
    ''' </summary>
    Public MustOverride Sub Path(ByVal objPath As GraphicsPath, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)
    Public MustOverride Sub Polygon(ByVal aPoints() As PointF, ByVal objStroke As Stroke, ByVal objFill As Fill)
    Public MustOverride Sub Rectangle(ByVal rct As RectangleF, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)
#End Region

#Region " Images "
    ''' <summary>
    ''' The image overloads come in pairs: an in-memory image, or a resource by name with
    ''' intPreferredSize for the surface to pick a size. Each pair gives a destination rectangle,
    ''' then a destination rectangle with a source part, then destination points with a source part.
    ''' </summary>
    Public MustOverride Sub DrawImage(ByVal objImage As MemoryImage, ByVal rctDestination As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
    Public MustOverride Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
    Public MustOverride Sub DrawImage(ByVal objImage As MemoryImage, ByVal rctDestination As RectangleF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
    Public MustOverride Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
    Public MustOverride Sub DrawImage(ByVal objImage As MemoryImage, ByVal aDestinationPoints() As PointF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
    Public MustOverride Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal aDestinationPoints() As PointF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
#End Region

    ''' <summary>
    ''' A rectangle given by its corner and size.
    ''' </summary>
    Public Sub Rectangle(ByVal X As Single, ByVal Y As Single, ByVal sngWidth As Single, ByVal sngHeight As Single, ByVal objStroke As Stroke, ByVal objFill As Fill)
        ' Builds the RectangleF and hands it to the abstract Rectangle, so each surface draws
        ' rectangles in one place only; here stroke and fill must both be passed.
        Rectangle(New RectangleF(X, Y, sngWidth, sngHeight), objStroke, objFill)
    End Sub

    ''' <summary>
    ''' A shared image: a resource by name (lightweight images) or the image itself.
    ''' </summary>
    Public Sub DrawImage(ByVal objImage As SharedImage, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF, ByVal objAttributes As ImageAttributes)
        ' A missing image draws nothing instead of failing.
        If objImage Is Nothing Then Return
        ' Lightweight images go by resource name with the preferred size; otherwise the
        ' MemoryImage is drawn and intPreferredSize is not used.
        If objImage.IsLightweight Then
            DrawImage(objImage.ResourceName, intPreferredSize, rctDestination, objAttributes)
        Else
            DrawImage(objImage.MemoryImage, rctDestination, objAttributes)
        End If
    End Sub

    ''' <summary>
    ''' The same choice as the overload above, with a source part: the integer rctSource is turned
    ''' into a RectangleF because the abstract overloads take float rectangles.
    ''' </summary>
    Public Sub DrawImage(ByVal objImage As SharedImage, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF, ByVal rctSource As Rectangle, ByVal objAttributes As ImageAttributes)
        If objImage Is Nothing Then Return
        If objImage.IsLightweight Then
            DrawImage(objImage.ResourceName, intPreferredSize, rctDestination, Geometry.ToRectangleF(rctSource), objAttributes)
        Else
            DrawImage(objImage.MemoryImage, rctDestination, Geometry.ToRectangleF(rctSource), objAttributes)
        End If
    End Sub

    ''' <summary>
    ''' Empty here; overridable so each surface can release what it holds.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
