' Renders the program's Canvas drawing calls onto a Obmevel report canvas (ICanvas), turning
' strokes, fills, fonts, transforms, clips and images into that library's objects. Strokes and
' fills are made here as PDFStroke and PDFBrush wrappers around Obmevel pens and brushes, and the
' draw methods cast their arguments back to these types, so they must come from this canvas. Pen,
' brush and font belong to the target canvas, so each draw call assigns them just before drawing,
' and a Nothing fill leaves the last brush in place. Fonts are found through a shared
' family-and-style table of font files, filled once by the static constructor from the Windows
' registry or fontconfig, then cached per instance by size. Images go through as their encoded
' stream, or are re-rendered to PNG when cropping, attributes or a resource source call for it.
Option Explicit On
Option Strict On

Imports Obmevel.Report
Imports Microsoft.Win32
Imports System.IO
Imports DRAW = System.Drawing

''' <summary>
''' Adapts the program's drawing Canvas to a Obmevel report canvas. Pens, brushes and fonts are
''' canvas state, so every draw call sets what it needs just before drawing. Only pixel page
''' units at a fixed 96 dpi are supported.
''' </summary>
Public Class PDFCanvas

    Inherits Canvas

    ''' <summary>
    ''' Every draw, transform and clip call is forwarded to m_objCanvas; the report object is only
    ''' stored by the constructor.
    ''' </summary>
    Private ReadOnly m_objCanvas As ICanvas, m_objReport As Report

    ''' <summary>
    ''' Pen width in pixels for hatch lines drawn into the 64 by 64 tile built by
    ''' CreateHatchingBitmap.
    ''' </summary>
    Private Const HatchScale As Single = 2.0F

#Region "ConstantsAndFields"

    ''' <summary>
    ''' Shared by all instances and handed out by WhiteBrush, BlackBrush and BlueBrush, so callers
    ''' receive the same PDFBrush objects each time.
    ''' </summary>
    Private Shared ReadOnly White As New PDFBrush(Obmevel.Graphics.Brushes.White)
    Private Shared ReadOnly Black As New PDFBrush(Obmevel.Graphics.Brushes.Black)
    Private Shared ReadOnly Blue As New PDFBrush(Obmevel.Graphics.Brushes.Blue)

    ''' <summary>
    ''' Maps FontKey(family, style) to a font file name or path; filled once by the static
    ''' constructor and shared by all instances.
    ''' </summary>
    Private Shared FontFiles As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Per-instance cache of created fonts, keyed by the family/style key XORed with the size's
    ''' hash, so each family, style and size is built once per canvas.
    ''' </summary>
    Private CreatedFonts As New Dictionary(Of Integer, Obmevel.Graphics.Font)

#End Region

#Region "Class"

#Region "Construction"

    Public Sub New(ByVal obj As ICanvas, ByVal objReport As Report)

        m_objCanvas = obj
        m_objReport = objReport

    End Sub

#End Region

    ''' <summary>
    ''' Stroke whose settings live in an Obmevel Pen; each setter builds a new Pen that copies the
    ''' current pen's other settings and swaps in the one changed value.
    ''' </summary>
    Private Class PDFStroke

        Inherits Stroke

        Public Pen As Obmevel.Graphics.Pen

        Public Sub New(ByVal col As Color, Optional ByVal sngWidth As Single = 1.0F)

            ' New strokes start solid, with flat caps, mitred joins and a miter limit of 10.
            Pen = New Obmevel.Graphics.Pen(col, sngWidth, Obmevel.Graphics.DashStyle.Solid, Obmevel.Graphics.LineCap.Flat, Obmevel.Graphics.LineJoin.Miter, 10.0F)

        End Sub

        Public Overrides ReadOnly Property Color() As Color
            Get
                Return PDFSupport.ToNet(Pen.Color)
            End Get
        End Property

        Public Overrides Property DashPattern() As Single()
            Get
                Return Pen.Pattern
            End Get
            Set(ByVal value As Single())
                Pen = New Obmevel.Graphics.Pen(Pen.Color, Pen.Width, Pen.Style, value, Pen.Cap, Pen.Join, Pen.MiterLimit)
            End Set
        End Property

        Public Overrides Property DashStyle() As Drawing2D.DashStyle
            Get
                Return PDFSupport.ToNet(Pen.Style)
            End Get
            Set(ByVal value As Drawing2D.DashStyle)
                Pen = New Obmevel.Graphics.Pen(Pen.Color, Pen.Width, PDFSupport.ToObmevel(value), Pen.Cap, Pen.Join, Pen.MiterLimit)
            End Set
        End Property

        Public Overrides Property EndCap() As Drawing2D.LineCap
            Get
                Return PDFSupport.ToNet(Pen.Cap)
            End Get
            Set(ByVal value As Drawing2D.LineCap)
                Pen = New Obmevel.Graphics.Pen(Pen.Color, Pen.Width, Pen.Style, PDFSupport.ToObmevel(value), Pen.Join, Pen.MiterLimit)
            End Set
        End Property

        Public Overrides Property LineJoin() As Drawing2D.LineJoin
            Get
                Return PDFSupport.ToNet(Pen.Join)
            End Get
            Set(ByVal value As Drawing2D.LineJoin)
                Pen = New Obmevel.Graphics.Pen(Pen.Color, Pen.Width, Pen.Style, Pen.Cap, PDFSupport.ToObmevel(value), Pen.MiterLimit)
            End Set
        End Property

        Public Overrides Property MiterLimit() As Single
            Get
                Return Pen.MiterLimit
            End Get
            Set(ByVal sngMiterLimit As Single)
                Pen = New Obmevel.Graphics.Pen(Pen.Color, Pen.Width, Pen.Style, Pen.Cap, Pen.Join, sngMiterLimit)
            End Set
        End Property

    End Class

    Private Class PDFBrush

        Inherits Fill

        Public Brush As Obmevel.Graphics.Brush

        Public Sub New(ByVal objBrush As Obmevel.Graphics.Brush)

            Brush = objBrush

        End Sub

        ''' <summary>
        ''' Only a solid brush can report transparency: alpha 128 gives True, alpha 255 gives False,
        ''' and gradient and texture brushes always report False.
        ''' </summary>
        Public Overrides ReadOnly Property IsTransparent() As Boolean
            Get
                If TypeOf Brush Is Obmevel.Graphics.SolidColorBrush Then
                    Return (CType(Brush, Obmevel.Graphics.SolidColorBrush).Color.A < 255)
                End If
                Return False
            End Get
        End Property

    End Class

#End Region

#Region "CreateBrushes"

    ''' <summary>
    ''' Runs before the first use of the class, so FontFiles is filled before any GetFont call.
    ''' </summary>
    Shared Sub New()

        ScanFonts()

    End Sub

    Public Overrides Function CreateStroke(ByVal col As Color, Optional ByVal sngWidth As Single = 1.0F) As Stroke

        Return New PDFStroke(col, sngWidth)

    End Function

    Public Overrides Function CreateFill(ByVal col As Color) As Fill

        Return New PDFBrush(New Obmevel.Graphics.SolidColorBrush(col))

    End Function

    Public Overrides Function CreateLinearGradientFill(ByVal ptA As PointF, ByVal ptB As PointF, ByVal colA As Color, ByVal colB As Color) As Fill

        ' Only the direction from ptA to ptB reaches the brush, as an angle; the two points'
        ' positions and distance are not passed on.
        Return New PDFBrush(New Obmevel.Graphics.LinearGradientBrush(PDFSupport.ToObmevel(colA), PDFSupport.ToObmevel(colB), Geometry.DotNetAngle(Geometry.VectorAngle(Geometry.VectorTo(ptA, ptB)))))

    End Function

    Public Overrides Function CreateTextureBrush(ByVal objImage As SharedImage, ByVal sngScale As Single) As Fill

        Dim objPDFImage As Obmevel.Graphics.Image

        ' Lightweight images are drawn from their named resource at a preferred size of 64; others
        ' come from the in-memory image. Passing Nothing as the source rectangle gives an empty
        ' RectangleF, which PrepareImage widens to the whole image.
        If objImage.IsLightweight Then
            objPDFImage = PrepareImage(Nothing, objImage.ResourceName, 64, Nothing, Nothing)
        Else
            objPDFImage = PrepareImage(objImage.MemoryImage, Nothing, 0, Nothing, Nothing)
        End If

        Return New PDFBrush(New Obmevel.Graphics.TextureBrush(objPDFImage, 0.0F, sngScale))

    End Function

    Public Overrides Function CreateHatchBrush(ByVal colForeground As Color, ByVal colBackground As Color, ByVal ePattern As w.FillStyleC.Patterns) As Fill

        ' The hatch tile is drawn with GDI+, PNG-encoded into this stream and then wrapped as an
        ' Obmevel image for a texture brush.
        Dim objStream As New MemoryStream()

        ' The bitmap is disposed once encoded, since only the PNG bytes in the stream are kept.
        Using objBitmap As Bitmap = CreateHatchingBitmap(colForeground, colBackground, ePattern)
            objBitmap.Save(objStream, Imaging.ImageFormat.Png)
        End Using

        Return New PDFBrush(New Obmevel.Graphics.TextureBrush(New Obmevel.Graphics.Image(objStream), 0.0F, 0.13804348F))

    End Function

    ''' <summary>
    ''' Draws one 64 by 64 tile of the pattern on a background fill; the caller owns and disposes
    ''' the returned bitmap.
    ''' </summary>
    Private Shared Function CreateHatchingBitmap(ByVal colForeground As Color, ByVal colBackground As Color, ByVal ePattern As w.FillStyleC.Patterns) As Bitmap

        Dim objBitmap As New Bitmap(64, 64, Imaging.PixelFormat.Format32bppArgb)

        Using g As Graphics = Graphics.FromImage(objBitmap), objPen As New Pen(colForeground, HatchScale)

            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.Clear(colBackground)

            ' i starts left of and above the tile so diagonals beginning outside it still cross
            ' it; with a step of 16 it takes the 13 values -64, -48, ... 128, and the loop leaves
            ' when i reaches 144.
            Dim i As Integer = -64

            Do While True

                Select Case ePattern

                    ' A backward diagonal from (i,0) to (i-64,64) only reaches the lower-right
                    ' corner when i is near 128, which is why the loop runs past the tile width.
                    Case w.FillStyleC.Patterns.BackwardDiagonal
                        g.DrawLine(objPen, i, 0, i - 64, 64)

                    Case w.FillStyleC.Patterns.Cross
                        ' Horizontal and vertical lines at i below 0 or above 64 fall outside the
                        ' bitmap and leave no mark; the spacing of 16 divides 64, so the tile
                        ' repeats without a seam.
                        g.DrawLine(objPen, 0, i, 64, i)
                        g.DrawLine(objPen, i, 0, i, 64)

                    Case w.FillStyleC.Patterns.DiagonalCross
                        g.DrawLine(objPen, i, 0, i + 64, 64)
                        g.DrawLine(objPen, i, 0, i - 64, 64)

                    Case w.FillStyleC.Patterns.ForwardDiagonal
                        g.DrawLine(objPen, i, 0, i + 64, 64)

                    Case w.FillStyleC.Patterns.Horizontal
                        g.DrawLine(objPen, 0, i, 64, i)

                    Case w.FillStyleC.Patterns.Vertical
                        g.DrawLine(objPen, i, 0, i, 64)

                    ' Empty draws nothing, so the tile is plain background colour.
                    Case w.FillStyleC.Patterns.Empty

                    Case Else
                        ' Any other pattern throws on the first pass, before a line is drawn.
                        Throw New ArgumentException()

                End Select

                i += 128 \ 8

                If i > 128 Then Exit Do

            Loop

        End Using

        Return objBitmap

    End Function

    Public Overrides Function CreateRadialGradientBrush(ByVal ptCentre As PointF, ByVal sngRadius As Single,
                                                        ByVal colCentre As Color, ByVal colEdge As Color, ByVal rctBounds As RectangleF) As Fill

        ' The centre is expressed as a fraction of the bounds: bounds (10,20,100,50) with centre
        ' (60,45) give (0.5,0.5), the middle of the shape.
        Dim ptFocusDN As New PointF((ptCentre.X - rctBounds.X) / rctBounds.Width, (ptCentre.Y - rctBounds.Y) / rctBounds.Height)

        ' Centre and radius are fixed at 0.5 and 1 in the library's relative units; only the focus
        ' point varies with the arguments.
        Return New PDFBrush(New Obmevel.Graphics.RadialGradientBrush(PDFSupport.ToObmevel(colCentre), PDFSupport.ToObmevel(colEdge), 0.0F,
                                                            New Obmevel.Graphics.Point(0.5F, 0.5F), New Obmevel.Graphics.Point(1.0F, 1.0F), PDFSupport.ToObmevel(ptFocusDN)))

    End Function

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property WhiteBrush() As Fill
        Get
            Return White
        End Get
    End Property

    Public Overrides ReadOnly Property BlackBrush() As Fill
        Get
            Return Black
        End Get
    End Property

    Public Overrides ReadOnly Property BlueBrush() As Fill
        Get
            Return Blue
        End Get
    End Property

