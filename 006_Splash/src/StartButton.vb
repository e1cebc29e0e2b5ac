''' <summary>
''' A clickable tile control that paints a StartItem's background, content image, auto-fitted text
''' and overlay, and crossfades from the standard images to hover or selected images using an
''' animation value from 0 to 255. Mouse enter and leave start hover fades. A click marks the tile
''' selected and starts a selection fade. Disabling it fades the whole tile into BackColor.
''' AnimationLinear drives the value through VariableValue, and Complete is called back when a run
''' ends, raising SelectionComplete or clearing hover. Before each new run or reset,
''' AnimationController.EnsureNoAnimation is called, and Item supplies every image and layout area
''' used in painting.
''' </summary>
Public Class StartButton
    Inherits Control
    Implements ILinearAnimated
    Implements IAnimationNotifyComplete

    ''' <summary>
    ''' Shared by every StartButton: a click arriving within the system double-click time after this
    ''' moment is ignored. MinValue lets all clicks through.
    ''' </summary>
    Public Shared IgnoreFastClickFrom As Date = Date.MinValue

    ''' <summary>
    ''' Raised when an unselected, allowed button is clicked, before its selection fade starts.
    ''' </summary>
    Public Event UserSelected(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised from Complete when an animation finishes while the button is selected.
    ''' </summary>
    Public Event SelectionComplete(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised when a button that is already selected is clicked again; Disallow does not block
    ''' this.
    ''' </summary>
    Public Event ClickedSelected(ByVal sender As Object, ByVal e As System.EventArgs)

    Private m_bolHover As Boolean = False
    Private m_bolSelected As Boolean = False
    Private m_bolFade As Boolean = False
    Private m_objItem As StartItem = Nothing
    Private m_bolDisallow As Boolean = False
    ''' <summary>
    ''' The null Char means no key badge is painted.
    ''' </summary>
    Private m_chStartChar As Char = Nothing

    ''' <summary>
    ''' Cached font fitted to the text area; cleared on resize or text change and rebuilt on the
    ''' next paint.
    ''' </summary>
    Private m_objFont As Font = Nothing

    ''' <summary>
    ''' Added to the animation value per step, so a selection fade from 0 to 255 takes 22 steps (255
    ''' / 12 = 21.25, rounded up).
    ''' </summary>
    Private Const ANIMATIONSTEP As Integer = 12
    Private Const HOVERANIMATIONSTEP As Integer = ANIMATIONSTEP * 2

    ''' <summary>
    ''' Alpha of the hover or selected layer over the standard images; while fading out, the opacity
    ''' of the tile against BackColor.
    ''' </summary>
    Private m_intAnimationValue As Integer = 0

    Public Sub New()
        DoubleBuffered = True
        Size = New Size(128, 128)
        Cursor = Cursors.Hand
    End Sub

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Selected() As Boolean
        Get
            Return m_bolSelected
        End Get
        Set(ByVal value As Boolean)
            ' A programmatic change skips the animation and raises no event: the value restarts at
            ' 0, so the selected layer starts invisible unless HoverSelectionEqual forces it
            ' opaque.
            If m_bolSelected <> value Then
                m_bolSelected = value
                m_bolFade = False

                AnimationController.EnsureNoAnimation(Me, True)
                m_intAnimationValue = 0
                Invalidate()
            End If
        End Set
    End Property

    Friend Property Item() As StartItem
        Get
            Return m_objItem
        End Get
        Set(ByVal value As StartItem)
            m_objItem = value
            ' Setting Text raises TextChanged, which discards the cached font so the new text is
            ' re-fitted.
            Text = m_objItem.Text
        End Set
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Disallow() As Boolean
        Get
            Return m_bolDisallow
        End Get
        Set(ByVal value As Boolean)
            ' While disallowed, a click cannot select and mouse enter starts no hover fade; the
            ' cursor signals this.
            If m_bolDisallow <> value Then
                m_bolDisallow = value
                If m_bolDisallow Then
                    Cursor = Cursors.No
                Else
                    Cursor = Cursors.Hand
                End If
            End If
        End Set
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property StartChar() As Char
        Get
            Return m_chStartChar
        End Get
        Set(ByVal value As Char)
            m_chStartChar = value
            Invalidate()
        End Set
    End Property

    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

        If DesignMode Then Exit Sub
        ' Ignore if the click is rapid fire, e.g. received before the doubleclick period as expired
        If Now().Subtract(IgnoreFastClickFrom).TotalMilliseconds < SystemInformation.DoubleClickTime Then Return
        ' Order matters: the selected check comes first, so an already selected button reports
        ' ClickedSelected even when disallowed.
        If m_bolSelected Then
            RaiseEvent ClickedSelected(Me, EventArgs.Empty)
        Else
            If Not m_bolDisallow Then
                ' UserSelected handlers see the button already selected; afterwards hover is
                ' dropped and the value reset to 0, so the selection fade always starts from the
                ' standard images.
                m_bolSelected = True
                Invalidate()

                RaiseEvent UserSelected(Me, EventArgs.Empty)

                AnimationController.EnsureNoAnimation(Me, True)
                m_intAnimationValue = 0
                m_bolHover = False
                AnimationLinear.CreateStart(Me, 255, ANIMATIONSTEP, 0)
            End If
        End If 'Selected
    End Sub

    Private Sub StartButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        If DesignMode Then Exit Sub
        ' Each enter restarts the hover fade from 0, however far a previous leave fade had run.
        If Not m_bolSelected Then
            If Enabled Then
                If Not m_bolDisallow Then
                    AnimationController.EnsureNoAnimation(Me, True)
                    m_bolHover = True
                    m_intAnimationValue = 0
                    AnimationLinear.CreateStart(Me, 255, HOVERANIMATIONSTEP, 0)
                End If
            End If
        End If
    End Sub

    Private Sub StartButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        If DesignMode Then Exit Sub
        ' Fades down from the current value rather than resetting; m_bolHover stays set until
        ' Complete sees the value reach 0. This runs even when disallowed.
        If Not m_bolSelected Then
            If Enabled Then
                AnimationController.EnsureNoAnimation(Me, True)
                AnimationLinear.CreateStart(Me, 0, -HOVERANIMATIONSTEP, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both Resize and TextChanged, since either invalidates the fitted font size.
    ''' </summary>
    Private Sub StartButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.TextChanged
        If m_objFont IsNot Nothing Then
            m_objFont.Dispose()
        End If
        m_objFont = Nothing
        Invalidate()
    End Sub

    Private Sub StartButton_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        If DesignMode Then Exit Sub
        ' Disabling clears selection and fades the value from 255 to 0 in steps of 16 (16 steps).
        ' Paint lays BackColor over the tile with alpha 255 minus the value, so the tile vanishes
        ' into the background.
        If Not Enabled Then
            m_bolFade = True
            AnimationController.EnsureNoAnimation(Me, True)
            m_intAnimationValue = 255
            m_bolHover = False
            m_bolSelected = False
            AnimationLinear.CreateStart(Me, 0, -16, 0)
        Else
            AnimationController.EnsureNoAnimation(Me, True)
            m_bolHover = False
            m_bolFade = False
            m_intAnimationValue = 0
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Key badge font and square size are computed once, on the first paint of any instance with a
    ''' start char, and shared by all instances.
    ''' </summary>
    Private Shared g_intKeySize As Integer = -1
    Private Shared g_objKeyFont As Font = Nothing

    Private Sub StartButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If DesignMode Then
            e.Graphics.DrawString("StartButton", Font, Brushes.Black, New Rectangle(0, 0, Width, Height), GUIUtilities.StringFormatCentreCentre)
            Exit Sub
        End If

        ' Any exception while painting is swallowed, leaving whatever was drawn up to that point.
        Try
            Dim objBackImage As Image = Nothing
            Dim objBackImage_Hover As Image = Nothing
            Dim objOverlayImage As Image = Nothing
            Dim objOverlayImage_Hover As Image = Nothing
            Dim intValue As Integer = m_intAnimationValue

            ' Selected: standard images underneath, selected images on top at the animation alpha.
            If m_bolSelected Then
                objBackImage = m_objItem.GetBackImage(StartItem.ImageStates.Standard, Width)
                objBackImage_Hover = m_objItem.GetBackImage(StartItem.ImageStates.Selected, Width)
                objOverlayImage = m_objItem.GetOverlayImage(StartItem.ImageStates.Standard, Width)
                objOverlayImage_Hover = m_objItem.GetOverlayImage(StartItem.ImageStates.Selected, Width)

                ' Prevent animation if appropriate for hover and select images to be the same
                If m_objItem.HoverSelectionEqual Then intValue = 255
            ElseIf m_bolHover Then
                objBackImage = m_objItem.GetBackImage(StartItem.ImageStates.Standard, Width)
                objBackImage_Hover = m_objItem.GetBackImage(StartItem.ImageStates.Hover, Width)
                objOverlayImage = m_objItem.GetOverlayImage(StartItem.ImageStates.Standard, Width)
                objOverlayImage_Hover = m_objItem.GetOverlayImage(StartItem.ImageStates.Hover, Width)
            ElseIf m_bolFade Then
                intValue = 255
                objBackImage_Hover = m_objItem.GetBackImage(StartItem.ImageStates.Standard, Width)
                objOverlayImage_Hover = m_objItem.GetOverlayImage(StartItem.ImageStates.Standard, Width)
            Else
                objBackImage = m_objItem.GetBackImage(StartItem.ImageStates.Standard, Width)
                objOverlayImage = m_objItem.GetOverlayImage(StartItem.ImageStates.Standard, Width)
            End If

            If objBackImage IsNot Nothing Then
                e.Graphics.DrawImage(objBackImage, _
                             New Rectangle(0, 0, Width, Height), _
                             0, 0, objBackImage.Width, objBackImage.Height, _
                             GraphicsUnit.Pixel)
            End If
            ' Drawn after the base image so it blends over it; at alpha 0 only the base shows.
            If objBackImage_Hover IsNot Nothing Then
                GUIUtilities.DrawImage(e.Graphics, objBackImage_Hover, _
                             New Rectangle(0, 0, Width, Height), _
                             GUIUtilities.GetImageAttrForAlpha(intValue))
            End If

            ' If the content image fails, the Missing resource is drawn in the same content area
            ' instead.
            Try
                Dim objContentImage As Image = m_objItem.GetContentImage(Width)

                If objContentImage IsNot Nothing Then
                    Dim p() As Point = m_objItem.ContentImageArea(New Rectangle(0, 0, Width, Height))

                    e.Graphics.DrawImage(objContentImage, p)
                End If
            Catch ex As Exception
                Dim p() As Point = m_objItem.ContentImageArea(New Rectangle(0, 0, Width, Height))

                e.Graphics.DrawImage(My.Resources.AM.Missing_128, p)
            End Try

            Dim objTextArea As Rectangle = m_objItem.TextArea(New Rectangle(0, 0, Width, Height))

            ' Font fitting starts at 15pt and shrinks by 10% each pass until the measured text
            ' fits the text area. A single word (no space or hyphen) is first measured unwrapped
            ' at a huge width, so it must fit on one line.
            If m_objFont Is Nothing Then
                Dim sngFontSize As Single = 15
                Dim sngMaxTestWidth As Single = objTextArea.Width
                Dim objTextFormat As New StringFormat
                If Not Text.Contains(" ") AndAlso Not Text.Contains("-") Then
                    objTextFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
                    sngMaxTestWidth = 10000
                End If
                m_objFont = New Font(FontFamily.GenericSansSerif, sngFontSize, FontStyle.Regular, GraphicsUnit.Point)
                Dim objSize As SizeF = e.Graphics.MeasureString(Text, m_objFont, sngMaxTestWidth, objTextFormat)

                While ((objSize.Height > objTextArea.Height) Or (objSize.Width > objTextArea.Width))
                    m_objFont.Dispose()
                    ' A single word stops trying one line once below 10pt: 15, 13.5, 12.15, 10.94,
                    ' 9.84, then it restarts at 15pt with wrapping allowed. The new format has no
                    ' flags, so this reset happens at most once.
                    If objTextFormat.FormatFlags = (StringFormatFlags.NoWrap Or StringFormatFlags.NoClip) _
                                AndAlso sngFontSize < 10 Then
                        sngFontSize = 15
                        objTextFormat = New StringFormat
                        sngMaxTestWidth = objTextArea.Width
                    Else
                        sngFontSize = sngFontSize * 0.9
                    End If
                    m_objFont = New Font(FontFamily.GenericSansSerif, sngFontSize, FontStyle.Regular, GraphicsUnit.Point)
                    objSize = e.Graphics.MeasureString(Text, m_objFont, sngMaxTestWidth, objTextFormat)
                End While
            End If

            ' If this is a paper object draw a blank rectangle behind the text
            If m_objItem.Representation = StartItem.Representations.Paper Then
                Using objEraseB As New SolidBrush(Color.FromArgb(200, Color.White))
                    e.Graphics.FillRectangle(objEraseB, objTextArea)
                End Using
            End If

            If Not Misc.AM.CurrentConfig.Low_Graphics Then e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

            ' Draw the text
            e.Graphics.DrawString(Text, m_objFont, Brushes.Black, objTextArea, GUIUtilities.StringFormatCentreCentre)

            If objOverlayImage IsNot Nothing Then
                ' The standard overlay is skipped only once the hover overlay is fully opaque,
                ' because it would be covered completely.
                If objOverlayImage_Hover Is Nothing OrElse m_intAnimationValue < 255 Then
                    e.Graphics.DrawImage(objOverlayImage, _
                                                 New Rectangle(0, 0, Width, Height), _
                                                 0, 0, objOverlayImage.Width, objOverlayImage.Height, _
                                                 GraphicsUnit.Pixel)
                End If
            End If
            If objOverlayImage_Hover IsNot Nothing AndAlso _
                          m_intAnimationValue > 0 Then
                GUIUtilities.DrawImage(e.Graphics, objOverlayImage_Hover, _
                             New Rectangle(0, 0, Width, Height), _
                             GUIUtilities.GetImageAttrForAlpha(intValue))
            End If

            ' Custom painting receives the fade alpha while fading out, otherwise full opacity.
            m_objItem.CustomPaint(e.Graphics, New Rectangle(0, 0, Width, Height), If(m_bolFade, intValue, 255))

            If m_chStartChar <> vbNullChar Then
                If g_objKeyFont Is Nothing Then
                    g_objKeyFont = New Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold)
                    Dim szChar As SizeF = e.Graphics.MeasureString("Z", g_objKeyFont)
                    ' Badge side is 1.2 times the larger dimension of "Z", rounded up; the badge
                    ' sits 3px from the right edge and 2px from the top.
                    g_intKeySize = Math.Ceiling(Math.Max(szChar.Width, szChar.Height) * 1.2)
                End If
                Dim rect As New Rectangle((Width - g_intKeySize) - 3, 2, g_intKeySize, g_intKeySize)
                e.Graphics.FillRectangle(Brushes.WhiteSmoke, rect)
                e.Graphics.DrawRectangle(Pens.Green, rect)
                e.Graphics.DrawString(m_chStartChar, g_objKeyFont, Brushes.Green, rect, GUIUtilities.StringFormatCentreCentre)
            End If

            ' Fade a backcolor rectangle over the top
            If m_bolFade Then
                ' At value 255 this is transparent and at 0 it is solid BackColor; for example,
                ' value 127 gives alpha 128.
                Using objBrush As New SolidBrush(Color.FromArgb(255 - m_intAnimationValue, BackColor))
                    e.Graphics.FillRectangle(objBrush, 0, 0, Width, Height)
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Property VariableValue() As Integer Implements ILinearAnimated.VariableValue
        Get
            Return m_intAnimationValue
        End Get
        Set(ByVal value As Integer)
            ' Each step invalidates, so every animation frame repaints.
            m_intAnimationValue = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Goes through the same path as a mouse click, including the design-mode and fast-click
    ''' checks.
    ''' </summary>
    Public Sub TriggerClick()
        StartButton_Click(Me, Nothing)
    End Sub

    Public Sub Complete() Implements IAnimationNotifyComplete.Complete
        ' After an enter fade ends at 255, hover stays set. Only a finished leave fade (value 0)
        ' clears it. The end of a disable fade changes nothing here.
        If m_bolSelected Then
            RaiseEvent SelectionComplete(Me, Nothing)
        ElseIf m_bolHover And m_intAnimationValue = 0 Then
            m_bolHover = False
        End If
    End Sub

    Public Sub Reset()
        ' If the button was disabled, this raises EnabledChanged, which already resets hover, fade
        ' and value; the explicit resets below also cover a button that was already enabled.
        Enabled = True
        m_bolSelected = False
        m_bolHover = False
        m_bolFade = False
        AnimationController.EnsureNoAnimation(Me, True)
        m_intAnimationValue = 0
        Invalidate()
    End Sub
End Class
