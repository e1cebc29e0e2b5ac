''' <summary>
''' A settings page for access method, pointer, keyboard, visual-impairment colour and mouse-step
''' options. OnLevelChanged loads every control from m_objConfig (values stored at the current
''' level) and m_objApplied (values in effect) while m_bolFilling is set, so change handlers fired
''' by that loading do not write back. User-driven handlers write or remove keys in m_objConfig and,
''' in most cases, call WrittenToCurrent. ReflectKeyboardPointer shows or hides controls from the
''' applied access method, and runs both on load and after the method changes.
''' </summary>
Public Class cfgAccessibility

    Public Sub New()
        InitializeComponent()

        ' Four choices are offered, each paired with its Config.AccessMethods value;
        ' OnLevelChanged selects one of them through FillConfigCombo or by setting Value.
        cmbAccessMethod.AddItem("Config_Access_Method_Both", Config.AccessMethods.Both)
        cmbAccessMethod.AddItem("Config_Access_Method_Pointer", Config.AccessMethods.Pointer)
        cmbAccessMethod.AddItem("Config_Access_Method_Keyboard", Config.AccessMethods.Keyboard)
        cmbAccessMethod.AddItem("Config_Access_Method_Eyegaze", Config.AccessMethods.Eyegaze)

    End Sub

    ''' <summary>
    ''' Fill the options after a level change
    ''' </summary>
    ''' <remarks>
    ''' Called explicitly after the user changes level
    ''' Called internally to repopulate the controls
    ''' </remarks>
    Public Overrides Sub OnLevelChanged()
        MyBase.OnLevelChanged()

        ' The previous flag is saved instead of being set to False later, because this method can
        ' also run from inside other filling code; the Finally restores it even if a step throws.
        Dim bolOldFilling As Boolean = m_bolFilling
        m_bolFilling = True

        Try

            ' The link appears only while a teacher is at User level, and clicking it switches
            ' back to Users.User.
            lnkTeacher.Visible = m_eUser = Users.Teacher AndAlso m_eLevel = Config.Levels.User

            If m_eLevel = Config.Levels.User AndAlso m_eUser = Users.User Then
                'Allow changing o Access Method only in user level
                If Not m_objConfig.HasValue("Access_Method") Then
                    m_objConfig.Write("Access_Method", Config.AccessMethods.Both)
                End If
                FillConfigCombo(cmbAccessMethod, "Access_Method", Config.AccessMethods.Both)
                pnlWizard.Visible = True
            Else
                'Force Access Method to Both.
                cmbAccessMethod.Value = Config.AccessMethods.Both
                pnlWizard.Visible = False
            End If
            ' At User level a teacher still sees the combo, but it shows the forced Both.
            cmbAccessMethod.Visible = m_eLevel = Config.Levels.User

            FillThreeCheck(chkDisplayJumps, "Display_Jumps", False, True, "")
            FillThreeCheck(chkShowMouseStep, "Show_MouseStepButton", True, True, "")
            FillThreeCheck(chkShowToggleSelect, "Show_ToggleSelectButton", True, True, "")
            ReflectKeyboardPointer()

            FillThreeCheck(chkSeparateCursors, "Separate_Cursors", False, True, "")
            FillThreeCheck(chkShapesMenu, "Shapes_Menu", False, True, "")
            FillThreeCheck(chkAllowDragPlacement, "Allow_Drag_Placement", True, True, "")
            FillThreeCheck(chkPinchZoom, "Pinch_Zoom", True, True, "")

            FillThreeCheck(chkSeparateCursors, "Separate_Cursors", False, True, "")

            FillThreeCheck(chkAngle45, "Angle_45", False, True, "")

            FillThreeCheck(chkVIBackground, "VI_ReplaceBackground", False, True, "")
            ' The picker shows only when the option is checked and the level is above Application.
            ' Its colour comes from m_objApplied, so it shows the colour in effect, or the default
            ' when none is stored.
            ctrVIBackground.Visible = chkVIBackground.Checked And m_eLevel > Config.Levels.Application
            ctrVIBackground.CurrentColour = Color.FromArgb(m_objApplied.ReadInteger("VI_Background", Config.VI_Background_Default))
            chkVIBackground.Visible = m_eLevel > Config.Levels.Application

            FillThreeCheck(chkVIText, "VI_ChangeText", False, True, "")
            ctrVIText.Visible = chkVIText.Checked And m_eLevel > Config.Levels.Application
            ctrVIText.CurrentColour = Color.FromArgb(m_objApplied.ReadInteger("VI_TextColour", Config.VI_Text_Default))
            chkVIText.Visible = m_eLevel > Config.Levels.Application

            FillThreeCheck(chkShowPointerButtons, "Show_PointerButtons", True, True, "")

            ' Setting a NumericUpDown Value outside its Minimum and Maximum throws, so failures
            ' are logged here rather than aborting the load.
            Try
                ' Custom mode depends only on MouseStep_Small being stored; if only that key
                ' exists, Medium and Large show 4 and 25.
                If m_objConfig.HasValue("MouseStep_Small") Then
                    ' Checking one radio button unchecks the other, which fires
                    ' rdoMouseDefault_CheckedChanged; that handler updates Enabled but skips
                    ' writing because m_bolFilling is set.
                    rdoMouseCustom.Checked = True
                    nudMouseSmall.Value = m_objConfig.ReadInteger("MouseStep_Small", 1)
                    nudMouseMedium.Value = m_objConfig.ReadInteger("MouseStep_Medium", 4)
                    nudMouseLarge.Value = m_objConfig.ReadInteger("MouseStep_Large", 25)
                Else
                    rdoMouseDefault.Checked = True
                    nudMouseSmall.Value = m_objApplied.ReadInteger("MouseStep_Small", 1)
                    nudMouseMedium.Value = m_objApplied.ReadInteger("MouseStep_Medium", 4)
                    nudMouseLarge.Value = m_objApplied.ReadInteger("MouseStep_Large", 25)
                End If

            Catch ex As Exception
                LogSubError(ex, False, False, False)
            End Try

        Finally
            m_bolFilling = bolOldFilling
        End Try

    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()

        ' The label shows at Application level and below, where the VI colour options are hidden.
        lblDocumentAccessibility.Visible = m_eLevel <= Config.Levels.Application

    End Sub

    ''' <summary>
    ''' The user wants to change the state of the VI Background option
    ''' </summary>
    Private Sub chkVIBackground_UserChangedState(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVIBackground.UserChangedState
        ' Unchecking removes the stored colour and resets the picker. Checking writes nothing
        ' until the user picks a colour.
        ctrVIBackground.Visible = chkVIBackground.Checked
        If Not chkVIBackground.Checked Then
            m_objConfig.RemoveValue("VI_Background")
            ctrVIBackground.CurrentColour = Color.FromArgb(Config.VI_Background_Default)
        End If
    End Sub

    ''' <summary>
    ''' The user has changed the selected colour
    ''' </summary>
    Private Sub ctrVIBackground_UserChangedColour(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctrVIBackground.UserChangedColour
        ' The colour is stored as an ARGB integer, which OnLevelChanged turns back into a colour
        ' with Color.FromArgb.
        m_objConfig.Write("VI_Background", ctrVIBackground.CurrentColour.ToArgb)
    End Sub

    ''' <summary>
    ''' The user wants to change the state of the VI Replace Text option
    ''' </summary>
    Private Sub chkVIText_UserChangedState(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVIText.UserChangedState
        ctrVIText.Visible = chkVIText.Checked
        If Not chkVIText.Checked Then
            m_objConfig.RemoveValue("VI_TextColour")
            ctrVIText.CurrentColour = Color.FromArgb(Config.VI_Text_Default)
        End If
    End Sub

    ''' <summary>
    ''' The user has changed the selected colour
    ''' </summary>
    Private Sub ctrVIText_UserChangedColour(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctrVIText.UserChangedColour
        m_objConfig.Write("VI_TextColour", ctrVIText.CurrentColour.ToArgb)
    End Sub

    ''' <summary>
    ''' The user has changed the Access Method
    ''' </summary>
    Private Sub cmbAccessMethod_UserChangedValue() Handles cmbAccessMethod.UserChangedValue
        m_objConfig.Write("Access_Method", cmbAccessMethod.Value)
        WrittenToCurrent()
        ' The applied cache is discarded before ReflectKeyboardPointer so that it reads the new
        ' method, not a cached one.
        m_objApplied.DiscardCache()
        If cmbAccessMethod.Value = Config.AccessMethods.Pointer Then
            ' When Pointer is chosen, Separate_Cursors returns to its default and its stored value
            ' is removed.
            chkSeparateCursors.State = TriState.UseDefault
            m_objConfig.RemoveValue("Separate_Cursors")
        End If
        ReflectKeyboardPointer()
    End Sub

    ''' <summary>
    ''' Enable/disable keyboard/pointer-specific controls
    ''' </summary>
    ''' <remarks>Called when the user or current Access Method changes</remarks>
    Private Sub ReflectKeyboardPointer()
        chkDisplayJumps.Visible = m_objApplied.Keyboard_User
        chkShowMouseStep.Visible = m_objApplied.AccessMethod = Config.AccessMethods.Keyboard
        chkSeparateCursors.Visible = True
        ' This replaces the Keyboard_User result set above, so the checkbox shows only when the
        ' applied method is exactly Keyboard.
        chkDisplayJumps.Visible = m_objApplied.AccessMethod = Config.AccessMethods.Keyboard

        chkShowToggleSelect.Visible = m_objApplied.Pointer_User
        chkShowPointerButtons.Visible = m_objApplied.Pointer_User

        ' Pinch zoom shows for Both and Pointer and is hidden for Keyboard and Eyegaze.
        chkPinchZoom.Visible = Not (m_objApplied.AccessMethod = Config.AccessMethods.Keyboard) And Not (m_objApplied.AccessMethod = Config.AccessMethods.Eyegaze)


    End Sub

    Private Sub nudMouseSmall_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudMouseSmall.ValueChanged
        ' Without this guard, loading custom values would write all three steps after the first
        ' box changes, while the other two still hold stale values.
        If Not m_bolFilling Then
            WriteCustomMouse()
        End If
    End Sub

    Private Sub nudMouseMedium_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudMouseMedium.ValueChanged
        If Not m_bolFilling Then
            WriteCustomMouse()
        End If
    End Sub

    Private Sub nudMouseLarge_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudMouseLarge.ValueChanged
        If Not m_bolFilling Then
            WriteCustomMouse()
        End If
    End Sub

    ''' <summary>
    ''' Only the default radio is handled, because both radios change together. Enabled is set
    ''' outside the guard so that loading also updates the boxes.
    ''' </summary>
    Private Sub rdoMouseDefault_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoMouseDefault.CheckedChanged
        nudMouseSmall.Enabled = rdoMouseCustom.Checked
        nudMouseMedium.Enabled = rdoMouseCustom.Checked
        nudMouseLarge.Enabled = rdoMouseCustom.Checked
        If Not m_bolFilling Then
            If rdoMouseDefault.Checked Then
                ' Removing all three keys makes OnLevelChanged treat the steps as default, because
                ' it only checks MouseStep_Small.
                m_objConfig.RemoveValue("MouseStep_Small")
                m_objConfig.RemoveValue("MouseStep_Medium")
                m_objConfig.RemoveValue("MouseStep_Large")
            Else
                WriteCustomMouse()
            End If
            WrittenToCurrent()
        End If

    End Sub

    Private Sub WriteCustomMouse()
        ' Values are written only in custom mode, so changes made while Default is selected are
        ' not stored.
        If rdoMouseCustom.Checked Then
            ' Each Decimal box value is stored as a Single.
            m_objConfig.Write("MouseStep_Small", CSng(nudMouseSmall.Value))
            m_objConfig.Write("MouseStep_Medium", CSng(nudMouseMedium.Value))
            m_objConfig.Write("MouseStep_Large", CSng(nudMouseLarge.Value))
            WrittenToCurrent()
        End If
    End Sub

    Private Sub lnkTeacher_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTeacher.LinkClicked
        Form.SetUserTeacher(Users.User)
    End Sub

    Private Sub lnkWizard_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkWizard.LinkClicked

        ' The wizard runs with WizardAccessState(False); only an OK result reloads the page
        ' through SetLevel with the current level and config.
        If frmWizard.Display(New WizardAccessState(False)) = System.Windows.Forms.DialogResult.OK Then
            'Reload the form if the user changed settings, but only if the user changed something as those changes will be removed.
            Form.SetLevel(m_eLevel, m_objConfig)
        End If

    End Sub


End Class
