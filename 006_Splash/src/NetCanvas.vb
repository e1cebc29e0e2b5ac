Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' The Canvas on a GDI+ Graphics: the screen, a bitmap or a printer.
''' </summary>
Public Class NetCanvas
    Inherits Canvas

    ''' <summary>
    ''' Every drawing call goes to this Graphics. It may be a screen, a bitmap or a printer.
    ''' </summary>
    Private ReadOnly m_gr As Graphics
    ''' <summary>
    ''' Set by the constructor and used only in Dispose. False lets the caller keep ownership of a
    ''' Graphics it lends.
    ''' </summary>
    Private ReadOnly m_bolDisposeGraphics As Boolean
    ''' <summary>
    ''' Each TranslateTransform or MultiplyTransform pushes the transform that was in force before
    ''' it, and EndTransform pops that transform back. Calls must therefore pair up and nest. An
    ''' EndTransform with nothing pushed throws, because the stack is empty.
    ''' </summary>
    Private ReadOnly m_colTransforms As New Stack(Of Matrix)
    ''' <summary>
    ''' Works like the transform stack: IntersectClip pushes the earlier clip and RestoreClip pops
    ''' it back, in reverse order.
    ''' </summary>
    Private ReadOnly m_colClips As New Stack(Of Region)

    ''' <summary>
    ''' A Stroke backed by a GDI+ Pen. Its properties read and write the pen directly, so changing a
    ''' stroke changes every later line drawn with it.
    ''' </summary>
    Private Class NetStroke
        Inherits Stroke

        Public ReadOnly Pen As Pen

        Public Sub New(ByVal pn As Pen)
            Pen = pn
        End Sub

        Public Overrides ReadOnly Property Color As Color
            Get
                Return Pen.Color
            End Get
        End Property

        Public Overrides Property DashPattern As Single()
            Get
                Return Pen.DashPattern
            End Get
            Set(ByVal value As Single())
                Pen.DashPattern = value
            End Set
        End Property

        Public Overrides Property DashStyle As DashStyle
            Get
                Return Pen.DashStyle
            End Get
            Set(ByVal value As DashStyle)
                Pen.DashStyle = value
            End Set
        End Property

        Public Overrides Property EndCap As LineCap
            Get
                Return Pen.EndCap
            End Get
            Set(ByVal value As LineCap)
                ' Sets the start cap and the end cap together, and picks the dash cap to match.
                ' Round gives round dash ends, and any other cap gives flat ones. For example,
                ' Square ends still have flat dashes.
                Pen.SetLineCap(value, value, If(value = LineCap.Round, DashCap.Round, DashCap.Flat))
            End Set
        End Property

        Public Overrides Property LineJoin As LineJoin
            Get
                Return Pen.LineJoin
            End Get
            Set(ByVal value As LineJoin)
                Pen.LineJoin = value
            End Set
        End Property

        Public Overrides Property MiterLimit As Single
            Get
                Return Pen.MiterLimit
            End Get
            Set(ByVal value As Single)
                Pen.MiterLimit = value
            End Set
        End Property

        ''' <summary>
        ''' Disposes the pen, so a stroke must not be used after its Dispose.
        ''' </summary>
        Public Overrides Sub Dispose()
            Pen.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' A Fill backed by a GDI+ Brush. It records whether the brush lets the background show
    ''' through, and whether the brush belongs to someone else.
    ''' </summary>
    Private Class NetFill
        Inherits Fill

        Public ReadOnly Brush As Brush
        Private ReadOnly m_bolTransparent As Boolean
        Private ReadOnly m_bolShared As Boolean

        ''' <summary>
        ''' bolShared marks a brush the fill does not own, such as the stock Brushes. Dispose then
        ''' leaves that brush alone.
        ''' </summary>
        Public Sub New(ByVal br As Brush, ByVal bolTransparent As Boolean, Optional ByVal bolShared As Boolean = False)
            Brush = br
            m_bolTransparent = bolTransparent
            m_bolShared = bolShared
        End Sub

        Public Overrides ReadOnly Property IsTransparent As Boolean
            Get
                Return m_bolTransparent
            End Get
        End Property

        Public Overrides Sub Dispose()
            If Not m_bolShared Then Brush.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' These three fills are shared and wrap the stock brushes, so callers can dispose them freely
    ''' without breaking the stock objects.
    ''' </summary>
    Private Shared ReadOnly White As New NetFill(Brushes.White, False, True)
    Private Shared ReadOnly Black As New NetFill(Brushes.Black, False, True)
    Private Shared ReadOnly Blue As New NetFill(Brushes.Blue, False, True)

    ''' <summary>
    ''' bolDisposeGraphics: whether the Graphics is disposed with this canvas.
    ''' </summary>
    Public Sub New(ByVal gr As Graphics, ByVal bolDisposeGraphics As Boolean)
        m_gr = gr
        m_bolDisposeGraphics = bolDisposeGraphics
    End Sub

    ''' <summary>
    ''' Created on first use and kept for the rest of the process.
    ''' </summary>
    Private Shared g_objMeasurement As NetCanvas

    ''' <summary>
    ''' A canvas for measuring text when no drawing is under way. Like the views it measures in pixel
    ''' units at the system DPI, in which fonts made for page units (points divided by DPI/25.4) come
    ''' out in millimetres.
    ''' </summary>
    Public Shared ReadOnly Property MeasurementInstance As NetCanvas
        Get
            ' A 1×1 bitmap is enough, because only its Graphics is used for measuring. Setting the
            ' system DPI makes the measurements match the views.
            If g_objMeasurement Is Nothing Then
                Dim bmp As New Bitmap(1, 1)
                bmp.SetResolution(GUIUtilities.SystemDPI, GUIUtilities.SystemDPI)
                g_objMeasurement = New NetCanvas(Graphics.FromImage(bmp), False)
            End If
            Return g_objMeasurement
        End Get
    End Property

    ''' <summary>
    ''' A stroke which paints with a GDI+ brush (e.g. a gradient).
    ''' </summary>
    Public Overloads Function CreateStroke(ByVal br As Brush, ByVal sngWidth As Single) As Stroke
        ' The pen takes its paint from the brush, so gradient and texture brushes can be used for
        ' outlines.
        Return New NetStroke(New Pen(br, sngWidth))
    End Function

    Public ReadOnly Property Underlying As Graphics
        Get
            Return m_gr
        End Get
    End Property

    ''' <summary>
    ''' Strokes and fills must come from a NetCanvas. A Stroke from another Canvas type fails this
    ''' cast. BrushOf has the same rule.
    ''' </summary>
    Private Shared Function PenOf(ByVal objStroke As Stroke) As Pen
        If objStroke Is Nothing Then Return Nothing
        Return DirectCast(objStroke, NetStroke).Pen
    End Function

    Private Shared Function BrushOf(ByVal objFill As Fill) As Brush
        If objFill Is Nothing Then Return Nothing
        Return DirectCast(objFill, NetFill).Brush
    End Function

