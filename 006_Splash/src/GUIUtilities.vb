Imports System.Drawing.Imaging

''' <summary>
''' Helpers for the user interface: the program's image resources, screen resolution, string
''' formats, drawing images faded or fitted into an area, and a few form and control utilities.
''' </summary>
Public Module GUIUtilities

#Region " Resources "
    ''' <summary>
    ''' The program's images and other resources (My.Resources.AM).
    ''' </summary>
    Public ReadOnly Property RM As Resources.ResourceManager
        Get
            Return My.Resources.AM.ResourceManager
        End Get
    End Property

    ''' <summary>
    ''' Images exist in several sizes, named Prefix_Size_Suffix (e.g. Verb_64_Open), with the
    ''' plain Prefix_Suffix (e.g. Verb_Open) for 32 pixels. Gives the name of the size asked for,
    ''' else the plain one, else Nothing.
    ''' </summary>
    Public Function VariableSizeImageResourceID(ByVal strPrefix As String, ByVal strSuffix As String, ByVal intSize As Integer) As String
        Dim strID As String = strPrefix & "_" & intSize.ToString & strSuffix
        If RM.GetObject(strID) IsNot Nothing Then Return strID
        strID = strPrefix & strSuffix
        If RM.GetObject(strID) IsNot Nothing Then Return strID
        Return Nothing
    End Function

    Public Function VariableSizeImage(ByVal strPrefix As String, ByVal strSuffix As String, ByVal intSize As Integer) As Bitmap
        Dim strID As String = VariableSizeImageResourceID(strPrefix, strSuffix, intSize)
        If strID Is Nothing Then Return Nothing
        Return DirectCast(RM.GetObject(strID), Bitmap)
    End Function

    Public Function ShapeImageResourceID(ByVal eShape As Shape.Shapes, ByVal intSize As Integer) As String
        Return VariableSizeImageResourceID("TOOLIMG", "_" & eShape.ToString.ToUpper, intSize)
    End Function

    ''' <summary>
    ''' The tool image of a shape at the given size, scaled from another size if needed.
    ''' </summary>
    Public Function ShapeImage(ByVal eShape As Shape.Shapes, ByVal intSize As Integer) As Bitmap
        Dim img As Bitmap = Nothing
        Dim strID As String = ShapeImageResourceID(eShape, intSize)
        If strID IsNot Nothing Then img = DirectCast(RM.GetObject(strID), Bitmap)
        If img Is Nothing Then Return New Bitmap(intSize, intSize)
        If img.Width = intSize AndAlso img.Height = intSize Then Return img
        Return ResizeImage(img, New Size(intSize, intSize))
    End Function
#End Region

#Region " Screen "
    Public SystemDPI As Integer = 96
    ''' <summary>
    ''' SystemDPI relative to 96, e.g. 1.25 at 120 DPI.
    ''' </summary>
    Public SystemDPIRelative As Single = 1

    ''' <summary>
    ''' Scales a form designed at 96 DPI to the system resolution.
    ''' </summary>
    Public Sub ScaleDPI(ByVal frm As Form)
        If SystemDPIRelative <> 1 Then frm.Scale(New SizeF(SystemDPIRelative, SystemDPIRelative))
    End Sub

    ''' <summary>
    ''' Shrinks and moves a form as needed so that it lies within the working area of its screen.
    ''' </summary>
    Public Sub CheckFormAndScreen(ByVal frm As Form)
        Dim rctScreen As Rectangle = Screen.FromControl(frm).WorkingArea
        Dim rctForm As Rectangle = frm.Bounds
        rctForm.Width = Math.Min(rctForm.Width, rctScreen.Width)
        rctForm.Height = Math.Min(rctForm.Height, rctScreen.Height)
        rctForm.X = Math.Max(rctScreen.X, Math.Min(rctForm.X, rctScreen.Right - rctForm.Width))
        rctForm.Y = Math.Max(rctScreen.Y, Math.Min(rctForm.Y, rctScreen.Bottom - rctForm.Height))
        If rctForm <> frm.Bounds Then frm.Bounds = rctForm
    End Sub

    Public Function IsReallyMac() As Boolean
        Return Environment.OSVersion.Platform = PlatformID.MacOSX OrElse
            (Environment.OSVersion.Platform = PlatformID.Unix AndAlso IO.Directory.Exists("/System/Library/CoreServices"))
    End Function

    Public ReadOnly Property Font12 As Font
        Get
            If g_fnt12 Is Nothing Then g_fnt12 = New Font(SystemFonts.DefaultFont.FontFamily, 12)
            Return g_fnt12
        End Get
    End Property
    Private g_fnt12 As Font
