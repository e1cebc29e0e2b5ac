''' <summary>
''' A round button drawn from the RoundButton images, with an icon. It can stand for one value of a
''' style parameter, and is then shown selected while the parameter has that value.
''' </summary>
Public Class RoundButton
    Inherits System.Windows.Forms.Control

    Private m_img As Image
    Private m_strImageName As String = ""
    Private m_bolSelected As Boolean = False
    Private m_bolHover As Boolean = False
    ''' <summary>
    ''' Parameter attached by AttachParameter, and the value this button stands for
    ''' </summary>
    Protected m_eParameter As Parameters
    Protected m_intParameterValue As Integer
    Private m_bolParameterAttached As Boolean = False

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.Selectable, True)
        BackColor = Color.Transparent
    End Sub

#Region "Properties"
    ''' <summary>
    ''' The icon; if not set, the resource named ImageName is used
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

    Public Property ImageName As String
        Get
            Return m_strImageName
        End Get
        Set(value As String)
            m_strImageName = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' True if the button only displays: it does not react to the mouse
    ''' </summary>
    Public Property NoUser As Boolean = False

    Public Property Selected As Boolean
        Get
            Return m_bolSelected
        End Get
        Set(value As Boolean)
            If value = m_bolSelected Then Exit Property
            m_bolSelected = value
            Invalidate()
        End Set
    End Property
#End Region

#Region "Parameter"
    ''' <summary>
    ''' Makes the button stand for the given value of the parameter
    ''' </summary>
    Public Overridable Sub AttachParameter(ByVal eParameter As Parameters, ByVal intValue As Integer)
        m_eParameter = eParameter
        m_intParameterValue = intValue
        If Not m_bolParameterAttached Then AddHandler Engine.ParameterChanged, AddressOf ParameterChanged
        m_bolParameterAttached = True
        ParameterChanged(eParameter)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If m_bolParameterAttached Then RemoveHandler Engine.ParameterChanged, AddressOf ParameterChanged
        m_bolParameterAttached = False
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Called when a parameter value changes; the button shows whether it now holds this button's value
    ''' </summary>
    Protected Overridable Sub ParameterChanged(ByVal eParameter As Parameters)
        If m_bolParameterAttached AndAlso eParameter = m_eParameter Then Selected = (Engine.ParameterValue(eParameter) = m_intParameterValue)
    End Sub
#End Region

#Region "Drawing"
    Private ReadOnly Property State As ButtonShape.States
        Get
            If m_bolSelected Then Return ButtonShape.States.Selected
            If m_bolHover AndAlso Not NoUser Then Return ButtonShape.States.Highlight
            Return ButtonShape.States.Normal
        End Get
    End Property

    ''' <summary>
    ''' The image area, square and centred
    ''' </summary>
    Private ReadOnly Property ButtonRectangle As RectangleF
        Get
            Dim sngSize As Single = Math.Min(Width, Height) - 1
            Return New RectangleF((Width - sngSize) / 2, (Height - sngSize) / 2, sngSize, sngSize)
        End Get
    End Property

    ''' <summary>
    ''' Draws the round button for the current state and, if bolImage, the icon inside it (or, with
    ''' no icon, the Text)
    ''' </summary>
    Protected Sub DrawInternalBackground(ByVal e As PaintEventArgs, ByVal bolImage As Boolean)
        Dim rct As RectangleF = ButtonRectangle
        ScalableImage.RoundButton(CInt(State)).Draw(New NetCanvas(e.Graphics, False), rct)
        If Not bolImage Then Exit Sub
        Dim img As Image = m_img
        If img Is Nothing AndAlso m_strImageName <> "" Then img = TryCast(GUIUtilities.RM.GetObject(m_strImageName), Image)
        If img Is Nothing Then
            e.Graphics.DrawString(Text, Font, Brushes.Black, rct, GUIUtilities.StringFormatCentreCentre)
            Exit Sub
        End If
        ' The icon fills the middle 60% of the button
        rct.Inflate(-rct.Width * 0.2F, -rct.Height * 0.2F)
        e.Graphics.DrawImage(img, rct)
    End Sub

    ''' <summary>
    ''' Draws the focus ring, and the key assigned to the attached value in the bottom right corner
    ''' </summary>
    Protected Sub DrawHighlightAndKey(ByVal e As PaintEventArgs)
        Dim rct As RectangleF = ButtonRectangle
        If Focused AndAlso ShowFocusCues Then
            Using pn As New Pen(SystemColors.Highlight, 2)
                e.Graphics.DrawEllipse(pn, rct.X + 1, rct.Y + 1, rct.Width - 2, rct.Height - 2)
            End Using
        End If
        If Not m_bolParameterAttached Then Exit Sub
        Dim eKey As Keys = Misc.AM.CurrentConfig.GetFirstKeyForAction(New Config.Action(m_eParameter, m_intParameterValue))
        If eKey = Keys.None Then Exit Sub
        Dim strKey As String = ParameterSupport.KeyShortDescription(eKey)
        Using fnt As New Font(Font.FontFamily, Math.Max(6, rct.Height / 5), FontStyle.Bold, GraphicsUnit.Pixel)
            Dim szText As SizeF = e.Graphics.MeasureString(strKey, fnt)
            e.Graphics.DrawString(strKey, fnt, Brushes.Black, rct.Right - szText.Width, rct.Bottom - szText.Height)
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        DrawInternalBackground(e, True)
        DrawHighlightAndKey(e)
        MyBase.OnPaint(e)
    End Sub
#End Region

#Region "Mouse"
    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MyBase.OnMouseEnter(e)
        m_bolHover = True
        If Not NoUser Then Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        m_bolHover = False
        If Not NoUser Then Invalidate()
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        If NoUser Then Exit Sub
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If (e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Return) AndAlso Not NoUser Then OnClick(EventArgs.Empty)
    End Sub
#End Region

End Class
