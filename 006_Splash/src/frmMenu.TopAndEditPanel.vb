' Drives the menu form's top strip and the slide-in panel used to add content to the current page.
' The top panel paints the page icon and title, and along the edit panel's left edge a strip with
' toggle and close buttons. Clicks, hovers and Ctrl+E flip m_bolEditOpen and m_bolEditHidden, and
' AnimateTop then starts a linear animation. Each animation frame arrives through VariableValue,
' which moves pnlEdit and derives the positions of the edit buttons, the label and the location
' bar. Complete sets the final visibility once the slide ends. Inside the edit panel, the
' content-type choice selects a section that DisplayTop shows, and file or resource selections
' feed a preview and the Add buttons, which append items to m_objPage, set m_bolChanged and
' redisplay the page.
Imports System.Drawing.Drawing2D

Partial Public Class frmMenu
    Inherits FloatingHint.ContainerForm
    Implements ILinearAnimated, IAnimationNotifyComplete

#Region "Constructor / Destructor"
    ''' <summary>
    ''' Prepares objDocument for the chosen teacher start button and returns True only when a
    ''' document is ready to use. False means the user cancelled, the file failed to load or the
    ''' button is unknown. Only the LoadFile case replaces the caller's variable through ByRef; the
    ''' other cases configure the instance passed in. Document.NextUntitledIndex advances for each
    ''' newly created document but not for a loaded file.
    ''' </summary>
    Friend Function TeacherButtonSelected(ByRef objDocument As Document, ByVal eWhich As StartTeacherButton.Buttons) As Boolean
        Select Case eWhich
            Case StartTeacherButton.Buttons.StandardWorksheet
                'Create with inbuilt defaults.
                Dim objWizard As New WizardWorksheetFull(objDocument)
                ' The explicit setting writes come after ApplyDefaults, so they are the final
                ' values for these keys whatever the defaults set.
                objWizard.ApplyDefaults()
                objDocument.UserSettings.Write(Config.ShapeEnableKey(Shape.Shapes.Selector), False)
                objDocument.UserSettings.Write(Config.ShowPaletteKey(Parameters.FontSize), False)
                objDocument.UserSettings.Write("Show_Tools", True)
                objDocument.ShowWorksheetPrompt = True
                objDocument.SetDefaultGridAndSnapFromActivity()
                Document.NextUntitledIndex += 1
                Return True
            Case StartTeacherButton.Buttons.WorksheetWizard
                Dim eResult As DialogResult = frmWizard.Display(New WizardWorksheetFull(objDocument))
                ' Any result other than OK, including Cancel, abandons the start. Unlike the
                ' standard worksheet path, the wizard paths switch the current user to Teacher.
                If eResult <> Windows.Forms.DialogResult.OK Then Return False
                Misc.AM.User = Users.Teacher
                Document.NextUntitledIndex += 1
                Return True
            Case StartTeacherButton.Buttons.LoadFile
                Dim strFile As String = FileDialog.ShowOpen(FileDialog.Context.Document, "", "")
                ' An empty string from the open dialog means no file was chosen.
                If strFile = "" Then Return False
                Try
                    objDocument = Document.FromFile(strFile, True)
                Catch ex As Exception
                    LogSubError(ex)
                    ' The %0 placeholder in the localised message receives the exception text, so
                    ' the user sees why loading failed.
                    MessageBox.Show(Item("File_Cannot_Load").Replace("%0", ex.Message), Item("App"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try
                Return True
            Case StartTeacherButton.Buttons.UseFileBackground
                Dim eResult As DialogResult = frmWizard.Display(New WizardBackFileState(objDocument))
                If eResult <> Windows.Forms.DialogResult.OK Then Return False
                Misc.AM.User = Users.Teacher
                Document.NextUntitledIndex += 1
                Return True
            Case Else
                LogSubError("TeacherButtonSelected: unexpected button: " & eWhich.ToString)
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Enters placing mode for objItem on behalf of user intUser. The item and the current history
    ''' are remembered in m_objPlacing and m_colPlacingHistory, and the user index is switched
    ''' before UserSelected runs. The placing panel then shows a preview image sized to the preview
    ''' box's width.
    ''' </summary>
    Public Sub AddItemToUser(ByVal intUser As Integer, ByVal objItem As StartItem)
        m_objPlacing = objItem
        m_colPlacingHistory = m_colHistory
        Misc.AM.UserIndex = intUser
        UserSelected()
        pnlPlacing.Visible = True
        pnlPlacingPreview.Image = objItem.GetContentImage(pnlPlacingPreview.Width)
    End Sub
    'Individual Document states and downloads are deleted when
    'the program enters the Introduction (top level).
    Private Sub ResetStart()
        ' Each start button is reset, and then the documents and the record of deleted items are
        ' cleared, leaving nothing from the previous visit.
        For Each objButton As StartButton In pnlStartButtons.Controls
            objButton.Reset()
        Next
        Misc.AM.ClearDocuments()
        m_colDeleted.Clear()
    End Sub

#End Region

#Region "Panel"

    ''' <summary>
    ''' Draws the page header: a vertical gradient, the page icon and title to the right of pnlUp,
    ''' the edit strip with its two buttons when editing is available, and a 3 px cyan rule along
    ''' the bottom.
    ''' </summary>
    Private Sub pnlTop_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlTop.Paint
        'Paint background
        Dim rctText As Rectangle = New Rectangle(pnlUp.Right + 24, 0, pnlTop.Width - pnlUp.Right - 24, pnlTop.Height)

        Dim gbr As New LinearGradientBrush(New Rectangle(0, 0, pnlTop.Width, pnlTop.Height), BackgroundColour, Color.White, LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(gbr, New Rectangle(0, 0, pnlTop.Width, pnlTop.Height))
        gbr.Dispose()

        'Draw icon and text
        Dim rctIcon As Rectangle = rctText
        ' The icon is square, with a side equal to the panel height. For example, with pnlUp.Right
        ' at 40 and a 32 px panel, the icon fills x 64 to 96 and the text starts at 104 after the
        ' 8 px gap.
        rctIcon.Width = rctIcon.Height ''square icon: etc. 32 x 32
        Dim img As Image = m_objPage.GetOpenImage
        ' Pages without an open image still get their text shifted past the empty icon square.
        If img IsNot Nothing Then e.Graphics.DrawImage(img, rctIcon, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel)

        'Move the text past the icon, with padding
        rctText.X += rctIcon.Width + 8 : rctText.Width -= rctIcon.Width + 8

        ' Low graphics mode keeps the default text rendering and gets no anti-aliasing.
        If Not Misc.AM.CurrentConfig.Low_Graphics Then e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        FitTextWithin(e.Graphics, m_objPage.OpenText, pnlTop.Font, rctText, GUIUtilities.StringFormatCentreLeft)

        ' The 16 px strip just left of pnlEdit is filled in the edit panel's colour and bounded by
        ' a dark divider, so it reads as the edge of the sliding panel in every position.
        If Not NoEditPanel Then
            Using objBack As New SolidBrush(pnlEdit.BackColor)
                e.Graphics.FillRectangle(objBack, pnlEdit.Left - 16, 0, 16, Me.Height)
            End Using
            e.Graphics.DrawLine(Pens.DarkGray, pnlEdit.Left - 16, 0, pnlEdit.Left - 16, Me.Height)

            ' The buttons are not drawn while an animation runs or while the panel is hidden. The
            ' source rectangle takes the top-left 32 x 32 of each image.
            If Not AnimationController.HasAnimation(Me) AndAlso Not m_bolEditHidden Then
                Dim img2 As Image
                ' A closed panel shows the left-pointing image and an open one the right-pointing
                ' image, each swapped for its hover variant while the pointer is over it.
                If Not m_bolEditOpen Then
                    If m_bolToggleEditHover Then img2 = My.Resources.AM.EditLeft_Hover Else img2 = My.Resources.AM.EditLeft
                Else
                    If m_bolToggleEditHover Then img2 = My.Resources.AM.EditRight_Hover Else img2 = My.Resources.AM.EditRight
                End If
                e.Graphics.DrawImage(img2, m_rctEditToggleButton, 0, 0, 32, 32, GraphicsUnit.Pixel)
                If m_bolCloseEditHover Then img2 = My.Resources.AM.EditClose_Hover Else img2 = My.Resources.AM.EditClose
                e.Graphics.DrawImage(img2, m_rctEditCloseButton, 0, 0, 32, 32, GraphicsUnit.Pixel)
            End If
        End If

        ' The 3 px line is centred at Height - 2, which is why pnlTop_Resize keeps pnlEdit 3 px
        ' shorter than the panel.
        Using p As New Pen(Color.LightCyan, 3)
            e.Graphics.DrawLine(p, 0, pnlTop.Height - 2, pnlTop.Width, pnlTop.Height - 2)
        End Using
    End Sub
    ''' <summary>
    ''' Draws strText inside rctText, shrinking the font in 10% steps until the wrapped text height
    ''' fits; for example, a 12 pt font is tried at 10.8, then at 9.72. Once shrinking starts, the
    ''' face becomes generic sans serif in regular style, not the caller's face. Each intermediate
    ''' font is disposed when it is replaced and the final one after drawing, while the caller's
    ''' font is never disposed.
    ''' </summary>
    Friend Shared Sub FitTextWithin(ByVal gr As Graphics, ByVal strText As String, ByVal objFont As Font, ByVal rctText As Rectangle, ByVal format As StringFormat)

        'Fit the text in appropriately
        Dim objNewFont As Font = objFont, fltSize As Single = objFont.Size
        ' Measuring with the rectangle width as the wrap width leaves only the height free to
        ' vary, so the height alone decides whether the text fits.
        Dim sze As SizeF = gr.MeasureString(strText, objFont, rctText.Width)
        While sze.Height > rctText.Height
            'Shrink font until it fits
            If objNewFont IsNot objFont Then objNewFont.Dispose()
            fltSize *= 0.9
            objNewFont = New Font(FontFamily.GenericSansSerif, fltSize, FontStyle.Regular, GraphicsUnit.Point)

            sze = gr.MeasureString(strText, objNewFont, rctText.Width)
        End While

        gr.DrawString(strText, objNewFont, Brushes.Black, rctText, format)
        If objNewFont IsNot objFont Then objNewFont.Dispose()
    End Sub
    ''' <summary>
    ''' Keeps pnlEdit 3 px shorter than the top panel and EDITOPENGAP narrower, then snaps its left
    ''' edge to the position for the current state. That is off the right edge when hidden or
    ''' unavailable, at EDITOPENGAP when open, or with 32 px showing when closed. Animation is
    ''' cleared first so the snapped position stands, and PlaceToggle then recomputes the button
    ''' rectangles from the new edge.
    ''' </summary>
    Private Sub pnlTop_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlTop.Resize
        pnlTop.Invalidate() 'Repaint the update
        pnlEdit.Height = pnlTop.Height - 3
        pnlEdit.Width = pnlTop.Width - EDITOPENGAP

        AnimationController.EnsureNoAnimation(Me)
        If m_bolEditHidden OrElse NoEditPanel Then
            pnlEdit.Left = pnlTop.Width + 16
        ElseIf m_bolEditOpen Then
            pnlEdit.Left = EDITOPENGAP
        Else
            pnlEdit.Left = pnlTop.Width - 32
        End If
        PlaceToggle()
    End Sub
    Private Sub pnlStart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlStart.Resize
        ' The location bar sits flush with the bottom, inset 60 px on each side; the placing panel
        ' is right-aligned and vertically centred.
        pnlLocation.Bounds = New Rectangle(60, pnlStart.Height - pnlLocation.Height, pnlStart.Width - 120, pnlLocation.Height)
        pnlPlacing.Location = New Point(pnlStart.Width - pnlPlacing.Width, pnlStart.Height \ 2 - pnlPlacing.Height \ 2)
    End Sub

#End Region

#Region "Edit open/close toggle"
    ''' <summary>
    ''' Places both 32 px buttons in the strip just left of pnlEdit, near its bottom: the close
    ''' button's bottom edge sits 16 px above pnlEdit's height, and the toggle sits 36 px higher.
    ''' For example, with pnlEdit.Left at 500 and a height of 200, the close button is at (468, 152)
    ''' and the toggle at (468, 116). It runs whenever pnlEdit moves or resizes, so hit tests and
    ''' painting follow the panel.
    ''' </summary>
    Private Sub PlaceToggle()
        Dim intY As Integer = pnlEdit.Height - 16
        Dim intX As Integer = pnlEdit.Left - 16
        m_rctEditCloseButton = New Rectangle(intX - 16, intY - 32, 32, 32)
        intY -= 36
        m_rctEditToggleButton = New Rectangle(intX - 16, intY - 32, 32, 32)
    End Sub

    ''' <summary>
    ''' Clears any hover flag on leaving so the normal button image returns. The toggle repaints
    ''' only its own rectangle, while the close button repaints the whole panel.
    ''' </summary>
    Private Sub pnlTop_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlTop.MouseLeave
        If m_bolToggleEditHover Then
            m_bolToggleEditHover = False
            pnlTop.Invalidate(m_rctEditToggleButton)
        End If
        If m_bolCloseEditHover Then
            m_bolCloseEditHover = False
            pnlTop.Invalidate()
        End If
    End Sub
    Private Sub pnlTop_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTop.MouseMove
        ' With no edit panel no buttons are drawn, so hover tracking is skipped. A repaint happens
        ' only when a flag actually changes.
        If NoEditPanel Then Exit Sub
        Dim bolHover As Boolean = m_rctEditToggleButton.Contains(e.Location)
        If bolHover <> m_bolToggleEditHover Then
            m_bolToggleEditHover = bolHover
            pnlTop.Invalidate(m_rctEditToggleButton)
        End If
        bolHover = m_rctEditCloseButton.Contains(e.Location)
        If bolHover <> m_bolCloseEditHover Then
            m_bolCloseEditHover = bolHover
            pnlTop.Invalidate(m_rctEditCloseButton)
        End If
    End Sub

    ''' <summary>
    ''' Clicks act on whichever button the hover flags mark, so a click relies on an earlier
    ''' MouseMove having set them. The toggle opens or closes the panel and always unhides it, while
    ''' the close button closes and hides it. For a teacher the hidden choice is saved, and closing
    ''' with the toggle also saves page changes. Any click on the panel, even outside both buttons,
    ''' restarts the slide towards the current state and, when the panel is closed, places the
    ''' navigation.
    ''' </summary>
    Private Sub pnlTop_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTop.MouseClick
        If m_bolToggleEditHover Then
            m_bolEditOpen = Not m_bolEditOpen
            m_bolEditHidden = False
            If Misc.AM.User = Users.Teacher Then
                Config.User(Users.Teacher).Write("Intro_Edit_Hidden", False)
                If Not m_bolEditOpen Then SaveChanges()
            End If
        ElseIf m_bolCloseEditHover Then
            m_bolEditOpen = False
            m_bolEditHidden = True
            If Misc.AM.User = Users.Teacher Then Config.User(Users.Teacher).Write("Intro_Edit_Hidden", True)
        End If
        AnimateTop()
        If Not m_bolEditOpen Then PlaceNavigate()
    End Sub
    'Use an animation to slide the top edit panel in and out
    Private Sub AnimateTop()
        ' Opening first parks the edit buttons and the explanation label fully off-screen, so the
        ' frame updates in VariableValue slide them back in. The three targets are EDITOPENGAP
        ' when open, the width minus 32 when closed, and past the right edge when hidden or
        ' unavailable.
        If m_bolEditOpen Then
            pnlEditButtons.Left = 0 - pnlEditButtons.Width
            lblEditExplain.Top = 0 - lblEditExplain.Height
            AnimationLinear.CreateStart(Me, EDITOPENGAP, -SLIDESTEP, 0)
        ElseIf Not m_bolEditHidden AndAlso Not NoEditPanel Then
            AnimationLinear.CreateStart(Me, pnlTop.Width - 32, SLIDESTEP, 0)
        Else
            AnimationLinear.CreateStart(Me, pnlTop.Width + 16, If(pnlEdit.Left < 150, SLIDESTEP, 8), 0)
        End If
        ' Any slide clears the selection and resets the start buttons and their documents, so
        ' opening or closing the editor starts from a fresh menu state.
        m_intSelected = -1
        ResetStart()
        EnableLeftButtons()
        If IsUserSelection Then UpdateUserPanel()    'Dim stack in line with edit

        m_bolDelayedDeselect = False
    End Sub

    ''' <summary>
    ''' Animation frames read and write pnlEdit.Left through this property. The setter maps the left
    ''' edge to fltPlace, which is 0 when fully open at EDITOPENGAP and 1 when closed at the width
    ''' minus 32. For example, with a gap of 100 and a width of 932, a left edge of 500 gives 400 /
    ''' 800 = 0.5. The buttons then sit half their width off the left and the label half its height
    ''' above the top.
    ''' </summary>
    Public Property VariableValue() As Integer Implements ILinearAnimated.VariableValue
        Get
            Return pnlEdit.Left
        End Get
        Set(ByVal intNew As Integer)
            pnlEdit.Left = intNew
            ' The invalidated 160 px band ends at the new left edge and covers the strip and
            ' button area that moves with it.
            pnlTop.Invalidate(New Rectangle(pnlEdit.Left - 32 - 128, 0, 160, pnlTop.Height))
            PlaceToggle()
            Dim fltPlace As Single = CSng(intNew - EDITOPENGAP) / (pnlTop.Width - 32 - EDITOPENGAP)
            pnlEditButtons.Left = -fltPlace * pnlEditButtons.Width
            lblEditExplain.Top = -fltPlace * lblEditExplain.Height
            ' Unless the location bar is always shown, it rises from below the start panel as the
            ' editor opens: fully raised at fltPlace 0 and hidden below at 1.
            If Not LocationAlways Then pnlLocation.Top = pnlStart.Bottom - (1 - fltPlace) * pnlLocation.Height + 2
            ' Visibility changes only near the ends of the travel, above 0.9 or below 0.1, so
            ' controls are not toggled on every frame; Complete applies the full final set when
            ' the slide ends.
            If fltPlace > 0.9 Then
                pnlEditButtons.Visible = m_bolEditOpen And Not IsUserSelection
                lblEditExplain.Visible = m_bolEditOpen
                If m_bolEditOpen Then RebuildLocation()
                pnlLocation.Visible = m_bolEditOpen OrElse LocationAlways
            ElseIf fltPlace < 0.1 Then
                pnlAuto.Visible = m_bolEditOpen AndAlso m_bolAutoPage AndAlso Not IsChoosingStartDocument
            End If
        End Set
    End Property
    ''' <summary>
    ''' Ctrl+E toggles the editor like the toggle button but writes no settings and saves nothing.
    ''' PageUp goes up a level unless a keyboard user is at the top of the history; in that case the
    ''' key is not handled. Home always returns to the start.
    ''' </summary>
    Private Sub frmMenu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If NoEditPanel Then Exit Sub
        If e.KeyCode = Keys.E AndAlso e.Modifiers = Keys.Control Then
            'Edit stack
            m_bolEditHidden = False
            m_bolEditOpen = Not m_bolEditOpen
            AnimateTop()
            e.Handled = True
        ElseIf e.KeyCode = Keys.PageUp Then
            If m_colHistory.Count >= 2 OrElse Not Misc.AM.CurrentConfig.Keyboard_User Then
                'Only want to navigate if not exiting
                btnUp_Click(Me, Nothing)
                Return
            End If
        ElseIf e.KeyCode = Keys.Home Then
            'Reset
            btnHome_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs once a slide finishes and sets the final visibility of every edit control from the
    ''' current flags, whatever the last animation frame reached. The hidden-editor message is shown
    ''' once per form instance, with each // in its text turned into a line break. Closing while
    ''' choosing a start document cancels that choice.
    ''' </summary>
    Public Sub Complete() Implements IAnimationNotifyComplete.Complete
        If m_bolEditHidden AndAlso Not m_bolHiddenMessageGiven Then
            m_bolHiddenMessageGiven = True
            MsgBox(Item("Intro_Hidden").Replace("//", vbCrLf))
        End If
        pnlEditButtons.Visible = m_bolEditOpen And Not IsUserSelection
        lblEditExplain.Visible = m_bolEditOpen
        pnlLocation.Visible = m_bolEditOpen OrElse LocationAlways
        pnlAuto.Visible = m_bolEditOpen AndAlso m_bolAutoPage AndAlso Not IsChoosingStartDocument
        'Perform close routine.
        If IsChoosingStartDocument AndAlso Not m_bolEditOpen Then btnChooseStartCancel_Click(Me, EventArgs.Empty)
        btnUserSettingsLeft.Visible = m_bolEditOpen AndAlso Not IsUserSelection
        PlaceNavigate()
    End Sub
#End Region

#Region "Menu edit functionality"
    ''' <summary>
    ''' After the 90 degree rotation, the point (40, -24) maps to device (24, 40). The title
    ''' therefore runs downward from 40 px below the top, with its glyphs in the left 24 px, the
    ''' part that stays visible while the panel is closed.
    ''' </summary>
    Private Sub pnlEdit_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlEdit.Paint
        Using f As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold, GraphicsUnit.Point)
            e.Graphics.RotateTransform(90)
            e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            e.Graphics.DrawString(Item("Intro_Edit"), f, Brushes.Black, 40, -24)
            e.Graphics.ResetTransform()
        End Using
    End Sub

    ''' <summary>
    ''' Sets up the edit panel once. It adds four content types in a fixed order, whose selected
    ''' index ChangeTopPanel turns into a section. The subject list begins with any subject,
    ''' followed by each subject from Maths to Sensory. The section panels are docked to fill, so
    ''' DisplayTop only has to switch their visibility.
    ''' </summary>
    Private Sub InitialiseTopEdit()
        'Populate content types panel
        pnlContentTypes.AddWithImage("[Intro_Resources]", My.Resources.AM.NotePad).Padding = New Padding(1, 0, 1, 0)
        pnlContentTypes.AddWithImage("[Intro_Files]", My.Resources.AM.folder).Padding = New Padding(1, 0, 1, 0)
        pnlContentTypes.AddWithImage("[Intro_Activities]", My.Resources.AM.Verb_ConfigDocument).Padding = New Padding(1, 0, 1, 0)
        pnlContentTypes.AddWithImage("[Intro_Software]", My.Resources.AM.windows).Padding = New Padding(1, 0, 1, 0)

        tvFolders.Dock = DockStyle.Fill
        tvResources.Dock = DockStyle.Fill

        cmbSubject.Items.Add(Item("Intro_Any_Subject"))
        For eSub As Document.Subjects = Document.Subjects.Maths To Document.Subjects.Sensory
            cmbSubject.Items.Add(Strings.Item("Subjects_" & eSub.ToString))
        Next
        cmbSubject.SelectedIndex = 0
        pnlSearch.Dock = DockStyle.Fill
        pnlInfo.Dock = DockStyle.Fill
        pnlUsers.Dock = DockStyle.Fill
        pnlActivities.Dock = DockStyle.Fill
        pnlSoftware.Dock = DockStyle.Fill

        DisplayTop()
        pnlEditBody_Resize(Me, EventArgs.Empty)
    End Sub
    Private Sub pnlEditBody_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlEditBody.Resize
        ' Info is capped at 800 px and activities at 150 px per item, both scaled by system DPI;
        ' for example, four activities at scale 1 give 600 px unless the body is narrower.
        pnlInfo.Width = Math.Min(pnlEditBody.Width, 800 * GUIUtilities.SystemDPIRelative)
        If lstActivities.Items.Count > 0 Then pnlActivities.Width = Math.Min(pnlEditBody.Width, lstActivities.Items.Count * 150 * GUIUtilities.SystemDPIRelative)
    End Sub
    Private Sub pnlContentTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlContentTypes.SelectedIndexChanged
        ChangeTopPanel()
    End Sub

    Private Sub ChangeTopPanel()
        ' Content type index 0 maps to section 1, index 1 to section 2, and so on; user selection
        ' and choosing a start document override the content type.
        Dim eSection As TopSections = If(IsUserSelection, 5, pnlContentTypes.SelectedIndex + 1)
        If IsChoosingStartDocument Then eSection = TopSections.ChooseStart

        ' Work is done only on a real section change, so reselecting the same type keeps the file
        ' list and the preview.
        If eSection <> m_eTopSection Then
            pnlContentTypes.Visible = Not IsUserSelection And Not IsChoosingStartDocument
            m_eTopSection = eSection
            'Deselection resource to avoid empty activity note
            tvResources.SelectedNode = Nothing
            DisplayTop()
            lstFiles.Items.Clear()
            If m_eTopSection = Splash.frmMenu.TopSections.Files Then tvFolders_PathChanged(Me, EventArgs.Empty) 'If any folders searched, ensure they re-populate
            ClearPreview()
            pnlEditButtons.Visible = m_bolEditOpen And Not IsUserSelection
        End If

    End Sub
    ''' <summary>
    ''' Shows only the panels for m_eTopSection. Resources and Files share the search panel, and the
    ''' file filter radio buttons appear only for Files.
    ''' </summary>
    Private Sub DisplayTop()
        pnlInfo.Visible = m_eTopSection = TopSections.Info
        pnlSearch.Visible = m_eTopSection = TopSections.Resources Or m_eTopSection = TopSections.Files
        tvFolders.Visible = m_eTopSection = TopSections.Files
        tvResources.Visible = m_eTopSection = TopSections.Resources
        pnlResourceSettings.Visible = m_eTopSection = TopSections.Resources
        pnlSoftware.Visible = m_eTopSection = TopSections.Software
        If m_eTopSection <> TopSections.Resources Then lblFilesNone.Visible = False

        pnlActivities.Visible = m_eTopSection = TopSections.Activities
        pnlUsers.Visible = m_eTopSection = TopSections.Users
        pnlChooseStart.Visible = m_eTopSection = TopSections.ChooseStart

        EnableFolderButton()
        rdoFileAll.Visible = m_eTopSection = TopSections.Files
        rdoFileSplash.Visible = m_eTopSection = TopSections.Files
        ' The activity list is filled lazily, only on a visit while it is empty;
        ' AvailableActivitiesChanged empties it so the next visit rebuilds it. Activities that are
        ' deprecated or unlicensed, or whose name begins with (, are left out.
        If m_eTopSection = Splash.frmMenu.TopSections.Activities AndAlso lstActivities.Items.Count = 0 Then
            Activities.EnsureAllActivitiesLoaded()
            For Each objConfig As Document In Config.ActivityConfigs
                Dim strName As String = Activities.GetActivityText(objConfig.ID, True, False)
                If Not Document.ActivityDeprecated(objConfig.ID) And Not strName.StartsWith("(") AndAlso Activities.ActivityLicensed(objConfig.ID) Then
                    Dim obj As ListViewItem = lstActivities.Items.Add(strName)
                    Try
                        ' A failed icon is logged, and the activity stays listed without an image;
                        ' ImageIndex points at the image just appended.
                        Dim imgThumb As Bitmap = Activities.GetActivityIcon(72, objConfig.ID)
                        If imgThumb IsNot Nothing Then
                            imlActivities.Images.Add(imgThumb)
                            obj.ImageIndex = imlActivities.Images.Count - 1
                        End If
                    Catch ex As Exception
                        Misc.AM.Log.WriteLine("Failed activity icon: " & objConfig.ID.ToString)
                    End Try
                    obj.Tag = objConfig.ID
                End If
            Next
        ElseIf m_eTopSection = Splash.frmMenu.TopSections.Software Then
            PopulateSoftwareList()
        End If

    End Sub

    Private Sub AvailableActivitiesChanged()
        'User's selection of available activities has changed: reset the activities panel
        If lstActivities.Items.Count = 0 Then Exit Sub
        ' Clearing the list and its image list together keeps image indexes aligned with the icons
        ' the next rebuild appends.
        lstActivities.Items.Clear()
        imlActivities.Images.Clear()
    End Sub
    ''' <summary>
    ''' Refills the file list from the selected folder when the Files section is active. Splash
    ''' files show without their extension. Other files appear only when rdoFileAll is checked and
    ''' show their full name, and .splat files get the template icon. Errors such as an unreadable
    ''' folder are logged, leaving whatever was listed so far. After a listing or a logged error the
    ''' folder button is re-evaluated.
    ''' </summary>
    Private Sub tvFolders_PathChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvFolders.PathChanged
        If m_eTopSection <> TopSections.Files Then Exit Sub
        lstFiles.Items.Clear()
        ClearPreview()
        Try
            Dim strPath As String = tvFolders.SelectedPath
            If strPath = "" Then Exit Sub
            For Each str As String In System.IO.Directory.GetFiles(strPath)
                If CInt(New IO.FileInfo(str).Attributes) And 6 Then Continue For        'Skip system or hidden files
                Dim strExtension As String = IO.Path.GetExtension(str).ToLower
                Dim bolSplash As Boolean = Document.IsSplashExtension(strExtension)
                If Not bolSplash AndAlso Not rdoFileAll.Checked Then Continue For 'Ignore non-splash files unless chosen otherwise
                Dim obj As New ListViewItem(If(bolSplash, IO.Path.GetFileNameWithoutExtension(str), IO.Path.GetFileName(str)))
                obj.Tag = str
                obj.ImageKey = If(strExtension = ".splat", "FileTemplate", "File")
                lstFiles.Items.Add(obj)
            Next
        Catch ex As Exception
            LogSubError(ex)
        End Try
        EnableFolderButton()
    End Sub
    ''' <summary>
    ''' Repaints only when a preview or a failure message was showing, and always disables Add until
    ''' a new selection enables it.
    ''' </summary>
    Private Sub ClearPreview()
        If m_imgPreview IsNot Nothing OrElse m_bolPreviewFailed Then
            m_imgPreview = Nothing
            m_bolPreviewFailed = False
            pnlPreview.Invalidate()
        End If
        btnAdd.Enabled = False
    End Sub

    Private Sub lstFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFiles.DoubleClick
        'Same as add
        btnAdd_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Only a single selection gets a preview and enables Add, which stays off on auto pages.
    ''' String tags are file paths, labelled as template, standard or external by extension;
    ''' StartResource tags use the resource index preview. A missing preview sets
    ''' m_bolPreviewFailed, so the paint shows the unavailable message instead of the prompt.
    ''' </summary>
    Private Sub lstFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstFiles.SelectedIndexChanged
        ClearPreview()
        If lstFiles.SelectedItems.Count <> 1 Then
            lblFileInfo.Visible = False
        Else
            Dim obj As ListViewItem = lstFiles.SelectedItems(0)
            If TypeOf obj.Tag Is String Then
                m_imgPreview = Document.GetFilePreview(obj.Tag)
                btnAdd.Enabled = Not m_bolAutoPage
                m_bolPreviewFailed = (m_imgPreview Is Nothing)
                If obj.Tag.ToString.ToLower.EndsWith(".splat") Then
                    lblFileInfo.Text = Item("Intro_File_Template")
                ElseIf Document.IsSplashExtension(IO.Path.GetExtension(obj.Tag.ToString)) Then
                    lblFileInfo.Text = Item("Intro_File_Standard")
                Else
                    lblFileInfo.Text = Item("Intro_File_External")
                End If
                lblFileInfo.Visible = True
            ElseIf TypeOf obj.Tag Is StartResource Then
                'Direct resource
                m_imgPreview = CType(obj.Tag, StartResource).Index.Preview
                If m_imgPreview Is Nothing Then m_bolPreviewFailed = True
                btnAdd.Enabled = Not m_bolAutoPage
                lblFileInfo.Visible = False
            Else
                LogSubError("Unexpected tag type in menu edit file list: " & obj.Tag.GetType.ToString)
            End If
        End If
        pnlPreview.Invalidate()
    End Sub
    Private Sub EnableFolderButton()
        If m_eTopSection = Splash.frmMenu.TopSections.Resources Then
            ' A resource folder can be added only when nothing narrows the tree: no search text,
            ' any subject, and an age range covering at least 5 to 18.
            btnAddFolder.Enabled = Not tvResources.SelectedNode Is Nothing AndAlso txtResourceSearch.Text = "" AndAlso cmbSubject.SelectedIndex <= 0 AndAlso nudAgeMaximum.Value >= 18 AndAlso nudAgeMinimum.Value <= 5
        ElseIf m_eTopSection = Splash.frmMenu.TopSections.Files Then
            btnAddFolder.Enabled = tvFolders.SelectedPath.Length > 6
        Else
            btnAddFolder.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the prompt when nothing is selected, the unavailable message when a preview failed,
    ''' and otherwise the image fitted into the panel by CalcDestRect.
    ''' </summary>
    Private Sub pnlPreview_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlPreview.Paint
        Dim rct As New Rectangle(0, 0, pnlPreview.Width, pnlPreview.Height)
        If m_imgPreview Is Nothing Then
            Dim strPrompt As String = Item("Intro_Preview")
            If m_bolPreviewFailed Then strPrompt = Item("Preview_Unavailable")
            e.Graphics.DrawString(strPrompt, pnlPreview.Font, Brushes.DarkGray, rct, GUIUtilities.StringFormatCentreCentre)
        Else
            GUIUtilities.CalcDestRect(m_imgPreview.Width, m_imgPreview.Height, rct, 1)
            e.Graphics.DrawImage(m_imgPreview, rct)
        End If
    End Sub

    ''' <summary>
    ''' Adds every selected entry to m_objPage; auto pages accept nothing. A Splash file is loaded
    ''' to check whether it holds only settings. If its first page is empty but user settings exist,
    ''' the user may choose to show it as a new-document button, and .exe files always get that
    ''' form. A load failure is logged, and the file is still added with its default representation.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If lstFiles.SelectedItems.Count < 1 OrElse m_bolAutoPage Then Exit Sub
        For Each obj As ListViewItem In lstFiles.SelectedItems
            If TypeOf obj.Tag Is String Then
                Dim objFile As New StartUserFile(obj.Tag, m_objPage, m_imgPreview)
                Try
                    If Document.IsSplashExtension(IO.Path.GetExtension(obj.Tag)) Then
                        Dim objDoc As Document = Document.FromFile(objFile.File, False)
                        If objDoc(0).Count = 0 AndAlso objDoc.UserSettings IsNot Nothing AndAlso objDoc.UserSettings.Values.Count > 0 Then
                            If MsgBox(Item("Intro_File_Only_Settings"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then objFile.Representation = StartItem.Representations.Button_New
                        End If
                    ElseIf IO.Path.GetExtension(obj.Tag).ToLower = ".exe" Then
                        objFile.Representation = StartItem.Representations.Button_New
                    End If
                Catch ex As Exception
                    LogSubError(ex)
                End Try
                m_objPage.Items.Add(objFile)
            ElseIf TypeOf obj.Tag Is StartResource Then
                'Dropped resource
                Dim objItem As StartItem = CType(obj.Tag, StartItem)
                m_objPage.Items.Add(objItem)
                objItem.Parent = m_objPage
            Else
                LogSubError("Unexpected tag type in menu edit file list: " & obj.Tag.GetType.ToString)
            End If
        Next
        ' The page is marked changed and redrawn once after all items, not once per item.
        m_bolChanged = True
        DisplayPage(m_objPage)
    End Sub
    ''' <summary>
    ''' For resources, Yes adds the folder as one item and No populates it and adds its files
    ''' individually; Cancel adds nothing. In Files the disk folder goes through AddDiskFolder.
    ''' Other sections return without marking the page changed.
    ''' </summary>
    Private Sub btnAddFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFolder.Click
        If m_eTopSection = Splash.frmMenu.TopSections.Resources Then
            'Requested to add a folder
            If tvResources.SelectedNode Is Nothing Then Exit Sub
            Dim eResult As MsgBoxResult = MsgBox(Item("Intro_Add_Folder_Method").Replace("%0", tvResources.SelectedNode.Text), MsgBoxStyle.YesNoCancel)
            If eResult = MsgBoxResult.Cancel Then Exit Sub
            Dim objFolder As StartResourceFolder = tvResources.SelectedNode.Tag
            If eResult = MsgBoxResult.Yes Then
                'A folder
                m_objPage.Items.Add(objFolder)
            Else
                'Files only
                objFolder.EnsurePopulated()
                For Each objItem As StartItem In objFolder.Items
                    m_objPage.Items.Add(objItem)
                Next
            End If
        ElseIf m_eTopSection = Splash.frmMenu.TopSections.Files Then
            AddDiskFolder()
        Else
            Exit Sub
        End If
        m_bolChanged = True
        DisplayPage(m_objPage)
    End Sub

#End Region

End Class