#End Region

#Region " String formats "
    Public ReadOnly StringFormatCentreCentre As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
    Public ReadOnly StringFormatTopCentre As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
    Public ReadOnly StringFormatTopLeft As New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Near}
    Public ReadOnly StringFormatTopRight As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Near}
    Public ReadOnly StringFormatCentreLeft As New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
    Public ReadOnly StringFormatCentreLeftNoWrap As New StringFormat(StringFormatFlags.NoWrap) With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
    Public ReadOnly StringFormatCentreRight As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
    ''' <summary>
    ''' Tight, typographic measuring of single characters or fragments, spaces included.
    ''' </summary>
    Public ReadOnly StringFormatFindCharacter As StringFormat = CreateTypographic(StringFormatFlags.MeasureTrailingSpaces)
    ''' <summary>
    ''' Typographic measuring of one line of text, which is never wrapped.
    ''' </summary>
    Public ReadOnly StringFormatMeasureLine As StringFormat = CreateTypographic(StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap)

    Private Function CreateTypographic(ByVal eFlags As StringFormatFlags) As StringFormat
        Dim objFormat As StringFormat = CType(StringFormat.GenericTypographic.Clone, StringFormat)
        objFormat.FormatFlags = objFormat.FormatFlags Or eFlags
        Return objFormat
    End Function
#End Region