#Region " Pens and brushes "
    Public Overrides Function CreateStroke(ByVal col As Color, Optional ByVal sngWidth As Single = 1.0F) As Stroke
        Return New NetStroke(New Pen(col, sngWidth))
    End Function

    Public Overrides Function CreateFill(ByVal col As Color) As Fill
        ' The fill counts as transparent when alpha is below 255. For example, alpha 128 gives
        ' IsTransparent True, and alpha 255 gives False.
        Return New NetFill(New SolidBrush(col), col.A < 255)
    End Function

    Public Overrides Function CreateLinearGradientFill(ByVal ptA As PointF, ByVal ptB As PointF, ByVal colA As Color, ByVal colB As Color) As Fill
        ' Two equal points would leave the gradient with no direction. ptB is therefore nudged 0.1
        ' along X, so a horizontal gradient is made.
        If Geometry.ApproxEqual(ptA, ptB) Then ptB = ptA + New SizeF(0.1!, 0)
        Return New NetFill(New LinearGradientBrush(ptA, ptB, colA, colB), colA.A < 255 OrElse colB.A < 255)
    End Function

    Public Overrides Function CreateTextureBrush(ByVal objImage As SharedImage, ByVal sngScale As Single) As Fill
        Dim br As New TextureBrush(objImage.GetImage)
        ' A scale of 0 or less leaves the texture at the image's own size. A scale of 2 doubles
        ' each tile. The fill is marked opaque whatever the image holds.
        If sngScale > 0 Then br.ScaleTransform(sngScale, sngScale)
        Return New NetFill(br, False)
    End Function

    ''' <summary>
    ''' The six patterns map one to one onto GDI+ hatch styles. Any other pattern falls back to a
    ''' solid fill of the background colour. Transparency follows the background alpha only.
    ''' </summary>
    Public Overrides Function CreateHatchBrush(ByVal colForeground As Color, ByVal colBackground As Color, ByVal ePattern As Shape.FillStyleC.Patterns) As Fill
        Dim eStyle As HatchStyle
        Select Case ePattern
            Case Shape.FillStyleC.Patterns.Horizontal : eStyle = HatchStyle.Horizontal
            Case Shape.FillStyleC.Patterns.Vertical : eStyle = HatchStyle.Vertical
            Case Shape.FillStyleC.Patterns.ForwardDiagonal : eStyle = HatchStyle.ForwardDiagonal
            Case Shape.FillStyleC.Patterns.BackwardDiagonal : eStyle = HatchStyle.BackwardDiagonal
            Case Shape.FillStyleC.Patterns.Cross : eStyle = HatchStyle.Cross
            Case Shape.FillStyleC.Patterns.DiagonalCross : eStyle = HatchStyle.DiagonalCross
            Case Else : Return CreateFill(colBackground)
        End Select
        Return New NetFill(New HatchBrush(eStyle, colForeground, colBackground), colBackground.A < 255)
    End Function

    Public Overrides Function CreateRadialGradientBrush(ByVal ptCentre As PointF, ByVal sngRadius As Single, ByVal colCentre As Color, ByVal colEdge As Color, ByVal rctBounds As RectangleF) As Fill
        Dim objPath As New GraphicsPath
        ' The radius is clamped to at least 0.01, so a zero radius still gives an ellipse with
        ' area for the path gradient. A single surround colour is applied all round the edge.
        objPath.AddEllipse(Geometry.RectangleFromPoint(ptCentre, Math.Max(sngRadius, 0.01!)))
        Dim br As New PathGradientBrush(objPath) With {.CenterPoint = ptCentre, .CenterColor = colCentre, .SurroundColors = {colEdge}}
        Return New NetFill(br, colCentre.A < 255 OrElse colEdge.A < 255)
    End Function

    Public Overrides ReadOnly Property WhiteBrush As Fill
        Get
            Return White
        End Get
    End Property

    Public Overrides ReadOnly Property BlackBrush As Fill
        Get
            Return Black
        End Get
    End Property

    Public Overrides ReadOnly Property BlueBrush As Fill
        Get
            Return Blue
        End Get
    End Property
