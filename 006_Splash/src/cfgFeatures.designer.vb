<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgFeatures
    Inherits Global.Splash.ConfigPage

    'Form overrides dispose to clean up the component list.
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
        Me.tpFeaturesPalettes = New System.Windows.Forms.TabPage
        Me.pnlFeaturesPalettes = New System.Windows.Forms.TableLayoutPanel
        Me.pnlFeaturesOther = New System.Windows.Forms.TableLayoutPanel
        Me.chkDisplayTools = New Splash.ThreeCheck
        Me.chkShowPrompts = New Splash.ThreeCheck
        Me.chkShowInfoMeasurement = New Splash.ThreeCheck
        Me.chkPageList = New Splash.ThreeCheck
        Me.chkAdvancedColours = New Splash.ThreeCheck
        Me.chkDisplayEditSettings = New Splash.ThreeCheck
        Me.chkDisplayTransformMoveCopy = New Splash.ThreeCheck
        Me.chkMultipleDocuments = New Splash.ThreeCheck
        Me.lblMultipleDocumentWarning = New System.Windows.Forms.Label
        Me.chkDisplayToolbar = New Splash.ThreeCheck
        Me.chkDisplayToolbarUser = New Splash.ThreeCheck
        Me.chkDisplayToolbarSnap = New Splash.ThreeCheck
        Me.chkShowPointerButtons = New Splash.ThreeCheck
        Me.chkDisplayToolbarVerbs = New Splash.ThreeCheck
        Me.chkShowToggleSelect = New Splash.ThreeCheck
        Me.pnlFeatures = New System.Windows.Forms.TableLayoutPanel
        Me.chkDisplayDefaultOff = New System.Windows.Forms.CheckBox
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel
        Me.lnkFeaturesDefault = New System.Windows.Forms.LinkLabel
        Me.lnkFeaturesOn = New System.Windows.Forms.LinkLabel
        Me.lnkFeaturesOff = New System.Windows.Forms.LinkLabel
        Me.chkHideMenu = New System.Windows.Forms.CheckBox
        Dim Label33 As System.Windows.Forms.Label
        Dim Label34 As System.Windows.Forms.Label
        Dim Label36 As System.Windows.Forms.Label
        Dim tcFeatures As System.Windows.Forms.TabControl
        Dim tpFeaturesOther As System.Windows.Forms.TabPage
        Dim Label25 As System.Windows.Forms.Label
        Label33 = New System.Windows.Forms.Label
        Label34 = New System.Windows.Forms.Label
        Label36 = New System.Windows.Forms.Label
        tcFeatures = New System.Windows.Forms.TabControl
        tpFeaturesOther = New System.Windows.Forms.TabPage
        Label25 = New System.Windows.Forms.Label
        tcFeatures.SuspendLayout()
        Me.tpFeaturesPalettes.SuspendLayout()
        tpFeaturesOther.SuspendLayout()
        Me.pnlFeaturesOther.SuspendLayout()
        Me.pnlFeatures.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label33
        '
        Label33.AutoSize = True
        Label33.BackColor = System.Drawing.Color.PowderBlue
        Label33.Dock = System.Windows.Forms.DockStyle.Fill
        Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label33.Location = New System.Drawing.Point(3, 0)
        Label33.Name = "Label33"
        Label33.Size = New System.Drawing.Size(616, 20)
        Label33.TabIndex = 2
        Label33.Text = "[Config_FeaturesTitle]"
        '
        'Label34
        '
        Label34.AutoSize = True
        Label34.Dock = System.Windows.Forms.DockStyle.Fill
        Label34.Location = New System.Drawing.Point(3, 20)
        Label34.Name = "Label34"
        Label34.Size = New System.Drawing.Size(616, 13)
        Label34.TabIndex = 3
        Label34.Text = "[Config_FeaturesExplain]"
        '
        'Label36
        '
        Label36.AutoSize = True
        Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label36.Location = New System.Drawing.Point(3, 0)
        Label36.Name = "Label36"
        Label36.Size = New System.Drawing.Size(101, 13)
        Label36.TabIndex = 0
        Label36.Text = "[Config_FeaturesAll]"
        '
        'tcFeatures
        '
        tcFeatures.Controls.Add(Me.tpFeaturesPalettes)
        tcFeatures.Controls.Add(tpFeaturesOther)
        tcFeatures.Dock = System.Windows.Forms.DockStyle.Fill
        tcFeatures.Location = New System.Drawing.Point(3, 78)
        tcFeatures.Name = "tcFeatures"
        tcFeatures.SelectedIndex = 0
        tcFeatures.Size = New System.Drawing.Size(616, 422)
        tcFeatures.TabIndex = 34
        '
        'tpFeaturesPalettes
        '
        Me.tpFeaturesPalettes.BackColor = System.Drawing.SystemColors.Control
        Me.tpFeaturesPalettes.Controls.Add(Me.pnlFeaturesPalettes)
        Me.tpFeaturesPalettes.Location = New System.Drawing.Point(4, 22)
        Me.tpFeaturesPalettes.Name = "tpFeaturesPalettes"
        Me.tpFeaturesPalettes.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFeaturesPalettes.Size = New System.Drawing.Size(608, 396)
        Me.tpFeaturesPalettes.TabIndex = 0
        Me.tpFeaturesPalettes.Text = "[Config_FeaturesPalettes]"
        '
        'pnlFeaturesPalettes
        '
        Me.pnlFeaturesPalettes.AutoScroll = True
        Me.pnlFeaturesPalettes.ColumnCount = 3
        Me.pnlFeaturesPalettes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 250.0!))
        Me.pnlFeaturesPalettes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlFeaturesPalettes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlFeaturesPalettes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFeaturesPalettes.Location = New System.Drawing.Point(3, 3)
        Me.pnlFeaturesPalettes.Name = "pnlFeaturesPalettes"
        Me.pnlFeaturesPalettes.RowCount = 2
        Me.pnlFeaturesPalettes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlFeaturesPalettes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlFeaturesPalettes.Size = New System.Drawing.Size(602, 390)
        Me.pnlFeaturesPalettes.TabIndex = 0
        '
        'tpFeaturesOther
        '
        tpFeaturesOther.BackColor = System.Drawing.SystemColors.Control
        tpFeaturesOther.Controls.Add(Me.pnlFeaturesOther)
        tpFeaturesOther.Location = New System.Drawing.Point(4, 22)
        tpFeaturesOther.Name = "tpFeaturesOther"
        tpFeaturesOther.Padding = New System.Windows.Forms.Padding(3)
        tpFeaturesOther.Size = New System.Drawing.Size(608, 396)
        tpFeaturesOther.TabIndex = 1
        tpFeaturesOther.Text = "[Config_FeaturesOther]"
        '
        'pnlFeaturesOther
        '
        Me.pnlFeaturesOther.AutoScroll = True
        Me.pnlFeaturesOther.ColumnCount = 2
        Me.pnlFeaturesOther.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlFeaturesOther.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlFeaturesOther.Controls.Add(Me.chkDisplayTools, 0, 4)
        Me.pnlFeaturesOther.Controls.Add(Me.chkShowPrompts, 0, 3)
        Me.pnlFeaturesOther.Controls.Add(Me.chkShowInfoMeasurement, 0, 2)
        Me.pnlFeaturesOther.Controls.Add(Me.chkPageList, 0, 1)
        Me.pnlFeaturesOther.Controls.Add(Me.chkAdvancedColours, 0, 6)
        Me.pnlFeaturesOther.Controls.Add(Me.chkDisplayEditSettings, 0, 7)
        Me.pnlFeaturesOther.Controls.Add(Me.chkDisplayTransformMoveCopy, 0, 5)
        Me.pnlFeaturesOther.Controls.Add(Me.chkMultipleDocuments, 0, 8)
        Me.pnlFeaturesOther.Controls.Add(Me.lblMultipleDocumentWarning, 0, 9)
        Me.pnlFeaturesOther.Controls.Add(Me.chkDisplayToolbar, 1, 1)
        Me.pnlFeaturesOther.Controls.Add(Me.chkDisplayToolbarUser, 1, 2)
        Me.pnlFeaturesOther.Controls.Add(Me.chkDisplayToolbarSnap, 1, 3)
        Me.pnlFeaturesOther.Controls.Add(Label25, 1, 4)
        Me.pnlFeaturesOther.Controls.Add(Me.chkShowPointerButtons, 1, 5)
        Me.pnlFeaturesOther.Controls.Add(Me.chkDisplayToolbarVerbs, 1, 6)
        Me.pnlFeaturesOther.Controls.Add(Me.chkShowToggleSelect, 1, 7)
        Me.pnlFeaturesOther.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFeaturesOther.Location = New System.Drawing.Point(3, 3)
        Me.pnlFeaturesOther.Name = "pnlFeaturesOther"
        Me.pnlFeaturesOther.RowCount = 11
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeaturesOther.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlFeaturesOther.Size = New System.Drawing.Size(602, 390)
        Me.pnlFeaturesOther.TabIndex = 59
        '
        'chkDisplayTools
        '
        Me.chkDisplayTools.Checked = True
        Me.chkDisplayTools.DefaultState = True
        Me.chkDisplayTools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayTools.ExplicitOffMode = False
        Me.chkDisplayTools.Location = New System.Drawing.Point(3, 93)
        Me.chkDisplayTools.Name = "chkDisplayTools"
        Me.chkDisplayTools.Size = New System.Drawing.Size(295, 24)
        Me.chkDisplayTools.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayTools.TabIndex = 7
        Me.chkDisplayTools.Text = "[Config_DisplayTools]"
        '
        'chkShowPrompts
        '
        Me.chkShowPrompts.Checked = True
        Me.chkShowPrompts.DefaultState = True
        Me.chkShowPrompts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShowPrompts.ExplicitOffMode = False
        Me.chkShowPrompts.Location = New System.Drawing.Point(3, 63)
        Me.chkShowPrompts.Name = "chkShowPrompts"
        Me.chkShowPrompts.Size = New System.Drawing.Size(295, 24)
        Me.chkShowPrompts.State = Microsoft.VisualBasic.TriState.True
        Me.chkShowPrompts.TabIndex = 6
        Me.chkShowPrompts.Text = "[Config_DisplayPrompts]"
        '
        'chkShowInfoMeasurement
        '
        Me.chkShowInfoMeasurement.Checked = True
        Me.chkShowInfoMeasurement.DefaultState = True
        Me.chkShowInfoMeasurement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShowInfoMeasurement.ExplicitOffMode = False
        Me.chkShowInfoMeasurement.Location = New System.Drawing.Point(3, 33)
        Me.chkShowInfoMeasurement.Name = "chkShowInfoMeasurement"
        Me.chkShowInfoMeasurement.Size = New System.Drawing.Size(295, 24)
        Me.chkShowInfoMeasurement.State = Microsoft.VisualBasic.TriState.True
        Me.chkShowInfoMeasurement.TabIndex = 5
        Me.chkShowInfoMeasurement.Text = "[Config_DisplayInfoMeasurement]"
        '
        'chkPageList
        '
        Me.chkPageList.Checked = True
        Me.chkPageList.DefaultState = True
        Me.chkPageList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkPageList.ExplicitOffMode = False
        Me.chkPageList.Location = New System.Drawing.Point(3, 3)
        Me.chkPageList.Name = "chkPageList"
        Me.chkPageList.Size = New System.Drawing.Size(295, 24)
        Me.chkPageList.State = Microsoft.VisualBasic.TriState.True
        Me.chkPageList.TabIndex = 4
        Me.chkPageList.Text = "[Config_DisplayPageList]"
        '
        'chkAdvancedColours
        '
        Me.chkAdvancedColours.Checked = True
        Me.chkAdvancedColours.DefaultState = True
        Me.chkAdvancedColours.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkAdvancedColours.ExplicitOffMode = False
        Me.chkAdvancedColours.Location = New System.Drawing.Point(3, 153)
        Me.chkAdvancedColours.Name = "chkAdvancedColours"
        Me.chkAdvancedColours.Size = New System.Drawing.Size(295, 24)
        Me.chkAdvancedColours.State = Microsoft.VisualBasic.TriState.True
        Me.chkAdvancedColours.TabIndex = 14
        Me.chkAdvancedColours.Text = "[Config_DisplayAdvancedColours]"
        '
        'chkDisplayEditSettings
        '
        Me.chkDisplayEditSettings.Checked = True
        Me.chkDisplayEditSettings.DefaultState = True
        Me.chkDisplayEditSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayEditSettings.ExplicitOffMode = False
        Me.chkDisplayEditSettings.Location = New System.Drawing.Point(3, 183)
        Me.chkDisplayEditSettings.Name = "chkDisplayEditSettings"
        Me.chkDisplayEditSettings.Size = New System.Drawing.Size(295, 24)
        Me.chkDisplayEditSettings.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayEditSettings.TabIndex = 15
        Me.chkDisplayEditSettings.Text = "[Config_DisplayEditSettings]"
        '
        'chkDisplayTransformMoveCopy
        '
        Me.chkDisplayTransformMoveCopy.Checked = True
        Me.chkDisplayTransformMoveCopy.DefaultState = True
        Me.chkDisplayTransformMoveCopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayTransformMoveCopy.ExplicitOffMode = False
        Me.chkDisplayTransformMoveCopy.Location = New System.Drawing.Point(3, 123)
        Me.chkDisplayTransformMoveCopy.Name = "chkDisplayTransformMoveCopy"
        Me.chkDisplayTransformMoveCopy.Size = New System.Drawing.Size(295, 24)
        Me.chkDisplayTransformMoveCopy.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayTransformMoveCopy.TabIndex = 8
        Me.chkDisplayTransformMoveCopy.Text = "[Config_DisplayTransformMoveCopy]"
        '
        'chkMultipleDocuments
        '
        Me.chkMultipleDocuments.Checked = True
        Me.chkMultipleDocuments.DefaultState = True
        Me.chkMultipleDocuments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkMultipleDocuments.ExplicitOffMode = False
        Me.chkMultipleDocuments.Location = New System.Drawing.Point(3, 213)
        Me.chkMultipleDocuments.Name = "chkMultipleDocuments"
        Me.chkMultipleDocuments.Size = New System.Drawing.Size(295, 24)
        Me.chkMultipleDocuments.State = Microsoft.VisualBasic.TriState.True
        Me.chkMultipleDocuments.TabIndex = 16
        Me.chkMultipleDocuments.Text = "[Config_DisplayMultipleDocumentTabs]"
        '
        'lblMultipleDocumentWarning
        '
        Me.lblMultipleDocumentWarning.AutoSize = True
        Me.lblMultipleDocumentWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMultipleDocumentWarning.ForeColor = System.Drawing.Color.Red
        Me.lblMultipleDocumentWarning.Location = New System.Drawing.Point(3, 240)
        Me.lblMultipleDocumentWarning.Name = "lblMultipleDocumentWarning"
        Me.lblMultipleDocumentWarning.Size = New System.Drawing.Size(295, 13)
        Me.lblMultipleDocumentWarning.TabIndex = 32
        Me.lblMultipleDocumentWarning.Text = "[Config_MultipleDocumentWarning]"
        Me.lblMultipleDocumentWarning.Visible = False
        '
        'chkDisplayToolbar
        '
        Me.chkDisplayToolbar.Checked = True
        Me.chkDisplayToolbar.DefaultState = True
        Me.chkDisplayToolbar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayToolbar.ExplicitOffMode = False
        Me.chkDisplayToolbar.Location = New System.Drawing.Point(304, 3)
        Me.chkDisplayToolbar.Name = "chkDisplayToolbar"
        Me.chkDisplayToolbar.Size = New System.Drawing.Size(295, 24)
        Me.chkDisplayToolbar.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayToolbar.TabIndex = 9
        Me.chkDisplayToolbar.Text = "[Config_DisplayToolbar]"
        '
        'chkDisplayToolbarUser
        '
        Me.chkDisplayToolbarUser.Checked = True
        Me.chkDisplayToolbarUser.DefaultState = True
        Me.chkDisplayToolbarUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayToolbarUser.ExplicitOffMode = False
        Me.chkDisplayToolbarUser.Location = New System.Drawing.Point(304, 33)
        Me.chkDisplayToolbarUser.Name = "chkDisplayToolbarUser"
        Me.chkDisplayToolbarUser.Size = New System.Drawing.Size(295, 24)
        Me.chkDisplayToolbarUser.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayToolbarUser.TabIndex = 10
        Me.chkDisplayToolbarUser.Text = "[Config_DisplayToolbarUser]"
        '
        'chkDisplayToolbarSnap
        '
        Me.chkDisplayToolbarSnap.Checked = True
        Me.chkDisplayToolbarSnap.DefaultState = True
        Me.chkDisplayToolbarSnap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayToolbarSnap.ExplicitOffMode = False
        Me.chkDisplayToolbarSnap.Location = New System.Drawing.Point(304, 63)
        Me.chkDisplayToolbarSnap.Name = "chkDisplayToolbarSnap"
        Me.chkDisplayToolbarSnap.Size = New System.Drawing.Size(295, 24)
        Me.chkDisplayToolbarSnap.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayToolbarSnap.TabIndex = 11
        Me.chkDisplayToolbarSnap.Text = "[Config_DisplayToolbarSnap]"
        '
        'Label25
        '
        Label25.Dock = System.Windows.Forms.DockStyle.Fill
        Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label25.Location = New System.Drawing.Point(304, 93)
        Label25.Margin = New System.Windows.Forms.Padding(3)
        Label25.Name = "Label25"
        Label25.Size = New System.Drawing.Size(295, 24)
        Label25.TabIndex = 40
        Label25.Text = "[Config_Accessibility_Buttons]"
        Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkShowPointerButtons
        '
        Me.chkShowPointerButtons.Checked = True
        Me.chkShowPointerButtons.DefaultState = True
        Me.chkShowPointerButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShowPointerButtons.ExplicitOffMode = False
        Me.chkShowPointerButtons.Location = New System.Drawing.Point(304, 123)
        Me.chkShowPointerButtons.Name = "chkShowPointerButtons"
        Me.chkShowPointerButtons.Size = New System.Drawing.Size(295, 24)
        Me.chkShowPointerButtons.State = Microsoft.VisualBasic.TriState.True
        Me.chkShowPointerButtons.TabIndex = 12
        Me.chkShowPointerButtons.Text = "[Config_DisplayPointerButtons]"
        '
        'chkDisplayToolbarVerbs
        '
        Me.chkDisplayToolbarVerbs.Checked = True
        Me.chkDisplayToolbarVerbs.DefaultState = True
        Me.chkDisplayToolbarVerbs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayToolbarVerbs.ExplicitOffMode = False
        Me.chkDisplayToolbarVerbs.Location = New System.Drawing.Point(304, 153)
        Me.chkDisplayToolbarVerbs.Name = "chkDisplayToolbarVerbs"
        Me.chkDisplayToolbarVerbs.Size = New System.Drawing.Size(295, 24)
        Me.chkDisplayToolbarVerbs.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayToolbarVerbs.TabIndex = 13
        Me.chkDisplayToolbarVerbs.Text = "[Config_DisplayToolbarVerbs]"
        '
        'chkShowToggleSelect
        '
        Me.chkShowToggleSelect.Checked = True
        Me.chkShowToggleSelect.DefaultState = True
        Me.chkShowToggleSelect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShowToggleSelect.ExplicitOffMode = False
        Me.chkShowToggleSelect.Location = New System.Drawing.Point(304, 183)
        Me.chkShowToggleSelect.Name = "chkShowToggleSelect"
        Me.chkShowToggleSelect.Size = New System.Drawing.Size(295, 24)
        Me.chkShowToggleSelect.State = Microsoft.VisualBasic.TriState.True
        Me.chkShowToggleSelect.TabIndex = 41
        Me.chkShowToggleSelect.Text = "[Config_Show_ToggleSelectButton2]"
        '
        'pnlFeatures
        '
        Me.pnlFeatures.ColumnCount = 1
        Me.pnlFeatures.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlFeatures.Controls.Add(Label33, 0, 0)
        Me.pnlFeatures.Controls.Add(Label34, 0, 1)
        Me.pnlFeatures.Controls.Add(Me.chkDisplayDefaultOff, 0, 2)
        Me.pnlFeatures.Controls.Add(Me.FlowLayoutPanel2, 0, 3)
        Me.pnlFeatures.Controls.Add(tcFeatures, 0, 4)
        Me.pnlFeatures.Controls.Add(Me.chkHideMenu, 0, 5)
        Me.pnlFeatures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFeatures.Location = New System.Drawing.Point(0, 0)
        Me.pnlFeatures.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlFeatures.Name = "pnlFeatures"
        Me.pnlFeatures.RowCount = 6
        Me.pnlFeatures.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeatures.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeatures.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeatures.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeatures.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlFeatures.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.pnlFeatures.Size = New System.Drawing.Size(622, 526)
        Me.pnlFeatures.TabIndex = 67
        '
        'chkDisplayDefaultOff
        '
        Me.chkDisplayDefaultOff.AutoSize = True
        Me.chkDisplayDefaultOff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDisplayDefaultOff.Location = New System.Drawing.Point(3, 36)
        Me.chkDisplayDefaultOff.Name = "chkDisplayDefaultOff"
        Me.chkDisplayDefaultOff.Size = New System.Drawing.Size(616, 17)
        Me.chkDisplayDefaultOff.TabIndex = 0
        Me.chkDisplayDefaultOff.Text = "[Config_DisplayDefaultOff]"
        Me.chkDisplayDefaultOff.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.AutoSize = True
        Me.FlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel2.Controls.Add(Label36)
        Me.FlowLayoutPanel2.Controls.Add(Me.lnkFeaturesDefault)
        Me.FlowLayoutPanel2.Controls.Add(Me.lnkFeaturesOn)
        Me.FlowLayoutPanel2.Controls.Add(Me.lnkFeaturesOff)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(3, 59)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(616, 13)
        Me.FlowLayoutPanel2.TabIndex = 33
        '
        'lnkFeaturesDefault
        '
        Me.lnkFeaturesDefault.AutoSize = True
        Me.lnkFeaturesDefault.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkFeaturesDefault.Location = New System.Drawing.Point(110, 0)
        Me.lnkFeaturesDefault.Name = "lnkFeaturesDefault"
        Me.lnkFeaturesDefault.Size = New System.Drawing.Size(94, 13)
        Me.lnkFeaturesDefault.TabIndex = 1
        Me.lnkFeaturesDefault.TabStop = True
        Me.lnkFeaturesDefault.Text = "[Config_AllDefault]"
        '
        'lnkFeaturesOn
        '
        Me.lnkFeaturesOn.AutoSize = True
        Me.lnkFeaturesOn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkFeaturesOn.Location = New System.Drawing.Point(210, 0)
        Me.lnkFeaturesOn.Name = "lnkFeaturesOn"
        Me.lnkFeaturesOn.Size = New System.Drawing.Size(74, 13)
        Me.lnkFeaturesOn.TabIndex = 2
        Me.lnkFeaturesOn.TabStop = True
        Me.lnkFeaturesOn.Text = "[Config_AllOn]"
        '
        'lnkFeaturesOff
        '
        Me.lnkFeaturesOff.AutoSize = True
        Me.lnkFeaturesOff.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkFeaturesOff.Location = New System.Drawing.Point(290, 0)
        Me.lnkFeaturesOff.Name = "lnkFeaturesOff"
        Me.lnkFeaturesOff.Size = New System.Drawing.Size(74, 13)
        Me.lnkFeaturesOff.TabIndex = 3
        Me.lnkFeaturesOff.TabStop = True
        Me.lnkFeaturesOff.Text = "[Config_AllOff]"
        '
        'chkHideMenu
        '
        Me.chkHideMenu.AutoSize = True
        Me.chkHideMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkHideMenu.Location = New System.Drawing.Point(3, 506)
        Me.chkHideMenu.Name = "chkHideMenu"
        Me.chkHideMenu.Size = New System.Drawing.Size(616, 17)
        Me.chkHideMenu.TabIndex = 35
        Me.chkHideMenu.Text = "[Config_Hide_Menu]"
        Me.chkHideMenu.UseVisualStyleBackColor = True
        '
        'cfgFeatures
        '
        Me.Controls.Add(Me.pnlFeatures)
        Me.Name = "cfgFeatures"
        Me.Size = New System.Drawing.Size(622, 526)
        tcFeatures.ResumeLayout(False)
        Me.tpFeaturesPalettes.ResumeLayout(False)
        tpFeaturesOther.ResumeLayout(False)
        Me.pnlFeaturesOther.ResumeLayout(False)
        Me.pnlFeaturesOther.PerformLayout()
        Me.pnlFeatures.ResumeLayout(False)
        Me.pnlFeatures.PerformLayout()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlFeatures As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chkDisplayDefaultOff As System.Windows.Forms.CheckBox
    Private WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents lnkFeaturesDefault As System.Windows.Forms.LinkLabel
    Private WithEvents lnkFeaturesOn As System.Windows.Forms.LinkLabel
    Private WithEvents lnkFeaturesOff As System.Windows.Forms.LinkLabel
    Private WithEvents tpFeaturesPalettes As System.Windows.Forms.TabPage
    Private WithEvents pnlFeaturesPalettes As System.Windows.Forms.TableLayoutPanel
    Private WithEvents pnlFeaturesOther As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chkDisplayTools As Splash.ThreeCheck
    Private WithEvents chkShowPrompts As ThreeCheck
    Private WithEvents chkShowInfoMeasurement As ThreeCheck
    Private WithEvents chkPageList As ThreeCheck
    Private WithEvents chkAdvancedColours As ThreeCheck
    Private WithEvents chkDisplayEditSettings As ThreeCheck
    Private WithEvents chkDisplayTransformMoveCopy As ThreeCheck
    Private WithEvents chkMultipleDocuments As Splash.ThreeCheck
    Private WithEvents lblMultipleDocumentWarning As System.Windows.Forms.Label
    Private WithEvents chkDisplayToolbar As ThreeCheck
    Private WithEvents chkDisplayToolbarUser As ThreeCheck
    Private WithEvents chkDisplayToolbarSnap As Splash.ThreeCheck
    Private WithEvents chkShowPointerButtons As ThreeCheck
    Private WithEvents chkDisplayToolbarVerbs As ThreeCheck
    Private WithEvents chkHideMenu As System.Windows.Forms.CheckBox
    Private WithEvents chkShowToggleSelect As ThreeCheck

End Class
