' ScalableImage keeps several bitmaps of one picture at different pixel sizes, each with an
' optional nine-slice rectangle, and draws whichever stored size best fits the destination.
' Images, Sizes and Slices are parallel lists kept in step by index, and Load, Save, CopyFrom and
' AddImageFromDisc add or copy one entry to each list at a time. Draw converts the destination
' size to pixels, picks an index with BestMatch, fetches the bitmap through the overridable
' GetImage, and either stretches it whole or hands it to Draw9Slice. The nested ResourceVersion
' holds sizes only and fetches bitmaps by resource name, and the shared button properties create
' one such instance per index on first use.
Imports System.Drawing.Imaging

Public Class ScalableImage

  ''' <summary>
  ''' Entry i of Images, Sizes and Slices describes one bitmap; an empty slice rectangle means that
  ''' bitmap is stretched whole instead of nine-sliced.
  ''' </summary>
  Public Images As List(Of MemoryImage)
  Public Sizes As List(Of Size)
  Public Slices As List(Of Rectangle)
  ''' <summary>
  ''' Set True only by ResourceVersion, whose Images list is Nothing; Save refuses such instances
  ''' and Draw skips its empty-list check for them.
  ''' </summary>
  Private m_bolResources As Boolean

  Public Sub New()
    Images = New List(Of MemoryImage)
    Sizes = New List(Of Size)
    Slices = New List(Of Rectangle)
    m_bolResources = False
  End Sub

  ''' <summary>
  ''' Reads a count, then that many image, size and slice triples in the order Save writes them,
  ''' appending to whatever the lists already hold; a count of zero or less reads nothing more.
  ''' </summary>
  Public Sub Load(reader As DataReader)
    Dim intScale As Integer
    intScale = reader.ReadInt32
    Do While intScale > 0
      Images.Add(New MemoryImage(reader))
      Sizes.Add(reader.ReadSize())
      Slices.Add(reader.ReadRectangle())
      intScale -= 1
    Loop
  End Sub

  Public Sub Save(writer As DataWriter)
    If m_bolResources Then Throw New InvalidOperationException("Cannot save resource version of ScalableImage")

    writer.Write(Images.Count)
    For i = 0 To Images.Count - 1
      Images(i).Save(writer)
      writer.Write(Sizes(i))
      writer.Write(Slices(i))
    Next i
  End Sub

  ''' <summary>
  ''' Only at CopyDepth.Copy or deeper are the lists replaced, with each image cloned; at shallower
  ''' depths this instance keeps its own lists.
  ''' </summary>
  Public Sub CopyFrom(objOther As ScalableImage, eDepth As Datum.CopyDepth)
    If eDepth >= Datum.CopyDepth.Copy Then
      Images = New List(Of MemoryImage)
      Sizes = New List(Of Size)
      Slices = New List(Of Rectangle)

      For i = 0 To objOther.Images.Count - 1
        Images.Add(objOther.Images(i).Clone)
        Sizes.Add(objOther.Sizes(i))
        Slices.Add(objOther.Slices(i))
      Next i
    End If
  End Sub

  Public Sub AddImageFromDisc(strFile As String)
    Dim objImage As MemoryImage

    ' The stored size is the loaded bitmap's own size, and its slice is empty, so it is drawn
    ' stretched.
    objImage = New MemoryImage(strFile)
    Sizes.Add(objImage.Size)
    Images.Add(objImage)
    Slices.Add(Rectangle.Empty)
  End Sub

  Friend Sub Draw(gr As Canvas, rctDestination As RectangleF, Optional intFillAlpha As Integer = 255)
    Dim szTarget As SizeF
    Dim intIndex As Integer

    ' The count check applies only to loaded instances, since a resource version has no Images
    ' list; the problem is logged rather than thrown.
    If (Not m_bolResources) AndAlso Images.Count = 0 Then
      LogSubError("Drawing ScalableImage which has no images", False, False)
    Else
      szTarget = rctDestination.Size
      ' In millimetre page units the target is converted to pixels before matching, for example 10
      ' mm at 96 DPI gives 10 × 96 / 25.4 ≈ 37.8 pixels.
      If gr.PageUnit = GraphicsUnit.Millimeter Then
        szTarget.Width *= (gr.DpiX / 25.4!)
        szTarget.Height *= (gr.DpiY / 25.4!)
      End If

      intIndex = BestMatch(szTarget.ToSize)
      If Slices(intIndex).IsEmpty Then
        ' Alpha of 200 or more is drawn without attributes, as is every alpha when
        ' Low_Graphics_Safe returns True.
        If intFillAlpha >= 200 OrElse Low_Graphics_Safe() Then
          gr.DrawImage(GetImage(intIndex), CInt(szTarget.Width), rctDestination, Nothing)
        Else
          gr.DrawImage(GetImage(intIndex), CInt(szTarget.Width), rctDestination, GUIUtilities.GetImageAttrForAlpha(intFillAlpha))
        End If
      Else
        Draw9Slice(gr, rctDestination, GetImage(intIndex), Slices(intIndex), intFillAlpha)
      End If
    End If
  End Sub

  ''' <summary>
  ''' rctSlice marks, in source pixels, the stretchable centre; corners keep their pixel size
  ''' converted to page units, edges stretch along one axis and the centre along both. In rctSplit,
  ''' X and Y are the left and top border sizes in destination units and Width and Height the
  ''' centre.
  ''' </summary>
  Public Shared Sub Draw9Slice(gr As Canvas, rctDestination As RectangleF, img As SharedImage, rctSlice As Rectangle, Optional intFillAlpha As Integer = 255)
    Dim rctSplit As RectangleF
    Dim fltScreenScaleX As Single
    Dim fltScreenScaleY As Single
    Dim fltLeftWidth As Single
    Dim fltRightWidth As Single
    Dim iaAttr As ImageAttributes

    fltScreenScaleX = 1
    fltScreenScaleY = 1
    ' These factors turn source pixels into millimetres, the inverse of the conversion in Draw.
    If gr.PageUnit = GraphicsUnit.Millimeter Then
      fltScreenScaleX = 25.4! / gr.DpiX
      fltScreenScaleY = 25.4! / gr.DpiY
    End If

    'NOTE: SourceSlice is in unscale pixels, despite PageUnit; Destination is in PageUnit
    rctSplit.X = rctSlice.X * fltScreenScaleX
    fltRightWidth = (img.Size.Width - rctSlice.Right) * fltScreenScaleX
    ' When both borders together exceed the destination width, the centre column collapses to zero
    ' and the width is shared in proportion, for example width 30 with 20-pixel left and right
    ' borders gives X = 30 × 20 / 40 = 15, leaving 15 for the right.
    If fltRightWidth + rctSplit.X > rctDestination.Width Then
      rctSplit.Width = 0 ' We aren't on screen
      rctSplit.X = rctDestination.Width * rctSlice.X / (rctSlice.X + img.Size.Width - rctSlice.Right)
    Else
      rctSplit.Width = rctDestination.Width - fltRightWidth - rctSplit.X
    End If

    rctSplit.Y = rctSlice.Y * fltScreenScaleY
    ' The same rule vertically; here fltLeftWidth holds the bottom border height.
    fltLeftWidth = (img.Size.Height - rctSlice.Bottom) * fltScreenScaleY
    If fltLeftWidth + rctSplit.Y > rctDestination.Height Then
      rctSplit.Height = 0 ' We aren't on screen
      rctSplit.Y = rctDestination.Height * rctSlice.Y / (rctSlice.Y + img.Size.Height - rctSlice.Bottom)
    Else
      rctSplit.Height = rctDestination.Height - fltLeftWidth - rctSplit.Y
    End If

    iaAttr = Nothing
    ' Computed once with the same alpha rule as Draw and shared by all nine calls.
    If intFillAlpha < 200 AndAlso Not Low_Graphics_Safe() Then iaAttr = GUIUtilities.GetImageAttrForAlpha(intFillAlpha)

    ' Nine pieces go row by row, top, middle then bottom, each left to right; the right column and
    ' bottom row take whatever remains past rctSplit.Right and rctSplit.Bottom, so the pieces
    ' exactly cover the destination.
    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X, rctDestination.Y, rctSplit.X, rctSplit.Y), _
                    New Rectangle(0, 0, rctSlice.X, rctSlice.Y), _
                    iaAttr)
    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X + rctSplit.X, rctDestination.Y, rctSplit.Width, rctSplit.Y), _
                    New Rectangle(rctSlice.X, 0, rctSlice.Width, rctSlice.Y), _
                    iaAttr)
    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X + rctSplit.Right, rctDestination.Y, rctDestination.Width - rctSplit.Right, rctSplit.Y), _
                    New Rectangle(rctSlice.Right, 0, img.Size.Width - rctSlice.Right, rctSlice.Y), _
                    iaAttr)

    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X, rctDestination.Y + rctSplit.Y, rctSplit.X, rctSplit.Height), _
                    New Rectangle(0, rctSlice.Y, rctSlice.X, rctSlice.Height), _
                    iaAttr)
    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X + rctSplit.X, rctDestination.Y + rctSplit.Y, rctSplit.Width, rctSplit.Height), _
                    New Rectangle(rctSlice.X, rctSlice.Y, rctSlice.Width, rctSlice.Height), _
                    iaAttr)
    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X + rctSplit.Right, rctDestination.Y + rctSplit.Y, rctDestination.Width - rctSplit.Right, rctSplit.Height), _
                    New Rectangle(rctSlice.Right, rctSlice.Y, img.Size.Width - rctSlice.Right, rctSlice.Height), _
                    iaAttr)

    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X, rctDestination.Y + rctSplit.Bottom, rctSplit.X, rctDestination.Height - rctSplit.Bottom), _
                    New Rectangle(0, rctSlice.Bottom, rctSlice.X, img.Size.Height - rctSlice.Bottom), _
                    iaAttr)
    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X + rctSplit.X, rctDestination.Y + rctSplit.Bottom, rctSplit.Width, rctDestination.Height - rctSplit.Bottom), _
                    New Rectangle(rctSlice.X, rctSlice.Bottom, rctSlice.Width, img.Size.Height - rctSlice.Bottom), _
                    iaAttr)
    DrawSingleSlice(gr, img, _
                    New RectangleF(rctDestination.X + rctSplit.Right, rctDestination.Y + rctSplit.Bottom, rctDestination.Width - rctSplit.Right, rctDestination.Height - rctSplit.Bottom), _
                    New Rectangle(rctSlice.Right, rctSlice.Bottom, img.Size.Width - rctSlice.Right, img.Size.Height - rctSlice.Bottom), _
                    iaAttr)

  End Sub

  ' Usually, calculated images are at scale 32 Points/Unit
  ' So if the screen is running at 96DPI, then and 96/32 pixel rectangle will be transferred without scaling
  Private Shared Sub DrawSingleSlice(gr As Canvas, img As SharedImage, rctDestination As RectangleF, rctSource As Rectangle, Optional objAttributes As ImageAttributes = Nothing)
    ' Pieces with no width or height, such as a collapsed centre, are skipped.
    If Not (rctDestination.Width <= 0 Or rctDestination.Height <= 0) Then
      If objAttributes Is Nothing Then
        gr.DrawImage(img, 32, rctDestination, rctSource, Nothing)
      Else
        gr.DrawImage(img, 32, rctDestination, rctSource, objAttributes)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Scores each size by the product of its width ratio and height ratio, each taken larger over
  ''' smaller so never below 1, and keeps the first lowest. For a 40×40 target, a 32 size scores
  ''' 1.25 × 1.25 = 1.5625 and a 48 size 1.2 × 1.2 = 1.44, so 48 wins.
  ''' </summary>
  Private Function BestMatch(szTarget As Size) As Integer
    Dim fltScaled As Single
    Dim fltScale As Single
    Dim intIndex As Integer

    ' Zero dimensions are raised to 1 so the ratios below never divide by zero.
    If szTarget.Width = 0 Then szTarget.Width = 1
    If szTarget.Height = 0 Then szTarget.Height = 1

    fltScale = Single.PositiveInfinity
    intIndex = -1
    For i = 0 To Sizes.Count - 1
      If Sizes(i).Width >= szTarget.Width Then
        fltScaled = CSng(Sizes(i).Width / szTarget.Width)
      Else
        fltScaled = CSng(szTarget.Width / Sizes(i).Width)
      End If
      If Sizes(i).Height >= szTarget.Height Then
        fltScaled *= Sizes(i).Height / szTarget.Height
      Else
        fltScaled *= szTarget.Height / Sizes(i).Height
      End If
      If fltScaled < fltScale Then
        intIndex = i
        fltScale = fltScaled
      End If
    Next i

    Return intIndex
  End Function

  Protected Overridable Function GetImage(intIndex As Integer) As SharedImage
    Return New SharedImage(Images(intIndex), 0)
  End Function

  Private Class ResourceVersion
    Inherits ScalableImage

    Private m_strResourceName As String

    ''' <summary>
    ''' Each entry in aSizes becomes a square size with an empty slice; no bitmaps are held,
    ''' GetImage loads them by name.
    ''' </summary>
    Public Sub New(strResourceName As String, aSizes() As Integer)
      MyBase.New()
      m_bolResources = True
      m_strResourceName = strResourceName
      Images = Nothing
      For i = 0 To UBound(aSizes)
        Sizes.Add(New Size(aSizes(i), aSizes(i)))
        Slices.Add(Rectangle.Empty)
      Next i
    End Sub

    Protected Overrides Function GetImage(intIndex As Integer) As SharedImage
      ' The resource name joins the base name and the width, for example "RoundButtonHover_48".
      Return SharedImage.CreateForResource(m_strResourceName + "_" + Sizes(intIndex).Width.ToString)
    End Function
  End Class

  Private Shared Function ImageSuffix(eState As ButtonShape.States) As String
    Select Case eState
      Case ButtonShape.States.Highlight : ImageSuffix = "Hover"
      Case ButtonShape.States.Selected : ImageSuffix = "Select"
      Case Else : ImageSuffix = ""
    End Select
  End Function

  ''' <summary>
  ''' Three cached instances indexed by the state value, created on first request; an index above 2
  ''' falls outside the array.
  ''' </summary>
  Private Shared g_objRoundButton(2) As ResourceVersion
  Public Shared ReadOnly Property RoundButton(intIndex As Integer) As ScalableImage
    Get
      If g_objRoundButton(intIndex) Is Nothing Then g_objRoundButton(intIndex) = New ResourceVersion("RoundButton" + ImageSuffix(CType(intIndex, ButtonShape.States)), {32, 38, 48, 80, 256})
      Return g_objRoundButton(intIndex)
    End Get
  End Property

  Private Shared g_objPaletteButton(2) As ResourceVersion
  Public Shared ReadOnly Property PaletteButton(intIndex As Integer) As ScalableImage
    Get
      ' Only a 32-pixel size exists here, so BestMatch always picks it and every draw scales that
      ' one image.
      If g_objPaletteButton(intIndex) Is Nothing Then g_objPaletteButton(intIndex) = New ResourceVersion("CustomButton" + ImageSuffix(CType(intIndex, ButtonShape.States)), {32})
      Return g_objPaletteButton(intIndex)
    End Get
  End Property

End Class
