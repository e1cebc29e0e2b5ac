' Paints freehand strokes straight into a page's pixel bitmap by stamping a brush tip at even
' steps along the pointer's path. Crayon handles the drawing verbs: Start reads colour and width
' into a LineStyleC, builds a tip and stamps the first point, then Float, Choose and Complete call
' Render, which asks the tip to fill the gap since the last stamped point. Tip holds the shared
' stepping logic. ImageTip stamps precomputed bitmaps (CrayonTip, AcrylicTip), and ChalkTip builds
' a fresh stamp per call from a position hash. Start must run before Render, because Render relies
' on the tip and the previous point that Start sets up.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' The stroke is held only as pixels, so m_rctAffected, grown after every stamp, is all it keeps in
''' vector space.
''' </summary>
Public Class Crayon
    Inherits w

    Public Sub New(ByVal eShape As Shapes)
        m_eShape = eShape
    End Sub

    ''' <summary>
    ''' Chooses the tip class from the shape given to the constructor; any shape other than Acrylic
    ''' or Chalk gets a CrayonTip.
    ''' </summary>
    Protected Function CreateTip(ByVal intRadius As Integer, ByVal col As Color) As Tip
        Select Case (m_eShape)
            Case Shapes.Acrylic : Return New AcrylicTip(intRadius, col)
            Case Shapes.Chalk : Return New ChalkTip(intRadius, col)
            Case Else : Return New CrayonTip(intRadius, col)
        End Select
    End Function