#End Region

#Region " Page, transforms and clip "
    Public Overrides ReadOnly Property DpiX As Single
        Get
            Return m_gr.DpiX
        End Get
    End Property

    Public Overrides ReadOnly Property DpiY As Single
        Get
            Return m_gr.DpiY
        End Get
    End Property

    Public Overrides Property PageUnit As GraphicsUnit
        Get
            Return m_gr.PageUnit
        End Get
        Set(ByVal value As GraphicsUnit)
            m_gr.PageUnit = value
        End Set
    End Property

    ''' <summary>
    ''' The Transform property returns a copy, so the saved matrix keeps the old value while the new
    ''' translation is composed onto the live one.
    ''' </summary>
    Public Overrides Sub TranslateTransform(ByVal X As Single, ByVal Y As Single)
        m_colTransforms.Push(m_gr.Transform)
        m_gr.TranslateTransform(X, Y)
    End Sub

    Public Overrides Sub MultiplyTransform(ByVal objMatrix As Matrix, ByVal eOrder As MatrixOrder)
        m_colTransforms.Push(m_gr.Transform)
        m_gr.MultiplyTransform(objMatrix, eOrder)
    End Sub

    ''' <summary>
    ''' Restores the transform saved by the most recent TranslateTransform or MultiplyTransform.
    ''' </summary>
    Public Overrides Sub EndTransform()
        m_gr.Transform = m_colTransforms.Pop
    End Sub

    Public Overrides ReadOnly Property ClipBounds As RectangleF
        Get
            Return m_gr.ClipBounds
        End Get
    End Property

    Public Overrides Sub IntersectClip(ByVal rct As RectangleF)
        ' Clip also returns a copy. The region pushed here is the clip as it was before the
        ' intersection.
        m_colClips.Push(m_gr.Clip)
        m_gr.IntersectClip(rct)
    End Sub

    ''' <summary>
    ''' Undoes only the most recent IntersectClip. Nested clips must be restored in reverse order.
    ''' </summary>
    Public Overrides Sub RestoreClip()
        m_gr.Clip = m_colClips.Pop
    End Sub