#End Region

#Region "Rendering"

#Region "Page"

    ''' <summary>
    ''' The resolution is fixed at 96 in both axes whatever the target, matching the pixel-only
    ''' PageUnit rule.
    ''' </summary>
    Public Overrides ReadOnly Property DpiX() As Single
        Get
            Return 96.0F
        End Get
    End Property

    Public Overrides ReadOnly Property DpiY() As Single
        Get
            Return 96.0F
        End Get
    End Property

    Public Overrides Property PageUnit() As GraphicsUnit
        Get
            Return MyBase.PageUnit
        End Get
        Set(ByVal eUnit As GraphicsUnit)
            ' Any unit other than Pixel throws before the base value changes, so PageUnit can only
            ' ever hold Pixel.
            If Not eUnit = GraphicsUnit.Pixel Then Throw New ArgumentException()
            MyBase.PageUnit = eUnit
        End Set
    End Property

#End Region

#Region "Transform"

    ''' <summary>
    ''' Each TranslateTransform and MultiplyTransform saves the canvas state before changing it, so
    ''' each must be matched by exactly one EndTransform, whose RestoreState pops that saved state.
    ''' </summary>
    Public Overrides Sub TranslateTransform(ByVal X As Single, ByVal Y As Single)

        m_objCanvas.SaveState()
        m_objCanvas.Translate(X, Y)

    End Sub

    Public Overrides Sub MultiplyTransform(ByVal objMatrix As DRAW.Drawing2D.Matrix, ByVal eOrder As DRAW.Drawing2D.MatrixOrder)

        m_objCanvas.SaveState()
        ' The GDI+ matrix is converted into an Obmevel matrix and applied to the current
        ' transform; eOrder is not passed on.
        m_objCanvas.Transform(New Obmevel.Graphics.Matrix(objMatrix))

    End Sub

    Public Overrides Sub EndTransform()

        m_objCanvas.RestoreState()

    End Sub