#Region "Implementations of w"

    Public Overrides ReadOnly Property Shape() As Shapes
        Get
            Return m_eShape
        End Get
    End Property

    ''' <summary>
    ''' Line colour and width are read from and written to this instance's own style, so the two
    ''' values reach Start and CreateTip.
    ''' </summary>
    Public Overrides Function StyleObjectForParameter(ByVal eParameter As Parameters, Optional ByVal bolApplyingDefault As Boolean = False) As StyleBase
        Select Case (eParameter)
            Case Parameters.LineColour, Parameters.LineWidth : Return m_objStyle
            Case Else : Return MyBase.StyleObjectForParameter(eParameter, bolApplyingDefault)
        End Select
    End Function

    Public Overrides Sub NotifyStyleChanged(ByVal eParameter As Parameters, ByVal intOldValue As Integer, ByVal intNewValue As Integer)
        MyBase.NotifyStyleChanged(eParameter, intOldValue, intNewValue)

        Select Case (eParameter)
            ' Rebuilds the tip so a colour or width change takes effect on the next stamp instead
            ' of waiting for Start.
            Case Parameters.LineColour, Parameters.LineWidth : CreateTip()
        End Select
    End Sub

    ''' <summary>
    ''' Freehand strokes never snap, whatever mode is requested.
    ''' </summary>
    Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes
        Return SnapModes.Off
    End Function

    Public Overrides Sub Load(ByVal reader As DataReader)
        Throw New InvalidOperationException()
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        Throw New InvalidOperationException()
    End Sub

    ''' <summary>
    ''' Fixes colour and width for the whole stroke, stamps the start point once, and seeds the
    ''' previous point and affected area that Render extends.
    ''' </summary>
    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        '  Set up invariant drawing details
        m_objStyle.Colour = Color.FromArgb(ParameterValue(Parameters.LineColour))
        ' The parameter is in hundredths, so a LineWidth of 200 gives Width 2, and CreateTip then
        ' asks for a tip radius of 20 pixels.
        m_objStyle.Width = ParameterValue(Parameters.LineWidth) / 100

        CreateTip()

        '  Start drawing - mark in start point and previous cursor position
        objPosition.Page.StartPixelDrawing(objPosition.Transaction)
        ' Page coordinates are converted to bitmap pixels, because tips work only in pixels.
        Dim ptPixels As PointF = objPosition.Page.PixelCoordinate(objPosition.Exact)
        Using gr As Graphics = Graphics.FromImage(objPosition.Page.Pixels)
            gr.SmoothingMode = SmoothingMode.AntiAlias
            m_objTip.DrawOnce(ptPixels, gr, objPosition.Page.Pixels)
        End Using
        ' The start point becomes the anchor from which Render measures the next segment.
        m_ptPrevious = ptPixels
        ' Radius / DPI * 25.4 turns the tip radius from pixels into millimetres (25.4 per inch),
        ' so the affected rectangle is in the same units as objPosition.Exact.
        m_rctAffected = Geometry.RectangleFromPoint(objPosition.Exact, m_objTip.Radius / objPosition.Page.DPI * 25.4F)

        m_rctBounds = RectangleF.Empty
        Return VerbResult.Continuing
    End Function

    Private Sub CreateTip()
        ' Radius is ten times the width: Width 2 gives a radius of 20, passed as an Integer.
        m_objTip = CreateTip(m_objStyle.Width * 10, m_objStyle.Colour)
    End Sub

    ''' <summary>
    ''' Choose and Complete both draw the last segment and return Substitute; Float draws and
    ''' returns Continuing so the stroke goes on.
    ''' </summary>
    Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Render(objPosition.Exact, objPosition.Page)
        Return VerbResult.Substitute
    End Function

    Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Render(objPosition.Exact, objPosition.Page)
        Return VerbResult.Substitute
    End Function

    Public Overrides Function CompleteRetrospective() As VerbResult
        Return VerbResult.Substitute
    End Function

    Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Render(objPosition.Exact, objPosition.Page)
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' Pixels already painted are not undone here; the verb result only reports the object as
    ''' destroyed.
    ''' </summary>
    Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Destroyed
    End Function

    Public Overrides Function Spawn() As w
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Draws from m_ptPrevious towards the new point, then grows the affected rectangle by a tip
    ''' radius around the new vector point.
    ''' </summary>
    Private Sub Render(ByVal ptVector As PointF, ByVal objPage As Page)
        Dim ptExact As PointF = objPage.PixelCoordinate(ptVector)
        Using gr As Graphics = Graphics.FromImage(objPage.Pixels)
            gr.SmoothingMode = SmoothingMode.AntiAlias
            ' DrawTo returns the last point it actually stamped, which can fall short of ptExact,
            ' so the leftover distance is carried into the next call and not lost.
            ptExact = m_objTip.DrawTo(ptExact, gr, m_ptPrevious, objPage.Pixels)
        End Using
        m_ptPrevious = ptExact
        Dim rctRadius As RectangleF = Geometry.RectangleFromPoint(ptVector, m_objTip.Radius / objPage.DPI * 25.4F)
        Geometry.Extend(m_rctAffected, rctRadius)
        ' m_rctBounds is cleared after every change to m_rctAffected, which CalculateBounds
        ' returns.
        m_rctBounds = RectangleF.Empty
    End Sub

    Protected Overrides Function CalculateBounds() As System.Drawing.RectangleF
        Return m_rctAffected
    End Function

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        Return True
    End Function

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)

    End Sub

    Private m_objTip As Tip
    Private m_eShape As w.Shapes
    Private m_objStyle As New LineStyleC()
    ''' <summary>
    ''' Previous point is in bitmap pixels, not page units, since it is fed straight back to DrawTo.
    ''' </summary>
    Private m_ptPrevious As PointF = PointF.Empty
    Private m_rctAffected As RectangleF = RectangleF.Empty

End Class

