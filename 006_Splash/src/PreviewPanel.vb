''' <summary>
''' Panel that shows an image as large as fits, centred and keeping its proportions
''' </summary>
Public Class PreviewPanel
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' The image being shown; Nothing leaves the panel blank, because OnPaint draws only its
    ''' background.
    ''' </summary>
    Private m_img As Image

    Public Sub New()
        ' ResizeRedraw repaints the whole panel on every resize, so the image's scale and centring
        ' are worked out again for the new size.
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property Image As Image
        Get
            Return m_img
        End Get
        Set(value As Image)
            m_img = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_img Is Nothing Then Exit Sub
        Dim rct As Rectangle = ClientRectangle
        ' Each side loses half the total padding on its axis, so uneven padding is averaged: Left
        ' 10 and Right 4 take 7 off each side.
        rct.Inflate(-Padding.Horizontal \ 2, -Padding.Vertical \ 2)
        If rct.Width <= 0 OrElse rct.Height <= 0 Then Exit Sub
        ' Never enlarged beyond its own size
        Dim sngScale As Single = Math.Min(1, Math.Min(rct.Width / m_img.Width, rct.Height / m_img.Height))
        ' For example, a 200x100 area and a 400x100 image give a scale of Min(1, 0.5, 1) = 0.5, so
        ' the image is drawn at 200x50 and 25 down from the area's top.
        Dim szDraw As New SizeF(m_img.Width * sngScale, m_img.Height * sngScale)
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        e.Graphics.DrawImage(m_img, New RectangleF(rct.X + (rct.Width - szDraw.Width) / 2, rct.Y + (rct.Height - szDraw.Height) / 2, szDraw.Width, szDraw.Height))
    End Sub

End Class
