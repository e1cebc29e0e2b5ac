' Implements a Windows Forms switch control with two or three positions (off, default, on), drawn
' from shared bitmaps cut into slices, with a marker image that slides to the position of the
' current state. The state is held in m_eState. m_intValuePosition is the marker's target x and
' m_intCurrentPosition is its drawn x; the drawn x moves by linear animation through
' ILinearAnimated.VariableValue, follows a drag, or snaps straight to the target. Whether the
' default position is shown depends on frmEditConfig.Advanced or AlwaysUseAdvanced, and changing
' either clears the cached images and snaps the marker. Clicks cycle the state, drags choose the
' state under the pointer, and OverrideState replaces the shown state with a locked value. With
' AutoSize on, the size is recomputed on text, font, padding and size changes.
Option Strict On
Option Explicit On
Imports System.ComponentModel

<DefaultEvent("UserChangedState")> Public Class ThreeCheck
    Inherits Control
    Implements ILinearAnimated

    ''' <summary>
    ''' Raised only from the Click handler. A committed drag sets m_bolIgnoreNextClick, so the click
    ''' that follows it raises nothing.
    ''' </summary>
    Public Event UserChangedState As UserChangedStateEventHandler
    Public Delegate Sub UserChangedStateEventHandler(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Raised by the State setter only when the value really changes, and by the Checked setter on
    ''' every assignment.
    ''' </summary>
    Public Event StateChanged As StateChangedEventHandler
    Public Delegate Sub StateChangedEventHandler(sender As Object, e As EventArgs)

#Region "Public Interface"

    ''' <summary>
    ''' In three-position mode the position fields keep their initial value of 34, the UseDefault
    ''' offset. In two-position mode UseDefault sits at the default's side, so the marker is placed
    ''' here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Height = 34
        AutoSize = True
        ' This subscription is undone in Dispose.
        AddHandler frmEditConfig.AdvancedChanged, AddressOf frmEditConfig_AdvancedChanged
        If Not Three Then
            m_intValuePosition = ValuePosition(m_eState)
            m_intCurrentPosition = m_intValuePosition
        End If
    End Sub

    ''' <summary>
    ''' The handler is removed whatever the value of disposing is, before the base disposal.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler frmEditConfig.AdvancedChanged, AddressOf frmEditConfig_AdvancedChanged
        MyBase.Dispose(disposing)
    End Sub

    Private ReadOnly Property Three() As Boolean
        Get
            Return frmEditConfig.Advanced Or m_bolAlwaysUseAdvanced
        End Get
    End Property

    ''' <summary>
    ''' Clearing the image pair makes OnPaint choose the two- or three-slice bitmaps again.
    ''' ImageWidth changes between 50 and 72, which moves ImageLeft for right alignment, so the
    ''' marker is snapped without animation.
    ''' </summary>
    Private Sub frmEditConfig_AdvancedChanged()
        m_imgOff = Nothing
        m_imgOn = Nothing
        Invalidate() 'Can change image size
        m_intValuePosition = ValuePosition(m_eState)
        m_intCurrentPosition = m_intValuePosition
    End Sub

    Private m_eState As TriState = TriState.UseDefault
    <DefaultValue(TriState.UseDefault)> _
    Public Property State() As TriState
        Get
            Return m_eState
        End Get
        Set(ByVal value As TriState)
            ' An equal value returns early, so StateChanged is not raised.
            If value = m_eState Then Exit Property
            m_eState = value
            Invalidate()

            'Animate to the new position
            m_intValuePosition = ValuePosition(m_eState)
            ' When the control is not on screen the marker jumps. Otherwise any running animation
            ' is stopped, and a new one steps a tenth of the distance each tick: going from 10 to
            ' 59 gives CInt(49 / 10) = 5.
            If DesignMode OrElse (Not Visible) OrElse (Not IsHandleCreated) Then
                m_intCurrentPosition = m_intValuePosition
            Else
                AnimationController.EnsureNoAnimation(Me, True)
                If m_intCurrentPosition = m_intValuePosition Then
                    'Nothing to do
                Else
                    AnimationLinear.CreateStart(Me, m_intValuePosition, _
                        CInt((m_intValuePosition - m_intCurrentPosition) / 10), 0)
                End If
            End If

            ' Raised at once, while the animation may still be running.
            RaiseEvent StateChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Private m_bolDefault As Boolean = True
    ''' <summary>
    ''' In ExplicitOffMode this reads False whatever is stored. The setter compares against the
    ''' stored value, not against this getter.
    ''' </summary>
    Public Property DefaultState() As Boolean
        Get
            If m_bolExplicitOffMode Then
                Return False
            Else
                Return m_bolDefault
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = m_bolDefault Then Exit Property
            m_bolDefault = value
            ' In two-position mode UseDefault is drawn at the default's side, so the marker must
            ' move. In three-position mode UseDefault stays at offset 34, and only the notch needs
            ' a repaint.
            If (Not Three) And (m_eState = TriState.UseDefault) Then
                m_intValuePosition = ValuePosition(m_eState)
                m_intCurrentPosition = m_intValuePosition
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Nothing means unlocked. A value is drawn with a lock and returned by EffectiveState, and
    ''' m_eState is kept as it is underneath.
    ''' </summary>
    Private m_eOverride As Boolean?
    <System.ComponentModel.DesignerSerializationVisibility _
        (DesignerSerializationVisibility.Hidden)> _
    Public Property OverrideState() As Boolean?
        Get
            Return m_eOverride
        End Get
        Set(value As Boolean?)
            If value = m_eOverride Then Exit Property
            m_eOverride = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Reading UseDefault gives DefaultState, so in ExplicitOffMode it reads False. The setter
    ''' writes the field directly rather than through State, so it starts no animation.
    ''' </summary>
    Public Property [Checked]() As Boolean
        Get
            If m_eState = TriState.UseDefault Then
                Return DefaultState
            Else
                Return m_eState = TriState.True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                m_eState = TriState.True
            Else
                m_eState = TriState.False
            End If
            RaiseEvent StateChanged(Me, EventArgs.Empty)
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When on, UseDefault is drawn and read as off, and clicking toggles between on and off only.
    ''' </summary>
    Private m_bolExplicitOffMode As Boolean = False
    Public Property ExplicitOffMode() As Boolean
        Get
            Return m_bolExplicitOffMode
        End Get
        Set(ByVal value As Boolean)
            If m_bolExplicitOffMode = value Then Exit Property
            m_bolExplicitOffMode = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Priority is override, then explicit state, then the stored default. Unlike Checked, this
    ''' ignores ExplicitOffMode: UseDefault with default True gives True here, but Checked gives
    ''' False.
    ''' </summary>
    Public ReadOnly Property EffectiveState() As Boolean
        Get
            If m_eOverride.HasValue Then
                Return m_eOverride.Value
            ElseIf m_eState <> TriState.UseDefault Then
                Return m_eState <> TriState.False
            Else
                Return m_bolDefault
            End If
        End Get
    End Property

    Private m_bolAlwaysUseAdvanced As Boolean
    ''' <summary>
    ''' Forces the three-position layout without frmEditConfig.Advanced. The setter reuses the
    ''' AdvancedChanged handler to refresh images and position.
    ''' </summary>
    Public Property AlwaysUseAdvanced() As Boolean
        Get
            Return m_bolAlwaysUseAdvanced
        End Get
        Set(ByVal value As Boolean)
            If value = m_bolAlwaysUseAdvanced Then Exit Property
            m_bolAlwaysUseAdvanced = value
            frmEditConfig_AdvancedChanged()
        End Set
    End Property

    Private m_eImageAlign As ContentAlignment = ContentAlignment.MiddleLeft
    ''' <summary>
    ''' Any of the three right alignments puts the image at the right edge, and every other value
    ''' puts it at the left. ImageLeft changes with it, so the marker is snapped again.
    ''' </summary>
    <DefaultValue(ContentAlignment.MiddleLeft)> _
    Public Property ImageAlign() As ContentAlignment
        Get
            Return m_eImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            If value = m_eImageAlign Then Exit Property
            m_eImageAlign = value
            ResetIndicator()
        End Set
    End Property

    Protected Overrides Sub OnAutoSizeChanged(e As EventArgs)
        MyBase.OnAutoSizeChanged(e)
        PerformAutoSize()
    End Sub

    Private Sub ThreeCheck_FontChanged(sender As Object, e As EventArgs) Handles Me.FontChanged
        PerformAutoSize()
    End Sub
    Private Sub ThreeCheck_PaddingChanged(sender As Object, e As EventArgs) Handles Me.PaddingChanged
        PerformAutoSize()
        ResetIndicator()
    End Sub
    Private Sub ThreeCheck_TextChanged(sender As Object, e As EventArgs) Handles Me.TextChanged
        PerformAutoSize()
    End Sub
    ''' <summary>
    ''' Set while PerformAutoSize assigns Size, so the SizeChanged handler does not call it again.
    ''' </summary>
    Private m_bolDoingAutoSize As Boolean = False
    Private Sub PerformAutoSize()
        If AutoSize = False Then Exit Sub
        m_bolDoingAutoSize = True

        Dim scrTextSize As SizeF = SizeF.Empty
        Using g As Graphics = Me.CreateGraphics()
            ' With these docks the layout fixes the width, so only the height is computed. The
            ' text wraps in the width left after padding, image, gap and 1px: 200 wide with no
            ' padding in three-position mode leaves 200 - 72 - 2 - 1 = 125.
            If (Me.Dock = DockStyle.Fill) Or (Me.Dock = DockStyle.Top) Or (Me.Dock = DockStyle.Bottom) Then
                If Text <> "" Then
                    'We know our width, and we need to know how big the text is
                    scrTextSize = g.MeasureString(Text, Font, Me.Width - Me.Padding.Left - Me.Padding.Right - ImageWidth - IMAGETEXTGAP - 1)
                End If
                ' The height is never less than the 24px image plus the vertical padding.
                Size = New Drawing.Size(Width, CInt(Math.Max(IMAGEHEIGHT, scrTextSize.Height) + Me.Padding.Vertical))
            Else
                If Text <> "" Then
                    'We don't know our width, and we need to know how big the text is...
                    'Width is effectively infinity.
                    scrTextSize = g.MeasureString(Text, Font, 1000)
                End If
                ' Otherwise the width grows to fit everything: 50px image + 60px text + 2 gap + 0
                ' padding + 4 = 116.
                Size = New Drawing.Size(CInt(ImageWidth + scrTextSize.Width + IMAGETEXTGAP + Padding.Horizontal + 4), _
                                        CInt(Math.Max(IMAGEHEIGHT, scrTextSize.Height) + Me.Padding.Vertical))
            End If
        End Using

        m_bolDoingAutoSize = False
    End Sub

    Private Sub ThreeCheck_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' A right-aligned image moves with the width, so its marker is snapped to the new
        ' ImageLeft.
        If (Not m_bolDoingAutoSize) AndAlso AutoSize Then
            PerformAutoSize()
        End If
        Select Case m_eImageAlign
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                'Autosize, and realign the imaage
                ResetIndicator()
        End Select
        Invalidate()
    End Sub

#End Region

#Region "Private Declarations"

    ''' <summary>
    ''' The marker's centre x. IndicatorBounds starts 6px to its left.
    ''' </summary>
    Private m_intCurrentPosition As Int32 = 34
    Private m_intValuePosition As Integer = 34

    ''' <summary>
    ''' Loaded once by the shared constructor. m_imgOff and m_imgOn point at one of the two pairs
    ''' for each instance.
    ''' </summary>
    Private Shared g_imgOffTwo, g_imgOnTwo As Drawing.Bitmap
    Private Shared g_imgOffThree, g_imgOnThree As Drawing.Bitmap
    Private Shared g_imgMarker As Drawing.Bitmap
    Private Shared g_imgDefaultInactive, g_imgDefaultActive As Drawing.Bitmap
    Private m_imgOff, m_imgOn As Drawing.Bitmap
    ''' <summary>
    ''' Shared across all instances, so the lock warning appears once for all ThreeCheck controls.
    ''' </summary>
    Friend Shared LockedWarningGiven As Boolean = False

    Private Const IMAGEHEIGHT As Integer = 24
    Private Const IMAGETEXTGAP As Integer = 2
    ''' <summary>
    ''' A pointer more than 20px beyond either side cancels the dragged position and snaps back.
    ''' </summary>
    Private Const DRAGVALIDTOLERANCE As Integer = 20

    ''' <summary>
    ''' The MinValue/MaxValue pair means no drag is armed. MouseMove tests the high bound against
    ''' 10000 and MouseUp against MaxValue - 1000 to detect an armed drag.
    ''' </summary>
    Private m_intDragTriggerLow As Integer = Int32.MinValue
    Private m_intDragTriggerHigh As Integer = Int32.MaxValue
    Private m_bolDragging As Boolean = False
    Private m_eStateAtDragStart As TriState
    ''' <summary>
    ''' Set by MouseUp after a committed drag, so the Click that follows it does nothing.
    ''' </summary>
    Private m_bolIgnoreNextClick As Boolean = False

#End Region

#Region "Drawing"

    Shared Sub New()
        g_imgOffThree = My.Resources.AM.ThreeOff
        g_imgOnThree = My.Resources.AM.ThreeOn
        g_imgDefaultInactive = My.Resources.AM.ThreeDefaultInactive
        g_imgDefaultActive = My.Resources.AM.ThreeDefaultActive
        g_imgOffTwo = My.Resources.AM.TwoOff
        g_imgOnTwo = My.Resources.AM.TwoOn
        g_imgMarker = My.Resources.AM.ThreeMarker
    End Sub
    ''' <summary>
    ''' Paints the text, then three image slices, then the lock or the default notch, and last the
    ''' marker on top.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim scrImageArea As Rectangle
        'Draw text
        Using scrForm As New StringFormat
            Dim scrDestination As Rectangle

            scrForm.LineAlignment = StringAlignment.Center
            scrForm.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Hide
            Select Case m_eImageAlign
                Case ContentAlignment.TopRight, _
                     ContentAlignment.MiddleRight, _
                     ContentAlignment.BottomRight
                    ' For right alignment the image goes to the right edge and the text is
                    ' right-aligned in the width that remains.
                    scrImageArea = New Rectangle(Width - ImageWidth - Padding.Right, Padding.Top, ImageWidth, IMAGEHEIGHT)
                    scrDestination = New Rectangle(Padding.Left, Padding.Top, Width - ImageWidth - IMAGETEXTGAP - Padding.Horizontal, Height - Padding.Vertical)
                    scrForm.Alignment = StringAlignment.Far
                Case Else
                    scrImageArea = New Rectangle(Padding.Left, Padding.Top, ImageWidth, IMAGEHEIGHT)
                    scrDestination = New Rectangle(Padding.Left + ImageWidth + IMAGETEXTGAP, Padding.Top, Width - ImageWidth - IMAGETEXTGAP - Padding.Horizontal, Height - Padding.Vertical)
                    scrForm.Alignment = StringAlignment.Near
            End Select
            e.Graphics.DrawString(Text, Font, If(Enabled, Brushes.Black, Brushes.Gray), scrDestination, scrForm)
        End Using

        'Draw image
        Dim eState As TriState
        ' Chosen lazily, and reset to Nothing by the AdvancedChanged handler.
        If m_imgOff Is Nothing Then
            If Three Then
                m_imgOff = g_imgOffThree
                m_imgOn = g_imgOnThree
            Else
                m_imgOff = g_imgOffTwo
                m_imgOn = g_imgOnTwo
            End If
        End If
        eState = m_eState
        ' CInt(True) is -1 (TriState.True) and CInt(False) is 0 (TriState.False), so an override
        ' maps straight onto the enum.
        If m_bolExplicitOffMode And eState = TriState.UseDefault Then eState = TriState.False
        If m_eOverride.HasValue Then eState = CType(CInt(m_eOverride.Value), TriState)

        ' The slice widths are 24, 22 (0 in two-position mode) and 26, which add up to ImageWidth:
        ' 72 or 50. Each slice is copied from the on or off bitmap.
        Dim scrSourceRect() As Rectangle = {scrImageArea, scrImageArea, scrImageArea}
        scrSourceRect(0).Width = IMAGEHEIGHT
        scrSourceRect(1).Width = If(Three, 22, 0)
        scrSourceRect(2).Width = 26
        Dim scrSourceOn() As Boolean = {eState = TriState.False, eState = TriState.UseDefault, eState = TriState.True}
        ' For UseDefault the default's side is lit as well: with default True, slices 1 and 2 are
        ' drawn from the on bitmap.
        If eState = TriState.UseDefault Then scrSourceOn(If(m_bolDefault, 2, 0)) = True

        Dim imgAttrib As Imaging.ImageAttributes = GUIUtilities.DrawImageNormal
        If Not Enabled Then imgAttrib = GUIUtilities.DrawImage40Percent
        Dim scrDestRect As New Rectangle(0, 0, scrSourceRect(0).Width, scrSourceRect(0).Height)

        For intLoop As Integer = 0 To 2
            scrDestRect.Width = scrSourceRect(intLoop).Width
            ' Each source slice starts where the one before it ends. A zero-width middle slice is
            ' skipped, so the destination does not advance for it.
            If intLoop > 0 Then scrSourceRect(intLoop).X = scrSourceRect(intLoop - 1).Right
            If scrSourceRect(intLoop).Width <> 0 Then
                Dim img As Drawing.Bitmap = If(scrSourceOn(intLoop), m_imgOn, m_imgOff)
                GUIUtilities.DrawImage(e.Graphics, img, scrSourceRect(intLoop), scrDestRect, imgAttrib)
                scrDestRect.X += scrDestRect.Width
            End If
        Next intLoop

        If m_eOverride.HasValue Then
            'Draw lock
            Dim scrImageLoc As New Rectangle( _
                ValuePosition(CType(CInt(m_eOverride.Value), TriState)) - 2, 6, 16, 16)
            Using imgLock As Drawing.Bitmap = My.Resources.AM.lock_24
                GUIUtilities.DrawImage(e.Graphics, imgLock, scrImageLoc, imgAttrib)
            End Using
        Else
            If Three Then
                'Draw default notch
                Dim imgDefault As Drawing.Bitmap
                imgDefault = If(m_eState = TriState.UseDefault, g_imgDefaultActive, _
                    g_imgDefaultInactive)
                ' The notch is centred on a slice boundary: the end of slice 1 when the default is
                ' True, otherwise the end of slice 0. From x 0 those ends are 46 and 24.
                Dim scrImageLoc As Rectangle = New Rectangle( _
                    CInt(If(m_bolDefault, scrSourceRect(1).Right, scrSourceRect(0).Right) - imgDefault.Width / 2), CInt(scrSourceRect(0).Height / 2 - imgDefault.Height / 2 + 1), imgDefault.Width, imgDefault.Height)
                GUIUtilities.DrawImage(e.Graphics, imgDefault, scrImageLoc, imgAttrib)

            End If
        End If
        GUIUtilities.DrawImage(e.Graphics, g_imgMarker, IndicatorBounds, imgAttrib)
    End Sub

    ''' <summary>
    ''' A 16px-wide box around the marker centre, used both to draw it and to invalidate it.
    ''' </summary>
    Private Function IndicatorBounds() As Rectangle
        Return New Rectangle(m_intCurrentPosition - 6, 0 + Padding.Top, 16, IMAGEHEIGHT)
    End Function

    Private ReadOnly Property ImageLeft() As Integer
        Get
            Select Case m_eImageAlign
                Case ContentAlignment.TopRight, _
                     ContentAlignment.MiddleRight, _
                     ContentAlignment.BottomRight
                    Return Width - ImageWidth - Padding.Right

                Case Else
                    Return Padding.Left
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Stops any animation and snaps both positions to the current state. Used after changes that
    ''' move ImageLeft.
    ''' </summary>
    Private Sub ResetIndicator()
        Invalidate()
        AnimationController.EnsureNoAnimation(Me, False)
        m_intCurrentPosition = ValuePosition(m_eState)
        m_intValuePosition = m_intCurrentPosition
    End Sub

    Private ReadOnly Property ImageWidth() As Integer
        Get
            Return If(Three, 72, 50)
        End Get
    End Property

#End Region

#Region "Misc Private"

    ''' <summary>
    ''' The offsets from ImageLeft are 10, 34 and 59. In two-position mode UseDefault becomes
    ''' CInt(m_bolDefault), so on sits at 34 and off at 10. Values outside the three enum members
    ''' throw.
    ''' </summary>
    Private Function ValuePosition(ByVal eState As TriState) As Integer
        If (Not Three) And (eState = TriState.UseDefault) Then
            eState = CType(CInt(m_bolDefault), TriState)
        End If
        Select Case eState
            Case TriState.False : Return 10 + ImageLeft
            Case TriState.UseDefault : Return 34 + ImageLeft
            Case TriState.True : Return If(Three, 59, 34) + ImageLeft
            Case Else
                Throw New ArgumentException
        End Select
    End Function

    Private Function StateFromPosition() As TriState
        Return StateFromPosition(m_intCurrentPosition)
    End Function
    ''' <summary>
    ''' Offsets below 22 mean off, and offsets above 45 mean on. In between means UseDefault, except
    ''' in two-position mode, where anything from 22 up means on: offset 30 gives UseDefault or
    ''' True.
    ''' </summary>
    Private Function StateFromPosition(ByVal X As Int32) As TriState
        Dim sngOffset As Single = X - ImageLeft
        If sngOffset < 22 Then
            Return TriState.False
        ElseIf sngOffset > 45 Or Not Three Then
            Return TriState.True
        Else
            Return TriState.UseDefault
        End If
    End Function

#End Region

#Region "Implemented Interfaces"

    ''' <summary>
    ''' Called by the animation. Only the old and new marker boxes are repainted.
    ''' </summary>
    Private Property VL_VariableValue() As Integer Implements ILinearAnimated.VariableValue
        Get
            Return m_intCurrentPosition
        End Get
        Set(ByVal value As Integer)
            If m_intCurrentPosition = value Then
                'Nothing to do
            Else
                Invalidate(IndicatorBounds)
                m_intCurrentPosition = value
                Invalidate(IndicatorBounds)
            End If
        End Set
    End Property

#End Region

#Region "Clicking"

    Private Sub ThreeCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Design-time clicks do not change the state.
        If DesignMode Then Exit Sub
        'Don't respond to clicking if we were in the middle of a drag.
        If m_bolIgnoreNextClick Then
            m_bolIgnoreNextClick = False
            Exit Sub
        End If
        If (m_bolExplicitOffMode) Then
            'Only two states... on or off.
            Dim bolNewChecked As Boolean = Not Me.Checked
            ' Turning off while the default is already False goes back to UseDefault, which reads
            ' off as well. Turning off while the default is True stores an explicit False.
            If (Not bolNewChecked) AndAlso (Not m_bolDefault) Then
                'We need to revert to default mode
                State = TriState.UseDefault
            Else
                State = CType(CInt(bolNewChecked), TriState)
            End If
        Else
            ' In three-position mode the cycle is UseDefault to True to False to UseDefault. In
            ' two-position mode False and True toggle, and UseDefault goes to True.
            Select Case m_eState
                Case TriState.UseDefault
                    State = TriState.True
                Case TriState.False
                    'Don't allow state "False" in no-advanced mode
                    State = If(Three, TriState.UseDefault, TriState.True)
                Case TriState.True
                    State = TriState.False
            End Select
        End If
        RaiseEvent UserChangedState(Me, EventArgs.Empty)
        Me.Focus()
    End Sub

#End Region

#Region "Dragging"
    Private Sub ThreeCheck_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A drag is armed only when the press is within 6px of the marker centre. The trigger
            ' zone reaches half the system drag width to each side of the press.
            If Math.Abs(e.X - m_intCurrentPosition) < 6 Then
                If Not m_bolDragging Then
                    Dim intWidth As Integer = CInt(Windows.Forms.SystemInformation.DragSize.Width / 2)
                    m_intDragTriggerLow = e.X - intWidth
                    m_intDragTriggerHigh = e.X + intWidth
                    m_eStateAtDragStart = m_eState
                End If
            End If
        End If
    End Sub
    Private Sub ThreeCheck_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Acts when a drag is armed or the marker is away from its target while a button is held,
        ' or when the mouse is captured.
        If ((m_intDragTriggerHigh < 10000 OrElse m_intCurrentPosition <> m_intValuePosition) AndAlso e.Button <> Windows.Forms.MouseButtons.None) OrElse Capture Then
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Hand
            m_bolDragging = True
            If e.X < -ThreeCheck.DRAGVALIDTOLERANCE Or e.X > Width + ThreeCheck.DRAGVALIDTOLERANCE Then
                m_intCurrentPosition = m_intValuePosition
            ElseIf e.X < m_intDragTriggerLow Then
                m_intCurrentPosition = e.X
                State = StateFromPosition()
            ElseIf e.X > m_intDragTriggerHigh Then
                m_intCurrentPosition = e.X
                State = StateFromPosition()
            Else
                m_intCurrentPosition = m_intValuePosition
                If State <> m_eStateAtDragStart Then
                    State = m_eStateAtDragStart
                End If
            End If
            Invalidate()
        ElseIf m_intCurrentPosition <> m_intValuePosition AndAlso e.Button = Windows.Forms.MouseButtons.None Then
            'Revert...
            m_intCurrentPosition = m_intValuePosition
            Invalidate()
        End If
    End Sub
    Private Sub ThreeCheck_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Commits only if a drag was armed and the marker moved. The trigger bounds are always
        ' reset afterwards, which disarms the drag.
        If (m_intDragTriggerHigh < Int32.MaxValue - 1000 AndAlso m_intCurrentPosition <> m_intValuePosition) Then
            If e.X < -ThreeCheck.DRAGVALIDTOLERANCE Or e.X > Width + ThreeCheck.DRAGVALIDTOLERANCE Then
                m_intCurrentPosition = m_intValuePosition
            ElseIf e.X < m_intDragTriggerLow Then
                State = StateFromPosition()
            ElseIf e.X > m_intDragTriggerHigh Then
                State = StateFromPosition()
            Else
                m_intCurrentPosition = m_intValuePosition
                If State <> m_eStateAtDragStart Then
                    State = m_eStateAtDragStart
                End If
            End If
            m_bolIgnoreNextClick = True
        End If
        m_intDragTriggerLow = Int32.MinValue
        m_intDragTriggerHigh = Int32.MaxValue
        m_bolDragging = False
    End Sub

    ''' <summary>
    ''' Only shows the message, once across all instances. The state change itself goes through.
    ''' </summary>
    Private Sub ThreeCheck_UserChangedState(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.UserChangedState
        If m_eOverride.HasValue Then
            If Not LockedWarningGiven Then
                MsgBox(Strings.Item("Config_Locked_Warning", False))
                LockedWarningGiven = True
            End If
        End If
    End Sub

#End Region

End Class