''' <summary>
''' A brush tip: subclasses give one stamp (DrawOnce), the spacing between stamps (Interval) and the
''' radius in pixels; colour is fixed at construction.
''' </summary>
Public MustInherit Class Tip

    Protected Sub New(ByVal col As Color)
        Colour = col
    End Sub

    Public MustOverride Sub DrawOnce(ByVal pt As PointF, ByVal gr As Graphics, ByVal bmpInto As Bitmap)

    ''' <summary>
    ''' Steps from ptPrevious towards ptTo in jumps of Interval, stamping at each step, and returns
    ''' the last stamped point. For example, with Interval 5, (0,0) to (12,0) stamps at (5,0) and
    ''' (10,0) and returns (10,0).
    ''' </summary>
    Public Overridable Function DrawTo(ByVal ptTo As PointF, ByVal gr As Graphics, ByVal ptPrevious As PointF, ByVal bmp As Bitmap) As PointF
        Dim sngLength As Single = Geometry.DistanceBetween(ptTo, ptPrevious)
        ' Moves shorter than one interval draw nothing and keep the old anchor, so slow pointer
        ' motion still builds up to a full step.
        If (sngLength < Interval) Then Return ptPrevious

        '  Normalise the vector and change to the tip interval
        Dim sizVector As SizeF = Geometry.ChangeLength(Geometry.VectorTo(ptPrevious, ptTo), Interval)
        ' If both components of the step are under one pixel, the step is rescaled so its larger
        ' component is exactly ±1. For example, with Interval 1 at 45°, (0.707, 0.707) becomes (1,
        ' 1).
        If (Math.Abs(sizVector.Width) < 1 And Math.Abs(sizVector.Height) < 1) Then
            If (Math.Abs(sizVector.Width) < Math.Abs(sizVector.Height)) Then
                sizVector.Width = sizVector.Width / Math.Abs(sizVector.Height)
                sizVector.Height = Math.Sign(sizVector.Height)
            Else
                sizVector.Height = sizVector.Height / Math.Abs(sizVector.Width)
                sizVector.Width = Math.Sign(sizVector.Width)
            End If
        End If
        ' The 0.1 absorbs rounding, so a length of 9.9999 with Interval 5 still gives two steps.
        For i As Integer = 1 To Math.Floor(0.1 + sngLength / Interval)
            ptPrevious += sizVector
            DrawOnce(ptPrevious, gr, bmp)
        Next

        Return ptPrevious
    End Function

    Public MustOverride ReadOnly Property Interval() As Integer

    Public MustOverride ReadOnly Property Radius() As Single

    Public ReadOnly Colour As Color

End Class

''' <summary>
''' Tips that stamp prepared bitmaps, each centred on the point, cycling through the set so
''' neighbouring stamps differ.
''' </summary>
Public MustInherit Class ImageTip
    Inherits Tip

    ''' <summary>
    ''' One shared generator, so tips created in quick succession do not get the same noise.
    ''' </summary>
    Protected Shared ReadOnly Random As New Random()

    Public Sub New(ByVal col As Color)
        MyBase.New(col)
    End Sub

    ''' <summary>
    ''' Integer halving centres the bitmap to within a pixel, and m_intNext wraps round the array
    ''' when there is more than one bitmap.
    ''' </summary>
    Public Overrides Sub DrawOnce(ByVal pt As PointF, ByVal gr As Graphics, ByVal bmpInto As Bitmap)
        Dim bmp As Bitmap = m_bmpTip(m_intNext)
        gr.DrawImageUnscaled(bmp, pt.X - bmp.Width \ 2, pt.Y - bmp.Height \ 2)
        If (m_bmpTip.Count > 1) Then m_intNext = (m_intNext + 1) Mod m_bmpTip.Count
    End Sub

    ''' <summary>
    ''' Radius is taken from the first bitmap, so all bitmaps in the set must be the same size.
    ''' </summary>
    Public Overrides ReadOnly Property Radius() As Single
        Get
            Return m_bmpTip(0).Width / 2
        End Get
    End Property

    Protected m_bmpTip() As Bitmap

    Private m_intNext As Integer
End Class

''' <summary>
''' Four independently randomised crayon stamps, used in turn, so a stroke doesn't repeat one
''' texture.
''' </summary>
Public Class CrayonTip
    Inherits ImageTip

    Public Sub New(ByVal intRadius As Integer, ByVal col As Color)
        MyBase.New(col)
        m_bmpTip = New Bitmap() {CreateCrayon(intRadius, col), CreateCrayon(intRadius, col), CreateCrayon(intRadius, col), CreateCrayon(intRadius, col)}
    End Sub

    Private Shared Function CreateCrayon(ByVal intRadius As Integer, ByVal col As Color) As Bitmap
        ' One fine noise value per 2×2 pixel cell: a 2r by 2r bitmap has r × r cells, so indices
        ' x\2 + (y\2)*r stay below r².
        Dim dblFine(intRadius * intRadius * 4 \ 4 - 1) As Double
        ' One coarse value per 3×3 cell, c = (2r+2)\3 cells per side, enough to cover x\3 up to
        ' (2r-1)\3.
        Dim dblCoarse(((intRadius * 2 + 2) \ 3) * ((intRadius * 2 + 2) \ 3) - 1) As Double
        For i As Integer = 0 To UBound(dblFine)
            dblFine(i) = ImageTip.Random.NextDouble()
        Next
        For i As Integer = 0 To UBound(dblCoarse)
            dblCoarse(i) = ImageTip.Random.NextDouble()
        Next

        Dim bmp As Bitmap = New Bitmap(intRadius * 2, intRadius * 2, PixelFormat.Format32bppArgb)
        Dim intRadiusSquared As Integer = intRadius * intRadius
        For y As Integer = 0 To intRadius * 2 - 1
            For x As Integer = 0 To intRadius * 2 - 1
                Dim intDistanceSquared As Integer = (x - intRadius) * (x - intRadius) + (y - intRadius) * (y - intRadius)
                If (intDistanceSquared <= intRadiusSquared) Then
                    '  Determine what opacity to draw this pixel with
                    Dim dblScale As Double = (intRadiusSquared - intDistanceSquared) / intRadiusSquared
                    ' dblScale is 1 at the centre and 0 at the rim; squaring (0.1 + 1.6s) capped
                    ' at 1 gives a solid alpha that runs from 0.01 at the rim up to 1 near the
                    ' middle.
                    Dim dblAlphaSolid As Double = Math.Min(1, 0.1 + dblScale * 1.6)
                    dblAlphaSolid = dblAlphaSolid * dblAlphaSolid
                    ' Soft alpha is 0 in the outer half of the radius and reaches 1 once dblScale
                    ' passes about 0.83, so only the core is reliably filled.
                    Dim dblAlphaSoft As Double = Math.Min(1, Math.Max(0, 3 * (dblScale - 0.5)))

                    ' The texture weights per-pixel noise 0.3, fine cells 0.4 and coarse cells
                    ' 0.3, then stretches the result around 0.5 and clips it to 0..1 for higher
                    ' contrast.
                    Dim dblPattern As Double = ImageTip.Random.NextDouble() * 0.3 + dblFine(x \ 2 + (y \ 2) * intRadius) * 0.4 + dblCoarse(x \ 3 + (y \ 3) * ((intRadius * 2 + 2) \ 3)) * 0.3
                    dblPattern = Math.Min(1, Math.Max(0, dblPattern * 2 - 0.5))
                    ' The pattern blends between the soft and the solid alpha: pattern 0 gives the
                    ' soft value and 1 gives the solid.
                    Dim dblAlpha As Double = dblPattern * (dblAlphaSolid - dblAlphaSoft) + dblAlphaSoft

                    If (dblAlpha > 0.01) Then
                        ' Peak opacity is 90 of 255, scaled by the colour's alpha with a floor of
                        ' 25. For example, dblAlpha 0.5 with an opaque colour gives 45.
                        bmp.SetPixel(x, y, Color.FromArgb(dblAlpha * 90 * Math.Max(col.A, 25) / 255, col))
                    End If
                End If
            Next
        Next
        Return bmp
    End Function

    Public Overrides ReadOnly Property Interval() As Integer
        Get
            ' Stamps every quarter of the tip's width, at least one pixel apart. For example,
            ' radius 10 gives width 20 and Interval 5.
            Return Math.Max(1, CInt(m_bmpTip(0).Width / 4))
        End Get
    End Property

End Class

''' <summary>
''' A single textured stamp laid every 2 pixels; the dense overlap builds up colour as the stroke
''' goes on.
''' </summary>
Public Class AcrylicTip
    Inherits ImageTip

    Public Sub New(ByVal intRadius As Integer, ByVal col As Color)
        MyBase.New(col)
        m_bmpTip = New Bitmap() {CreateAcrylic(intRadius, col)}
    End Sub

    Private Shared Function CreateAcrylic(ByVal intRadius As Integer, ByVal col As Color) As Bitmap
        Dim dblFine(intRadius * intRadius * 4 \ 4 - 1) As Double
        Dim dblCoarse(((intRadius * 2 + 2) \ 3) * ((intRadius * 2 + 2) \ 3) - 1) As Double
        For i As Integer = 0 To UBound(dblFine)
            dblFine(i) = ImageTip.Random.NextDouble()
        Next
        For i As Integer = 0 To UBound(dblCoarse)
            dblCoarse(i) = ImageTip.Random.NextDouble()
        Next

        Dim bmp As Bitmap = New Bitmap(intRadius * 2, intRadius * 2, PixelFormat.Format32bppArgb)
        Dim intRadiusSquared As Integer = intRadius * intRadius
        ' Per-stamp opacity falls as the radius grows: radius 2 gives 400, capped at 255, and
        ' radius 10 gives 80.
        Dim intMaxAlpha As Integer = Math.Min(255, 800 \ intRadius)
        For y As Integer = 0 To intRadius * 2 - 1
            For x As Integer = 0 To intRadius * 2 - 1
                Dim intDistanceSquared As Integer = (x - intRadius) * (x - intRadius) + (y - intRadius) * (y - intRadius)
                If (intDistanceSquared <= intRadiusSquared) Then
                    '  Determine what opacity to draw this pixel with
                    Dim dblScale As Double = (intRadiusSquared - intDistanceSquared) / intRadiusSquared
                    ' Solid alpha reaches full strength once dblScale passes 0.125, so the stamp
                    ' is nearly even except at its rim.
                    Dim dblAlphaSolid As Double = Math.Min(1, 0.5 + dblScale * 4)
                    Const dblAlphaSoft As Integer = 0

                    ' The coarse cells weigh more here than in the crayon (0.5 against 0.3), so
                    ' the texture is blotchier.
                    Dim dblPattern As Double = ImageTip.Random.NextDouble() * 0.1 + dblFine(x \ 2 + (y \ 2) * intRadius) * 0.4 + dblCoarse(x \ 3 + (y \ 3) * ((intRadius * 2 + 2) \ 3)) * 0.5
                    dblPattern = Math.Min(1, Math.Max(0, dblPattern * 2 - 0.5))
                    ' Scaled by the colour's alpha with a floor of 25, so even a fully transparent
                    ' colour still leaves a faint mark.
                    Dim dblAlpha As Double = (dblPattern * (dblAlphaSolid - dblAlphaSoft) + dblAlphaSoft) * Math.Max(col.A, 25) / 255

                    If (dblAlpha > 0.01) Then
                        bmp.SetPixel(x, y, Color.FromArgb(dblAlpha * intMaxAlpha, col))
                    End If
                End If
            Next
        Next
        Return bmp
    End Function

    Public Overrides ReadOnly Property Interval() As Integer
        Get
            Return 2
        End Get
    End Property
End Class

''' <summary>
''' Base for tips that build their stamp per call; the radius is held as an Integer in pixels.
''' </summary>
Public MustInherit Class ModifyingTip
    Inherits Tip

    Protected Sub New(ByVal intRadius As Single, ByVal col As Color)
        MyBase.New(col)
        m_intRadius = intRadius
    End Sub

    ''' <summary>
    ''' Pure bit mixing of its argument, so the same pixel index always yields the same value, and
    ''' chalk texture stays fixed to bitmap positions across stamps and strokes.
    ''' </summary>
    Protected Shared Function Hash(ByVal int As Integer) As Integer
        Return (int Xor ((int And &HFFFFF) * 19) Xor int \ 17 Xor ((int And 7) * ((int >> 2) And 15))) Xor 288540
    End Function

    ''' <summary>
    ''' Composites colDraw over colOriginal with straight alpha, using &gt;&gt; 8 as a cheap
    ''' division by 255. For example, draw alpha 128 over alpha 255 gives 128 + (255*127 &gt;&gt; 8)
    ''' = 254.
    ''' </summary>
    Protected Shared Function DrawColour(ByVal colDraw As Color, ByVal colOriginal As Color) As Color
        Dim intInverseDrawAlpha As Integer = 255 - colDraw.A
        Dim intCombinedAlpha As Integer = colDraw.A + (colOriginal.A * intInverseDrawAlpha >> 8)
        ' Both inputs transparent leaves nothing to divide by, so Empty is returned before any
        ' channel arithmetic.
        If (intCombinedAlpha = 0) Then Return Color.Empty
        If (colDraw.A = 0) Then Return colOriginal

        ' Channels are weighted by their alpha and then divided by the combined alpha, undoing the
        ' premultiplication.
        Dim intRed As Integer = CInt(colDraw.A) * colDraw.R + (intInverseDrawAlpha * colOriginal.A * colOriginal.R >> 8)
        Dim intGreen As Integer = CInt(colDraw.A) * colDraw.G + (intInverseDrawAlpha * colOriginal.A * colOriginal.G >> 8)
        Dim intBlue As Integer = CInt(colDraw.A) * colDraw.B + (intInverseDrawAlpha * colOriginal.A * colOriginal.B >> 8)
        intRed = Math.Min(&HFF, intRed \ intCombinedAlpha)
        intBlue = Math.Min(&HFF, intBlue \ intCombinedAlpha)
        intGreen = Math.Min(&HFF, intGreen \ intCombinedAlpha)
        Return Color.FromArgb(intCombinedAlpha, intRed, intGreen, intBlue)
    End Function

    Public Overrides ReadOnly Property Radius() As Single
        Get
            Return m_intRadius
        End Get
    End Property

    Protected m_intRadius As Integer
End Class

Public Class ChalkTip
    Inherits ModifyingTip

    Public Sub New(ByVal intRadius As Integer, ByVal col As Color)
        MyBase.New(intRadius, col)
        ' Radius is capped at 20, which bounds the temporary bitmap that DrawOnce builds on every
        ' stamp to 41×41.
        m_intRadius = Math.Min(m_intRadius, 20)
    End Sub

    ''' <summary>
    ''' Builds a (2r+1)-square ARGB stamp centred on the rounded point, fills only the pixels that
    ''' fall inside both the target bitmap and the circle, and draws it unscaled.
    ''' </summary>
    Public Overrides Sub DrawOnce(ByVal pt As PointF, ByVal gr As Graphics, ByVal bmpInto As Bitmap)
        Dim ptInto As Point = Geometry.ToPoint(pt)
        ' The scan rectangle is clipped to the target bitmap so the hash indices refer to real
        ' pixels; the offsets below stay relative to the stamp.
        Dim intLeft As Integer = Math.Max(0, ptInto.X - m_intRadius)
        Dim intTop As Integer = Math.Max(0, ptInto.Y - m_intRadius)
        Dim intRight As Integer = Math.Min(bmpInto.Width - 1, ptInto.X + m_intRadius)
        Dim intBottom As Integer = Math.Min(bmpInto.Height - 1, ptInto.Y + m_intRadius)
        Dim intRadiusSquared As Integer = m_intRadius * m_intRadius
        Using bmp As Bitmap = New Bitmap(m_intRadius * 2 + 1, m_intRadius * 2 + 1, PixelFormat.Format32bppArgb)
            Dim bd As BitmapData = bmp.LockBits(Misc.Bounds(bmp), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
            Dim intLength As Integer = bd.Stride * bmp.Height
            Dim abytData(intLength - 1) As Byte
            For x As Integer = intLeft To intRight
                For y As Integer = intTop To intBottom
                    ' Row offset is the stride times the stamp row, plus 4 bytes per pixel across
                    ' the row.
                    Dim intOffset As Integer = bd.Stride * (y - ptInto.Y + m_intRadius) + (x - ptInto.X + m_intRadius) * 4
                    '  Determine if pixel is within the brush circle
                    If ((x - pt.X) * (x - pt.X) + (y - pt.Y) * (y - pt.Y) <= intRadiusSquared) Then
                        Dim intFine As Integer = Hash(x + y * bmpInto.Width) And &HFFFF    '  Being 16-bit, this already a 0ing fraction
                        Dim intCoarse As Integer = Hash(x \ 3 + (y \ 3) * bmpInto.Width) And &HFFFF

                        ' Alpha lies between 4 and 62, because both hash values are non-negative
                        ' after masking; the tip colour's own alpha is not used.
                        Dim intBasicAlpha As Integer = (intFine Mod 10 + intCoarse Mod 50 + 4)
                        ' Format32bppArgb stores each pixel in memory as blue, green, red, alpha.
                        abytData(intOffset) = Colour.B
                        abytData(intOffset + 1) = Colour.G
                        abytData(intOffset + 2) = Colour.R
                        abytData(intOffset + 3) = intBasicAlpha
                    End If
                Next
            Next
            ' The whole buffer is written back, so every pixel not set in the loop stays fully
            ' transparent.
            Marshal.Copy(abytData, 0, bd.Scan0, intLength)
            bmp.UnlockBits(bd)
            gr.DrawImageUnscaled(bmp, ptInto.X - m_intRadius, ptInto.Y - m_intRadius)
        End Using
    End Sub

    Public Overrides ReadOnly Property Interval() As Integer
        Get
            ' Chalk stamps every 2 pixels whatever its radius.
            Return 2
        End Get
    End Property
End Class
