' Configuration page that, whenever the level changes, refills its editing check boxes from their
' named settings and shows two of them only under extra conditions.
Public Partial Class cfgEditing
    Inherits ConfigPage

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Overrides Sub OnLevelChanged()
        MyBase.OnLevelChanged()

        ' The flag stays set for the whole refill, and the Finally block clears it even if a fill
        ' throws.
        m_bolFilling = True
        Try
            'EDITING
            FillThreeCheck(chkSelectorAfterCreate, "SelectorAfterCreate", False, True, "")
            FillThreeCheck(chkMovingShadow, "Moving_Shadow", True, True, "")
            FillThreeCheck(chkShapeResize, "Shape_Resize", True, True, "")
            FillThreeCheck(chkAdvancedGraphics, "Advanced_Graphics", False, True, "")
            FillThreeCheck(chkContextMenu, "Context_Menus", False, True, "")
            FillThreeCheck(chkWindowsColours, "Windows_Colours", False, True, "")
            ' Shown only when the applied Advanced_Colours setting reads true.
            chkWindowsColours.Visible = m_objApplied.ReadBoolean("Advanced_Colours", True)
            FillThreeCheck(chkAlwaysPixels, "Always_Pixels", False, True, "")
            ' Visibility follows frmEditConfig.Advanced rather than a stored setting.
            chkAlwaysPixels.Visible = frmEditConfig.Advanced
        Finally
            m_bolFilling = False
        End Try
    End Sub

End Class
