Imports System.Drawing.Drawing2D

''' <summary>
''' Panel whose background can blend from its BackColor to white in the chosen direction
''' </summary>
Public Class ButtonPanel
    Inherits System.Windows.Forms.Panel

    Public Enum BlendDirection
        Off
        Vertical
        Horizontal
    End Enum

    Private m_eBlend As BlendDirection = BlendDirection.Off

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>
    ''' Direction of the background blend; Off paints the plain BackColor
    ''' </summary>
    Public Property Blend As BlendDirection
        Get
            Return m_eBlend
        End Get
        Set(value As BlendDirection)
            m_eBlend = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        If m_eBlend = BlendDirection.Off OrElse Width <= 0 OrElse Height <= 0 Then
            MyBase.OnPaintBackground(e)
        Else
            Using br As New LinearGradientBrush(ClientRectangle, Color.White, BackColor, If(m_eBlend = BlendDirection.Vertical, LinearGradientMode.Vertical, LinearGradientMode.Horizontal))
                e.Graphics.FillRectangle(br, ClientRectangle)
            End Using
        End If
    End Sub

End Class
