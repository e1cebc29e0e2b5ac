''' <summary>
''' Converts System.Drawing values to Obmevel report types and back. Every enum mapping lists its
''' cases explicitly and throws ArgumentException for any value it does not list.
''' </summary>
Module PDFSupport
    <DebuggerStepThrough()> Public Function ToObmevel(ByVal col As Color) As Obmevel.Graphics.Color
        Return New Obmevel.Graphics.Color(col)
    End Function

    <DebuggerStepThrough()> Public Function ToObmevel(ByVal pt As PointF) As Obmevel.Graphics.Point
        Return New Obmevel.Graphics.Point(pt.X, pt.Y)
    End Function

    <DebuggerStepThrough()> Public Function ToNet(ByVal col As Obmevel.Graphics.Color) As Color
        ' Alpha is carried across, so a semi-transparent Obmevel colour stays semi-transparent.
        Return Color.FromArgb(col.A, col.R, col.G, col.B)
    End Function

    <DebuggerStepThrough()> Public Function ToObmevelHorizontal(ByVal eAlignment As StringAlignment) As Obmevel.Report.HorizontalAlignment
        Select Case eAlignment
            Case StringAlignment.Near : Return Obmevel.Report.HorizontalAlignment.Left
            Case StringAlignment.Center : Return Obmevel.Report.HorizontalAlignment.Center
            Case StringAlignment.Far : Return Obmevel.Report.HorizontalAlignment.Right
            Case Else : Throw New ArgumentException
        End Select
    End Function

    <DebuggerStepThrough()> Public Function ToObmevelVertical(ByVal eAlignment As StringAlignment) As Obmevel.Report.VerticalAlignment
        Select Case eAlignment
            Case StringAlignment.Near : Return Obmevel.Report.VerticalAlignment.Top
            Case StringAlignment.Center : Return Obmevel.Report.VerticalAlignment.Middle
            Case StringAlignment.Far : Return Obmevel.Report.VerticalAlignment.Bottom
            Case Else : Throw New ArgumentException
        End Select

    End Function

    ''' <summary>
    ''' The six styles map one to one, so ToNet(ToObmevel(x)) returns x for each of them.
    ''' </summary>
    <DebuggerStepThrough()> Public Function ToObmevel(ByVal objStyle As Drawing2D.DashStyle) As Obmevel.Graphics.DashStyle
        Select Case objStyle
            Case Drawing2D.DashStyle.Solid : Return Obmevel.Graphics.DashStyle.Solid
            Case Drawing2D.DashStyle.Dash : Return Obmevel.Graphics.DashStyle.Dash
            Case Drawing2D.DashStyle.Dot : Return Obmevel.Graphics.DashStyle.Dot
            Case Drawing2D.DashStyle.DashDot : Return Obmevel.Graphics.DashStyle.DashDot
            Case Drawing2D.DashStyle.DashDotDot : Return Obmevel.Graphics.DashStyle.DashDotDot
            Case Drawing2D.DashStyle.Custom : Return Obmevel.Graphics.DashStyle.Custom
            Case Else : Throw New ArgumentException
        End Select
    End Function

    <DebuggerStepThrough()> Public Function ToNet(ByVal objStyle As Obmevel.Graphics.DashStyle) As Drawing2D.DashStyle
        Select Case objStyle
            Case Obmevel.Graphics.DashStyle.Solid : Return Drawing2D.DashStyle.Solid
            Case Obmevel.Graphics.DashStyle.Dash : Return Drawing2D.DashStyle.Dash
            Case Obmevel.Graphics.DashStyle.Dot : Return Drawing2D.DashStyle.Dot
            Case Obmevel.Graphics.DashStyle.DashDot : Return Drawing2D.DashStyle.DashDot
            Case Obmevel.Graphics.DashStyle.DashDotDot : Return Drawing2D.DashStyle.DashDotDot
            Case Obmevel.Graphics.DashStyle.Custom : Return Drawing2D.DashStyle.Custom
            Case Else : Throw New ArgumentException
        End Select
    End Function

    <DebuggerStepThrough()> Public Function ToObmevel(ByVal objJoin As Drawing2D.LineJoin) As Obmevel.Graphics.LineJoin
        Select Case objJoin
            Case Drawing2D.LineJoin.Bevel : Return Obmevel.Graphics.LineJoin.Bevel
            ' Obmevel has no clipped miter, so MiterClipped becomes Miter. Converting back gives
            ' Miter, which means this round trip does not return the original value.
            Case Drawing2D.LineJoin.Miter, Drawing2D.LineJoin.MiterClipped : Return Obmevel.Graphics.LineJoin.Miter
            Case Drawing2D.LineJoin.Round : Return Obmevel.Graphics.LineJoin.Round
            Case Else : Throw New ArgumentException
        End Select
    End Function

    <DebuggerStepThrough()> Public Function ToNet(ByVal objJoin As Obmevel.Graphics.LineJoin) As Drawing2D.LineJoin
        Select Case objJoin
            Case Obmevel.Graphics.LineJoin.Bevel : Return Drawing2D.LineJoin.Bevel
            Case Obmevel.Graphics.LineJoin.Miter : Return Drawing2D.LineJoin.Miter
            Case Obmevel.Graphics.LineJoin.Round : Return Drawing2D.LineJoin.Round
            Case Else : Throw New ArgumentException
        End Select
    End Function

    ''' <summary>
    ''' The three caps Obmevel draws map one to one.
    ''' </summary>
    <DebuggerStepThrough()> Public Function ToObmevel(ByVal eCap As Drawing2D.LineCap) As Obmevel.Graphics.LineCap
        Select Case eCap
            Case Drawing2D.LineCap.Flat : Return Obmevel.Graphics.LineCap.Flat
            Case Drawing2D.LineCap.Round : Return Obmevel.Graphics.LineCap.Round
            Case Drawing2D.LineCap.Square : Return Obmevel.Graphics.LineCap.Square
            Case Else : Throw New ArgumentException
        End Select
    End Function

    <DebuggerStepThrough()> Public Function ToNet(ByVal eCap As Obmevel.Graphics.LineCap) As Drawing2D.LineCap
        Select Case eCap
            Case Obmevel.Graphics.LineCap.Flat : Return Drawing2D.LineCap.Flat
            Case Obmevel.Graphics.LineCap.Round : Return Drawing2D.LineCap.Round
            Case Obmevel.Graphics.LineCap.Square : Return Drawing2D.LineCap.Square
            Case Else : Throw New ArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Writes one page of a document as a PDF file: the page's background, paper and shapes drawn
    ''' through PDFCanvas onto an Obmevel report canvas the size of the page.
    ''' </summary>
    Public Sub ExportPage(ByVal objPage As Page, ByVal strFile As String)
        ' Report units are points; page units are millimetres.
        Const POINTSPERMM As Single = 72.0F / 25.4F
        Dim sngWidth As Single = objPage.Size.Width * POINTSPERMM, sngHeight As Single = objPage.Size.Height * POINTSPERMM
        Dim objReport As New Obmevel.Report.Report
        Dim objSection As Obmevel.Report.Section.ISection = objReport.AddSection()
        objSection.Size = New Obmevel.Report.PageSize(sngWidth, sngHeight)
        Dim objCanvas As Obmevel.Report.ICanvas = objSection.AddCanvas()
        objCanvas.Width = New Obmevel.Report.DirectWidth(sngWidth)
        objCanvas.Height = New Obmevel.Report.DirectHeight(sngHeight)
        Dim gr As New PDFCanvas(objCanvas, objReport)
        gr.PageUnit = GraphicsUnit.Pixel
        ' The page runs from Y -height to 0; the canvas from 0 down to its height.
        gr.MultiplyTransform(New Drawing2D.Matrix(POINTSPERMM, 0, 0, POINTSPERMM, 0, sngHeight), Drawing2D.MatrixOrder.Prepend)
        objPage.DrawBackground(gr, POINTSPERMM, True, True)
        objPage.DrawShapes(gr, POINTSPERMM, POINTSPERMM, Nothing)
        gr.EndTransform()
        objReport.Publish(strFile, Obmevel.Report.FileFormat.PDF)
    End Sub

End Module
