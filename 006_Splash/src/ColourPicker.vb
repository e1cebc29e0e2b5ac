''' <summary>
''' Shows a colour swatch; clicking it lets the user choose another colour
''' </summary>
Public Class ColourPicker
    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' Starts as Black; changed only through CurrentColour.
    ''' </summary>
    Private m_colCurrent As Color = Color.Black

    ''' <summary>
    ''' Raised only when the user chooses a colour
    ''' </summary>
    Public Event UserChangedColour(sender As Object, e As EventArgs)

    ''' <summary>
    ''' True to offer Transparent (from the context menu)
    ''' </summary>
    Public Property AllowTransparent As Boolean = True
    ''' <summary>
    ''' True to open the full colour dialog when the Advanced_Colours setting is on
    ''' </summary>
    Public Property UseSettings As Boolean = True

    Public Sub New()
        ' Selectable lets the control take focus, which the key handling and the focused border
        ' rely on; the buffering styles paint without flicker and ResizeRedraw repaints on every
        ' size change.
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
    End Sub

    Public Property CurrentColour As Color
        Get
            Return m_colCurrent
        End Get
        Set(value As Color)
            ' Setting the value from code repaints but raises no event.
            m_colCurrent = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button = MouseButtons.Right AndAlso AllowTransparent Then
            Dim mnu As New ContextMenuStrip
            ' Choosing Transparent goes through UserChoose, so it raises UserChangedColour like a
            ' dialog choice.
            mnu.Items.Add(Strings.Item("Transparent", False), Nothing, Sub() UserChoose(Color.Transparent))
            mnu.Show(Me, e.Location)
        ElseIf e.Button = MouseButtons.Left Then
            ChooseColour()
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' Space and Return open the dialog, as a left click does.
        If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Return Then ChooseColour()
    End Sub

    Private Sub ChooseColour()
        Using dlg As New ColorDialog
            dlg.Color = m_colCurrent
            dlg.AnyColor = True
            ' The full dialog needs both UseSettings and the config setting; a missing setting
            ' reads as False.
            dlg.FullOpen = UseSettings AndAlso Misc.AM.CurrentConfig.ReadBoolean(Config.Advanced_Colours, False)
            ' Cancelling keeps the colour and raises no event.
            If dlg.ShowDialog(Me) = DialogResult.OK Then UserChoose(dlg.Color)
        End Using
    End Sub

    Private Sub UserChoose(col As Color)
        ' Set through the property so the swatch is repainted before listeners hear of the change.
        CurrentColour = col
        RaiseEvent UserChangedColour(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Inset 2 pixels, and the extra pixel taken off lets DrawRectangle's outline, one pixel
        ' wider and taller than rct, fit: a 20 by 20 control gives a 15 by 15 swatch at (2, 2).
        Dim rct As New Rectangle(2, 2, Width - 5, Height - 5)
        ' A control of 5 pixels or less in either direction paints nothing.
        If rct.Width <= 0 OrElse rct.Height <= 0 Then Exit Sub
        ' Any alpha under 255, Transparent included, gets the chequer first, so the colour filled
        ' on top blends with it.
        If m_colCurrent.A < 255 Then
            ' Chequered, so that transparency shows
            Using br As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.LargeCheckerBoard, Color.LightGray, Color.White)
                e.Graphics.FillRectangle(br, rct)
            End Using
        End If
        Using br As New SolidBrush(m_colCurrent)
            e.Graphics.FillRectangle(br, rct)
        End Using
        ' The highlight border marks focus; the focus handlers below invalidate so it follows
        ' focus changes.
        e.Graphics.DrawRectangle(If(Focused, SystemPens.Highlight, SystemPens.ControlDarkDark), rct)
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
        MyBase.OnGotFocus(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        Invalidate()
    End Sub

End Class