#End Region

#Region " Text "
    Public Overrides Sub DrawString(ByVal strText As String, ByVal objFont As Font, ByVal objFill As Fill, ByVal ptStart As PointF, Optional ByVal objFormat As StringFormat = Nothing)
        ' A missing fill or empty text draws nothing. Without a format, the GDI+ default layout is
        ' used.
        If objFill Is Nothing OrElse String.IsNullOrEmpty(strText) Then Return
        If objFormat Is Nothing Then
            m_gr.DrawString(strText, objFont, BrushOf(objFill), ptStart)
        Else
            m_gr.DrawString(strText, objFont, BrushOf(objFill), ptStart, objFormat)
        End If
    End Sub

    Public Overrides Sub DrawString(ByVal strText As String, ByVal objFont As Font, ByVal objFill As Fill, ByVal rctLayout As RectangleF, ByVal objFormat As StringFormat)
        If objFill Is Nothing OrElse String.IsNullOrEmpty(strText) Then Return
        m_gr.DrawString(strText, objFont, BrushOf(objFill), rctLayout, objFormat)
    End Sub

    ''' <summary>
    ''' 100000 acts as an unlimited height, and also as the default width. Text wraps at sngWidth,
    ''' so a width of 50 gives lines no wider than 50 units.
    ''' </summary>
    Public Overrides Function MeasureString(ByVal strText As String, ByVal objFont As Font, Optional ByVal sngWidth As Single = 100000, Optional ByVal format As StringFormat = Nothing) As SizeF
        If format Is Nothing Then Return m_gr.MeasureString(strText, objFont, New SizeF(sngWidth, 100000))
        Return m_gr.MeasureString(strText, objFont, New SizeF(sngWidth, 100000), format)
    End Function

    ''' <summary>
    ''' Measures the box of the first intIncludeCharacters characters as laid out in rctBounds.
    ''' MeasureCharacterRanges leaves out the padding that MeasureString adds. For example, "Hello"
    ''' with 3 gives the box of "Hel".
    ''' </summary>
    Public Overrides Function MeasureTextExact(ByVal strText As String, ByVal objFont As Font, ByVal rctBounds As RectangleF, ByVal objFormat As StringFormat, Optional ByVal intIncludeCharacters As Integer = Integer.MaxValue) As RectangleF
        Dim intLength As Integer = Math.Min(intIncludeCharacters, If(strText, "").Length)
        ' No characters gives a box of zero width, one font line high, at the layout's location.
        ' Callers can still place a caret there.
        If intLength <= 0 Then Return New RectangleF(rctBounds.Location, New SizeF(0, objFont.GetHeight(m_gr)))
        ' The format is cloned so the measurable range set here does not change the caller's
        ' StringFormat.
        Using objFormatCopy As StringFormat = If(objFormat Is Nothing, New StringFormat, DirectCast(objFormat.Clone, StringFormat))
            objFormatCopy.SetMeasurableCharacterRanges({New CharacterRange(0, intLength)})
            Dim aRegions() As Region = m_gr.MeasureCharacterRanges(strText, objFont, rctBounds, objFormatCopy)
            ' No region means nothing measurable, so an empty box at the layout location is
            ' returned.
            If aRegions.Length = 0 Then Return New RectangleF(rctBounds.Location, SizeF.Empty)
            Dim rct As RectangleF = aRegions(0).GetBounds(m_gr)
            ' Each region is disposed once the bounds of the first one have been read.
            For Each objRegion As Region In aRegions
                objRegion.Dispose()
            Next
            Return rct
        End Using
    End Function
#End Region

#Region " Lines and areas "
    Public Overrides Sub DrawArc(ByVal rctBounds As RectangleF, ByVal sngStartAngle As Single, ByVal sngEndAngle As Single, Optional ByVal objStroke As Stroke = Nothing)
        ' A stroke is required, and an arc in a rectangle with no width or height is skipped
        ' instead of being drawn.
        If objStroke Is Nothing OrElse rctBounds.Width <= 0 OrElse rctBounds.Height <= 0 Then Return
        m_gr.DrawArc(PenOf(objStroke), rctBounds, sngStartAngle, sngEndAngle)
    End Sub

    Public Overrides Sub DrawBezier(ByVal pt0 As PointF, ByVal pt1 As PointF, ByVal pt2 As PointF, ByVal pt3 As PointF, ByVal objStroke As Stroke)
        If objStroke Is Nothing Then Return
        m_gr.DrawBezier(PenOf(objStroke), pt0, pt1, pt2, pt3)
    End Sub

    Public Overrides Sub DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal objStroke As Stroke)
        If objStroke Is Nothing Then Return
        m_gr.DrawLine(PenOf(objStroke), X1, Y1, X2, Y2)
    End Sub

    Public Overrides Sub DrawLine(ByVal ptA As PointF, ByVal ptB As PointF, ByVal objStroke As Stroke)
        If objStroke Is Nothing Then Return
        m_gr.DrawLine(PenOf(objStroke), ptA, ptB)
    End Sub

    Public Overrides Sub DrawLines(ByVal aPoints() As PointF, ByVal objStroke As Stroke)
        ' A polyline needs at least two points, so shorter arrays draw nothing.
        If objStroke Is Nothing OrElse aPoints Is Nothing OrElse aPoints.Length < 2 Then Return
        m_gr.DrawLines(PenOf(objStroke), aPoints)
    End Sub

    Public Overrides Sub Ellipse(ByVal rct As RectangleF, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)
        ' The fill is painted before the outline, so the outline stays on top. Path, Polygon and
        ' Rectangle use the same order.
        If objFill IsNot Nothing Then m_gr.FillEllipse(BrushOf(objFill), rct)
        If objStroke IsNot Nothing Then m_gr.DrawEllipse(PenOf(objStroke), rct)
    End Sub

    Public Overrides Sub FillPie(ByVal rctBounds As RectangleF, ByVal sngStartAngle As Single, ByVal sngEndAngle As Single, Optional ByVal objFill As Fill = Nothing)
        If objFill Is Nothing OrElse rctBounds.Width <= 0 OrElse rctBounds.Height <= 0 Then Return
        m_gr.FillPie(BrushOf(objFill), rctBounds.X, rctBounds.Y, rctBounds.Width, rctBounds.Height, sngStartAngle, sngEndAngle)
    End Sub

    Public Overrides Sub Path(ByVal objPath As GraphicsPath, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)
        If objPath Is Nothing OrElse objPath.PointCount = 0 Then Return
        If objFill IsNot Nothing Then m_gr.FillPath(BrushOf(objFill), objPath)
        If objStroke IsNot Nothing Then m_gr.DrawPath(PenOf(objStroke), objPath)
    End Sub

    Public Overrides Sub Polygon(ByVal aPoints() As PointF, ByVal objStroke As Stroke, ByVal objFill As Fill)
        If aPoints Is Nothing OrElse aPoints.Length < 2 Then Return
        If objFill IsNot Nothing Then m_gr.FillPolygon(BrushOf(objFill), aPoints)
        If objStroke IsNot Nothing Then m_gr.DrawPolygon(PenOf(objStroke), aPoints)
    End Sub

    Public Overrides Sub Rectangle(ByVal rct As RectangleF, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)
        If objFill IsNot Nothing Then m_gr.FillRectangle(BrushOf(objFill), rct)
        ' The outline is drawn from the rectangle's four values, because DrawRectangle takes
        ' separate single-precision coordinates and not a RectangleF.
        If objStroke IsNot Nothing Then m_gr.DrawRectangle(PenOf(objStroke), rct.X, rct.Y, rct.Width, rct.Height)
    End Sub
#End Region

#Region " Images "
    ''' <summary>
    ''' Looks in the resource manager first. Only when that fails and a positive size is asked for
    ''' does it use the variable-size image. A result of Nothing makes the DrawImage calls draw
    ''' nothing.
    ''' </summary>
    Private Shared Function ResourceImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer) As Image
        Dim img As Image = TryCast(GUIUtilities.RM.GetObject(strResourceName), Image)
        If img Is Nothing AndAlso intPreferredSize > 0 Then img = GUIUtilities.VariableSizeImage(strResourceName, "", intPreferredSize)
        Return img
    End Function

    Private Sub DrawImageInto(ByVal img As Image, ByVal rctDestination As RectangleF, ByVal rctSource As RectangleF, ByVal objAttributes As ImageAttributes)
        If img Is Nothing Then Return
        ' An empty source rectangle means the whole image.
        If rctSource.IsEmpty Then rctSource = New RectangleF(0, 0, img.Width, img.Height)
        ' The rectangle form serves where there are no attributes.
        If objAttributes Is Nothing Then
            m_gr.DrawImage(img, rctDestination, rctSource, GraphicsUnit.Pixel)
            Return
        End If
        ' With attributes, the destination becomes its top-left, top-right and bottom-left
        ' corners, which is the form the points overload takes. That overload then handles the
        ' attributes.
        Dim aPoints() As PointF = {rctDestination.Location, New PointF(rctDestination.Right, rctDestination.Top), New PointF(rctDestination.Left, rctDestination.Bottom)}
        DrawImageInto(img, aPoints, rctSource, objAttributes)
    End Sub

    Private Sub DrawImageInto(ByVal img As Image, ByVal aDestinationPoints() As PointF, ByVal rctSource As RectangleF, ByVal objAttributes As ImageAttributes)
        If img Is Nothing Then Return
        If rctSource.IsEmpty Then rctSource = New RectangleF(0, 0, img.Width, img.Height)
        ' Mono draws the destination-points form unscaled by the transform, so the points are
        ' transformed here and drawn with none.
        Dim aPoints() As PointF = aDestinationPoints.Take(3).ToArray
        Dim mtxWorld As Matrix = m_gr.Transform
        ' The points are mapped into device space by the current transform. For example, with a
        ' translation of (10, 5), point (0, 0) becomes (10, 5). The transform is then reset for
        ' the draw and put back after it.
        mtxWorld.TransformPoints(aPoints)
        m_gr.ResetTransform()
        m_gr.DrawImage(img, aPoints, rctSource, GraphicsUnit.Pixel, objAttributes)
        m_gr.Transform = mtxWorld
    End Sub

    Public Overrides Sub DrawImage(ByVal objImage As MemoryImage, ByVal rctDestination As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
        ' A null or empty MemoryImage is skipped. GetImage decodes the image only once and keeps
        ' it.
        If objImage Is Nothing OrElse objImage.IsNull Then Return
        DrawImageInto(objImage.GetImage, rctDestination, RectangleF.Empty, objAttributes)
    End Sub

    Public Overrides Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
        DrawImageInto(ResourceImage(strResourceName, intPreferredSize), rctDestination, RectangleF.Empty, objAttributes)
    End Sub

    Public Overrides Sub DrawImage(ByVal objImage As MemoryImage, ByVal rctDestination As RectangleF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
        If objImage Is Nothing OrElse objImage.IsNull Then Return
        DrawImageInto(objImage.GetImage, rctDestination, rctSource, objAttributes)
    End Sub

    Public Overrides Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
        DrawImageInto(ResourceImage(strResourceName, intPreferredSize), rctDestination, rctSource, objAttributes)
    End Sub

    Public Overrides Sub DrawImage(ByVal objImage As MemoryImage, ByVal aDestinationPoints() As PointF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
        If objImage Is Nothing OrElse objImage.IsNull Then Return
        DrawImageInto(objImage.GetImage, aDestinationPoints, rctSource, objAttributes)
    End Sub

    Public Overrides Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal aDestinationPoints() As PointF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As ImageAttributes = Nothing)
        DrawImageInto(ResourceImage(strResourceName, intPreferredSize), aDestinationPoints, rctSource, objAttributes)
    End Sub
#End Region

    Public Overrides Sub Dispose()
        ' The Graphics is disposed only when the constructor was told to. The shared fills are
        ' never disposed here.
        If m_bolDisposeGraphics Then m_gr.Dispose()
    End Sub

End Class
