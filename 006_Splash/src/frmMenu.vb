' Runs the start menu: the constructor measures screen DPI, creates the shared application object,
' checks the licence, builds the first page and decides how to start from the command line or
' system config, then applies pending config deltas. The Load handler opens any start-up file,
' activity or resource, or else runs the update check. Pages of StartItems are shown as
' StartButtons in pnlStartButtons, and m_colHistory records the pages walked through for the Up
' button and the depth-based background colour. A timer drains a queue of delayed calls and does
' housekeeping. While m_bolEditOpen is set, clicks select buttons; otherwise a click disables the
' other buttons and starts the item once its selection completes.
Imports System.IO

Partial Public Class frmMenu
    Inherits FloatingHint.ContainerForm
    Implements ILinearAnimated, IAnimationNotifyComplete

    ''' <summary>
    ''' True while the constructor fills the form, so pnlStartButtons_Resize skips layout until the
    ''' controls and first page exist.
    ''' </summary>
    Private m_bolFilling As Boolean = False

    ''' <summary>
    ''' m_objRootPage is the page Home returns to; the teacher root is built on first use in
    ''' TeacherSelected and then reused.
    ''' </summary>
    Private m_objRootPage As StartRoot, m_objTeacherRoot As StartRoot = Nothing, m_objPage As StartPage
    ''' <summary>
    ''' A non-Nothing m_objPlacing means placing mode: only page buttons stay usable, NoEditPanel is
    ''' True, and leaving the root asks the user to confirm abandoning it.
    ''' </summary>
    Private m_bolChanged As Boolean = False, m_objPlacing As StartItem = Nothing, m_colPlacingHistory As List(Of StartPage)
    ''' <summary>
    ''' These initial targets are set in the constructor and consumed in frmMenu_Load in the order
    ''' file, activity, resource.
    ''' </summary>
    Private m_bolStartedHidden As Boolean, m_strInitialFile As String = "", m_idInitialActivity As Guid = Guid.Empty
    ''' <summary>
    ''' Actions queued here run on the next tmrTick tick; m_bolDelayedDeselect defers a deselect to
    ''' that tick.
    ''' </summary>
    Private m_idInitialResource As Guid = Guid.Empty, m_bolDelayedDeselect As Boolean, m_colDelayedCalls As New List(Of System.Action)
    ''' <summary>
    ''' m_colHistory's last entry is always the page on show; its count sets the background colour
    ''' and decides whether Up goes back a page or to user selection.
    ''' </summary>
    Private m_bolDoneUpdateCheckResult As Boolean = False, m_colHistory As New List(Of StartPage), m_bolAutoPage As Boolean = False

    ''' <summary>
    ''' Indexed by page depth (history count minus one); any depth past the end uses the last
    ''' colour, White.
    ''' </summary>
    Private ReadOnly m_colBackgroundColours As Color() = New Color() {Color.FromArgb(225, 240, 255), Color.FromArgb(225, 255, 225), Color.FromArgb(245, 255, 225), Color.FromArgb(255, 245, 225), Color.FromArgb(255, 225, 225), Color.FromArgb(255, 225, 255), Color.White}

    Private m_objStartItem As StartItem, m_rctEditToggleButton As Rectangle, m_rctEditCloseButton As Rectangle, m_bolToggleEditHover As Boolean = False
    Private m_bolCloseEditHover As Boolean = False, m_bolEditOpen As Boolean = False, m_bolEditHidden As Boolean = False
    ''' <summary>
    ''' Lower bound on button size in pnlStartButtons_Resize; buttons never shrink below this even
    ''' if they no longer fit.
    ''' </summary>
    Private Const SLIDESTEP As Integer = 64
    Private m_bolHiddenMessageGiven As Boolean = False

    Private m_eTopSection As TopSections = TopSections.Info, m_imgPreview As Image = Nothing, m_bolPreviewFailed As Boolean = False
    Private m_colSoftware As List(Of ExternalSoftware), m_tmSoftware As Date

    ''' <summary>
    ''' Index of the selected button in pnlStartButtons, or -1 for none; Enter in edit mode opens
    ''' it.
    ''' </summary>
    Private m_intSelected As Integer = -1
    Private ReadOnly m_colDeleted As New List(Of StartItem)
    Private pnlNavigate As DBPanel
    Private IsChoosingStartDocument As Boolean = False

    Public Sub New()
        MyBase.New()
        ' DPI is read from this form's graphics before InitializeComponent, so later layout can
        ' scale by it.
        Using objGraphics As Graphics = Me.CreateGraphics()
            GUIUtilities.SystemDPI = CInt(objGraphics.DpiX)
            ' At 144 DPI this gives 144 / 96 = 1.5, the factor used to scale fixed pixel sizes.
            GUIUtilities.SystemDPIRelative = CSng(GUIUtilities.SystemDPI / 96)
        End Using
        ' Misc.AM must exist before DisplayPage, which reads Misc.AM.CurrentConfig and
        ' Misc.AM.User.
        Misc.AM = New AMApplication(Me)
        Call Licence.Test()
        Misc.AM.Speech = New Speech2()
        ' Resize events raised while the designer controls and first page are built are ignored;
        ' Load calls pnlStartButtons_Resize once filling is done.
        m_bolFilling = True
        InitializeComponent()

        CreateNavigate()

        ' Every start begins at the user selection page; a configured start user replaces it later
        ' through SelectStartupUser.
        m_objRootPage = StartUserSelection.GetUserSelection(True)

        DisplayPage(m_objRootPage)
        InitialiseTopEdit()
        InitialiseEditInserts()
        pnlStart.Dock = DockStyle.Fill : pnlUsers.Dock = DockStyle.Fill : pnlChooseStart.Dock = DockStyle.Fill

        PopulateResourceTree()

        pnlAgeLine.Visible = Server.Language2 <> "sv"
        m_bolFilling = False

        ' The help menu goes just before the last top-level menu item.
        mnuTop.Items.Insert(mnuTop.Items.Count - 1, Menus.CreateHelpMenu())

        If Licence.CurrentLevel >= LicenceBlock.Levels.PowerUser Then
            Menus.PopulateSupportMenu(mnuSupport)
            mnuSupport.Visible = True
        End If

        ' look for command parameter
        Dim astrArgs As String() = Environment.GetCommandLineArgs()
        ' Element 0 is the program path, so only the first real argument is treated as a file to
        ' open.
        If astrArgs.Length > 1 Then
            m_strInitialFile = astrArgs(1)
            'check it exists straight away
            Try
                ' A missing or unreadable path is dropped, so start-up falls through to the
                ' configured start type.
                If Not IO.File.Exists(m_strInitialFile) Then m_strInitialFile = ""
            Catch ex As Exception
                Misc.LogSubError("Error checking initial file: " & ex.Message, False, False)
                m_strInitialFile = ""
            End Try
        End If

        ' A command-line file takes precedence over any configured start type and hides the menu.
        If m_strInitialFile <> "" Then
            ' initial file to open
            m_bolStartedHidden = True
        ElseIf Config.SystemConfig.HasValue("Start_Type") Then
            Dim eType As Config.StartTypes = CType(Config.SystemConfig.ReadInteger("Start_Type", 0), Config.StartTypes)
            Select Case eType
                ' ChooseUser does nothing, leaving the user selection page showing.
                Case Config.StartTypes.ChooseUser
                Case Config.StartTypes.UserMenu
                    SelectStartupUser()
                Case Config.StartTypes.Document
                    SelectStartupUser()
                    ' Start_Document holds either a GUID of an activity or resource, or a file
                    ' path.
                    Dim strID As String = Config.SystemConfig.ReadString("Start_Document")
                    If strID = "" Then Exit Select
                    Try
                        ' The Guid constructor throws on text that is not a GUID, and the outer
                        ' Catch then tries the text as a file path.
                        Dim ID As New Guid(strID)
                        Activities.EnsureAllActivitiesLoaded()
                        ' Activities are checked first, so an ID that is both an activity and a
                        ' worksheet opens as the activity.
                        If Config.ActivityExists(ID, True) Then
                            m_idInitialActivity = ID
                        ElseIf Misc.AM.CombinedResources.Worksheets.ContainsKey(ID) Then
                            m_idInitialResource = ID
                        Else
                            Misc.LogSubError("Start-up ID could not be found as activity or resource: " & strID, False, False)
                        End If
                    Catch
                        Try
                            If File.Exists(strID) Then
                                m_strInitialFile = strID
                            Else
                                Misc.LogSubError("Either start-up document could not be interpreted, or the file no longer exists: " & strID, False, False)
                            End If
                        Catch
                            Misc.LogSubError("Start-up document could not be interpreted: " & strID, False, False)
                        End Try
                    End Try
                Case Else
                    Misc.LogSubError("Unexpected.type: " & Config.SystemConfig.ReadString("Start_Type"), False, False)
            End Select
        End If

        If m_bolStartedHidden Then
            ' Started hidden, the form sits far off-screen and out of the taskbar so the document
            ' screen shows alone; Unhide reverses this.
            Me.WindowState = FormWindowState.Normal : Me.StartPosition = FormStartPosition.Manual
            Me.Left = -20000 : Me.ShowInTaskbar = False
        End If

        Try
            ' Deltas run only when the stored applied version is below the running version, so
            ' each upgrade applies them once.
            If Config.SystemConfig.ReadSingle("Delta_Applied") < SoftwareVersion.Version Then
                Try
                    Misc.AM.LogPermanent.WriteLine("Applying deltas from: " & Config.SystemConfig.ReadSingle("Delta_Applied").ToString & " >> " & SoftwareVersion.Version.ToString)
                    Call Config.Delta.ApplyDeltas(Misc.AM.InternalFolder & System.IO.Path.DirectorySeparatorChar & "deltas")
                    Misc.AM.CleanUpdate()
                Catch ex As Exception
                    Misc.LogSubError(ex, False, False, False)
                End Try
                Config.SystemConfig.Write("Delta_Applied", SoftwareVersion.Version) 'Write even if error occurred, to prevent infinite crash loop
                Misc.AM.SaveSystemConfig()
                ' User configs are saved along with the system config after the delta run.
                Misc.AM.SaveUserConfigs(False)
            End If
        Catch ex As Exception
            Misc.AM.LogPermanent.WriteLine("Failed config delta update: " & ex.ToString)
            MsgBox("Configuration update failed: " & ex.Message)
        End Try
    End Sub

    Private Sub frmMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Strings.Translate(Me, ttMain)
        ' Row 1 is 24 pixels at 96 DPI, scaled by the DPI ratio, e.g. 36 at 144 DPI.
        pnlStart.RowStyles(1).Height = 24.0F * GUIUtilities.SystemDPIRelative
        ' m_bolFilling is now False, so this call actually sizes the buttons built in the
        ' constructor.
        Call pnlStartButtons_Resize(Me, Nothing)
        ' Windows XP and earlier report a major version of 5 or lower.
        If Environment.OSVersion.Version.Major <= 5 Then Me.Icon = My.Resources.AM.green32ps
        Call Me.ReflectUserSettings()

        AddHandler Engine.AvailableActivitiesChanged, AddressOf AvailableActivitiesChanged
        AddHandler Engine.LicencesChanged, AddressOf LicencesChanged

        Try
            ' The update check only runs when nothing is opened at start-up.
            If m_strInitialFile <> "" Then
                Misc.AM.ShowMainScreen(Document.FromFile(m_strInitialFile, False), True)
            ElseIf Not Misc.IsEmpty(m_idInitialActivity) Then
                Dim objDocument As New Document(False) With {.ActivityID = m_idInitialActivity}
                Misc.AM.ShowMainScreen(objDocument, True)
            ElseIf Not Misc.IsEmpty(m_idInitialResource) Then
                Dim objDocument As Document = Document.FromWorksheetIndex(Misc.AM.CombinedResources.Worksheets(m_idInitialResource))
                Misc.AM.ShowMainScreen(objDocument, True)
            Else
                Try
                    frmUpdate.StartupCheck()
                Catch ex As Exception
                    Misc.LogSubError(ex, False, False, False)
                End Try
            End If
        Catch ue As UserException
            MsgBox(Strings.Translate(ue.Message))
            Unhide()
        Catch ex As Exception
            Unhide()
            frmErrorReport.ReportErrorOnce(frmErrorReport.OnceErrorContexts.Startup, ex)
        End Try
        SetWindowTitle()
    End Sub

    Private Sub Unhide()
        ' Acts once; after that the form stays maximised and in the taskbar.
        If m_bolStartedHidden Then
            m_bolStartedHidden = False
            Me.Left = 0 : Me.WindowState = FormWindowState.Maximized : Me.ShowInTaskbar = True
        End If
    End Sub

    ''' <summary>
    ''' Called when returning to the menu: clears the current document, restores the user of the
    ''' root page and redraws the current page, not the root.
    ''' </summary>
    Public Sub Redisplay()
        Call Unhide()
        Misc.AM.CurrentDocument = Nothing
        Misc.AM.User = m_objRootPage.User
        pnlContentTypes.SelectedIndex = -1
        Call ChangeTopPanel()
        Call ResetStart()
        Misc.AM.CurrentPageIndex = 0
        Call DisplayPage(m_objPage)
        MyBase.Show()
        Call ReflectUserSettings()
    End Sub

    Private Sub frmMenu_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Misc.AM.CloseApplication()
    End Sub

    Private Sub frmMenu_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Pending menu edits are saved before the form closes, which then closes the application.
        Me.SaveChanges()
    End Sub

    Public ReadOnly Property StartedHidden() As Boolean
        Get
            Return m_bolStartedHidden
        End Get
    End Property

    Private Sub ReflectUserSettings()
        ' The teacher always sees the menu even when Hide_Menu is set for the current config.
        mnuTop.Visible = Not Misc.AM.CurrentConfig.ReadBoolean("Hide_Menu", False) OrElse Misc.AM.User = Users.Teacher
    End Sub

    Private Sub SelectStartupUser()
        ' Start_User is used only if it names a known user; otherwise Current_User is tried, and
        ' if neither is known nothing is selected.
        Dim strUser As String = Config.SystemConfig.ReadString("Start_User")
        If strUser <> "" AndAlso Not Misc.AM.Usernames.Contains(strUser) Then strUser = ""
        If strUser = "" Then strUser = Config.SystemConfig.ReadString("Current_User")
        If Misc.AM.Usernames.Contains(strUser) Then
            Misc.AM.SelectUser(Misc.AM.Usernames.IndexOf(strUser))
            Call UserSelected()
        End If
    End Sub

    Private Sub GetPageForCurrentUser()
        ' The default page is created once and stored, so later calls reuse that same object.
        If Config.User(0).Start Is Nothing Then
            m_objRootPage = CType(StartRoot.GetDefaultUserPage(Misc.AM.UserIndex), StartRoot)
            Config.User(0).Start = m_objRootPage
        Else
            m_objRootPage = Config.User(0).Start
            ' Edit hiding is only applied when the edit panel is not already open.
            If Misc.AM.CurrentConfig.ReadBoolean("Intro_Edit_Hidden", False) AndAlso Not m_bolEditOpen Then
                m_bolEditHidden = True : m_bolHiddenMessageGiven = True
            End If

            Call pnlTop_Resize(Me, Nothing)
        End If
    End Sub

    Private Sub LicencesChanged()
        ' Only rebuilt while user selection is the root, so a changed licence can change the
        ' offered profiles.
        If TypeOf (m_objRootPage) Is StartUserSelection Then
            m_objRootPage = StartUserSelection.GetUserSelection(True)
            DisplayRootPage()
        End If
    End Sub

    Public Sub DisplayRootPage()
        m_colHistory.Clear()
        ' The first two location controls are kept; the per-page ones after them are removed and
        ' disposed before the root is shown.
        While pnlLocation.Controls.Count > 2
            Dim objLast As Control = pnlLocation.Controls(pnlLocation.Controls.Count - 1)
            pnlLocation.Controls.RemoveAt(pnlLocation.Controls.Count - 1)
            objLast.Dispose()
        End While
        DisplayPage(m_objRootPage)
    End Sub

    Friend Sub RequestDelayedCall(ByVal fn As System.Action)
        m_colDelayedCalls.Add(fn)
    End Sub

    Private Sub tmrTick_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTick.Tick
        ' The queue is swapped for a new list before running, so calls queued by these actions run
        ' on the next tick instead of altering the list being looped over.
        If m_colDelayedCalls.Count > 0 Then
            Dim colQueue As List(Of System.Action) = m_colDelayedCalls
            m_colDelayedCalls = New List(Of System.Action)
            For Each fn In colQueue : fn() : Next
        End If

        ' The completed update check is recorded only once per run.
        If Not m_bolDoneUpdateCheckResult AndAlso frmUpdate.UpdateCheckComplete Then
            m_bolDoneUpdateCheckResult = True
            Config.SystemConfig.Write("UpdateCheck_State", 2)
            Misc.AM.SaveSystemConfig()
        End If

        If lstSoftware.Items.Count > 0 Then
            ' After five minutes the software list is dropped unless it is showing right now (form
            ' visible, edit open, software section selected).
            If Now.Subtract(m_tmSoftware).TotalMinutes > 5 Then
                If Not Me.Visible Or Not m_bolEditOpen Or Not m_eTopSection = TopSections.Software Then
                    lstSoftware.Items.Clear()
                    m_colSoftware = Nothing
                    If m_eTopSection = TopSections.Software Then
                        m_eTopSection = TopSections.Info
                        pnlContentTypes.SelectedIndex = -1
                    End If
                End If
            End If
        End If
        ' Done last in the tick, after a double-click or DisplayPage has had the chance to cancel
        ' it.
        If m_bolDelayedDeselect Then
            m_bolDelayedDeselect = False : SelectButton(-1)
        End If
    End Sub

    Private Sub lnkStartUpgrade_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkStartUpgrade.LinkClicked
        frmUpdate.OpenV3Web(Me)
    End Sub

    Private Sub ShowUpgradeLink()
        Dim bolShow As Boolean
        If TypeOf (m_objPage) Is StartUserSelection Then
            If AppCustomization.GetBoolean("AllowUpdate", True) Then
                ' A V3 licence always shows the link; otherwise Random.Next(1, 10) gives 1 to 9,
                ' so about one display in nine shows it.
                bolShow = frmUpdate.LicenceIsV3() OrElse New Random().Next(1, 10) = 1
            End If
        ElseIf TypeOf (m_objPage) Is StartRoot AndAlso CType(m_objPage, StartRoot).User = Users.Teacher Then
            bolShow = True
        End If

        lnkStartUpgrade.Visible = bolShow
        If bolShow Then
            If frmUpdate.LicenceIsV3() Then
                lnkStartUpgrade.Text = Strings.Item("Update_CanV3_Link", False)
            Else
                lnkStartUpgrade.Text = Strings.Item("Update_V3", False)
            End If
            Strings.AutoLink(lnkStartUpgrade)
        End If
    End Sub

    Public Sub DisplayPage(ByVal objPage As StartPage)
        ' Any pending deselect from the previous page is cancelled, since its buttons are about to
        ' be disposed.
        m_bolDelayedDeselect = False
        m_objPage = objPage
        GUIUtilities.ClearAndDisposeControls(pnlStartButtons)

        ' Keyboard labels run 1 to 9 then A to Z; vbNullChar means no label, used for non-keyboard
        ' users, the teacher and user selection.
        Dim Renumber As Char = "1"c
        If Not Misc.AM.CurrentConfig.Keyboard_User Then Renumber = vbNullChar
        If Misc.AM.User = Users.Teacher OrElse TypeOf (objPage) Is StartUserSelection Then Renumber = vbNullChar

        ' Edit mode is closed when the edit panel cannot be used (teacher or placing).
        If m_bolEditOpen AndAlso NoEditPanel Then m_bolEditOpen = False : AnimateTop()
        ChangeTopPanel()

        ' Unlicensed items get no button, so a button's index is its place among licensed items,
        ' not in Items.
        For Each objStartItem As StartItem In m_objPage.Items.Where(Function(X) X.IsLicensed)
            Dim objButton As New StartButton With {.Item = objStartItem, .Margin = New System.Windows.Forms.Padding(0), .StartChar = Renumber}
            ' After Z the label becomes vbNullChar and stays so, so at most 35 buttons get labels;
            ' 9 is followed by A.
            If Renumber = vbNullChar OrElse Renumber = "Z"c Then Renumber = vbNullChar Else If Renumber = "9"c Then Renumber = "A"c Else Renumber = ChrW(AscW(Renumber) + 1)

            ' While placing an item only pages can be entered; other buttons are marked disallowed
            ' and get no handlers.
            If m_objPlacing IsNot Nothing AndAlso Not TypeOf (objStartItem) Is StartPage Then
                objButton.Disallow = True
            Else
                AddHandler objButton.UserSelected, AddressOf StartButton_Selected
                AddHandler objButton.ClickedSelected, AddressOf StartButton_ClickedSelected
                AddHandler objButton.DoubleClick, AddressOf StartButton_DoubleClick
            End If
            pnlStartButtons.Controls.Add(objButton)
        Next
        pnlStartButtons_Resize(Me, EventArgs.Empty)

        btnHome.Visible = objPage IsNot m_objRootPage
        btnUp.Visible = Not TypeOf (m_objPage) Is StartUserSelection

        pnlTop.Invalidate()
        m_objStartItem = Nothing : m_intSelected = -1
        pnlNavigate.Visible = False

        ' The page is not added again when it is already last, e.g. after btnUp removes an entry
        ' and displays the new last one.
        If m_colHistory.Count = 0 OrElse m_colHistory(m_colHistory.Count - 1) IsNot objPage Then m_colHistory.Add(objPage)

        m_bolAutoPage = Me.m_objPage.Auto

        ' The auto panel shows only in edit mode on an auto page, and not while choosing a start
        ' document.
        pnlAuto.Visible = m_bolEditOpen AndAlso m_bolAutoPage AndAlso (Not IsChoosingStartDocument)
        pnlAuto.BringToFront()

        EnableLeftButtons()

        If IsUserSelection Then UpdateUserPanel()

        pnlStart.BackColor = BackgroundColour
        btnUserSettingsLeft.Visible = m_bolEditOpen AndAlso Not IsUserSelection
        RebuildLocation()

        ' Hints and the upgrade link are skipped on empty pages and while the wizard is displayed.
        If pnlStartButtons.Controls.Count > 0 And Not frmWizard.IsDisplayed Then
            Dim strMenuHintTitle As String = Nothing, strMenuFirstHint As String = Nothing
            If TypeOf objPage Is StartUserSelection Then
                strMenuHintTitle = "Intro_Hint_ProfileButtons"
                strMenuFirstHint = "Intro_Hint_EditingProfiles"
            ElseIf TypeOf objPage Is StartRoot AndAlso DirectCast(m_objPage, StartRoot).User = Users.User Then
                strMenuHintTitle = "Intro_Hint_UserButtons"
                strMenuFirstHint = "Intro_Hint_EditingMenu"
                ' The hint position is a function, so the button's screen point is worked out when
                ' the hint appears.
                TriggerHint("Intro_Hint_BackArrow", Function() btnUp.Parent.PointToScreen(Geometry.Centre(btnUp.Bounds)), 0.4F)
            End If
            If strMenuHintTitle IsNot Nothing Then
                TriggerHint(strMenuHintTitle, Function() pnlStartButtons.PointToScreen(New Point(pnlStartButtons.Controls(0).Right, Geometry.Centre(pnlStartButtons.Controls(0).Bounds).Y)), 0.5F)
                If Not m_bolEditOpen Then TriggerHint(strMenuFirstHint, Function() pnlTop.PointToScreen(Geometry.Centre(m_rctEditToggleButton)), 0.4F)
            End If
            ShowUpgradeLink()
        End If
    End Sub

    Private Sub frmMenu_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter opens the selected button as a double-click would.
        If e.KeyChar = vbCr AndAlso m_bolEditOpen AndAlso Not NoEditPanel AndAlso m_intSelected >= 0 Then
            Call StartButton_DoubleClick(pnlStartButtons.Controls(m_intSelected), Nothing)
        End If
        If Misc.AM.User = Users.User AndAlso Misc.AM.CurrentConfig.Keyboard_User AndAlso Not TypeOf (m_objPage) Is StartUserSelection Then
            Dim intChar As Integer = -1
            Select Case e.KeyChar
                ' A maps to index 9 because 1 to 9 cover indexes 0 to 8, matching the labels
                ' DisplayPage assigns.
                Case "A"c To "Z"c : intChar = Asc(e.KeyChar) - Asc("A") + 9
                Case "1"c To "9"c : intChar = Asc(e.KeyChar) - Asc("1")
            End Select
            If intChar >= 0 AndAlso intChar < pnlStartButtons.Controls.Count Then
                e.Handled = True : CType(pnlStartButtons.Controls(intChar), StartButton).TriggerClick()
            End If
        End If
    End Sub

    Private Sub btnHome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHome.Click
        btnHome.Selected = False : Me.Focus() : Call DisplayRootPage()
    End Sub

    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUp.Click
        ' Fewer than two history entries means the root is showing, so Up returns to user
        ' selection instead of a previous page.
        If m_colHistory.Count < 2 Then
            If m_objPlacing IsNot Nothing Then
                ' Cancel jumps past the reset of btnUp.Selected and leaves placing mode and the
                ' page unchanged.
                If MsgBox(Strings.Item("Intro_Placing_Abandon", False), vbOKCancel) <> vbOK Then GoTo KeepPlacing Else m_objPlacing = Nothing : m_colPlacingHistory = Nothing
            End If

            m_objRootPage = StartUserSelection.GetUserSelection(True)
            ' Going back to user selection always resets the user to Users.User.
            Misc.AM.User = Users.User : DisplayRootPage() : SetWindowTitle()
            Call pnlTop_Resize(sender, e)
        Else
            m_colHistory.RemoveAt(m_colHistory.Count - 1)
            DisplayPage(m_colHistory(m_colHistory.Count - 1))
        End If
        btnUp.Selected = False
