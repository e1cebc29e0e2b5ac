''' <summary>
''' Edits one layer of a stacked set of configuration objects in a modal dialog, and saves the
''' layers that were touched when the dialog closes with OK. The shared EditConfig builds the form.
''' The constructor adds one section label and one ConfigPage per Sections value in enum order, so a
''' single index addresses both pnlSections and m_colSectionPanels. SetLevel chooses the layer being
''' edited, rebuilds the merged views that pages read for inherited and default values, and tells
''' every page to refresh. Pages report writes through WrittenToCurrent, which records the changed
''' Config and marks document edits in the shared Transaction. Timers drive hover prompts and a
''' delayed text search that jumps to and flashes matching controls.
''' </summary>
Public Class frmEditConfig
    'To set advanced mode and pass it back again
    Friend Shared Advanced As Boolean = False
    ''' <summary>
    ''' Values follow the order in which the constructor adds labels and pages, so a Sections value
    ''' can be used directly as pnlSections.SelectedIndex. None (-1) leaves the constructor's
    ''' choice, and Values has no page added.
    ''' </summary>
    Enum Sections
        None = -1
        Intro
        Access
        Shapes
        ShapeSequence
        Keys
        Edit
        Display
        Document
        ShapeSettings
        Features
        Toolbar
        Save
        Speech
        Palettes
        Values
    End Enum
    Friend ReadOnly m_objDocument As Document
    Friend m_objConfig As Config
    Friend m_eLevel As Config.Levels
    ''' <summary>
    ''' One Config per level from DocumentUser to System, in enum order, rebuilt by SetLevel; a
    ''' missing layer is filled with an empty Config so each level keeps its slot.
    ''' </summary>
    Private m_colConfig As New List(Of Config)
    ''' <summary>
    ''' Merged views rebuilt by SetLevel: m_objApplied holds every layer, m_objExcludingApplied
    ''' every layer but the edited one, m_objPreviousApplied the layers before it, and
    ''' m_objSubsequentApplied the edited layer and those after it; the last two leave out user-only
    ''' levels when the bottom user is Teacher.
    ''' </summary>
    Friend m_objApplied As AppliedConfig
    Friend m_objExcludingApplied As AppliedConfig
    Friend m_objPreviousApplied As AppliedConfig
    Friend m_objSubsequentApplied As AppliedConfig
    ''' <summary>
    ''' Indexed like Sections; entry 0 is the introduction page, Nothing until SetLevel creates one
    ''' for the chosen level.
    ''' </summary>
    Private ReadOnly m_colSectionPanels As New List(Of ConfigPage)
    ''' <summary>
    ''' Index of the page last made visible, so its OnHide runs when another section is chosen; -1
    ''' before the first display.
    ''' </summary>
    Private m_intShownSection As Integer = -1
    ''' <summary>
    ''' Collects document-settings changes; created in the constructor, then stored by EditConfig on
    ''' OK when a document layer changed, and cancelled when the dialog is not confirmed.
    ''' </summary>
    Friend m_objTransaction As Transaction
    ''' <summary>
    ''' True while the constructor or SetLevel populates controls.
    ''' </summary>
    Friend m_bolFilling As Boolean = False
    Friend m_eUser As Users = Misc.AM.User
    Friend m_strLevel As String = ""
    Private m_bolUserOnly As Boolean = False 'Splash X is user only, no palette
    Private m_objOpenPaletteOnExit As Document = Nothing 'When we are opening an existing
    Private m_pnlKeys As cfgKeys
    Private ReadOnly m_pnlSave As cfgSaving
    ''' <summary>
    ''' When set by a page, EditConfig copies each user-defined palette's purpose from its custom
    ''' document after saving.
    ''' </summary>
    Friend m_bolPalettePurposeChanged As Boolean = False
    Public Shared Event AdvancedChanged()
    ''' <summary>
    ''' Optional callback that EditConfig runs after a successful save, before
    ''' Engine.OnSettingsChanged.
    ''' </summary>
    Friend PostSaveCode As Action
    ''' <summary>
    ''' Each Config written during this session, added once by WrittenToCurrent; EditConfig uses it
    ''' to decide which stores to save.
    ''' </summary>
    Private m_colChanged As DatumList = New DatumList
    ''' <summary>
    ''' Shows the dialog modally and, on OK, saves according to the configs in m_colChanged: the
    ''' user and teacher configs through SaveUserConfigs, the system config at once inside the loop,
    ''' the document's settings by storing the transaction, and any other Config through
    ''' SaveActivityConfig. Without objConfig, the current config for eLevel is edited.
    ''' </summary>
    Public Shared Function EditConfig(eLevel As Config.Levels, objDocument As Document, Optional objConfig As Config = Nothing, Optional bolUserOnly As Boolean = False,
                                      Optional ByVal eInitialSection As Sections = -1) As System.Windows.Forms.DialogResult
        'First ensure that all the palette settings have been saved
        Config.User(Misc.AM.User).StorePalettePositions()
        If objConfig Is Nothing Then objConfig = Misc.AM.GetCurrentConfig(eLevel, objDocument, Users.Undefined)
        Dim frm As New frmEditConfig(objConfig, eLevel, objDocument, bolUserOnly)
        ' Set before ShowDialog, so it replaces the introduction section the constructor selected.
        If eInitialSection >= 0 Then frm.pnlSections.SelectedIndex = eInitialSection
        EditConfig = frm.ShowDialog()
        If EditConfig = Windows.Forms.DialogResult.OK Then
            'Handle saving.  We need to store the settings to know what we're saving.
            Dim bolUser As Boolean = False
            Dim bolDocument As Boolean = False
            Dim bolSystem As Boolean = False
            ' The loop reuses objConfig as its variable; the flags let each store be saved once,
            ' however many of its configs changed.
            For Each objConfig In frm.m_colChanged.Values
                If objConfig Is Config.User(Users.User) OrElse objConfig Is Config.User(Users.Teacher) Then
                    bolUser = True
                ElseIf objConfig Is Config.SystemConfig Then
                    Misc.AM.SaveSystemConfig()
                ElseIf objConfig Is objDocument.UserSettings OrElse objConfig Is objDocument.BothSettings Then
                    bolDocument = True
                Else
                    bolSystem = True
                End If
            Next
            If bolDocument Then Misc.AM.StoreNewTransaction(frm.m_objTransaction, False)
            If bolUser Then Misc.AM.SaveUserConfigs(False)
            If bolSystem Then Misc.AM.SaveActivityConfig()
            ' Cached palette shapes are dropped after saving, so later reads start from the saved
            ' settings.
            Misc.AM.CurrentConfig.DecachePaletteShapes()
            If frm.m_bolPalettePurposeChanged Then
                For Each objPalette As Palette In Palette.List.Values
                    If objPalette.UserDefined Then objPalette.PalettePurpose = objPalette.CustomDocument.PalettePurpose
                Next
            End If
            ' Set by CloseAndEditPalette; a plain user is switched to Teacher before the palette
            ' document is selected.
            If frm.m_objOpenPaletteOnExit IsNot Nothing Then
                If Misc.AM.User = Users.User Then Misc.AM.User = Users.Teacher
                Misc.AM.SelectDocument(frm.m_objOpenPaletteOnExit)
            End If
            If frm.PostSaveCode IsNot Nothing Then frm.PostSaveCode.Invoke()
            Engine.OnSettingsChanged()
        Else
            ' Without OK, the transaction is cancelled rather than stored.
            frm.m_objTransaction.Cancel()
        End If
        ' The activity button images are bitmaps built by GenerateActivityIcons. They are read
        ' before the form is disposed and released afterwards, because disposing a control does
        ' not dispose an Image assigned to it.
        Dim imgActivityUser As Image = frm.rdoActivityUser.Image
        Dim imgActivityBoth As Image = frm.rdoActivityBoth.Image
        frm.m_frmHightlight.Dispose()
        frm.Dispose()
        If imgActivityUser IsNot Nothing Then imgActivityUser.Dispose()
        If imgActivityBoth IsNot Nothing Then imgActivityBoth.Dispose()
    End Function
    ''' <summary>
    ''' Builds the form with m_bolFilling set. Pages and labels are added in Sections order.
    ''' m_pnlSave and m_objTransaction must exist before SetLevel runs, since SetLevel asks the
    ''' saving page to check settings and passes the edited Config to the transaction.
    ''' </summary>
    Private Sub New(objConfig As Config, eLevel As Config.Levels, objDocument As Document, Optional bolUserOnly As Boolean = False)
        m_bolFilling = True
        Me.InitializeComponent()
        ' Cleared so GenerateActivityIcons, which only draws while this image is Nothing, builds
        ' the composite icons on first use.
        rdoActivityUser.Image = Nothing
        lblMode.Text = ModeText()
        m_bolUserOnly = bolUserOnly
        ' Scales the designed width by the DPI ratio; at 144 DPI a 200-pixel list becomes 300
        ' pixels.
        pnlSections.Width = CInt(pnlSections.Width * GUIUtilities.SystemDPI / 96) 'In case a very large font is used
        pnlTopOuter.Visible = Not bolUserOnly 'The top is just Standard/Advanced mode
        'Fill the form panels
        m_objDocument = objDocument
        UserChanged()
        pnlSections.AddLabel(Strings.Item("Config_Introduction", False))
        ' Placeholder for the introduction page; SetLevel puts a level-specific page here.
        m_colSectionPanels.Add(Nothing)
        pnlSections.AddLabel(Strings.Item("Config_Access", False)).Font = New Font(pnlSections.Font, FontStyle.Bold)
        m_colSectionPanels.Add(AddPanel(New cfgAccessibility))
        pnlSections.AddLabel(Strings.Item("Config_ShapesTools", False))
        m_colSectionPanels.Add(AddPanel(New cfgShapes))
        pnlSections.AddLabel(Strings.Item("Config_Sequence", False))
        m_colSectionPanels.Add(AddPanel(New cfgShapeSequence))
        pnlSections.AddLabel(Strings.Item("Config_Keys", False))
        m_pnlKeys = AddPanel(New cfgKeys)
        m_colSectionPanels.Add(m_pnlKeys)
        pnlSections.AddLabel(Strings.Item("Config_Editing", False))
        m_colSectionPanels.Add(AddPanel(New cfgEditing))
        pnlSections.AddLabel(Strings.Item("Config_Display", False))
        m_colSectionPanels.Add(AddPanel(New cfgDisplay))
        pnlSections.AddLabel(Strings.Item("Config_Document", False))
        m_colSectionPanels.Add(AddPanel(New cfgDocument))
        pnlSections.AddLabel(Strings.Item("Config_Shapes", False))
        m_colSectionPanels.Add(AddPanel(New cfgShapeSettings))
        pnlSections.AddLabel(Strings.Item("Config_Features", False))
        m_colSectionPanels.Add(AddPanel(New cfgFeatures))
        pnlSections.AddLabel(Strings.Item("Config_Toolbar", False))
        Dim pnlToolbar As New cfgToolbar
        m_colSectionPanels.Add(AddPanel(pnlToolbar))
        pnlSections.AddLabel(Strings.Item("Config_Save", False))
        m_pnlSave = AddPanel(New cfgSaving)
        m_colSectionPanels.Add(m_pnlSave)
        pnlSections.AddLabel(Strings.Item("Config_Speech", False))
        m_colSectionPanels.Add(AddPanel(New cfgSpeech))
        pnlSections.AddLabel(Strings.Item("Config_Palettes", False))
        m_colSectionPanels.Add(AddPanel(New cfgCustomPalettes))

        'translate the form labels
        Strings.Translate(Me, ttMain)

        ' Created after the pages and before SetLevel, which may create document settings through
        ' it and hands it the edited Config.
        m_objTransaction = New Transaction
        m_objTransaction.DocumentNotChanged = True 'Initially this is true.  We switch it once the user changes something in a document
        m_bolFilling = False
        ' Index 13 matches Sections.Palettes, which is shown only in Advanced mode.
        pnlSections.Controls(13).Visible = Advanced
        SetLevel(eLevel, objConfig)
        ApplyLevelVisibility()
        pnlSections.SelectedIndex = 0
        ' Called directly as well, since assigning the index that is already selected need not
        ' raise SelectedIndexChanged.
        pnlSections_SelectedIndexChanged(Me, Nothing)
        ThreeCheck.LockedWarningGiven = False
        ' The toolbar page shares the keys page's image list, so m_pnlKeys must already be built.
        pnlToolbar.SetImageList(m_pnlKeys.ImageList)
        imgOtherUser.Visible = Licence.CurrentApplication.AllowsEdit
    End Sub

    Private Sub frmEditConfig_Load(sender As Object, e As EventArgs) Handles Me.Load
        GUIUtilities.CheckFormAndScreen(Me)
    End Sub

    Private Sub UserChanged()
        rdoUser.LargeImage = Misc.AM.GetUserIcon(128, m_eUser)
        ' For m_eUser 0 the expression 1 - m_eUser gives 1, and for 1 it gives 0, so the picture
        ' and tooltip show the other user.
        imgOtherUser.Image = Misc.AM.GetUserIcon(128, 1 - m_eUser)
        ttMain.SetToolTip(imgOtherUser, Strings.Item("Config_ChangeUser", False).Replace("%0", Misc.AM.GetUserText(1 - m_eUser)))
    End Sub

    ''' <summary>
    ''' Clicking the other user's picture switches to that user and moves to the User level.
    ''' </summary>
    Private Sub imgOtherUser_Click(sender As Object, e As EventArgs) Handles imgOtherUser.Click
        SetUserTeacher(1 - m_eUser)
    End Sub
    ''' <summary>
    ''' Looks up an existing Config for a level without creating one. Document levels give Nothing
    ''' when there is no document. The User level gives the plain user's config while DocumentUser
    ''' is being edited, and otherwise the config of m_eUser.
    ''' </summary>
    Private Function GetCurrentConfig(eLevel As Config.Levels) As Config
        Select Case eLevel
            Case Config.Levels.System : Return Config.SystemConfig
            Case Config.Levels.ActivityUser, Config.Levels.ActivityBoth : Return Misc.AM.GetCurrentConfig(eLevel, m_objDocument, Users.Undefined)
            Case Config.Levels.DocumentUser : Return If(m_objDocument Is Nothing, Nothing, m_objDocument.UserSettings)
            Case Config.Levels.DocumentBoth : Return If(m_objDocument Is Nothing, Nothing, m_objDocument.BothSettings)
            Case Config.Levels.User : Return Config.User(If(m_eLevel = Config.Levels.DocumentUser, Users.User, m_eUser))
            Case Else : Return Nothing
        End Select
    End Function
    Friend Sub SetUserTeacher(eUser As Users)
        m_eUser = eUser
        UserChanged()
        SetLevel(Config.Levels.User, Nothing)
    End Sub
    ''' <summary>
    ''' Switches the edited layer and returns unchanged when the saving page's CheckSaveSettings
    ''' refuses. Otherwise it picks or creates the Config, rebuilds m_colConfig and the merged
    ''' views, replaces the introduction page, sets which sections are visible, and refreshes every
    ''' page. The Finally block clears m_bolFilling and resumes layout even if a step throws.
    ''' </summary>
    Friend Sub SetLevel(eLevel As Config.Levels, objConfig As Config)
        If Not m_pnlSave.CheckSaveSettings Then Exit Sub
        ' Index 0 is skipped because the introduction page is disposed and replaced below.
        If pnlSections.SelectedIndex > 0 Then m_colSectionPanels(pnlSections.SelectedIndex).OnHide()
        m_bolFilling = True
        SuspendLayout()
        ' The search position refers to controls on the old pages, so the next search starts again
        ' from the top.
        m_ctrCurrentSearch = Nothing
        Try
            m_eLevel = eLevel
            If objConfig Is Nothing Then
                objConfig = GetCurrentConfig(eLevel)
                ' A missing document settings object is created through the transaction, so its
                ' creation is stored or cancelled along with the dialog.
                If eLevel = Config.Levels.DocumentUser Then
                    If m_objDocument.UserSettings Is Nothing Then objConfig = m_objDocument.GetCreateUserSettings(m_objTransaction)
                ElseIf eLevel = Config.Levels.DocumentBoth Then
                    If m_objDocument.BothSettings Is Nothing Then objConfig = m_objDocument.GetCreateBothSettings(m_objTransaction)
                End If
            End If
            m_objConfig = objConfig
            pnlTop.Invalidate()
            'Set the level after the current.  Everything after it is ignored and the current level is hightlighted differently.
            Dim eBottom As Users = Users.User
            ' Editing a Both level, or the teacher's own config, makes Teacher the bottom, which
            ' keeps user-only levels out of the previous and subsequent views.
            If m_eLevel = Config.Levels.ActivityBoth OrElse m_eLevel = Config.Levels.DocumentBoth Then eBottom = Users.Teacher
            If m_eLevel = Config.Levels.User AndAlso objConfig Is Config.User(Users.Teacher) Then eBottom = Users.Teacher
            m_objExcludingApplied = New AppliedConfig
            m_objPreviousApplied = New AppliedConfig
            m_objSubsequentApplied = New AppliedConfig
            m_colConfig.Clear()
            ' Every other level goes into the excluding view; levels before the edited one go into
            ' the previous view, and later ones into the subsequent view after the edited Config.
            For eLoop As Config.Levels = Config.Levels.DocumentUser To Config.Levels.System
                If eLoop = m_eLevel Then
                    'We have a config at our level
                    m_colConfig.Add(m_objConfig)
                    m_objSubsequentApplied.AddConfigAtEnd(m_objConfig)
                Else
                    objConfig = GetCurrentConfig(eLoop)
                    ' A missing layer becomes an empty Config so positions in m_colConfig stay
                    ' aligned with the levels.
                    If objConfig Is Nothing Then objConfig = New Config
                    m_colConfig.Add(objConfig)
                    m_objExcludingApplied.AddConfigAtEnd(objConfig)
                    If eBottom = Users.User OrElse Not Config.LevelIsUserOnly(eLoop) Then
                        If eLoop < m_eLevel Then m_objPreviousApplied.AddConfigAtEnd(objConfig)
                        If eLoop >= m_eLevel Then m_objSubsequentApplied.AddConfigAtEnd(objConfig)
                    End If
                End If
            Next
            m_objApplied = New AppliedConfig(m_colConfig)
            'Refresh the introduction panel
            If m_colSectionPanels(0) IsNot Nothing Then
                m_colSectionPanels(0).Dispose()
                Me.Controls.Remove(m_colSectionPanels(0))
            End If
            Select Case m_eLevel
                Case Config.Levels.System
                    m_colSectionPanels(0) = AddPanel(New cfgIntroSystem)
                    rdoSystem.Checked = True
                Case Config.Levels.User
                    m_colSectionPanels(0) = AddPanel(New cfgIntroUser)
                    rdoUser.Checked = True
                Case Config.Levels.DocumentUser
                    m_colSectionPanels(0) = AddPanel(New cfgIntroDocument)
                    rdoDocumentUser.Checked = True
                Case Config.Levels.DocumentBoth
                    m_colSectionPanels(0) = AddPanel(New cfgIntroDocument)
                    rdoDocumentBoth.Checked = True
                Case Config.Levels.ActivityUser
                    m_colSectionPanels(0) = AddPanel(New cfgIntroActivity)
                    rdoActivityUser.Checked = True
                Case Config.Levels.ActivityBoth
                    m_colSectionPanels(0) = AddPanel(New cfgIntroActivity)
                    rdoActivityBoth.Checked = True
            End Select
            ' Save and Speech (indices 11 and 12) exist only at the User level; if one of them is
            ' showing at another level, the introduction is shown instead.
            If m_eLevel <> Config.Levels.User AndAlso (pnlSections.SelectedIndex = 12 OrElse pnlSections.SelectedIndex = 11) Then
                pnlSections.SelectedIndex = 0
            End If
            pnlSections.Controls(12).Visible = (m_eLevel = Config.Levels.User)
            pnlSections.Controls(11).Visible = (m_eLevel = Config.Levels.User)
            pnlSections.Controls(13).Visible = Advanced
            'Pass the starting transaction to the saving panel
            m_objTransaction.Edit(m_objConfig)
            'Refresh the panels
            For Each pnl In m_colSectionPanels
                ' Every entry is a page at this point, since index 0 was replaced above.
                pnl.OnLevelChanged()
            Next
            'Change the currently filled panel
            pnlSections_SelectedIndexChanged(Me, Nothing)
            'Now fill the information above the selections
            Select Case m_eLevel
                Case Config.Levels.System
                    m_strLevel = Strings.Item("Config_System", False)
                Case Config.Levels.DocumentBoth
                    m_strLevel = Strings.Item("Config_Document_Both", False)
                Case Config.Levels.DocumentUser
                    m_strLevel = Strings.Item("Config_Document_User", False)
                Case Config.Levels.ActivityBoth
                    m_strLevel = Strings.Item("Config_Activity_Both", False).Replace("%0", Activities.GetActivityText(False))
                Case Config.Levels.ActivityUser
                    m_strLevel = Strings.Item("Config_Activity_User", False).Replace("%0", Activities.GetActivityText(False))
                Case Config.Levels.User
                    m_strLevel = Strings.Item("Config_User", False).Replace("%0", Misc.AM.GetUserText(m_eUser))
                Case Else
                    m_strLevel = "?"
            End Select
            ' Shown above the sections; pages can also read the level name through m_strLevel.
            lblLevel.Text = Strings.Item("Config_DescriptionLeft", False).Trim & " " & m_strLevel
        Finally
            m_bolFilling = False
            ResumeLayout()
        End Try
    End Sub

    Private Function ModeText() As String
        If Advanced Then
            ModeText = Strings.Item("Config_Advanced", False)
        Else
            ModeText = Strings.Item("Config_Standard", False)
        End If
    End Function

    ''' <summary>
    ''' Leaves Palettes first, since Standard mode hides it. Turning Advanced off at a level from
    ''' ActivityUser upward drops to the User level, because Standard mode hides those buttons.
    ''' Otherwise SetLevel reloads the same layer so pages refill for the new mode.
    ''' </summary>
    Private Sub lblMode_Click(sender As Object, e As EventArgs) Handles lblMode.Click, btnChangeView.Click
        If Me.Section = Sections.Palettes Then Me.Section = Sections.Intro
        Advanced = Not Advanced
        RaiseEvent AdvancedChanged()
        If Not Advanced AndAlso m_eLevel >= Config.Levels.ActivityUser Then
            SetLevel(Config.Levels.User, Nothing)
        Else
            SetLevel(m_eLevel, m_objConfig)
        End If
        ApplyLevelVisibility()
        lblMode.Text = ModeText()
    End Sub

    ''' <summary>
    ''' The existing settings may be Nothing, in which case SetLevel creates them through the
    ''' transaction.
    ''' </summary>
    Private Sub rdoDocument_UserChecked(sender As Object, e As EventArgs) Handles rdoDocumentUser.UserChecked
        SetLevel(Config.Levels.DocumentUser, m_objDocument.UserSettings)
    End Sub

    Private Sub rdoActivityUser_UserChecked(sender As Object, e As EventArgs) Handles rdoActivityUser.UserChecked
        SetLevel(Config.Levels.ActivityUser, Nothing)
    End Sub

    Private Sub rdoActivityBoth_UserChecked(sender As Object, e As EventArgs) Handles rdoActivityBoth.UserChecked
        SetLevel(Config.Levels.ActivityBoth, Nothing)
    End Sub

    Private Sub rdoUser_UserChecked(sender As Object, e As EventArgs) Handles rdoUser.UserChecked
        SetLevel(Config.Levels.User, Nothing)
    End Sub

    Private Sub rdoSystem_UserChecked(sender As Object, e As EventArgs) Handles rdoSystem.UserChecked
        SetLevel(Config.Levels.System, Nothing)
    End Sub

    Private Sub rdoDocumentBoth_UserChecked(sender As Object, e As EventArgs) Handles rdoDocumentBoth.UserChecked
        SetLevel(Config.Levels.DocumentBoth, m_objDocument.BothSettings)
    End Sub

    ''' <summary>
    ''' The activity buttons appear only in Advanced mode and only when ActivityID is not
    ''' Guid.Empty. The top column widens from 300 to 540 pixels in Advanced mode to hold the extra
    ''' buttons.
    ''' </summary>
    Friend Sub ApplyLevelVisibility()
        rdoSystem.Visible = Advanced
        ctrSystemSeparator.Visible = Advanced
        rdoActivityBoth.Visible = Advanced AndAlso Not Activities.ActivityID.Equals(Guid.Empty)
        ctrActivitySeparator1.Visible = Advanced AndAlso Not Activities.ActivityID.Equals(Guid.Empty)
        rdoActivityUser.Visible = Advanced AndAlso Not Activities.ActivityID.Equals(Guid.Empty)
        ctrActivitySeparator2.Visible = Advanced AndAlso Not Activities.ActivityID.Equals(Guid.Empty)
        If Advanced Then
            pnlTopOuter.ColumnStyles(1).Width = 540
        Else
            pnlTopOuter.ColumnStyles(1).Width = 300
        End If
        If Advanced Then GenerateActivityIcons()
        ' Palettes (index 13) is hidden in Standard mode, so the introduction is shown instead.
        If Not Advanced And pnlSections.SelectedIndex = 13 Then
            pnlSections.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Draws each icon once: the activity's icon, or the logo when there is none, scaled to 64 by
    ''' 64, with a 32 by 32 badge in the top-left corner. ActivityUser gets a user badge and
    ''' ActivityBoth a wheel. The check on rdoActivityUser.Image stops later calls from redrawing.
    ''' </summary>
    Private Sub GenerateActivityIcons()
        If rdoActivityUser.Image Is Nothing Then
            Dim bmp As New Bitmap(64, 64)
            Dim img As Image = Activities.GetActivityIcon(128)
            If img Is Nothing Then img = My.Resources.AM.logo200
            Using gr As Graphics = Graphics.FromImage(bmp)
                gr.DrawImage(img, New RectangleF(0, 0, 64, 64))
                gr.DrawImage(My.Resources.AM.User_User, New RectangleF(0, 0, 32, 32))
            End Using
            rdoActivityUser.Image = bmp
            rdoActivityUser.LargeImage = bmp
            bmp = New Bitmap(64, 64)
            Using gr As Graphics = Graphics.FromImage(bmp)
                gr.DrawImage(img, New RectangleF(0, 0, 64, 64))
                gr.DrawImage(My.Resources.AM.ConfigWheel, New RectangleF(0, 0, 32, 32))
            End Using
            rdoActivityBoth.Image = bmp
            rdoActivityBoth.LargeImage = bmp
        End If
    End Sub

    ''' <summary>
    ''' Each page is translated, linked back to this form, docked to fill and added hidden;
    ''' SelectedIndexChanged later shows one page at a time. A page with exactly one child control
    ''' has that child made visible.
    ''' </summary>
    Private Function AddPanel(pnl As ConfigPage) As ConfigPage
        'translate the form labels
        Strings.Translate(pnl, ttMain)
        pnl.Form = Me
        Controls.Add(pnl)
        pnl.Visible = False
        pnl.Dock = DockStyle.Fill
        pnl.BringToFront()
        If pnl.Controls.Count = 1 Then
            Dim objControl As Control = pnl.Controls(0)
            objControl.Visible = True
        End If
        AddPanel = pnl
    End Function

    ''' <summary>
    ''' Calls OnHide on the page that was showing, then OnDisplay on the chosen page before making
    ''' it visible, so it is filled from the current layer when it appears; all other pages are
    ''' hidden.
    ''' </summary>
    Private Sub pnlSections_SelectedIndexChanged(sender As Object, e As EventArgs) Handles pnlSections.SelectedIndexChanged
        If m_intShownSection >= 0 AndAlso m_intShownSection <> pnlSections.SelectedIndex Then m_colSectionPanels(m_intShownSection).OnHide()
        m_intShownSection = pnlSections.SelectedIndex
        For intLoop As Integer = 0 To m_colSectionPanels.Count - 1
            Dim pnl As ConfigPage = m_colSectionPanels(intLoop)
            If intLoop = pnlSections.SelectedIndex Then
                pnl.Dock = DockStyle.Fill
                pnl.OnDisplay()
                pnl.Visible = True
                pnl.Focus()
            Else
                pnl.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Casts between Sections and the list index, which relies on pages being added in enum order.
    ''' </summary>
    Friend Property Section As Sections
        Get
            Return pnlSections.SelectedIndex
        End Get
        Set(value As Sections)
            pnlSections.SelectedIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the m_colConfig entries whose index is below the numeric value of m_eLevel; for
    ''' m_eLevel 3, entries 0 to 2 are checked, and a key set in any of them counts as overridden.
    ''' </summary>
    Friend Function SettingOverridden(strKey As String) As Boolean
        For intLoop As Integer = 0 To m_eLevel - 1
            If m_colConfig(intLoop).HasValue(strKey) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' The state comes from the edited layer, the override from the earlier layers as a nullable,
    ''' and the default from all other layers, with bolDefault as the final fallback.
    ''' ExplicitOffMode is on when strExplicitKey is set true in the edited layer. With
    ''' bolAutoEvent, the key is stored in Tag for AutoThreeCheck; comparing Tag first stops the
    ''' handler being added again on later refills.
    ''' </summary>
    Private Sub FillThreeCheck(ctrCheckbox As ThreeCheck, strKey As String, Optional bolDefault As Boolean = False, Optional bolAutoEvent As Boolean = False, Optional strExplicitKey As String = "")
        'Fill three check boxes - those above the top are explicitly off rather than overridden
        ctrCheckbox.State = m_objConfig.ReadBoolean(strKey)
        ctrCheckbox.OverrideState = m_objPreviousApplied.ReadBooleanAsNullable(strKey)
        ctrCheckbox.DefaultState = m_objExcludingApplied.ReadBoolean(strKey, bolDefault)
        ctrCheckbox.ExplicitOffMode = (strExplicitKey <> "") AndAlso (m_objConfig.ReadBoolean(strExplicitKey) = TriState.True)
        If bolAutoEvent And CStr(ctrCheckbox.Tag) <> strKey Then
            ctrCheckbox.Tag = strKey
            AddHandler ctrCheckbox.UserChangedState, AddressOf AutoThreeCheck
        End If
    End Sub
    ''' <summary>
    ''' The default comes from all other layers, and the value from the edited layer, with
    ''' Integer.MinValue reaching the combo when the key is unset. The combo is locked when an
    ''' earlier layer sets the key.
    ''' </summary>
    Private Sub FillConfigCombo(ctrCombo As ConfigCombo, strKey As String, eSysDefault As Integer)
        ctrCombo.DefaultValue = m_objExcludingApplied.ReadInteger(strKey, eSysDefault)
        ctrCombo.Value = m_objConfig.ReadInteger(strKey, Integer.MinValue)
        ctrCombo.Locked = SettingOverridden(strKey)
    End Sub
    ''' <summary>
    ''' Writes the box's new state to the edited layer under the key held in Tag, then records the
    ''' change.
    ''' </summary>
    Private Sub AutoThreeCheck(sender As Object, e As EventArgs)
        Dim ctrThree As ThreeCheck = CType(sender, ThreeCheck)
        Dim strKey As String = CStr(ctrThree.Tag)
        m_objConfig.WriteBooleanAsTriState(strKey, ctrThree.State)
        WrittenToCurrent()
    End Sub
    ''' <summary>
    ''' At the DocumentUser level, disables the control and shows an info picture whose tooltip
    ''' explains the restriction.
    ''' </summary>
    Private Sub ApplyDocumentBothOnly(ctr As Control, ctrInfo As PictureBox)
        If m_eLevel = Config.Levels.DocumentUser Then
            ctr.Enabled = False
            ctrInfo.Visible = True
            ttMain.SetToolTip(ctrInfo, Strings.Item("Config_Document_Both_Only", False))
        Else
            ctr.Enabled = True
            ctrInfo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Called after writes to the edited layer; Contains keeps each Config listed once. Writes at
    ''' either document level clear DocumentNotChanged, which starts out true.
    ''' </summary>
    Friend Sub WrittenToCurrent()
        If Not m_colChanged.Contains(m_objConfig) Then m_colChanged.Add(m_objConfig)
        If m_eLevel = Config.Levels.DocumentBoth Or m_eLevel = Config.Levels.DocumentUser Then m_objTransaction.DocumentNotChanged = False
    End Sub
    ''' <summary>
    ''' Last control or tree node whose prompts were sent, so the hover only changes when the thing
    ''' under the mouse changes.
    ''' </summary>
    Private m_ctrPromptDisplayed As Object = Nothing
    ''' <summary>
    ''' Each tick finds the control under the mouse and sends its prompts to Engine.SetHover; when
    ''' the form loses focus, an empty list clears the hover once. Shape buttons prompt for their
    ''' shape and tree views for the node under the cursor. Other controls use strings named
    ''' ConfigPrompt_ plus their Tag, adding _2 and, for three-state boxes, _On and _Off variants
    ''' when they exist.
    ''' </summary>
    Private Sub tmrPrompt_Tick(sender As Object, e As EventArgs) Handles tmrPrompt.Tick
        Dim colPrompts As List(Of w.Prompt) = New List(Of w.Prompt)
        If Not Me.ContainsFocus Then
            If m_ctrPromptDisplayed IsNot Nothing Then
                Engine.SetHover(colPrompts)
                m_ctrPromptDisplayed = Nothing
            End If
        Else
            Dim ctr As Control = frmMain.YoungestChildUnderMouse(Me)
            If ctr IsNot m_ctrPromptDisplayed Then
                ' A child of an action selector is treated as the selector, so its tree nodes can
                ' be looked up.
                If ctr IsNot Nothing AndAlso ctr.Parent IsNot Nothing AndAlso TypeOf ctr.Parent Is ctrActionSelect Then ctr = ctr.Parent
                If TypeOf ctr Is cfgShapes.ctrShape Then
                    'Shape selection in the cfgShape control
                    Dim wsU As w.Shapes = CType(ctr, cfgShapes.ctrShape).WhichShape
                    If wsU < 1024 Then
                        colPrompts.Add(New Config.Action(wsU, False).GetPrompt)
                    End If
                ElseIf TypeOf ctr Is ctrActionSelect Then
                    Dim ctrAction As ctrActionSelect = CType(ctr, ctrActionSelect)
                    Dim ndeP As TreeNode = ctrAction.GetNodeAt(ctrAction.PointToClient(Cursor.Position))
                    ' The node, not the control, is tracked here, so moving within the same node
                    ' sends nothing new.
                    If m_ctrPromptDisplayed IsNot ndeP Then
                        m_ctrPromptDisplayed = ndeP
                        If ndeP IsNot Nothing AndAlso ndeP.Tag IsNot Nothing Then
                            Dim cActN As Config.Action = CType(ndeP.Tag, Config.Action)
                            colPrompts.Add(cActN.GetPrompt)
                        End If
                    Else
                        Exit Sub
                    End If
                ElseIf TypeOf ctr Is TreeView Then
                    Dim ndeP As TreeNode = CType(ctr, TreeView).GetNodeAt(ctr.PointToClient(Cursor.Position))
                    If m_ctrPromptDisplayed IsNot ndeP Then
                        m_ctrPromptDisplayed = ndeP
                        If ndeP IsNot Nothing Then
                            ' Nodes in plain tree views hold a frmMain.Verbs in their Tag.
                            Dim cAct As New Config.Action(CType(ndeP.Tag, frmMain.Verbs))
                            colPrompts.Add(cAct.GetPrompt)
                        End If
                    Else
                        Exit Sub
                    End If
                ElseIf ctr Is Nothing OrElse ctr.Tag Is Nothing OrElse Not TypeOf ctr.Tag Is String OrElse CStr(ctr.Tag) = "" Then
                    m_ctrPromptDisplayed = Nothing
                Else
                    'We now have a control with a tag - find the prompt, and display it
                    m_ctrPromptDisplayed = ctr
                    Dim strID As String = "ConfigPrompt_" & ctr.Tag.ToString
                    If Strings.Exists(strID) Then colPrompts.Add(New w.Prompt(w.ShapeVerbs.Info, strID))
                    If Strings.Exists(strID & "_2") Then colPrompts.Add(New w.Prompt(w.ShapeVerbs.Info, strID & "_2"))
                    If TypeOf ctr Is ThreeCheck Then
                        If Strings.Exists(strID & "_On") Then colPrompts.Add(New w.Prompt(w.ShapeVerbs.Info, strID & "_On"))
                        If Strings.Exists(strID & "_Off") Then colPrompts.Add(New w.Prompt(w.ShapeVerbs.Info, strID & "_Off"))
                    End If
                End If
                Engine.SetHover(colPrompts)
            End If
        End If
    End Sub
    Private m_strLastSearchText As String = ""
    ''' <summary>
    ''' Control of the last match; the next search continues after it.
    ''' </summary>
    Private m_ctrCurrentSearch As Control
    ''' <summary>
    ''' Borderless window placed over a matched control and faded by AnimationLinear; reused for
    ''' every search and disposed by EditConfig.
    ''' </summary>
    Private ReadOnly m_frmHightlight As New HighlightForm
    ''' <summary>
    ''' A normal form with a clear background
    ''' </summary>
    ''' <remarks></remarks>
    Private Class HighlightForm
        Inherits System.Windows.Forms.Form
        Implements ILinearAnimated
        Implements IAnimationNotifyComplete
        ''' <summary>
        ''' Starts fully transparent, without a border, taskbar entry or selectability; the
        ''' animation sets its opacity through VariableValue.
        ''' </summary>
        Sub New()
            FormBorderStyle = Windows.Forms.FormBorderStyle.None
            ShowInTaskbar = False
            ControlBox = False
            BackColor = Color.LightGreen
            SetStyle(ControlStyles.Selectable, False)
            Me.Opacity = 0
        End Sub
        Public Sub Display()
            ' SW_SHOWNOACTIVATE shows the highlight without taking focus from the search box.
            ' Without user32 (other systems) Show does so, as ShowWithoutActivation asks.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Show() : Return
            ShowWindow(Me.Handle, SW_SHOWNOACTIVATE)
        End Sub
        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property
        Private Const SW_SHOWNOACTIVATE As Integer = 4
        <System.Runtime.InteropServices.DllImport("user32.dll")> _
        Private Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
        End Function
        ''' <summary>
        ''' Hides the highlight when the animation reports it has finished.
        ''' </summary>
        Public Sub Complete() Implements IAnimationNotifyComplete.Complete
            Me.Hide()
        End Sub

        ''' <summary>
        ''' Maps Opacity from 0–1 onto 0–100 for the animation; an opacity of 0.8 reads as 80, and
        ''' writing 80 sets 0.8.
        ''' </summary>
        Public Property VariableValue() As Integer Implements ILinearAnimated.VariableValue
            Get
                Return CInt(Me.Opacity * 100)
            End Get
            Set(ByVal value As Integer)
                Me.Opacity = value / 100
            End Set
        End Property

        ''' <summary>
        ''' A click hides the highlight early.
        ''' </summary>
        Private Sub HighlightForm_Click(sender As Object, e As EventArgs) Handles Me.Click
            Me.Hide()
        End Sub
    End Class

    ''' <summary>
    ''' Disabling the timer first makes the search run once per pause in typing.
    ''' </summary>
    Private Sub tmrSearch_Tick(sender As Object, e As EventArgs) Handles tmrSearch.Tick
        tmrSearch.Enabled = False
        Search()
    End Sub
    ''' <summary>
    ''' Returning True for every key and character keeps Enter, Escape and Tab in the text box, so
    ''' KeyDown sees them instead of the dialog's own key processing.
    ''' </summary>
    Public Class TextBoxAllKeys
        Inherits TextBox
        Protected Overrides Function IsInputChar(charCode As Char) As Boolean
            Return True
        End Function
        Protected Overrides Function IsInputKey(keyData As Windows.Forms.Keys) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Enter searches at once, or is swallowed when the box is empty. Escape clears the text first,
    ''' and cancels the dialog only when the box is already empty.
    ''' </summary>
    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        Select Case e.KeyCode
            Case Keys.Return
                tmrSearch.Enabled = False
                e.Handled = True
                e.SuppressKeyPress = True
                If txtSearch.TextLength <= 0 Then
                    'Ignore ENTER
                Else
                    Search()
                End If
            Case Keys.Escape
                If txtSearch.TextLength > 0 Then
                    txtSearch.Clear()
                Else
                    '...pressing escape will cancel the form. 
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Turning the timer off and on restarts its interval, so the search waits until typing stops;
    ''' empty text leaves it off.
    ''' </summary>
    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        tmrSearch.Enabled = False
        If txtSearch.TextLength > 0 Then tmrSearch.Enabled = True
    End Sub
    ''' <summary>
    ''' Walks the visible sections in order, searching each page's controls depth first for the
    ''' first control after the last match whose text, tooltip or combo item contains the
    ''' lower-cased text. It then selects that section and flashes the control. Example: typing "ab"
    ''' and pressing Enter twice finds the first and then the second match. Text shorter than last
    ''' time restarts from the top.
    ''' </summary>
    Private Sub Search()
        If txtSearch.TextLength = 0 Then
            m_ctrCurrentSearch = Nothing
            Exit Sub
        End If
        If txtSearch.TextLength < m_strLastSearchText.Length Then m_ctrCurrentSearch = Nothing
        m_strLastSearchText = txtSearch.Text.ToLower
        Dim bolSearchAfter As Boolean
        If m_ctrCurrentSearch Is Nothing Then bolSearchAfter = True
        For intSection As Sections = 0 To m_colSectionPanels.Count - 1
            If pnlSections.Controls(CInt(intSection)).Visible Then
                For Each ctr As Control In m_colSectionPanels(intSection).Controls
                    Dim ctrMatch As Control = ControlMatchesSearch(ctr, bolSearchAfter)
                    If ctrMatch IsNot Nothing Then
                        pnlSections.SelectedIndex = intSection
                        m_ctrCurrentSearch = ctrMatch
                        'Show highlight
                        Dim rctBounds As New Rectangle(ctrMatch.PointToScreen(Point.Empty), ctrMatch.Size)
                        m_frmHightlight.Owner = Me
                        m_frmHightlight.Display()
                        m_frmHightlight.SetBounds(rctBounds.X, rctBounds.Y, rctBounds.Width, rctBounds.Height)
                        'Animate the highlight
                        AnimationLinear.CreateStart(m_frmHightlight, 80, 2, 1)
                        Exit Sub
                    End If
                Next
            End If
        Next
        'Now if we had not reached the current matching field wrap around
        If m_ctrCurrentSearch IsNot Nothing Then
            m_ctrCurrentSearch = Nothing
            Search()
        Else
            Beep()
            m_ctrCurrentSearch = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Depth first. A control is tested only once bolReachedCurrent is set, and the current match
    ''' sets the flag only after its own test, so the search resumes with its children and the
    ''' controls after it. ByRef carries the flag across siblings and sections.
    ''' </summary>
    Private Function ControlMatchesSearch(ctr As Control, ByRef bolReachedCurrent As Boolean) As Control
        'Set bolReachedCurrent if we are passed the current one, then look at subsequent ones
        If bolReachedCurrent Then
            If ctr.Text.ToLower.Contains(m_strLastSearchText) Then Return ctr
            If ttMain.GetToolTip(ctr).ToLower.Contains(m_strLastSearchText) Then Return ctr
            If TypeOf ctr Is ComboBox AndAlso CType(ctr, ComboBox).Items.OfType(Of String).Any(Function(X) X.ToLower.Contains(m_strLastSearchText)) Then Return ctr
        End If
        'If we have reachd our current control, then we reach control in the next loop through
        If ctr Is m_ctrCurrentSearch Then bolReachedCurrent = True
        'Search children
        For Each ctrChild As Control In ctr.Controls
            Dim ctrMatch As Control = ControlMatchesSearch(ctrChild, bolReachedCurrent)
            If ctrMatch IsNot Nothing Then Return ctrMatch
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The shown page is hidden before the saving page's check, which can keep the dialog open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If pnlSections.SelectedIndex >= 0 Then m_colSectionPanels(pnlSections.SelectedIndex).OnHide()
        If Not m_pnlSave.CheckSaveSettings Then Exit Sub
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Closes with OK so EditConfig saves first and then selects this palette document.
    ''' </summary>
    Friend Sub CloseAndEditPalette(objPalette As Document)
        m_objOpenPaletteOnExit = objPalette
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Lets pages have the keys page fill its action image list, which the toolbar page also uses.
    ''' </summary>
    Friend Sub EnsureActionImageListFilled()
        m_pnlKeys.EnsureFilled()
    End Sub
End Class