#End Region

#Region "Clip"

    Public Overrides ReadOnly Property ClipBounds() As RectangleF
        Get
            ' A fixed rectangle 10000 wide and 20000 high starting at y = -10000 is reported, not
            ' the clip set by IntersectClip.
            Return New RectangleF(0, -10000, 10000, 20000)
        End Get
    End Property

    Public Overrides Sub IntersectClip(ByVal rct As RectangleF)

        ' The clip is pushed on the target canvas; each IntersectClip needs a matching
        ' RestoreClip.
        m_objCanvas.SaveClip(rct.X, rct.Y, rct.Width, rct.Height)

    End Sub

    Public Overrides Sub RestoreClip()

        m_objCanvas.RestoreClip()

    End Sub

#End Region

#Region "Text"

    Public Overrides Sub DrawString(ByVal strText As String, ByVal objFont As Font, ByVal objFill As Fill,
                                    ByVal ptStart As PointF, Optional ByVal objFormat As StringFormat = Nothing)

        ' Font and brush must be set right before drawing because they are target canvas state; a
        ' Nothing fill keeps the previous brush.
        m_objCanvas.Font = GetFont(objFont)
        SetBrush(objFill)
        m_objCanvas.DrawString(ptStart, strText)

    End Sub

    Public Overrides Sub DrawString(ByVal strText As String, ByVal objFont As Font, ByVal objFill As Fill,
                                    ByVal rctLayout As RectangleF, ByVal objFormat As StringFormat)

        m_objCanvas.Font = GetFont(objFont)
        SetBrush(objFill)
        ' Requires objFormat, since its Alignment and LineAlignment are read to choose the
        ' horizontal and vertical placement within rctLayout.
        m_objCanvas.DrawString(rctLayout, strText, PDFSupport.ToObmevelHorizontal(objFormat.Alignment), PDFSupport.ToObmevelVertical(objFormat.LineAlignment))

    End Sub

    Public Overrides Function MeasureString(ByVal strText As String, ByVal objFont As Font, Optional ByVal sngWidth As Single = 100000, Optional ByVal format As StringFormat = Nothing) As DRAW.SizeF

        m_objCanvas.Font = GetFont(objFont)

        ' The font is set before measuring because measurement uses the canvas font; the width is
        ' reduced by 2, so the default 100000 becomes 99998.
        Return m_objCanvas.MeasureText(strText, sngWidth - 2)

    End Function

    Public Overrides Function MeasureTextExact(ByVal strText As String, ByVal objFont As Font, ByVal rctBounds As RectangleF, ByVal objFormat As StringFormat,
                                               Optional ByVal intIncludeCharacters As Integer = 2147483647) As RectangleF

        m_objCanvas.Font = GetFont(objFont)

        ' The same 2-unit reduction as MeasureString is applied to the bounds width; the result is
        ' placed at the bounds' top-left corner with the measured size.
        Dim sngSize As SizeF = m_objCanvas.MeasureText(strText, rctBounds.Width - 2)

        Return New RectangleF(rctBounds.Location, sngSize)

    End Function

    Private Shared Function FontKey(ByVal strFamily As String, ByVal eStyle As FontStyle) As Integer

        ' The family's string hash is XORed with the style, giving one integer per family and
        ' style pair for both the registry and fontconfig tables.
        Return strFamily.GetHashCode() Xor eStyle.GetHashCode()

    End Function

    Private Shared Sub ScanFonts()

        Try
            ' Opened read-only; on systems without this key OpenSubKey returns Nothing and the
            ' fontconfig path is used.
            Using objFonts As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts", False)

                ' Without the Windows list (other systems), fontconfig lists the font files.
                If objFonts Is Nothing Then
                    ScanFontconfig()
                    Return
                End If

                ' Value names look like "Example Bold Italic (TrueType)", and each value holds the
                ' font file name or path.
                For Each strFont As String In objFonts.GetValueNames()

                    ' Empty names and entries marked OpenType are skipped; only entries marked
                    ' TrueType are recorded.
                    If Not strFont = "" AndAlso Not strFont.Contains("(OpenType)") AndAlso strFont.Contains("(TrueType)") Then

                        Dim strName As String = strFont.Replace(" (TrueType)", "")
                        Dim eStyle As FontStyle = FontStyle.Regular

                        ' Italic and Bold words are each stripped from the name and added to the
                        ' style, so "Example Bold Italic" becomes family "Example" with Bold and
                        ' Italic.
                        For Each fs As FontStyle In {FontStyle.Italic, FontStyle.Bold}
                            If strName.Contains(" " & fs.ToString()) Then
                                eStyle = eStyle Or fs
                                strName = strName.Replace(" " & fs.ToString(), "")
                            End If
                        Next

                        Dim strFile As String = CStr(objFonts.GetValue(strFont))
                        Dim intKey As Integer = FontKey(strName, eStyle)

                        ' When two entries give the same key, the first one listed wins and later
                        ' ones are ignored.
                        If Not FontFiles.ContainsKey(intKey) Then
                            FontFiles.Add(intKey, strFile)
                        End If

                    End If

                Next

            End Using

        Catch ex As Exception
            ' Failures, including a failed fc-list start inside ScanFontconfig, are logged and not
            ' rethrown, so FontFiles may be empty or partly filled and GetFont falls back to
            ' Arial.
            Misc.LogSubError("Failed to scan fonts in registry for PDF: " & ex.ToString(), False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Records the TrueType files which fontconfig lists (fc-list), by family and style as the
    ''' registry scan does.
    ''' </summary>
    Private Shared Sub ScanFontconfig()

        ' The format gives one line per font: first family name, first style name and file path,
        ' separated by '|'.
        Dim objInfo As New ProcessStartInfo("fc-list", "--format ""%{family[0]}|%{style[0]}|%{file}\n""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using objProcess As Process = Process.Start(objInfo)
            ' Output is read to the end before WaitForExit, so the child never blocks on a full
            ' output pipe while this waits for it.
            For Each strLine As String In objProcess.StandardOutput.ReadToEnd().Split(ChrW(10))
                Dim aParts() As String = strLine.Split("|"c)
                ' Lines without exactly three parts, including the empty one after the final
                ' newline, and files not ending in .ttf are skipped.
                If aParts.Length <> 3 OrElse Not aParts(2).EndsWith(".ttf", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim eStyle As FontStyle = FontStyle.Regular
                ' Style is found by substring: "Bold Oblique" gives Bold with Italic, and a style
                ' such as "Book" stays Regular.
                If aParts(1).Contains("Bold") Then eStyle = eStyle Or FontStyle.Bold
                If aParts(1).Contains("Italic") OrElse aParts(1).Contains("Oblique") Then eStyle = eStyle Or FontStyle.Italic
                Dim intKey As Integer = FontKey(aParts(0), eStyle)
                If Not FontFiles.ContainsKey(intKey) Then FontFiles.Add(intKey, aParts(2))
            Next
            objProcess.WaitForExit()
        End Using

    End Sub

    Private Function GetFont(ByVal objNet As Font) As Obmevel.Graphics.Font

        Dim intKey As Integer = FontKey(objNet.FontFamily.Name, objNet.Style)
        ' The size hash is folded in so 10pt and 12pt of the same family and style get separate
        ' cache entries.
        Dim intSpecKey As Integer = intKey Xor objNet.Size.GetHashCode()

        If Not CreatedFonts.ContainsKey(intSpecKey) Then

            Try

                Dim intReg As Integer = FontKey(objNet.FontFamily.Name, FontStyle.Regular)

                ' A styled font with no file of its own falls back to the family's regular file:
                ' Bold "Example" with only a regular entry uses the regular file at the requested
                ' size.
                If Not FontFiles.ContainsKey(intKey) AndAlso Not objNet.Style = FontStyle.Regular AndAlso
                FontFiles.ContainsKey(intReg) Then
                    intKey = intReg
                End If

                If FontFiles.ContainsKey(intKey) Then

                    Dim strFile As String = FontFiles(intKey)

                    ' Registry values are often bare file names, which are resolved against the
                    ' system Fonts folder; fontconfig paths already contain a separator and are
                    ' used as they are.
                    If Not strFile.Contains(IO.Path.DirectorySeparatorChar) Then
                        strFile = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), strFile)
                    End If

                    CreatedFonts.Add(intSpecKey, New Obmevel.Graphics.Font(strFile, objNet.Size))

                Else
                    ' With no file for the family, the library's built-in Arial at the requested
                    ' size is used and cached, so the message is logged once per family, style and
                    ' size.
                    Misc.LogSubError("Did not detect a font file in the registry for font, " & objNet.ToString(), False, False)
                    CreatedFonts.Add(intSpecKey, New Obmevel.Graphics.Fonts.Arial(objNet.Size))
                End If

            Catch ex As Exception
                Misc.LogSubError("Failed to create PDF font for: " & objNet.ToString() & "; " & ex.ToString(), False, False)
                ' A failure while creating the font is also cached as Arial, so later calls with
                ' the same font do not retry or log again.
                CreatedFonts.Add(intSpecKey, New Obmevel.Graphics.Fonts.Arial(objNet.Size))
            End Try

        End If

        Return CreatedFonts(intSpecKey)

    End Function

#End Region

#Region "Pen and Brush"

    Private Sub SetBrush(ByVal objFill As Fill)

        ' Nothing keeps the current brush; any fill not made by this canvas fails the cast to
        ' PDFBrush.
        If Not objFill Is Nothing Then m_objCanvas.Brush = CType(objFill, PDFBrush).Brush

    End Sub

#End Region

#Region "Shapes"

    Public Overrides Sub DrawArc(ByVal rctBounds As RectangleF, ByVal sngStartAngle As Single, ByVal sngEndAngle As Single,
                                 Optional ByVal objStroke As Stroke = Nothing)

        ' With no stroke nothing is drawn, since an arc is only ever stroked here.
        If objStroke Is Nothing Then Return
        m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        m_objCanvas.DrawArc(rctBounds.X, rctBounds.Y, rctBounds.Width, rctBounds.Height, sngStartAngle, sngEndAngle, Obmevel.Graphics.PaintMode.Stroke)

    End Sub

    Public Overrides Sub DrawBezier(ByVal pt0 As PointF, ByVal pt1 As PointF, ByVal pt2 As PointF, ByVal pt3 As PointF,
                                    ByVal objStroke As Stroke)

        ' The stroke is required here; it is cast to PDFStroke, so Nothing or a stroke from
        ' another canvas cannot supply a pen.
        m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        m_objCanvas.DrawBezier(New PointF() {pt0, pt1, pt2, pt3})

    End Sub

    Public Overrides Sub DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal objStroke As Stroke)

        m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        m_objCanvas.DrawLine(X1, Y1, X2, Y2)

    End Sub

    Public Overrides Sub DrawLine(ByVal ptA As PointF, ByVal ptB As PointF, ByVal objStroke As Stroke)

        m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        m_objCanvas.DrawLine(ptA, ptB)

    End Sub

    Public Overrides Sub DrawLines(ByVal aPoints() As PointF, ByVal objStroke As Stroke)

        m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        m_objCanvas.DrawLines(New Obmevel.Graphics.PointCollection(aPoints))

    End Sub

    Public Overrides Sub Ellipse(ByVal rct As RectangleF, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)

        If Not objStroke Is Nothing Then m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        If Not objFill Is Nothing Then SetBrush(objFill)

        ' The paint mode follows the arguments: no stroke gives Fill, even when the fill is also
        ' Nothing and the previous brush is used; a stroke alone gives Stroke; both give
        ' FillStroke.
        m_objCanvas.DrawEllipse(rct, If(objStroke Is Nothing, Obmevel.Graphics.PaintMode.Fill,
                                        If(objFill Is Nothing, Obmevel.Graphics.PaintMode.Stroke,
                                           Obmevel.Graphics.PaintMode.FillStroke)))

    End Sub

    Public Overrides Sub FillPie(ByVal rctBounds As RectangleF, ByVal sngStartAngle As Single, ByVal sngEndAngle As Single,
                                 Optional ByVal objFill As Fill = Nothing)

        ' A Nothing fill paints the pie with whatever brush the canvas last held.
        SetBrush(objFill)
        m_objCanvas.DrawPie(rctBounds.X, rctBounds.Y, rctBounds.Width, rctBounds.Height, sngStartAngle, sngEndAngle, Obmevel.Graphics.PaintMode.Fill)

    End Sub

    Public Overrides Sub Path(ByVal objPath As Drawing2D.GraphicsPath, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)

        If Not objStroke Is Nothing Then m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        If Not objFill Is Nothing Then SetBrush(objFill)

        m_objCanvas.StartShape(If(objStroke Is Nothing, Obmevel.Graphics.PaintMode.Fill,
                                 If(objFill Is Nothing, Obmevel.Graphics.PaintMode.Stroke,
                                    Obmevel.Graphics.PaintMode.FillStroke)))

        ' Each element's first point is the current position, so Points(1) is a line's end and
        ' Points(1) to Points(3) are a bezier's controls and end; a starting element first moves
        ' to Points(0).
        For Each el As PathElement In PathElement.WithinPath(objPath, False, False)

            If el.IsStart Then m_objCanvas.MoveTo(el.Points(0))

            If el.IsLine Then
                m_objCanvas.LineTo(el.Points(1))
            ElseIf el.IsBezier Then
                m_objCanvas.CurveTo(el.Points(1), el.Points(2), el.Points(3))
            End If

        Next

        ' The shape is painted with the mode chosen by StartShape once every element has been
        ' added.
        m_objCanvas.EndShape()

    End Sub

    Public Overrides Sub Polygon(ByVal aPoints() As PointF, ByVal objStroke As Stroke, ByVal objFill As Fill)

        If Not objStroke Is Nothing Then m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        If Not objFill Is Nothing Then SetBrush(objFill)
        ' The paint mode is chosen by the same rule as Ellipse.
        m_objCanvas.DrawPolygon(New Obmevel.Graphics.PointCollection(aPoints), If(objStroke Is Nothing, Obmevel.Graphics.PaintMode.Fill,
                                                                         If(objFill Is Nothing, Obmevel.Graphics.PaintMode.Stroke,
                                                                            Obmevel.Graphics.PaintMode.FillStroke)))

    End Sub

    Public Overrides Sub Rectangle(ByVal rct As RectangleF, Optional ByVal objStroke As Stroke = Nothing, Optional ByVal objFill As Fill = Nothing)

        If Not objStroke Is Nothing Then m_objCanvas.Pen = CType(objStroke, PDFStroke).Pen
        If Not objFill Is Nothing Then SetBrush(objFill)
        ' The paint mode is chosen by the same rule as Ellipse.
        m_objCanvas.DrawRectangle(rct, If(objStroke Is Nothing, Obmevel.Graphics.PaintMode.Fill,
                                          If(objFill Is Nothing, Obmevel.Graphics.PaintMode.Stroke,
                                             Obmevel.Graphics.PaintMode.FillStroke)))

    End Sub

