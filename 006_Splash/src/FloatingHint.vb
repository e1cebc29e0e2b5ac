' Shows one-time introductory hints as borderless, transparent arrow-shaped callouts over a
' ContainerForm. TriggerHint checks and clears a per-hint boolean in the system configuration,
' then queues a FloatingHint. The container's timer shows queued hints only once the container has
' been activated and is visible, and saves the configuration at that point. Each hint asks its
' LocationFunction for a target point, sizes itself from the container width and its measured
' text, and builds the arrow path it paints. A click on either form, a resize, or any of the
' listed window messages disposes every hint at once.
Imports System.Drawing.Drawing2D

Public Class FloatingHint
    Inherits Form

    Public Class ContainerForm
        Inherits Form

        Private m_colHints As New List(Of FloatingHint)
        ''' <summary>
        ''' Polls every 500 ms until the container can show the queued hints. While it is enabled,
        ''' the hints are pending and DismissHints does nothing, so they cannot be dismissed before
        ''' they appear.
        ''' </summary>
        Private WithEvents m_tmrHints As New Timer() With {.Interval = 500}
        Private m_bolWasActivated As Boolean

        Public Sub DismissHints()
            ' Returns early when nothing is on screen yet: there are no hints, the form has never
            ' been activated, or the timer is still waiting to show them.
            If m_colHints.Count = 0 Or Not m_bolWasActivated OrElse m_tmrHints.Enabled Then Return
            For Each objForm As FloatingHint In m_colHints
                ' Unhooks the handler that each hint's constructor attached to the container's
                ' MouseDown, so a disposed hint is not called back.
                RemoveHandler Me.MouseDown, AddressOf objForm.Dismiss_Event
                objForm.Dispose()
            Next objForm
            m_colHints.Clear()
            ' Releases the mouse capture taken in the tick handler.
            Me.Capture = False
        End Sub

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' The base handler runs first, so each message is processed normally before one of the
            ' listed codes closes the hints.
            MyBase.WndProc(m)
            If m_colHints.Count = 0 Then Return
            Select Case m.Msg
                Case &H100, &H116, &H201, &H204, &H216
                    DismissHints()
            End Select
        End Sub

        Public Sub TriggerHint(ByVal strText As String, ByVal fnLocation As LocationFunction, Optional ByVal sngWidth As Single = 1 / 2)
            ' The key is used both as a configuration flag and as a text key. Clearing the flag
            ' straight away means each hint is shown once until SetAllHintsActive sets it again.
            If Not Config.SystemConfig.ReadBooleanEx(strText) Then Return
            Config.SystemConfig.Write(strText, False)
            m_tmrHints.Enabled = True
            ' The hint is only created here. It is positioned and shown on the next tick that
            ' finds the container activated and visible.
            Dim objForm As New FloatingHint(Me, Strings.Item(strText, False), sngWidth, fnLocation)
            m_colHints.Add(objForm)
        End Sub

        Private Sub ContainerForm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
            ' Hint widths and positions were computed from the container's size, so any resize
            ' dismisses them.
            DismissHints()
        End Sub

        Private Sub ContainerForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
            m_bolWasActivated = True
        End Sub

        Private Sub m_tmrHints_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_tmrHints.Tick
            If Not m_bolWasActivated OrElse Not Me.Visible Then Return
            ' Stopping the timer also lets DismissHints act from now on. The capture taken after
            ' the loop routes clicks to the container's MouseDown, where every hint's
            ' Dismiss_Event is attached.
            m_tmrHints.Enabled = False
            For Each objForm As FloatingHint In m_colHints
                objForm.InitialiseCoordinates()
                objForm.Show()
            Next objForm
            '-- not sure what would happen if this line WAS placed in the loop:
            Me.Capture = True
            ' Saves the flags that TriggerHint cleared.
            AM.SaveSystemConfig()
        End Sub
    End Class

    Public Delegate Function LocationFunction() As Point

    Private m_strMessage As String
    Private m_frmContainer As ContainerForm
    Private m_fnLocation As LocationFunction
    Private m_sngFractionalWidth As Single

    Private Sub New(ByVal frmOwner As ContainerForm, ByVal strText As String, ByVal sngWidth As Single, ByVal fnLocation As LocationFunction)
        ' A "//" in the text becomes a line break.
        m_strMessage = strText.Replace("//", vbNewLine)
        m_frmContainer = frmOwner
        m_fnLocation = fnLocation
        m_sngFractionalWidth = sngWidth
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.BackColor = Color.Transparent
        ' The transparent back colour doubles as the transparency key, and OnPaintBackground
        ' paints nothing, so only the arrow path and the text are visible.
        Me.TransparencyKey = Color.Transparent
        Me.Owner = frmOwner
        Me.ControlBox = False
        Me.MinimizeBox = False
        Me.FormBorderStyle = FormBorderStyle.None
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False
        Me.ShowIcon = False
        Me.Font = New Font(Me.Font.FontFamily, 20)
        ' Clicks on the container reach this handler too. DismissHints removes it again.
        AddHandler frmOwner.MouseDown, AddressOf Dismiss_Event
    End Sub

    Private Sub Dismiss_Event(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        m_frmContainer.DismissHints()
    End Sub

    Private m_ptTarget As Point

    Private Sub InitialiseCoordinates()
        ' The target is compared with the container's Left and used to set this form's Top and
        ' Left, so it is in screen coordinates.
        m_ptTarget = m_fnLocation.Invoke
        Me.Top = m_ptTarget.Y - 40
        ' The width is a fraction of the container's width with a 100-pixel floor, e.g. 800 × 1/2
        ' = 400. It must be set before MeasureTextHeight runs, because that method wraps the text
        ' to it.
        Me.Width = Math.Max(100, m_frmContainer.Width * m_sngFractionalWidth)
        ' The height is at least 80 (ARROWSIZE + 20 + 40), which leaves room for the 60-pixel
        ' arrow head between the apex clamps.
        Me.Height = Math.Max(MeasureTextHeight() + 6, ARROWSIZE + 20 + 40)

        '-- upper bounds for x are set implicitly by the arrow being non-overlapping

        If m_ptTarget.X > m_frmContainer.Left + m_frmContainer.Width / 2 Then
            '-- to left
            m_intDirection = 1
            ' A target right of the container's centre puts the hint to its left, with the arrow
            ' tip on the hint's right edge. Otherwise the hint starts at the target and points
            ' left.
            Me.Left = m_ptTarget.X - Me.Width
        Else
            '-- to right
            m_intDirection = -1
            Me.Left = m_ptTarget.X
        End If
        SetPathAndCoordinates()
    End Sub

    Private Sub SetPathAndCoordinates()
        ' For a 400-wide hint with direction 1, the tip is at x 397, the back of the head at 367,
        ' the shaft end at 347 and the far side of the box at 3. Direction -1 mirrors these.
        Dim intOuter As Integer = If(m_intDirection = 1, Me.Width - PATHMARGIN, PATHMARGIN)
        Dim sngInner As Single = intOuter - ARROWSIZE * 1.5F * m_intDirection
        Dim sngBase As Single = sngInner - ARROWSIZE * m_intDirection
        Dim intHorizontalNear As Integer = Me.Width - intOuter

        m_objArrow = New GraphicsPath
        m_intYApex = m_ptTarget.Y - Me.Top
        ' Keeps the head, which reaches 30 above and below the apex, inside the form. The apex
        ' stays between 43 and Height - 37, so a hint 80 high puts it at exactly 43.
        m_intYApex = Math.Max(m_intYApex, ARROWSIZE + 20 + PATHMARGIN)
        m_intYApex = Math.Min(m_intYApex, Me.Height - 40 + PATHMARGIN)
        ' Each AddLine joins on to the previous one, so the figure runs from the tip round the
        ' upper half of the head, the shaft and the box, then back through the lower half.
        m_objArrow.StartFigure()
        m_objArrow.AddLine(intOuter, m_intYApex, sngInner, m_intYApex - ARROWSIZE * 1.5F)
        Dim intVerticalNear As Integer = m_intYApex - ARROWSIZE \ 2
        m_objArrow.AddLine(sngInner, intVerticalNear, sngBase, intVerticalNear)
        m_objArrow.AddLine(sngBase, PATHMARGIN, intHorizontalNear, PATHMARGIN)
        m_objArrow.AddLine(intHorizontalNear, Me.Height - PATHMARGIN, sngBase, Me.Height - PATHMARGIN)
        intVerticalNear = m_intYApex + ARROWSIZE \ 2
        m_objArrow.AddLine(sngBase, intVerticalNear, sngInner, intVerticalNear)
        m_objArrow.AddLine(sngInner, m_intYApex + ARROWSIZE * 1.5F, intOuter, m_intYApex)
        m_objArrow.CloseFigure()
        ' The text box spans from the shaft end to the far edge, inset by TEXTPADDING. Its width
        ' matches the width MeasureTextHeight wraps to, e.g. 336 for a hint 400 wide.
        m_rctText = New Rectangle((Math.Min(sngBase, intHorizontalNear) + TEXTPADDING), PATHMARGIN + TEXTPADDING, _
                                  CInt(Math.Abs(sngBase - intHorizontalNear) - 2 * TEXTPADDING), _
                                  Me.Height - PATHMARGIN - TEXTPADDING)
    End Sub

    Private Function MeasureTextHeight() As Integer
        ' Width minus both margins, the head and shaft length, and the padding: 400 - 6 - 50 - 8 =
        ' 336.
        Dim sngWidth As Single = Me.Width - 2 * PATHMARGIN - (ARROWSIZE * 1.5F + ARROWSIZE) - 2 * TEXTPADDING
        Using g As Graphics = Me.CreateGraphics
            Return CInt(g.MeasureString(m_strMessage, Me.Font, CInt(sngWidth)).Height + 2 * TEXTPADDING)
        End Using
    End Function

    ''' <summary>
    ''' Painting nothing here leaves the transparency-keyed area around the path invisible.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub

    Private m_objArrow As GraphicsPath
    Private m_rctText As Rectangle
    Private m_intDirection As Integer = 1
    Private m_intYApex As Integer

    Private Sub FloatingHint_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.FillPath(Brushes.LightGoldenrodYellow, m_objArrow)
        e.Graphics.DrawPath(Pens.Gray, m_objArrow)
        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.DrawString(m_strMessage, Me.Font, Brushes.Black, m_rctText)
    End Sub

    Public Class Keys

        ''' <summary>
        ''' Each key names both a configuration flag and the hint text passed through TriggerHint.
        ''' </summary>
        Public Const MenuProfiles As String = "Intro_Hint_ProfileButtons"
        Public Const MenuChangeProfiles As String = "Intro_Hint_EditingProfiles"
        Public Const MenuMenu As String = "Intro_Hint_UserButtons"
        Public Const MenuEdit As String = "Intro_Hint_EditingMenu"
        Public Const MenuBack As String = "Intro_Hint_BackArrow"
    End Class

    Private Const ARROWSIZE As Integer = 20
    Private Const PATHMARGIN As Integer = 3
    Private Const TEXTPADDING As Integer = 4

    ''' <summary>
    ''' Sets every listed flag back to True and saves, so each hint shows again the next time it is
    ''' triggered.
    ''' </summary>
    Public Shared Sub SetAllHintsActive()
        Dim arrKeys() As String = {Keys.MenuChangeProfiles, Keys.MenuProfiles, Keys.MenuMenu, Keys.MenuEdit, Keys.MenuBack}
        For Each strKey As String In arrKeys
            Config.SystemConfig.Write(strKey, True)
        Next strKey
        AM.SaveSystemConfig()
    End Sub
End Class
