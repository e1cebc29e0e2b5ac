Imports System.Drawing.Drawing2D

''' <summary>
''' A control showing one page of a document, scaled by Zoom (pixels per page unit) and scrolled by
''' Origin. It repaints when the page reports a change.
''' </summary>
Public Class StaticView
    Inherits Control

    ''' <summary>
    ''' Which layer of the view a drawing goes to: the page and shapes (Base), the shape being made
    ''' (Current), or the selection highlights (Selection).
    ''' </summary>
    Public Enum InvalidationBuffer
        Base
        Current
        Selection
        NotApplicable
    End Enum

    Private WithEvents m_objPage As Page
    Private m_sngZoom As Single = 2
    ''' <summary>
    ''' The page point shown at the top left of the control.
    ''' </summary>
    Protected m_ptOrigin As PointF = New PointF(-5, -5)
    ''' <summary>
    ''' Whether the whole page is fitted in the control (Zoom follows the control's size).
    ''' </summary>
    Public FitPage As Boolean = True
    ''' <summary>
    ''' The settings applied to the user and the shown worksheet, which the drawing follows (the
    ''' editor's view reads them as they change).
    ''' </summary>
    Friend Settings As New AppliedConfig

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        BackColor = Color.DarkGray
    End Sub

    Public Property CurrentPage As Page
        Get
            Return m_objPage
        End Get
        Set(ByVal value As Page)
            m_objPage = value
            If FitPage Then ZoomToPage()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Pixels per page unit (millimetre).
    ''' </summary>
    Public Property Zoom As Single
        Get
            Return m_sngZoom
        End Get
        Set(ByVal value As Single)
            m_sngZoom = Math.Max(0.1!, Math.Min(50, value))
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Whether this view has the input focus (the caret is shown only there).
    ''' </summary>
    Public ReadOnly Property IsFocal As Boolean
        Get
            Return Focused OrElse ContainsFocus
        End Get
    End Property

    Public Sub ZoomToPage()
        If m_objPage Is Nothing OrElse ClientSize.Width < 10 OrElse ClientSize.Height < 10 Then Return
        Dim szPage As SizeF = m_objPage.Size
        m_sngZoom = Math.Max(0.1!, Math.Min((ClientSize.Width - 20) / szPage.Width, (ClientSize.Height - 20) / szPage.Height))
        m_ptOrigin = New PointF(-(ClientSize.Width / m_sngZoom - szPage.Width) / 2, -szPage.Height - (ClientSize.Height / m_sngZoom - szPage.Height) / 2)
        Invalidate()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If FitPage Then ZoomToPage()
    End Sub

#Region " Coordinates "
    ''' <summary>
    ''' The page point at a client (pixel) point.
    ''' </summary>
    Public Function MouseToData(ByVal pt As Point) As PointF
        Return New PointF(pt.X / m_sngZoom + m_ptOrigin.X, pt.Y / m_sngZoom + m_ptOrigin.Y)
    End Function

    ''' <summary>
    ''' The client (pixel) point at a page point.
    ''' </summary>
    Public Function DataToClient(ByVal pt As PointF) As PointF
        Return New PointF((pt.X - m_ptOrigin.X) * m_sngZoom, (pt.Y - m_ptOrigin.Y) * m_sngZoom)
    End Function

    ''' <summary>
    ''' The page area visible in the control.
    ''' </summary>
    Public Function ViewableArea() As RectangleF
        Return New RectangleF(m_ptOrigin, New SizeF(ClientSize.Width / m_sngZoom, ClientSize.Height / m_sngZoom))
    End Function

    Protected Sub InvalidateData(ByVal rct As RectangleF)
        If rct.IsEmpty Then
            Invalidate()
            Return
        End If
        Dim ptA As PointF = DataToClient(rct.Location), ptB As PointF = DataToClient(New PointF(rct.Right, rct.Bottom))
        Dim rctClient As Rectangle = Geometry.ToRectangle(RectangleF.FromLTRB(ptA.X, ptA.Y, ptB.X, ptB.Y))
        rctClient.Inflate(4, 4)
        Invalidate(rctClient)
    End Sub
#End Region

#Region " Painting "
    Private Sub m_objPage_Changed(ByVal objPage As Page, ByVal eAffected As IShapeParent.ChangeAffects, ByVal rctArea As RectangleF) Handles m_objPage.Changed
        If (eAffected And (IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.Bounds Or IShapeParent.ChangeAffects.GrabSpots)) = 0 Then Return
        If IsHandleCreated Then Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_objPage Is Nothing Then Return
        Dim gr As Graphics = e.Graphics
        gr.SmoothingMode = SmoothingMode.AntiAlias
        gr.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Dim objState As Drawing2D.GraphicsState = gr.Save
        gr.ScaleTransform(m_sngZoom, m_sngZoom)
        gr.TranslateTransform(-m_ptOrigin.X, -m_ptOrigin.Y)
        ' With VI_ReplaceBackground the page's white is drawn in the VI_Background colour.
        Using objCanvas As New NetCanvas(gr, False), objPaper As Fill = If(Settings.ReadBoolean(Config.VI_ReplaceBackground), objCanvas.CreateFill(Color.FromArgb(Settings.ReadInteger(Config.VI_Background, Config.VI_Background_Default))), Nothing)
            m_objPage.DrawBackground(objCanvas, m_sngZoom, True, True, objPaper)
            m_objPage.DrawShapes(objCanvas, gr.DpiX / 25.4!, m_sngZoom, Me)
            DrawOverlay(objCanvas)
        End Using
        gr.Restore(objState)
    End Sub

    ''' <summary>
    ''' Drawn over the page and shapes (in page coordinates): the selection, the shape being made.
    ''' </summary>
    Protected Overridable Sub DrawOverlay(ByVal gr As Canvas)
    End Sub
#End Region

End Class