#End Region

#Region "Images"

    Private Function PrepareImage(ByVal objImage As MemoryImage, ByVal strResource As String, ByVal intPreferredSize As Integer,
                                  ByVal rctSource As RectangleF, ByVal objAttributes As Imaging.ImageAttributes) As Obmevel.Graphics.Image

        ' A Nothing memory image selects the named resource at the preferred size instead.
        Dim imgNet As Image = If(Not objImage Is Nothing, objImage.GetImage(), GUIUtilities.VariableSizeImage(strResource, "", intPreferredSize))

        ' An empty source, as passed by CreateTextureBrush, means the whole image.
        If rctSource.IsEmpty Then rctSource = CType(Misc.Bounds(imgNet), RectangleF)

        ' The image is redrawn when only part of it is wanted, when attributes other than the
        ' normal drawing attributes are given, or when it comes from a resource; otherwise the
        ' original encoded stream is used.
        If (Not rctSource.Equals(Geometry.ToRectangleF(Misc.Bounds(imgNet))) OrElse (Not objAttributes Is Nothing AndAlso
            Not objAttributes Is GUIUtilities.DrawImageNormal)) Or objImage Is Nothing Then

            'Useful as pdf does not support stretched out repeating images, so we lose their ability to tile:
            Dim rctPrecrop As RectangleF = Geometry.Normalise(rctSource)
            ' The bitmap is the size of the source region: a source of (10,10,32,16) gives a 32 by
            ' 16 bitmap with that region drawn into all of it.
            Dim bmpPreCropped As New Bitmap(CInt(rctPrecrop.Width), CInt(rctPrecrop.Height), Imaging.PixelFormat.Format32bppArgb)

            Using gPreCrop As Graphics = Graphics.FromImage(bmpPreCropped)
                ' Cleared to transparent so areas the drawn image leaves untouched stay
                ' see-through in the PNG.
                gPreCrop.Clear(Color.Transparent)
                GUIUtilities.DrawImage(gPreCrop, imgNet, rctSource, CType(Misc.Bounds(bmpPreCropped), RectangleF), objAttributes)
            End Using

            Dim objStream As New MemoryStream()
            bmpPreCropped.Save(objStream, Imaging.ImageFormat.Png)
            Return New Obmevel.Graphics.Image(objStream)

        End If

        ' Reached only for a memory image drawn whole with no special attributes, so its own
        ' stream is embedded without re-encoding.
        Return New Obmevel.Graphics.Image(objImage.GetStream())

    End Function

    Public Overrides Sub DrawImage(ByVal objImage As MemoryImage, ByVal rctDestination As RectangleF, Optional ByVal objAttributes As DRAW.Imaging.ImageAttributes = Nothing)

        ' Passing the image's full bounds as source means only the attributes can cause
        ' re-rendering.
        Dim objPDFImage As Obmevel.Graphics.Image = PrepareImage(objImage, Nothing, 0, CType(Misc.Bounds(objImage.GetImage()), RectangleF), objAttributes)

        m_objCanvas.DrawImage(objPDFImage, rctDestination.X, rctDestination.Y, rctDestination.Width, rctDestination.Height)

    End Sub

    Public Overrides Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF,
                                   Optional ByVal objAttributes As DRAW.Imaging.ImageAttributes = Nothing)

        ' Nothing gives an empty source rectangle, so the whole resource image is used; resource
        ' images are always re-rendered to PNG by PrepareImage.
        Dim objPDFImage As Obmevel.Graphics.Image = PrepareImage(Nothing, strResourceName, intPreferredSize, Nothing, objAttributes)

        m_objCanvas.DrawImage(objPDFImage, rctDestination.X, rctDestination.Y, rctDestination.Width, rctDestination.Height)

    End Sub

    Public Overrides Sub DrawImage(ByVal objImage As MemoryImage, ByVal rctDestination As RectangleF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As DRAW.Imaging.ImageAttributes = Nothing)

        Dim objPDFImage As Obmevel.Graphics.Image = PrepareImage(objImage, Nothing, 0, rctSource, objAttributes)

        m_objCanvas.DrawImage(objPDFImage, rctDestination.X, rctDestination.Y, rctDestination.Width, rctDestination.Height)

    End Sub

    Public Overrides Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal rctDestination As RectangleF, ByVal rctSource As RectangleF, Optional ByVal objAttributes As DRAW.Imaging.ImageAttributes = Nothing)

        Dim objPDFImage As Obmevel.Graphics.Image = PrepareImage(Nothing, strResourceName, intPreferredSize, rctSource, objAttributes)

        m_objCanvas.DrawImage(objPDFImage, rctDestination.X, rctDestination.Y, rctDestination.Width, rctDestination.Height)

    End Sub

    Public Overrides Sub DrawImage(ByVal objImage As MemoryImage, ByVal aDestinationPoints() As PointF, ByVal rctSource As RectangleF,
                                   Optional ByVal objAttributes As Imaging.ImageAttributes = Nothing)

        ' The destination points follow the GDI+ convention: upper-left, upper-right, then
        ' lower-left corner of the drawn image.
        Dim objPDFImage As Obmevel.Graphics.Image = PrepareImage(objImage, Nothing, 0, rctSource, objAttributes)
        Dim ptOrigin As PointF = aDestinationPoints(0)
        Dim szWidth As SizeF = Geometry.VectorTo(ptOrigin, aDestinationPoints(1))
        Dim szHeight As SizeF = Geometry.VectorTo(ptOrigin, aDestinationPoints(2))
        Dim sngRotation As Single = Geometry.Degrees(Geometry.VectorAngle(szHeight) + CSng(Math.PI))

        Dim intFlip As Integer = 1
        ' A negative turn from the width edge to the height edge means a mirrored target, handled
        ' by scaling x by -1.
        If Geometry.TurnDirection(szWidth, szHeight) < 0 Then intFlip = -1

        ' State is saved so the rotation and mirror apply only to this image and are popped by
        ' RestoreState.
        m_objCanvas.SaveState()
        m_objCanvas.Rotate(ptOrigin.X, ptOrigin.Y, sngRotation)
        m_objCanvas.Scale(intFlip, 1)
        ' Under the mirror x is negated so the image still lands at ptOrigin: with origin x = 100,
        ' drawing at -100 after Scale(-1,1) maps back to 100.
        m_objCanvas.DrawImage(objPDFImage, ptOrigin.X * intFlip, ptOrigin.Y, Geometry.Length(szWidth), Geometry.Length(szHeight))
        m_objCanvas.RestoreState()

    End Sub

    Public Overrides Sub DrawImage(ByVal strResourceName As String, ByVal intPreferredSize As Integer, ByVal aDestinationPoints() As PointF,
                                   ByVal rctSource As RectangleF, Optional ByVal objAttributes As Imaging.ImageAttributes = Nothing)

        Dim objPDFImage As Obmevel.Graphics.Image = PrepareImage(Nothing, strResourceName, intPreferredSize, rctSource, objAttributes)
        Dim ptOrigin As PointF = aDestinationPoints(0)
        Dim szWidth As SizeF = Geometry.VectorTo(ptOrigin, aDestinationPoints(1))
        Dim szHeight As SizeF = Geometry.VectorTo(ptOrigin, aDestinationPoints(2))
        ' The rotation is taken from the direction of the height edge.
        Dim sngRotation As Single = Geometry.Degrees(Geometry.VectorAngle(szHeight) + CSng(Math.PI))

        ' This overload applies no mirroring and undoes its rotation by rotating back by the same
        ' angle instead of saving and restoring state.
        m_objCanvas.Rotate(ptOrigin.X, ptOrigin.Y, sngRotation)
        m_objCanvas.DrawImage(objPDFImage, ptOrigin.X, ptOrigin.Y, Geometry.Length(szWidth), Geometry.Length(szHeight))
        m_objCanvas.Rotate(ptOrigin.X, ptOrigin.Y, -sngRotation)

    End Sub

#End Region

#End Region

End Class
