<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgDisplay
    Inherits Splash.ConfigPage

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Label8 As System.Windows.Forms.Label
        Dim Label23 As System.Windows.Forms.Label
        Dim Label43 As System.Windows.Forms.Label
        Me.pnlDisplay = New System.Windows.Forms.TableLayoutPanel
        Me.chkTooltips = New Splash.ThreeCheck
        Me.chkDisplayCentres = New Splash.ThreeCheck
        Me.cmbUnits = New Splash.ConfigCombo
        Me.chkProtractorLargeText = New Splash.ThreeCheck
        Me.chkLowGraphics = New Splash.ThreeCheck
        Me.chkKeyShortcuts = New Splash.ThreeCheck
        Me.chkSmallerTools = New Splash.ThreeCheck
        Me.chkSelectionBounds = New Splash.ThreeCheck
        Me.chkDisplayOrigin = New Splash.ThreeCheck
        Me.chkEllipseFoci = New Splash.ThreeCheck
        Me.pnlButtonStyle = New System.Windows.Forms.FlowLayoutPanel
        Me.Label7 = New System.Windows.Forms.Label
        Me.lnkButtonStyleAction = New System.Windows.Forms.LinkLabel
        Me.lnkButtonStyleSelection = New System.Windows.Forms.LinkLabel
        Me.Label55 = New System.Windows.Forms.Label
        Me.cmbToolbarSize = New Splash.ConfigCombo
        Me.colMeasureIndicator = New Splash.ColourPicker
        Me.pnlMeasureIndicator = New System.Windows.Forms.FlowLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Label8 = New System.Windows.Forms.Label
        Label23 = New System.Windows.Forms.Label
        Label43 = New System.Windows.Forms.Label
        Me.pnlDisplay.SuspendLayout()
        Me.pnlButtonStyle.SuspendLayout()
        Me.pnlMeasureIndicator.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label8
        '
        Label8.AutoSize = True
        Label8.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlDisplay.SetColumnSpan(Label8, 3)
        Label8.Dock = System.Windows.Forms.DockStyle.Top
        Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label8.Location = New System.Drawing.Point(3, 0)
        Label8.Name = "Label8"
        Label8.Size = New System.Drawing.Size(525, 20)
        Label8.TabIndex = 0
        Label8.Text = "[Config_Display]"
        '
        'Label23
        '
        Label23.AutoSize = True
        Label23.Dock = System.Windows.Forms.DockStyle.Top
        Label23.Location = New System.Drawing.Point(3, 110)
        Label23.Margin = New System.Windows.Forms.Padding(3, 0, 3, 4)
        Label23.Name = "Label23"
        Label23.Size = New System.Drawing.Size(259, 13)
        Label23.TabIndex = 5
        Label23.Text = "[Config_Units]"
        Label23.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label43
        '
        Label43.AutoSize = True
        Me.pnlDisplay.SetColumnSpan(Label43, 2)
        Label43.Dock = System.Windows.Forms.DockStyle.Fill
        Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label43.Location = New System.Drawing.Point(3, 257)
        Label43.Name = "Label43"
        Label43.Size = New System.Drawing.Size(525, 13)
        Label43.TabIndex = 16
        Label43.Text = "[Config_Key_Shortcuts_Note]"
        '
        'pnlDisplay
        '
        Me.pnlDisplay.AutoScroll = True
        Me.pnlDisplay.ColumnCount = 3
        Me.pnlDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlDisplay.Controls.Add(Me.chkTooltips, 1, 8)
        Me.pnlDisplay.Controls.Add(Label8, 0, 0)
        Me.pnlDisplay.Controls.Add(Me.chkDisplayCentres, 1, 1)
        Me.pnlDisplay.Controls.Add(Me.cmbUnits, 2, 4)
        Me.pnlDisplay.Controls.Add(Label23, 1, 4)
        Me.pnlDisplay.Controls.Add(Me.chkProtractorLargeText, 1, 7)
        Me.pnlDisplay.Controls.Add(Me.chkLowGraphics, 1, 5)
        Me.pnlDisplay.Controls.Add(Me.chkKeyShortcuts, 1, 10)
        Me.pnlDisplay.Controls.Add(Label43, 1, 11)
        Me.pnlDisplay.Controls.Add(Me.chkSmallerTools, 1, 14)
        Me.pnlDisplay.Controls.Add(Me.chkSelectionBounds, 1, 3)
        Me.pnlDisplay.Controls.Add(Me.chkDisplayOrigin, 1, 15)
        Me.pnlDisplay.Controls.Add(Me.chkEllipseFoci, 1, 2)
        Me.pnlDisplay.Controls.Add(Me.pnlButtonStyle, 1, 18)
        Me.pnlDisplay.Controls.Add(Me.Label55, 1, 17)
        Me.pnlDisplay.Controls.Add(Me.cmbToolbarSize, 2, 17)
        Me.pnlDisplay.Controls.Add(Me.pnlMeasureIndicator, 1, 19)
        Me.pnlDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDisplay.Location = New System.Drawing.Point(0, 0)
        Me.pnlDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlDisplay.Name = "pnlDisplay"
        Me.pnlDisplay.Padding = New System.Windows.Forms.Padding(0, 0, 32, 0)
        Me.pnlDisplay.RowCount = 21
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlDisplay.Size = New System.Drawing.Size(563, 554)
        Me.pnlDisplay.TabIndex = 53
        '
        'chkTooltips
        '
        Me.chkTooltips.AlwaysUseAdvanced = False
        Me.chkTooltips.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkTooltips, 2)
        Me.chkTooltips.DefaultState = True
        Me.chkTooltips.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkTooltips.ExplicitOffMode = False
        Me.chkTooltips.Location = New System.Drawing.Point(3, 200)
        Me.chkTooltips.Name = "chkTooltips"
        Me.chkTooltips.Size = New System.Drawing.Size(525, 24)
        Me.chkTooltips.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkTooltips.TabIndex = 13
        Me.chkTooltips.Tag = ""
        Me.chkTooltips.Text = "[Config_Tooltips]"
        '
        'chkDisplayCentres
        '
        Me.chkDisplayCentres.AlwaysUseAdvanced = False
        Me.chkDisplayCentres.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkDisplayCentres, 2)
        Me.chkDisplayCentres.DefaultState = True
        Me.chkDisplayCentres.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkDisplayCentres.ExplicitOffMode = False
        Me.chkDisplayCentres.Location = New System.Drawing.Point(3, 23)
        Me.chkDisplayCentres.Name = "chkDisplayCentres"
        Me.chkDisplayCentres.Size = New System.Drawing.Size(525, 24)
        Me.chkDisplayCentres.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkDisplayCentres.TabIndex = 1
        Me.chkDisplayCentres.Tag = ""
        Me.chkDisplayCentres.Text = "[Config_ShowCentres]"
        '
        'cmbUnits
        '
        Me.cmbUnits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbUnits.Location = New System.Drawing.Point(268, 113)
        Me.cmbUnits.Name = "cmbUnits"
        Me.cmbUnits.Size = New System.Drawing.Size(260, 21)
        Me.cmbUnits.TabIndex = 4
        '
        'chkProtractorLargeText
        '
        Me.chkProtractorLargeText.AlwaysUseAdvanced = False
        Me.chkProtractorLargeText.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkProtractorLargeText, 2)
        Me.chkProtractorLargeText.DefaultState = True
        Me.chkProtractorLargeText.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkProtractorLargeText.ExplicitOffMode = False
        Me.chkProtractorLargeText.Location = New System.Drawing.Point(3, 170)
        Me.chkProtractorLargeText.Name = "chkProtractorLargeText"
        Me.chkProtractorLargeText.Size = New System.Drawing.Size(525, 24)
        Me.chkProtractorLargeText.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkProtractorLargeText.TabIndex = 8
        Me.chkProtractorLargeText.Tag = ""
        Me.chkProtractorLargeText.Text = "[Config_Measure_Large_Text]"
        '
        'chkLowGraphics
        '
        Me.chkLowGraphics.AlwaysUseAdvanced = False
        Me.chkLowGraphics.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkLowGraphics, 2)
        Me.chkLowGraphics.DefaultState = True
        Me.chkLowGraphics.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkLowGraphics.ExplicitOffMode = False
        Me.chkLowGraphics.Location = New System.Drawing.Point(3, 140)
        Me.chkLowGraphics.Name = "chkLowGraphics"
        Me.chkLowGraphics.Size = New System.Drawing.Size(525, 24)
        Me.chkLowGraphics.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkLowGraphics.TabIndex = 10
        Me.chkLowGraphics.Tag = ""
        Me.chkLowGraphics.Text = "[Config_Low_Graphics]"
        '
        'chkKeyShortcuts
        '
        Me.chkKeyShortcuts.AlwaysUseAdvanced = False
        Me.chkKeyShortcuts.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkKeyShortcuts, 2)
        Me.chkKeyShortcuts.DefaultState = True
        Me.chkKeyShortcuts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkKeyShortcuts.ExplicitOffMode = False
        Me.chkKeyShortcuts.Location = New System.Drawing.Point(3, 230)
        Me.chkKeyShortcuts.Name = "chkKeyShortcuts"
        Me.chkKeyShortcuts.Size = New System.Drawing.Size(525, 24)
        Me.chkKeyShortcuts.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkKeyShortcuts.TabIndex = 15
        Me.chkKeyShortcuts.Tag = ""
        Me.chkKeyShortcuts.Text = "[Config_Key_Shortcuts]"
        '
        'chkSmallerTools
        '
        Me.chkSmallerTools.AlwaysUseAdvanced = False
        Me.chkSmallerTools.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkSmallerTools, 2)
        Me.chkSmallerTools.DefaultState = True
        Me.chkSmallerTools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSmallerTools.ExplicitOffMode = False
        Me.chkSmallerTools.Location = New System.Drawing.Point(3, 273)
        Me.chkSmallerTools.Name = "chkSmallerTools"
        Me.chkSmallerTools.Size = New System.Drawing.Size(525, 24)
        Me.chkSmallerTools.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkSmallerTools.TabIndex = 19
        Me.chkSmallerTools.Tag = ""
        Me.chkSmallerTools.Text = "[Config_Smaller_Tools]"
        '
        'chkSelectionBounds
        '
        Me.chkSelectionBounds.AlwaysUseAdvanced = False
        Me.chkSelectionBounds.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkSelectionBounds, 2)
        Me.chkSelectionBounds.DefaultState = True
        Me.chkSelectionBounds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSelectionBounds.ExplicitOffMode = False
        Me.chkSelectionBounds.Location = New System.Drawing.Point(3, 83)
        Me.chkSelectionBounds.Name = "chkSelectionBounds"
        Me.chkSelectionBounds.Size = New System.Drawing.Size(525, 24)
        Me.chkSelectionBounds.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkSelectionBounds.TabIndex = 23
        Me.chkSelectionBounds.Tag = ""
        Me.chkSelectionBounds.Text = "[Menu_SelectionBounds]"
        '
        'chkDisplayOrigin
        '
        Me.chkDisplayOrigin.AlwaysUseAdvanced = False
        Me.chkDisplayOrigin.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkDisplayOrigin, 2)
        Me.chkDisplayOrigin.DefaultState = True
        Me.chkDisplayOrigin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayOrigin.ExplicitOffMode = False
        Me.chkDisplayOrigin.Location = New System.Drawing.Point(3, 303)
        Me.chkDisplayOrigin.Name = "chkDisplayOrigin"
        Me.chkDisplayOrigin.Size = New System.Drawing.Size(525, 24)
        Me.chkDisplayOrigin.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkDisplayOrigin.TabIndex = 24
        Me.chkDisplayOrigin.Tag = ""
        Me.chkDisplayOrigin.Text = "[Config_Display_Origin]"
        '
        'chkEllipseFoci
        '
        Me.chkEllipseFoci.AlwaysUseAdvanced = False
        Me.chkEllipseFoci.Checked = True
        Me.pnlDisplay.SetColumnSpan(Me.chkEllipseFoci, 2)
        Me.chkEllipseFoci.DefaultState = True
        Me.chkEllipseFoci.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkEllipseFoci.ExplicitOffMode = False
        Me.chkEllipseFoci.Location = New System.Drawing.Point(3, 53)
        Me.chkEllipseFoci.Name = "chkEllipseFoci"
        Me.chkEllipseFoci.Size = New System.Drawing.Size(525, 24)
        Me.chkEllipseFoci.State = Microsoft.VisualBasic.TriState.[True]
        Me.chkEllipseFoci.TabIndex = 26
        Me.chkEllipseFoci.Tag = ""
        Me.chkEllipseFoci.Text = "[Config_EllipseFoci]"
        Me.chkEllipseFoci.Visible = False
        '
        'pnlButtonStyle
        '
        Me.pnlButtonStyle.AutoSize = True
        Me.pnlDisplay.SetColumnSpan(Me.pnlButtonStyle, 2)
        Me.pnlButtonStyle.Controls.Add(Me.Label7)
        Me.pnlButtonStyle.Controls.Add(Me.lnkButtonStyleAction)
        Me.pnlButtonStyle.Controls.Add(Me.lnkButtonStyleSelection)
        Me.pnlButtonStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlButtonStyle.Location = New System.Drawing.Point(3, 362)
        Me.pnlButtonStyle.Name = "pnlButtonStyle"
        Me.pnlButtonStyle.Size = New System.Drawing.Size(525, 13)
        Me.pnlButtonStyle.TabIndex = 28
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(103, 13)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "[Config_ButtonStyle]"
        '
        'lnkButtonStyleAction
        '
        Me.lnkButtonStyleAction.AutoSize = True
        Me.lnkButtonStyleAction.Location = New System.Drawing.Point(112, 0)
        Me.lnkButtonStyleAction.Name = "lnkButtonStyleAction"
        Me.lnkButtonStyleAction.Size = New System.Drawing.Size(139, 13)
        Me.lnkButtonStyleAction.TabIndex = 27
        Me.lnkButtonStyleAction.TabStop = True
        Me.lnkButtonStyleAction.Text = "[Config_ButtonStyle_Action]"
        '
        'lnkButtonStyleSelection
        '
        Me.lnkButtonStyleSelection.AutoSize = True
        Me.lnkButtonStyleSelection.Location = New System.Drawing.Point(257, 0)
        Me.lnkButtonStyleSelection.Name = "lnkButtonStyleSelection"
        Me.lnkButtonStyleSelection.Size = New System.Drawing.Size(153, 13)
        Me.lnkButtonStyleSelection.TabIndex = 29
        Me.lnkButtonStyleSelection.TabStop = True
        Me.lnkButtonStyleSelection.Text = "[Config_ButtonStyle_Selection]"
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label55.Location = New System.Drawing.Point(3, 330)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(259, 29)
        Me.Label55.TabIndex = 29
        Me.Label55.Text = "[Config_Toolbar_Size]"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbToolbarSize
        '
        Me.cmbToolbarSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbToolbarSize.Location = New System.Drawing.Point(268, 333)
        Me.cmbToolbarSize.Name = "cmbToolbarSize"
        Me.cmbToolbarSize.Size = New System.Drawing.Size(260, 23)
        Me.cmbToolbarSize.TabIndex = 30
        Me.cmbToolbarSize.Tag = "Toolbar_Button_Size"
        '
        'colMeasureIndicator
        '
        Me.colMeasureIndicator.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.colMeasureIndicator.Cursor = System.Windows.Forms.Cursors.Hand
        Me.colMeasureIndicator.Location = New System.Drawing.Point(3, 3)
        Me.colMeasureIndicator.Name = "colMeasureIndicator"
        Me.colMeasureIndicator.Size = New System.Drawing.Size(51, 27)
        Me.colMeasureIndicator.TabIndex = 31
        Me.colMeasureIndicator.Text = "ColourPicker1"
        '
        'pnlMeasureIndicator
        '
        Me.pnlDisplay.SetColumnSpan(Me.pnlMeasureIndicator, 2)
        Me.pnlMeasureIndicator.Controls.Add(Me.colMeasureIndicator)
        Me.pnlMeasureIndicator.Controls.Add(Me.Label1)
        Me.pnlMeasureIndicator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMeasureIndicator.Location = New System.Drawing.Point(0, 378)
        Me.pnlMeasureIndicator.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMeasureIndicator.MinimumSize = New System.Drawing.Size(50, 30)
        Me.pnlMeasureIndicator.Name = "pnlMeasureIndicator"
        Me.pnlMeasureIndicator.Size = New System.Drawing.Size(531, 30)
        Me.pnlMeasureIndicator.TabIndex = 32
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(60, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(161, 13)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "[Config_MeasureIndicatorColour]"
        '
        'cfgDisplay
        '
        Me.Controls.Add(Me.pnlDisplay)
        Me.Name = "cfgDisplay"
        Me.Size = New System.Drawing.Size(563, 554)
        Me.pnlDisplay.ResumeLayout(False)
        Me.pnlDisplay.PerformLayout()
        Me.pnlButtonStyle.ResumeLayout(False)
        Me.pnlButtonStyle.PerformLayout()
        Me.pnlMeasureIndicator.ResumeLayout(False)
        Me.pnlMeasureIndicator.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlDisplay As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chkTooltips As Splash.ThreeCheck
    Private WithEvents chkDisplayCentres As Splash.ThreeCheck
    Private WithEvents cmbUnits As Splash.ConfigCombo
    Private WithEvents chkProtractorLargeText As Splash.ThreeCheck
    Private WithEvents chkLowGraphics As Splash.ThreeCheck
    Private WithEvents chkKeyShortcuts As Splash.ThreeCheck
    Private WithEvents chkSmallerTools As Splash.ThreeCheck
    Private WithEvents chkSelectionBounds As Splash.ThreeCheck
    Private WithEvents chkDisplayOrigin As Splash.ThreeCheck
    Private WithEvents chkEllipseFoci As Splash.ThreeCheck
    Private WithEvents pnlButtonStyle As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents lnkButtonStyleAction As System.Windows.Forms.LinkLabel
    Private WithEvents lnkButtonStyleSelection As System.Windows.Forms.LinkLabel
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Private WithEvents cmbToolbarSize As Splash.ConfigCombo
    Friend WithEvents pnlMeasureIndicator As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents colMeasureIndicator As ColourPicker
    Private WithEvents Label1 As System.Windows.Forms.Label

End Class
