''' <summary>
''' Builds and runs a settings page of feature switches. It has a generated grid with one show/hide
''' check per palette, links for picking which palette serves a purpose, and a fixed set of other
''' feature checks. OnLevelChanged rebuilds m_colPalettes and the grid, then loads every check while
''' m_bolFilling is set, so handlers that watch for changes skip writing. Each palette link keeps
''' its row index in Tag. The click handler copies that index into m_intPaletteMenuIndex so the menu
''' item handler can find the same PaletteOption. Changes go to m_objConfig, and several handlers
''' then call WrittenToCurrent.
''' </summary>
Public Class cfgFeatures
    Inherits ConfigPage

    ''' <summary>
    ''' One row of the palette grid. Key completes the Show_Palette_ setting name, Name is
    ''' translated into the check's text, and ShowControl is assigned only when the row actually
    ''' gets a check.
    ''' </summary>
    Private Class PaletteOption
        Public Key As String
        Public Name As String
        Public Purpose As Palette.Purpose
        Public ShowControl As ThreeCheck
    End Class

    ''' <summary>
    ''' Rebuilt on each OnLevelChanged. Its indices match the grid rows and the Tag on each choose
    ''' link, so its order must stay the same between opening a menu and clicking one of its items.
    ''' </summary>
    Private ReadOnly m_colPalettes As New List(Of PaletteOption)
    ''' <summary>
    ''' Row whose choose menu was opened last; -1 until a link is clicked.
    ''' </summary>
    Private m_intPaletteMenuIndex As Integer = -1
    ''' <summary>
    ''' The most recent palette choose menu and its bold font; both are disposed when the next menu is built.
    ''' </summary>
    Private m_mnuPaletteChoose As ContextMenuStrip
    Private m_fntPaletteBold As Font

    Public Overrides Sub OnLevelChanged()
        MyBase.OnLevelChanged()

        ' Keeps the CheckedChanged handlers from writing while the checks are loaded below; the
        ' Finally clears it even if loading throws.
        m_bolFilling = True
        pnlFeaturesPalettes.Padding = New Padding(3, 3, SystemInformation.VerticalScrollBarWidth + 2, 3) ' Fix for being off the left.
        Try

            m_colPalettes.Clear()

            ' Custom-special purposes are skipped here, because each custom palette document gets
            ' its own row in the next loop.
            For Each purp As Palette.Purpose In Palette.Purpose.PossiblePurposes
                If purp.Special <> Palette.Purpose.Specials.Custom Then
                    m_colPalettes.Add(New PaletteOption With {.Key = Config.PaletteKeyFragment(purp), .Name = purp.Name, .Purpose = purp})
                End If
            Next

            ' Custom rows come after all built-in purposes, are keyed by document ID and all share
            ' Palette.Purpose.Custom.
            For Each doc As Document In m_objApplied.CustomPalettes().Values
                If doc.PalettePurpose.Special = Palette.Purpose.Specials.Custom Then
                    m_colPalettes.Add(New PaletteOption With {.Key = doc.ID.ToString(), .Name = doc.PaletteEditingFullDescription, .Purpose = Palette.Purpose.Custom})
                End If
            Next

            ' Layout is suspended and scrolling turned off while rows are rebuilt; both are
            ' restored only after the note label is placed.
            pnlFeaturesPalettes.SuspendLayout()
            pnlFeaturesPalettes.AutoScroll = False

            GUIUtilities.ClearAndDisposeControls(pnlFeaturesPalettes)
            ' One row per palette plus a trailing row, e.g. 5 palettes give RowCount 6, with rows
            ' 0 to 4 auto-sized and row 5 fixed at 20 pixels.
            pnlFeaturesPalettes.RowCount = m_colPalettes.Count + 1

            With pnlFeaturesPalettes.RowStyles
                .Clear()
                For intI As Integer = 0 To m_colPalettes.Count - 1
                    Dim objPrefs As PaletteOption = m_colPalettes(intI)
                    .Add(New RowStyle())
                    .Item(intI).SizeType = SizeType.AutoSize
                    ' Palettes needing an edit licence keep their row style but get no controls
                    ' when the application disallows editing, so their ShowControl stays Nothing.
                    If (Not objPrefs.Purpose.RequiresEditLicence) OrElse Licence.CurrentApplication.AllowsEdit Then
                        Dim chk As New ThreeCheck()

                        FillThreeCheck(chk, "Show_Palette_" + objPrefs.Key, False, True, "")
                        chk.Dock = DockStyle.Fill
                        chk.AutoSize = True
                        chk.Text = Strings.Translate(objPrefs.Name)
                        If m_colPalettes(intI).Purpose.IsPopupPad Then
                            chk.Text += " *"
                        End If

                        objPrefs.ShowControl = chk

                        pnlFeaturesPalettes.Controls.Add(chk, 0, intI)
                        If objPrefs.Purpose.IsPopupPad Then
                            chk.AlwaysUseAdvanced = True
                        End If

                        ' A choose link appears only for non-custom purposes with more than one
                        ' available palette; its Tag carries the row index to
                        ' lnkPaletteChoose_Clicked.
                        If (Not objPrefs.Purpose.IsCustom) AndAlso m_objApplied.AvailablePalettesForPurpose(objPrefs.Purpose).Count > 1 Then

                            Dim lnkPaletteChoose As New LinkLabel
                            lnkPaletteChoose.Text = Strings.Item("Config_PalettesChoose", False)
                            lnkPaletteChoose.AutoSize = True
                            lnkPaletteChoose.Dock = DockStyle.Fill
                            lnkPaletteChoose.Tag = intI
                            lnkPaletteChoose.TextAlign = ContentAlignment.MiddleLeft
                            pnlFeaturesPalettes.Controls.Add(lnkPaletteChoose, 1, intI)

                            AddHandler lnkPaletteChoose.LinkClicked, AddressOf lnkPaletteChoose_Clicked
                        End If

                        objPrefs = Nothing ' Avoid reuse of as-yet-undeclared variable inside loop.
                    End If
                Next
                ' The trailing row's index equals m_colPalettes.Count, one past the last palette
                ' row.
                .Add(New RowStyle())
                .Item(m_colPalettes.Count).SizeType = SizeType.Absolute
                .Item(m_colPalettes.Count).Height = 20
            End With

            ' The note goes in column 2 and spans every row, including the trailing one.
            Dim lblNote As New Label()

            lblNote.Text = Strings.Item("Config_PalettesNote", False)
            lblNote.TextAlign = ContentAlignment.MiddleCenter
            lblNote.Dock = DockStyle.Fill
            lblNote.Font = New Font(FontFamily.GenericSansSerif, 8.5)
            pnlFeaturesPalettes.Controls.Add(lblNote, 2, 0)
            pnlFeaturesPalettes.SetRowSpan(lblNote, pnlFeaturesPalettes.RowCount)
            pnlFeaturesPalettes.ResumeLayout()
            pnlFeaturesPalettes.AutoScroll = True

            ' The third argument is False only when Misc.AM.Protect is set and a current document
            ' exists with at most one page.
            FillThreeCheck(chkPageList, "Show_PageList", (Not Misc.AM.Protect) OrElse Misc.AM.CurrentDocument Is Nothing OrElse Misc.AM.CurrentDocument.Count > 1, True, "")
            FillThreeCheck(chkShowInfoMeasurement, "Show_InfoMeasurement", True, True, "")
            FillThreeCheck(chkShowPrompts, "Show_Prompts", True, True, "")
            FillThreeCheck(chkDisplayTools, "Show_Tools", True, True, "")
            FillThreeCheck(chkDisplayTransformMoveCopy, "Show_TransformCopy", True, True, "")
            ' The dependent check is enabled from its parent's loaded state, as
            ' chkDisplayTools_UserChangedState does later on user changes.
            chkDisplayTransformMoveCopy.Enabled = chkDisplayTools.Checked
            FillThreeCheck(chkDisplayToolbar, "Show_Toolbar", True, True, "")
            FillThreeCheck(chkDisplayToolbarSnap, "Show_ToolbarSnap", True, True, "")
            FillThreeCheck(chkDisplayToolbarUser, "Show_ToolbarUser", True, True, "")
            FillThreeCheck(chkDisplayToolbarVerbs, "Show_ToolbarVerbs", True, True, "")
            FillThreeCheck(chkShowPointerButtons, "Show_PointerButtons", True, True, "")
            FillThreeCheck(chkAdvancedColours, "Advanced_Colours", True, True, "")
            FillThreeCheck(chkDisplayEditSettings, "Show_EditSettings", True, True, "")
            FillThreeCheck(chkMultipleDocuments, "Multiple_Documents", False, True, "")
            FillThreeCheck(chkShowToggleSelect, "Show_ToggleSelectButton", True, True, "")

            ' Edit settings are shown only to an administrator at User level, and multiple
            ' documents only to a teacher at User level.
            chkDisplayEditSettings.Visible = m_eUser = Users.Administrator AndAlso m_eLevel = Config.Levels.User
            chkMultipleDocuments.Visible = m_eUser = Users.Teacher AndAlso m_eLevel = Config.Levels.User

            ' Called directly to sync dependent enabled and visible states with the values just
            ' loaded; neither handler reads its arguments.
            chkDisplayToolbar_UserChangedState(Me, Nothing)
            chkMultipleDocuments_UserChangedState(Me, Nothing)

            ' Show_DefaultOff survives only at Administrator level and Multiple_Documents only at
            ' User level; any other level drops the stored value.
            If m_eLevel <> Config.Levels.Administrator Then
                m_objConfig.RemoveValue("Show_DefaultOff")
            End If

            If m_eLevel <> Config.Levels.User Then
                m_objConfig.RemoveValue("Multiple_Documents")
            End If

            ' Set while m_bolFilling is True, so its CheckedChanged handler applies
            ' ExplicitOffMode without writing. It is checked only at Administrator level but
            ' visible only at DocumentUser level.
            chkDisplayDefaultOff.Checked = m_eLevel = Config.Levels.Administrator AndAlso m_objConfig.ReadBoolean("Show_DefaultOff") = TriState.True
            chkDisplayDefaultOff.Visible = m_eLevel = Config.Levels.DocumentUser
            chkHideMenu.Visible = m_eLevel = Config.Levels.User AndAlso m_eUser = Users.User
            chkHideMenu.Checked = m_objConfig.ReadBooleanEx("Hide_Menu")

        Finally
            m_bolFilling = False
        End Try

    End Sub

    ''' <summary>
    ''' Pops up the palettes available for the clicked row's purpose. The edited config's choice is
    ''' checked, and the applied choice is bold, labelled active when it differs. Levels below User
    ''' also get a Default item whose Tag is Nothing.
    ''' </summary>
    Private Sub lnkPaletteChoose_Clicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Dim lnk As LinkLabel = DirectCast(sender, LinkLabel)

        ' Remembered for mnuPaletteChoose_Click. The previous menu and bold font are disposed here
        ' because each click builds new ones.
        m_intPaletteMenuIndex = CInt(lnk.Tag)
        If m_mnuPaletteChoose IsNot Nothing Then
            m_mnuPaletteChoose.Dispose()
            m_mnuPaletteChoose = Nothing
        End If
        If m_fntPaletteBold IsNot Nothing Then
            m_fntPaletteBold.Dispose()
            m_fntPaletteBold = Nothing
        End If
        Dim menu As New ContextMenuStrip()
        m_mnuPaletteChoose = menu

        Dim objPreferences As PaletteOption = m_colPalettes(m_intPaletteMenuIndex)

        Dim objPurpose As Palette.Purpose = objPreferences.Purpose
        ' Both IDs come from the same key: the applied ID from m_objApplied, the current one from
        ' the config being edited.
        Dim strKey As String = Config.SelectPaletteKey(objPurpose)
        Dim strAppliedPaletteID As String = m_objApplied.ReadString(strKey)
        Dim strCurrentPaletteID As String = m_objConfig.ReadString(strKey)

        For Each objPalette As Palette In m_objApplied.AvailablePalettesForPurpose(objPurpose)
            Dim menuitem As New ToolStripMenuItem(objPalette.EditDescription)
            menu.Items.Add(menuitem)
            menuitem.Tag = objPalette
            If objPalette.ID = strCurrentPaletteID Then
                menuitem.Checked = True
            End If
            If objPalette.ID = strAppliedPaletteID Then
                If objPalette.ID <> strCurrentPaletteID Then
                    menuitem.Text += " " + Strings.Item("Config_PalettesActive", False)
                End If
                ' Created once from the first applied item's font and shared; it lives until the
                ' next click disposes it.
                If m_fntPaletteBold Is Nothing Then
                    m_fntPaletteBold = New Font(menuitem.Font, FontStyle.Bold)
                End If
                menuitem.Font = m_fntPaletteBold
            End If
            AddHandler menuitem.Click, AddressOf mnuPaletteChoose_Click

        Next

        ' Compared by enum value; an empty current ID means nothing is stored, so Default is
        ' checked.
        If m_eLevel < Config.Levels.User Then

            Dim menuitemDefault As New ToolStripMenuItem(Strings.Item("Config_Default", False))
            menu.Items.Add(menuitemDefault)
            menuitemDefault.Tag = Nothing
            If strCurrentPaletteID = "" Then
                menuitemDefault.Checked = True
            End If
            AddHandler menuitemDefault.Click, AddressOf mnuPaletteChoose_Click

        End If

        ' Opens just below the link.
        menu.Show(lnk, New Point(0, lnk.Height))
    End Sub

    ''' <summary>
    ''' Stores the chosen palette ID, or removes the key for the Default item, for the row recorded
    ''' when the menu opened.
    ''' </summary>
    Private Sub mnuPaletteChoose_Click(sender As Object, e As EventArgs)
        Dim objPreferences As PaletteOption = m_colPalettes(m_intPaletteMenuIndex)
        Dim objPalette As Palette = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, Palette)
        Dim strKey As String = Config.SelectPaletteKey(objPreferences.Purpose)
        If objPalette Is Nothing Then
            m_objConfig.RemoveValue(strKey)
        Else
            m_objConfig.Write(strKey, objPalette.ID)
        End If

        ' Shows the overridden message whenever m_objPreviousApplied holds a non-empty value for
        ' this key, whatever was chosen.
        Dim strAppliedPaletteID As String = m_objPreviousApplied.ReadString(strKey)
        If strAppliedPaletteID <> "" Then
            MsgBox(Strings.Item("Config_Overridden", False))
        End If

        WrittenToCurrent()
    End Sub

    ''' <summary>
    ''' The snap, user, verbs and pointer-button checks can be changed only while the toolbar check
    ''' is on; also called from OnLevelChanged.
    ''' </summary>
    Private Sub chkDisplayToolbar_UserChangedState(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisplayToolbar.UserChangedState
        chkDisplayToolbarSnap.Enabled = chkDisplayToolbar.Checked
        chkDisplayToolbarUser.Enabled = chkDisplayToolbar.Checked
        chkDisplayToolbarVerbs.Enabled = chkDisplayToolbar.Checked
        chkShowPointerButtons.Enabled = chkDisplayToolbar.Checked
    End Sub


    ''' <summary>
    ''' Shared, so the warning appears at most once per process across all instances of this page.
    ''' </summary>
    Private Shared PageListWarningGiven As Boolean = False
    Private Sub chkPageList_UserChangedState(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPageList.UserChangedState

        ' Warns only for a current document with protection enabled and exactly one page, and only
        ' the first time.
        If Misc.AM.CurrentDocument IsNot Nothing AndAlso Misc.AM.CurrentDocument.EnableProtection AndAlso Misc.AM.CurrentDocument.Count = 1 AndAlso (Not PageListWarningGiven) Then
            MsgBox(Strings.Item("Config_PageListHiddenAutomatically", False))
            PageListWarningGiven = True
        End If

    End Sub

    Private Sub chkDisplayTools_UserChangedState(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisplayTools.UserChangedState
        chkDisplayTransformMoveCopy.Enabled = chkDisplayTools.Checked
    End Sub

    Private Sub chkMultipleDocuments_UserChangedState(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMultipleDocuments.UserChangedState
        ' The warning shows only when multiple documents is checked and the applied config has
        ' Keyboard_User set.
        lblMultipleDocumentWarning.Visible = chkMultipleDocuments.Checked AndAlso m_objApplied.Keyboard_User
    End Sub

    Private Sub lnkFeaturesOn_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFeaturesOn.LinkClicked
        SetAllFeatures(TriState.True)
    End Sub

    Private Sub lnkFeaturesOff_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFeaturesOff.LinkClicked
        SetAllFeatures(TriState.False)
    End Sub

    Private Sub lnkFeaturesDefault_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFeaturesDefault.LinkClicked
        SetAllFeatures(TriState.UseDefault)
    End Sub

    ''' <summary>
    ''' Sets every ThreeCheck in pnlFeaturesOther except chkMultipleDocuments to eState. Each
    ''' check's Tag is its setting key, so True or False is written and UseDefault removes the
    ''' value.
    ''' </summary>
    Private Sub SetAllFeatures(ByVal eState As TriState)
        ' Explicit off mode turns on only for all-off at DocumentUser level. Changing Checked here
        ' fires its CheckedChanged handler, which writes Show_DefaultOff before the loop runs.
        chkDisplayDefaultOff.Checked = eState = TriState.False AndAlso m_eLevel = Config.Levels.DocumentUser
        For Each ctl As Control In pnlFeaturesOther.Controls
            If TypeOf (ctl) Is ThreeCheck AndAlso ctl.Name <> "chkMultipleDocuments" Then
                With DirectCast(ctl, ThreeCheck)
                    .State = eState
                    Select Case eState
                        Case TriState.True
                            m_objConfig.Write(CStr(ctl.Tag), True)
                        Case TriState.False
                            m_objConfig.Write(CStr(ctl.Tag), False)
                        Case TriState.UseDefault
                            m_objConfig.RemoveValue(CStr(ctl.Tag))
                    End Select
                End With
            End If
        Next
        WrittenToCurrent()
    End Sub

    ''' <summary>
    ''' Always pushes the flag into every ThreeCheck's ExplicitOffMode, but persists Show_DefaultOff
    ''' only when the page is not loading.
    ''' </summary>
    Private Sub chkDisplayDefaultOff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayDefaultOff.CheckedChanged
        For Each ctl As Control In pnlFeaturesOther.Controls
            If TypeOf ctl Is ThreeCheck Then
                DirectCast(ctl, ThreeCheck).ExplicitOffMode = chkDisplayDefaultOff.Checked
            End If
        Next
        If (Not m_bolFilling) Then
            m_objConfig.Write("Show_DefaultOff", chkDisplayDefaultOff.Checked)
            WrittenToCurrent()
        End If

    End Sub

    ''' <summary>
    ''' Checking writes True, while unchecking removes Hide_Menu instead of writing False; nothing
    ''' is written while the page is loading.
    ''' </summary>
    Private Sub chkHideMenu_CheckedChanged(sender As Object, e As EventArgs) Handles chkHideMenu.CheckedChanged
        If Not m_bolFilling Then
            If chkHideMenu.Checked Then
                m_objConfig.Write("Hide_Menu", True)
            Else
                m_objConfig.RemoveValue("Hide_Menu")
            End If
        End If
    End Sub
End Class
