''' <summary>
''' Shows a captured bitmap in the client area, drawn into a destination rectangle that CalcDestRect
''' adjusts. The form repaints on every resize and disposes itself when Escape is pressed.
''' </summary>
Public Class frmShowErrorScreenshot

    Private m_bmp As System.Drawing.Bitmap

    Public Sub New(ByVal bmp As System.Drawing.Bitmap)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_bmp = bmp
        ' Double buffering avoids flicker from the full repaint on each resize.
        DoubleBuffered = True

    End Sub

    Private Sub frmShowErrorScreenshot_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Dispose()
    End Sub

    Private Sub frmShowErrorScreenshot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim rctDestination As New Rectangle(Point.Empty, ClientSize)
        CalcDestRect(m_bmp.Size, rctDestination, 1.0)
        e.Graphics.DrawImage(m_bmp, rctDestination)
    End Sub

    Private Sub frmShowErrorScreenshot_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Invalidate()
    End Sub
End Class
