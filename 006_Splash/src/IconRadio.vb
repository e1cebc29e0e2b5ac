''' <summary>
''' A radio button shown as an icon. Checking one unchecks every other IconRadio with the same parent.
''' </summary>
Public Class IconRadio
    Inherits ButtonPanel

    Private m_img As Image
    Private m_imgLarge As Image
    Private m_bolChecked As Boolean = False
    Private m_bolHover As Boolean = False

    ''' <summary>
    ''' Raised only when the user checks this radio (not when Checked is set by code)
    ''' </summary>
    Public Event UserChecked(sender As Object, e As EventArgs)

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.Selectable, True)
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Image drawn when the radio is not checked, and when no LargeImage is given
    ''' </summary>
    Public Property Image As Image
        Get
            Return m_img
        End Get
        Set(value As Image)
            m_img = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Higher resolution image drawn when the radio is checked
    ''' </summary>
    Public Property LargeImage As Image
        Get
            Return m_imgLarge
        End Get
        Set(value As Image)
            m_imgLarge = value
            Invalidate()
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return m_bolChecked
        End Get
        Set(value As Boolean)
            If value = m_bolChecked Then Exit Property
            m_bolChecked = value
            If value AndAlso Parent IsNot Nothing Then
                For Each ctr As Control In Parent.Controls
                    If ctr IsNot Me AndAlso TypeOf ctr Is IconRadio Then CType(ctr, IconRadio).Checked = False
                Next
            End If
            Invalidate()
        End Set
    End Property
#End Region

#Region "Events"
    Protected Overrides Sub OnClick(e As EventArgs)
        MyBase.OnClick(e)
        If Not m_bolChecked Then
            Checked = True
            RaiseEvent UserChecked(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Return Then OnClick(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MyBase.OnMouseEnter(e)
        m_bolHover = True
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        m_bolHover = False
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim rct As Rectangle = ClientRectangle
        rct.Inflate(-1, -1)
        If m_bolChecked Then
            Using br As New SolidBrush(Color.FromArgb(96, SystemColors.Highlight))
                e.Graphics.FillRectangle(br, rct)
            End Using
            e.Graphics.DrawRectangle(SystemPens.Highlight, rct)
        ElseIf m_bolHover Then
            e.Graphics.DrawRectangle(SystemPens.ControlDark, rct)
        End If
        Dim img As Image = If(m_bolChecked AndAlso m_imgLarge IsNot Nothing, m_imgLarge, If(m_img, m_imgLarge))
        If img Is Nothing Then Exit Sub
        rct.Inflate(-3, -3)
        ' Fitted within the control, keeping the image's proportions
        Dim sngScale As Single = Math.Min(rct.Width / img.Width, rct.Height / img.Height)
        Dim szDraw As New SizeF(img.Width * sngScale, img.Height * sngScale)
        e.Graphics.DrawImage(img, New RectangleF(rct.X + (rct.Width - szDraw.Width) / 2, rct.Y + (rct.Height - szDraw.Height) / 2, szDraw.Width, szDraw.Height))
    End Sub
#End Region

End Class
