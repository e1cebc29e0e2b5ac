''' <summary>
''' Configuration page for display settings. The constructor loads fixed choices into the two combo
''' boxes. OnLevelChanged refills every control from the configuration for the current level,
''' holding m_bolFilling set for the whole fill. The handlers write user edits back to m_objConfig
''' and then call WrittenToCurrent. The ellipse-foci checkbox is shown or hidden by the
''' display-centres checkbox's effective state, both while filling and when that state changes.
''' </summary>
Public Class cfgDisplay
    Inherits ConfigPage

    ' Constructor
    Public Sub New()
        InitializeComponent()

        'Fill combo boxes (do it here as it won't change)
        cmbUnits.AddItem("mm", 0)
        cmbUnits.AddItem("cm", 1)
        cmbUnits.AddItem("inch", 2)
        ' The numbers 0 to 3 are the values stored under "Units", and 0 is also the fallback used
        ' when filling.
        cmbUnits.AddItem("GridSquare_Name", 3)

        ' Item values are Config constants, so a stored size matches them directly, and the
        ' default constant is also the fallback at fill time.
        cmbToolbarSize.AddItem("Config_Toolbar_Size_Normal", Config.Toolbar_ButtonSize_Default)
        cmbToolbarSize.AddItem("Config_Toolbar_Size_Larger", Config.Toolbar_ButtonSize_Larger)
        cmbToolbarSize.AddItem("Config_Toolbar_Size_Large", Config.Toolbar_ButtonSize_Large)
        cmbToolbarSize.AddItem("Config_Toolbar_Size_Huge", Config.Toolbar_ButtonSize_Huge)

    End Sub

    ' Fill all entry controls with configuration data
    Public Overrides Sub OnLevelChanged()
        MyBase.OnLevelChanged()

        m_bolFilling = True
        Try
            ' Fill three-state checkboxes
            FillThreeCheck(chkDisplayCentres, "Display_Centres", False, True, "")
            FillThreeCheck(chkEllipseFoci, "Ellipse_Foci", False, True, "")
            FillThreeCheck(chkSelectionBounds, "Selection_Bounds", False, True, "")
            FillThreeCheck(chkProtractorLargeText, "Measure_Large_Text", False, True, "")
            FillThreeCheck(chkLowGraphics, "Low_Graphics", False, True, "")
            FillThreeCheck(chkTooltips, "Tooltips", False, True, "")
            ' KeyShortcuts is the only checkbox passed True as the third argument, where all the
            ' others pass False.
            FillThreeCheck(chkKeyShortcuts, "KeyShortcuts", True, True, "")

            ' Fill combo boxes
            FillConfigCombo(cmbUnits, "Units", 0)
            FillConfigCombo(cmbToolbarSize, "Toolbar_Button_Size", Config.Toolbar_ButtonSize_Default)

            FillThreeCheck(chkSmallerTools, "Smaller_Tools", False, True, "")
            FillThreeCheck(chkDisplayOrigin, "Display_Origin", False, True, "")

            ' Three-state checkboxes with dependencies
            chkEllipseFoci.Visible = chkDisplayCentres.EffectiveState

            ' Button style links hidden for lower levels
            pnlButtonStyle.Visible = (m_eLevel = Config.Levels.User)

            ' Measure indicator can't be default (but can be disabled and defers to system)
            pnlMeasureIndicator.Visible = (m_eLevel = Config.Levels.User)
            ' Reads from m_objApplied rather than m_objConfig, which the handlers write, and falls
            ' back to red's ARGB integer when the key is absent.
            colMeasureIndicator.CurrentColour = Color.FromArgb(m_objApplied.ReadInteger("Measure_Indicator_Colour", Color.Red.ToArgb))

        Finally
            ' Clearing the flag in Finally keeps it from staying set if any fill call throws.
            m_bolFilling = False
        End Try
    End Sub

    ' Unit selected from dropdown list
    Private Sub cmbUnits_UserChangedValue() Handles cmbUnits.UserChangedValue
        ' Integer.MinValue means no selection, so the key is removed instead of storing that
        ' value.
        If cmbUnits.Value = Integer.MinValue Then
            m_objConfig.RemoveValue("Units")
        Else
            m_objConfig.Write("Units", cmbUnits.Value)
        End If
        WrittenToCurrent()
    End Sub

    ' Display centres state changed
    Private Sub chkDisplayCentres_StateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisplayCentres.StateChanged
        ' Uses the same EffectiveState rule as the fill, so visibility agrees whether it changes
        ' from the user or from a refill.
        chkEllipseFoci.Visible = chkDisplayCentres.EffectiveState
    End Sub

    ' Link to customise action buttons
    Private Sub lnkButtonStyleAction_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkButtonStyleAction.LinkClicked
        ' Only an OK result marks the page as written, and a cancelled dialog leaves it unmarked.
        If frmUserButtonStyle.Display(m_objConfig, frmUserButtonStyle.enumButtonStyle.ActionButtons) = DialogResult.OK Then WrittenToCurrent()
    End Sub

    ' Link to customise selected-object buttons
    Private Sub lnkButtonStyleSelection_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkButtonStyleSelection.LinkClicked
        If frmUserButtonStyle.Display(m_objConfig, frmUserButtonStyle.enumButtonStyle.SelectionButtons) = DialogResult.OK Then WrittenToCurrent()
    End Sub

    ' Toolbar size combo changed
    Private Sub cmbToolbarSize_UserChangedValue() Handles cmbToolbarSize.UserChangedValue
        ' Uses the same rule as the units combo, where Integer.MinValue removes the key.
        If cmbToolbarSize.Value = Integer.MinValue Then
            m_objConfig.RemoveValue("Toolbar_Button_Size")
        Else
            m_objConfig.Write("Toolbar_Button_Size", cmbToolbarSize.Value)
        End If
        WrittenToCurrent()
    End Sub

    ' Measure indicator colour
    Private Sub colMeasureIndicator_UserChangedColour(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles colMeasureIndicator.UserChangedColour
        ' Saved as an ARGB integer to match the ReadInteger at fill time, and this handler has no
        ' path that removes the key.
        m_objConfig.Write("Measure_Indicator_Colour", colMeasureIndicator.CurrentColour.ToArgb())
        WrittenToCurrent()
    End Sub
End Class