KeepPlacing:
    End Sub

    Private Sub pnlStartButtons_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlStartButtons.Resize
        If Not m_bolFilling Then
            Dim intSize As Integer = 256
            Dim intMargin As Integer = 0

            If pnlStartButtons.Controls.Count > 0 Then intMargin = pnlStartButtons.Controls(0).Margin.Horizontal

            ' Size shrinks by 32 above 128 and by 16 below until all buttons fit in the grid or it
            ' reaches 64; e.g. a 600x600 panel with 10 buttons and no margin goes 256, 224, 192,
            ' 160, then 128 where 4 x 4 = 16 cells fit.
            While (pnlStartButtons.Width \ (intSize + intMargin)) * (pnlStartButtons.Height \ (intSize + intMargin)) < pnlStartButtons.Controls.Count And intSize > SLIDESTEP
                If intSize > 128 Then intSize -= 32 Else intSize -= 16
            End While

            pnlStartButtons.SuspendLayout()
            Dim objSize As New Size(intSize, intSize)
            For Each objControl As Control In pnlStartButtons.Controls : objControl.Size = objSize : Next
            ' Centre of the button panel minus half the auto panel's size, converted from panel to
            ' form coordinates via the screen.
            Dim objTopLeft As Point = New Point((pnlStartButtons.Width \ 2) - (pnlAuto.Width \ 2), (pnlStartButtons.Height \ 2) - (pnlAuto.Height \ 2))
            objTopLeft = pnlStartButtons.PointToScreen(objTopLeft)
            objTopLeft = Me.PointToClient(objTopLeft)
            pnlAuto.Location = objTopLeft
            pnlStartButtons.ResumeLayout()
        End If
    End Sub

    Private Sub StartButton_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_bolEditOpen Then
            m_bolDelayedDeselect = False
            Dim objItem As StartItem = CType(sender, StartButton).Item
            ' In edit mode a double-click enters pages; resource folders are filled before their
            ' items are shown.
            If TypeOf (objItem) Is StartPage Then
                If TypeOf objItem Is StartResourceFolder Then CType(objItem, StartResourceFolder).EnsurePopulated()
                DisplayPage(CType(objItem, StartPage))
            ElseIf TypeOf (objItem) Is StartUser Then
                ' User buttons start directly with no document.
                Call objItem.Start(Nothing, Me)
            Else
                MsgBox(Strings.Item("Intro_Edit_DoubleClick", False))
            End If
        End If
    End Sub

    Private ReadOnly Property IsUserSelection() As Boolean
        Get
            Return TypeOf (m_objRootPage) Is StartUserSelection
        End Get
    End Property

    Private ReadOnly Property NoEditPanel() As Boolean
        Get
            ' The edit panel is unavailable to the teacher and during placing.
            Return Misc.AM.User = Users.Teacher OrElse m_objPlacing IsNot Nothing
        End Get
    End Property

    Private ReadOnly Property LocationAlways() As Boolean
        Get
            Misc.Jabberwocky()
            Return True
        End Get
    End Property

    Private ReadOnly Property BackgroundColour() As Color
        Get
            ' Depth index is clamped to the colour table, e.g. three history entries give index 2,
            ' ten give index 6 (White), none gives 0.
            Dim intColourIndex As Integer = m_colHistory.Count - 1
            intColourIndex = Math.Max(0, Math.Min(intColourIndex, UBound(m_colBackgroundColours)))
            BackgroundColour = m_colBackgroundColours(intColourIndex)
        End Get
    End Property

    Friend ReadOnly Property BackgroundColourIndex() As Integer
        Get
            ' Only the upper end is clamped, so an empty history gives -1.
            Return Math.Min(m_colHistory.Count - 1, UBound(m_colBackgroundColours))
        End Get
    End Property

    Private Sub StartButton_Selected(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_bolEditOpen Then
            ' In edit mode selection just marks the button by its index in the panel.
            SelectButton(pnlStartButtons.Controls.IndexOf(CType(sender, Control)))
        Else
            Dim objSelected As StartButton = CType(sender, StartButton)

            ' When placing or choosing a start document, only page buttons go through the click
            ' sequence.
            If (m_objPlacing Is Nothing And Not IsChoosingStartDocument) OrElse TypeOf (objSelected.Item) Is StartPage Then
                lnkStartUpgrade.Visible = False
                For Each objButton As StartButton In pnlStartButtons.Controls
                    ' The handler is removed first from every button so repeated selections never
                    ' attach it twice; only the selected button keeps it, and all others are
                    ' disabled.
                    RemoveHandler objButton.SelectionComplete, AddressOf StartButton_SelectionComplete
                    If Not objButton.Selected Then
                        objButton.Enabled = False
                    Else
                        AddHandler objButton.SelectionComplete, AddressOf StartButton_SelectionComplete
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub StartButton_ClickedSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A click on an already selected button in edit mode deselects it on the next tick unless
        ' a double-click cancels that first.
        If m_bolEditOpen Then m_bolDelayedDeselect = True
    End Sub

    Private Sub StartButton_SelectionComplete(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not m_bolEditOpen Then
            ' The item is stored in m_objStartItem and started later through the application's
            ' delayed-call queue.
            m_objStartItem = CType(sender, StartButton).Item
            Call Misc.AM.RequestDelayedCall(AddressOf StartButton_SelectionComplete_Delayed)
        End If
    End Sub

    Private Sub StartButton_SelectionComplete_Delayed()
        If m_objStartItem IsNot Nothing Then
            Dim objNewDocument As New Document(False), objDocument As Document = objNewDocument
            ' A False result or a Nothing document resets the start view instead of opening a
            ' screen.
            If m_objStartItem.Start(objDocument, Me) AndAlso objDocument IsNot Nothing Then
                ' Page size is only applied to the freshly created document, and never for teacher
                ' buttons.
                If objDocument Is objNewDocument Then
                    Dim objAppliedConfig As AppliedConfig = Misc.AM.GenerateAppliedConfig(Misc.AM.User, objDocument)
                    If Not TypeOf m_objStartItem Is StartTeacherButton Then objDocument(0).SetSize(objAppliedConfig.ReadSize("Page_Size", Page.A4), AppliedConfig.READABOVE)
                End If
                Misc.AM.ShowMainScreen(objDocument, False)
            Else
                ResetStart()
            End If
        End If
    End Sub

    Default Friend ReadOnly Property StartButton(ByVal intIndex As Integer) As StartButton
        Get
            ' Indexes follow button order in pnlStartButtons, which matches the licensed item
            ' order built by DisplayPage.
            Return DirectCast(pnlStartButtons.Controls(intIndex), StartButton)
        End Get
    End Property

    Friend Sub UserSelected()
        Misc.AM.User = Users.User
        ' Edit mode is closed when a user profile is entered.
        m_bolEditOpen = False
        UserChanged() : Call ReflectUserSettings()
    End Sub

    Friend Sub TeacherSelected()
        ' The teacher cannot be chosen while choosing a start document.
        If IsChoosingStartDocument Then
            MsgBox(Strings.Item("Start_Not_Teacher", False))
            Exit Sub
        End If
        Misc.AM.User = Users.Teacher
        If m_objTeacherRoot Is Nothing Then m_objTeacherRoot = StartRoot.GetTeacherRoot()
        m_objRootPage = m_objTeacherRoot
        ' Deleted items are cleared and m_bolChanged reset after the teacher root is displayed, so
        ' the teacher's editing starts clean.
        m_colDeleted.Clear() : Call DisplayRootPage() : m_bolChanged = False
        Call AnimateTop() : Call pnlStart_Resize(Me, Nothing)
        SetWindowTitle()
    End Sub
End Class