#Region " Images "
    ''' <summary>
    ''' Draws images unchanged. Compared by reference, so it is one shared instance.
    ''' </summary>
    Public ReadOnly DrawImageNormal As New ImageAttributes
    Public ReadOnly DrawImage40Percent As ImageAttributes = GetImageAttrForAlpha(102)

    ''' <summary>
    ''' Attributes which draw an image with its alpha scaled to intAlpha out of 255.
    ''' </summary>
    Public Function GetImageAttrForAlpha(ByVal intAlpha As Integer) As ImageAttributes
        Dim objMatrix As New ColorMatrix With {.Matrix33 = Math.Max(0, Math.Min(255, intAlpha)) / 255.0F}
        Dim objAttributes As New ImageAttributes
        objAttributes.SetColorMatrix(objMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
        Return objAttributes
    End Function

    Public Sub DrawImage(ByVal gr As Graphics, ByVal img As Image, ByVal rctDestination As Rectangle, ByVal objAttributes As ImageAttributes)
        DrawImage(gr, img, New Rectangle(Point.Empty, img.Size), rctDestination, objAttributes)
    End Sub

    Public Sub DrawImage(ByVal gr As Graphics, ByVal img As Image, ByVal rctSource As Rectangle, ByVal rctDestination As Rectangle, ByVal objAttributes As ImageAttributes)
        gr.DrawImage(img, rctDestination, rctSource.X, rctSource.Y, rctSource.Width, rctSource.Height, GraphicsUnit.Pixel, objAttributes)
    End Sub

    Public Sub DrawImage(ByVal gr As Graphics, ByVal img As Image, ByVal rctSource As RectangleF, ByVal rctDestination As RectangleF, ByVal objAttributes As ImageAttributes)
        Dim aptDestination() As PointF = {rctDestination.Location, New PointF(rctDestination.Right, rctDestination.Top), New PointF(rctDestination.Left, rctDestination.Bottom)}
        gr.DrawImage(img, aptDestination, rctSource, GraphicsUnit.Pixel, objAttributes)
    End Sub

    ''' <summary>
    ''' Fits szBounds to the proportions of szSource, scaled by at most sngMaxScale. The result
    ''' replaces szBounds.
    ''' </summary>
    Public Sub CalcDestSize(ByVal szSource As Size, ByRef szBounds As Size, Optional ByVal sngMaxScale As Single = 1)
        If szSource.Width <= 0 OrElse szSource.Height <= 0 Then szBounds = Size.Empty : Return
        Dim sngScale As Single = Math.Min(sngMaxScale, Math.Min(szBounds.Width / szSource.Width, szBounds.Height / szSource.Height))
        szBounds = New Size(CInt(szSource.Width * sngScale), CInt(szSource.Height * sngScale))
    End Sub

    ''' <summary>
    ''' Shrinks rctDestination to the proportions of the source, scaled by at most sngMaxScale,
    ''' and centres it within the area it had.
    ''' </summary>
    Public Sub CalcDestRect(ByVal szSource As Size, ByRef rctDestination As Rectangle, Optional ByVal sngMaxScale As Single = 1)
        Dim szFit As Size = rctDestination.Size
        CalcDestSize(szSource, szFit, sngMaxScale)
        rctDestination = New Rectangle(rctDestination.X + (rctDestination.Width - szFit.Width) \ 2, rctDestination.Y + (rctDestination.Height - szFit.Height) \ 2, szFit.Width, szFit.Height)
    End Sub

    Public Sub CalcDestRect(ByVal intWidth As Integer, ByVal intHeight As Integer, ByRef rctDestination As Rectangle, Optional ByVal sngMaxScale As Single = 1)
        CalcDestRect(New Size(intWidth, intHeight), rctDestination, sngMaxScale)
    End Sub

    Public Function ResizeImage(ByVal img As Image, ByVal szNew As Size) As Bitmap
        Dim bmp As New Bitmap(szNew.Width, szNew.Height, PixelFormat.Format32bppArgb)
        Using gr As Graphics = Graphics.FromImage(bmp)
            gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            gr.DrawImage(img, New Rectangle(Point.Empty, szNew))
        End Using
        Return bmp
    End Function
#End Region

#Region " Controls "
    Public Sub ClearAndDisposeControls(ByVal ctrContainer As Control)
        Dim colControls As New List(Of Control)(ctrContainer.Controls.Cast(Of Control))
        ctrContainer.Controls.Clear()
        For Each ctr As Control In colControls
            ctr.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Moves the focus to the next (or previous) tab stop within the container, wrapping round.
    ''' </summary>
    Public Sub IterateTabStop(ByVal ctrContainer As Control, ByVal bolForward As Boolean)
        Dim ctrActive As Control = ctrContainer.Controls.Cast(Of Control).FirstOrDefault(Function(X) X.ContainsFocus)
        ctrContainer.SelectNextControl(ctrActive, bolForward, True, True, True)
    End Sub

    ''' <summary>
    ''' Finishes a dialog built in code: its content above Cancel and OK at the bottom right, a fixed
    ''' border, centred on its owner, then its texts translated.
    ''' </summary>
    Public Sub LayOutDialog(ByVal frm As Form, ByVal ctrContent As Control, ByVal btnOK As Button, ByVal szClient As Size, ByVal strTitle As String)
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        Dim btnCancel As New Button With {.Text = "[Cancel]", .DialogResult = DialogResult.Cancel}
        pnlButtons.Controls.AddRange({btnCancel, btnOK})
        frm.Controls.Add(ctrContent)
        frm.Controls.Add(pnlButtons)
        frm.AcceptButton = btnOK
        frm.CancelButton = btnCancel
        frm.FormBorderStyle = FormBorderStyle.FixedDialog
        frm.MaximizeBox = False
        frm.MinimizeBox = False
        frm.ShowInTaskbar = False
        frm.StartPosition = FormStartPosition.CenterParent
        frm.ClientSize = szClient
        frm.Text = strTitle
        Strings.Translate(frm, Nothing)
    End Sub
#End Region

End Module
