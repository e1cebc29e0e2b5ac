<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgAccessibility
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
    Private Sub InitializeComponent()
        Dim Label37 As System.Windows.Forms.Label
        Dim FlowLayoutPanel4 As System.Windows.Forms.FlowLayoutPanel
        Dim Label50 As System.Windows.Forms.Label
        Dim Label52 As System.Windows.Forms.Label
        Dim Label51 As System.Windows.Forms.Label
        Dim Label1 As System.Windows.Forms.Label
        Dim FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
        Dim lblWizardIcon As System.Windows.Forms.Label
        Me.rdoMouseDefault = New System.Windows.Forms.RadioButton()
        Me.rdoMouseCustom = New System.Windows.Forms.RadioButton()
        Me.nudMouseSmall = New System.Windows.Forms.NumericUpDown()
        Me.nudMouseMedium = New System.Windows.Forms.NumericUpDown()
        Me.nudMouseLarge = New System.Windows.Forms.NumericUpDown()
        Me.cmbAccessMethod = New Splash.ConfigCombo()
        Me.pnlAccess = New System.Windows.Forms.TableLayoutPanel()
        Me.ctrVIText = New Splash.ColourPicker()
        Me.chkVIText = New Splash.ThreeCheck()
        Me.chkSeparateCursors = New Splash.ThreeCheck()
        Me.lblKeyboardUser = New System.Windows.Forms.Label()
        Me.chkDisplayJumps = New Splash.ThreeCheck()
        Me.chkShapesMenu = New Splash.ThreeCheck()
        Me.lblDocumentAccessibility = New System.Windows.Forms.Label()
        Me.chkAllowDragPlacement = New Splash.ThreeCheck()
        Me.chkShowMouseStep = New Splash.ThreeCheck()
        Me.chkShowToggleSelect = New Splash.ThreeCheck()
        Me.chkVIBackground = New Splash.ThreeCheck()
        Me.ctrVIBackground = New Splash.ColourPicker()
        Me.lnkTeacher = New System.Windows.Forms.LinkLabel()
        Me.chkAngle45 = New Splash.ThreeCheck()
        Me.pnlWizard = New System.Windows.Forms.Panel()
        Me.lnkWizard = New System.Windows.Forms.LinkLabel()
        Me.chkShowPointerButtons = New Splash.ThreeCheck()
        Me.chkPinchZoom = New Splash.ThreeCheck()
        Label37 = New System.Windows.Forms.Label()
        FlowLayoutPanel4 = New System.Windows.Forms.FlowLayoutPanel()
        Label50 = New System.Windows.Forms.Label()
        Label52 = New System.Windows.Forms.Label()
        Label51 = New System.Windows.Forms.Label()
        Label1 = New System.Windows.Forms.Label()
        FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        lblWizardIcon = New System.Windows.Forms.Label()
        FlowLayoutPanel4.SuspendLayout()
        CType(Me.nudMouseSmall, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMouseMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMouseLarge, System.ComponentModel.ISupportInitialize).BeginInit()
        FlowLayoutPanel1.SuspendLayout()
        Me.pnlAccess.SuspendLayout()
        Me.pnlWizard.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label37
        '
        Label37.AutoSize = True
        Label37.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlAccess.SetColumnSpan(Label37, 2)
        Label37.Dock = System.Windows.Forms.DockStyle.Top
        Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label37.Location = New System.Drawing.Point(3, 0)
        Label37.Name = "Label37"
        Label37.Size = New System.Drawing.Size(486, 20)
        Label37.TabIndex = 1
        Label37.Text = "[Config_Access]"
        '
        'FlowLayoutPanel4
        '
        FlowLayoutPanel4.AutoSize = True
        Me.pnlAccess.SetColumnSpan(FlowLayoutPanel4, 2)
        FlowLayoutPanel4.Controls.Add(Label50)
        FlowLayoutPanel4.Controls.Add(Me.rdoMouseDefault)
        FlowLayoutPanel4.Controls.Add(Me.rdoMouseCustom)
        FlowLayoutPanel4.Controls.Add(Me.nudMouseSmall)
        FlowLayoutPanel4.Controls.Add(Label52)
        FlowLayoutPanel4.Controls.Add(Me.nudMouseMedium)
        FlowLayoutPanel4.Controls.Add(Label51)
        FlowLayoutPanel4.Controls.Add(Me.nudMouseLarge)
        FlowLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        FlowLayoutPanel4.Location = New System.Drawing.Point(3, 286)
        FlowLayoutPanel4.Name = "FlowLayoutPanel4"
        FlowLayoutPanel4.Size = New System.Drawing.Size(486, 52)
        FlowLayoutPanel4.TabIndex = 9
        '
        'Label50
        '
        Label50.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label50.AutoSize = True
        Label50.Location = New System.Drawing.Point(3, 6)
        Label50.Name = "Label50"
        Label50.Size = New System.Drawing.Size(103, 13)
        Label50.TabIndex = 7
        Label50.Text = "[Config_MouseStep]"
        '
        'rdoMouseDefault
        '
        Me.rdoMouseDefault.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rdoMouseDefault.AutoSize = True
        Me.rdoMouseDefault.Location = New System.Drawing.Point(112, 4)
        Me.rdoMouseDefault.Name = "rdoMouseDefault"
        Me.rdoMouseDefault.Size = New System.Drawing.Size(161, 17)
        Me.rdoMouseDefault.TabIndex = 8
        Me.rdoMouseDefault.TabStop = True
        Me.rdoMouseDefault.Text = "[Config_MouseStep_Default]"
        Me.rdoMouseDefault.UseVisualStyleBackColor = True
        '
        'rdoMouseCustom
        '
        Me.rdoMouseCustom.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rdoMouseCustom.AutoSize = True
        Me.rdoMouseCustom.Location = New System.Drawing.Point(279, 6)
        Me.rdoMouseCustom.Name = "rdoMouseCustom"
        Me.rdoMouseCustom.Size = New System.Drawing.Size(14, 13)
        Me.rdoMouseCustom.TabIndex = 10
        Me.rdoMouseCustom.TabStop = True
        Me.rdoMouseCustom.UseVisualStyleBackColor = True
        '
        'nudMouseSmall
        '
        Me.nudMouseSmall.Location = New System.Drawing.Point(299, 3)
        Me.nudMouseSmall.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudMouseSmall.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMouseSmall.Name = "nudMouseSmall"
        Me.nudMouseSmall.Size = New System.Drawing.Size(50, 20)
        Me.nudMouseSmall.TabIndex = 11
        Me.nudMouseSmall.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label52
        '
        Label52.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label52.AutoSize = True
        Label52.Location = New System.Drawing.Point(355, 6)
        Label52.Name = "Label52"
        Label52.Size = New System.Drawing.Size(12, 13)
        Label52.TabIndex = 5
        Label52.Text = "/"
        Label52.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nudMouseMedium
        '
        Me.nudMouseMedium.Location = New System.Drawing.Point(373, 3)
        Me.nudMouseMedium.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudMouseMedium.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nudMouseMedium.Name = "nudMouseMedium"
        Me.nudMouseMedium.Size = New System.Drawing.Size(50, 20)
        Me.nudMouseMedium.TabIndex = 12
        Me.nudMouseMedium.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label51
        '
        Label51.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label51.AutoSize = True
        Label51.Location = New System.Drawing.Point(429, 6)
        Label51.Name = "Label51"
        Label51.Size = New System.Drawing.Size(12, 13)
        Label51.TabIndex = 4
        Label51.Text = "/"
        '
        'nudMouseLarge
        '
        Me.nudMouseLarge.Location = New System.Drawing.Point(3, 29)
        Me.nudMouseLarge.Maximum = New Decimal(New Integer() {48, 0, 0, 0})
        Me.nudMouseLarge.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.nudMouseLarge.Name = "nudMouseLarge"
        Me.nudMouseLarge.Size = New System.Drawing.Size(50, 20)
        Me.nudMouseLarge.TabIndex = 13
        Me.nudMouseLarge.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Label1
        '
        Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(3, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(126, 27)
        Label1.TabIndex = 23
        Label1.Text = "[Config_Access_Method]"
        Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlowLayoutPanel1
        '
        FlowLayoutPanel1.AutoSize = True
        Me.pnlAccess.SetColumnSpan(FlowLayoutPanel1, 2)
        FlowLayoutPanel1.Controls.Add(Label1)
        FlowLayoutPanel1.Controls.Add(Me.cmbAccessMethod)
        FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        FlowLayoutPanel1.Location = New System.Drawing.Point(3, 90)
        FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        FlowLayoutPanel1.Size = New System.Drawing.Size(486, 27)
        FlowLayoutPanel1.TabIndex = 25
        '
        'cmbAccessMethod
        '
        Me.cmbAccessMethod.AllowDefault = False
        Me.cmbAccessMethod.AutoSize = True
        Me.cmbAccessMethod.Location = New System.Drawing.Point(135, 3)
        Me.cmbAccessMethod.Name = "cmbAccessMethod"
        Me.cmbAccessMethod.Size = New System.Drawing.Size(100, 21)
        Me.cmbAccessMethod.TabIndex = 24
        '
        'lblWizardIcon
        '
        lblWizardIcon.Dock = System.Windows.Forms.DockStyle.Left
        lblWizardIcon.Image = My.Resources.AM.Wizard_48
        lblWizardIcon.Location = New System.Drawing.Point(0, 0)
        lblWizardIcon.MaximumSize = New System.Drawing.Size(48, 48)
        lblWizardIcon.MinimumSize = New System.Drawing.Size(48, 48)
        lblWizardIcon.Name = "lblWizardIcon"
        lblWizardIcon.Size = New System.Drawing.Size(48, 48)
        lblWizardIcon.TabIndex = 0
        '
        'pnlAccess
        '
        Me.pnlAccess.ColumnCount = 2
        Me.pnlAccess.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.0!))
        Me.pnlAccess.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.0!))
        Me.pnlAccess.Controls.Add(Me.chkPinchZoom, 0, 14)
        Me.pnlAccess.Controls.Add(Me.ctrVIText, 1, 16)
        Me.pnlAccess.Controls.Add(Me.chkVIText, 0, 16)
        Me.pnlAccess.Controls.Add(Me.chkSeparateCursors, 0, 8)
        Me.pnlAccess.Controls.Add(Label37, 0, 0)
        Me.pnlAccess.Controls.Add(Me.lblKeyboardUser, 0, 4)
        Me.pnlAccess.Controls.Add(Me.chkDisplayJumps, 0, 6)
        Me.pnlAccess.Controls.Add(Me.chkShapesMenu, 0, 9)
        Me.pnlAccess.Controls.Add(Me.lblDocumentAccessibility, 0, 17)
        Me.pnlAccess.Controls.Add(FlowLayoutPanel4, 0, 10)
        Me.pnlAccess.Controls.Add(Me.chkAllowDragPlacement, 0, 13)
        Me.pnlAccess.Controls.Add(Me.chkShowMouseStep, 0, 5)
        Me.pnlAccess.Controls.Add(Me.chkShowToggleSelect, 0, 7)
        Me.pnlAccess.Controls.Add(Me.chkVIBackground, 0, 15)
        Me.pnlAccess.Controls.Add(Me.ctrVIBackground, 1, 15)
        Me.pnlAccess.Controls.Add(Me.lnkTeacher, 0, 1)
        Me.pnlAccess.Controls.Add(Me.chkAngle45, 0, 11)
        Me.pnlAccess.Controls.Add(FlowLayoutPanel1, 0, 3)
        Me.pnlAccess.Controls.Add(Me.pnlWizard, 0, 2)
        Me.pnlAccess.Controls.Add(Me.chkShowPointerButtons, 0, 12)
        Me.pnlAccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAccess.Location = New System.Drawing.Point(0, 0)
        Me.pnlAccess.Name = "pnlAccess"
        Me.pnlAccess.RowCount = 19
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlAccess.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlAccess.Size = New System.Drawing.Size(492, 583)
        Me.pnlAccess.TabIndex = 61
        '
        'ctrVIText
        '
        Me.ctrVIText.AllowTransparent = False
        Me.ctrVIText.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ctrVIText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctrVIText.Location = New System.Drawing.Point(244, 494)
        Me.ctrVIText.Name = "ctrVIText"
        Me.ctrVIText.Size = New System.Drawing.Size(245, 24)
        Me.ctrVIText.TabIndex = 22
        Me.ctrVIText.UseSettings = False
        Me.ctrVIText.Visible = False
        '
        'chkVIText
        '
        Me.chkVIText.Checked = True
        Me.chkVIText.DefaultState = True
        Me.chkVIText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkVIText.ExplicitOffMode = False
        Me.chkVIText.Location = New System.Drawing.Point(3, 494)
        Me.chkVIText.Name = "chkVIText"
        Me.chkVIText.Size = New System.Drawing.Size(235, 24)
        Me.chkVIText.State = Microsoft.VisualBasic.TriState.True
        Me.chkVIText.TabIndex = 21
        Me.chkVIText.Text = "[Config_VI_Text]"
        '
        'chkSeparateCursors
        '
        Me.chkSeparateCursors.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkSeparateCursors, 2)
        Me.chkSeparateCursors.DefaultState = True
        Me.chkSeparateCursors.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkSeparateCursors.ExplicitOffMode = False
        Me.chkSeparateCursors.Location = New System.Drawing.Point(3, 226)
        Me.chkSeparateCursors.Name = "chkSeparateCursors"
        Me.chkSeparateCursors.Size = New System.Drawing.Size(486, 24)
        Me.chkSeparateCursors.State = Microsoft.VisualBasic.TriState.True
        Me.chkSeparateCursors.TabIndex = 5
        Me.chkSeparateCursors.Text = "[Config_Separate_Cursors]"
        '
        'lblKeyboardUser
        '
        Me.lblKeyboardUser.AutoSize = True
        Me.pnlAccess.SetColumnSpan(Me.lblKeyboardUser, 2)
        Me.lblKeyboardUser.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblKeyboardUser.Location = New System.Drawing.Point(3, 120)
        Me.lblKeyboardUser.Name = "lblKeyboardUser"
        Me.lblKeyboardUser.Size = New System.Drawing.Size(486, 13)
        Me.lblKeyboardUser.TabIndex = 3
        Me.lblKeyboardUser.Text = "[Config_KeyboardUser2]"
        '
        'chkDisplayJumps
        '
        Me.chkDisplayJumps.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkDisplayJumps, 2)
        Me.chkDisplayJumps.DefaultState = True
        Me.chkDisplayJumps.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkDisplayJumps.ExplicitOffMode = False
        Me.chkDisplayJumps.Location = New System.Drawing.Point(3, 166)
        Me.chkDisplayJumps.Name = "chkDisplayJumps"
        Me.chkDisplayJumps.Size = New System.Drawing.Size(486, 24)
        Me.chkDisplayJumps.State = Microsoft.VisualBasic.TriState.True
        Me.chkDisplayJumps.TabIndex = 2
        Me.chkDisplayJumps.Text = "[Config_DisplayJumps]"
        Me.chkDisplayJumps.Visible = False
        '
        'chkShapesMenu
        '
        Me.chkShapesMenu.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkShapesMenu, 2)
        Me.chkShapesMenu.DefaultState = True
        Me.chkShapesMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShapesMenu.ExplicitOffMode = False
        Me.chkShapesMenu.Location = New System.Drawing.Point(3, 256)
        Me.chkShapesMenu.Name = "chkShapesMenu"
        Me.chkShapesMenu.Size = New System.Drawing.Size(486, 24)
        Me.chkShapesMenu.State = Microsoft.VisualBasic.TriState.True
        Me.chkShapesMenu.TabIndex = 6
        Me.chkShapesMenu.Text = "[Config_Shapes_Menu]"
        '
        'lblDocumentAccessibility
        '
        Me.lblDocumentAccessibility.AutoSize = True
        Me.lblDocumentAccessibility.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.pnlAccess.SetColumnSpan(Me.lblDocumentAccessibility, 2)
        Me.lblDocumentAccessibility.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDocumentAccessibility.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDocumentAccessibility.ForeColor = System.Drawing.Color.Red
        Me.lblDocumentAccessibility.Location = New System.Drawing.Point(3, 521)
        Me.lblDocumentAccessibility.Name = "lblDocumentAccessibility"
        Me.lblDocumentAccessibility.Size = New System.Drawing.Size(486, 20)
        Me.lblDocumentAccessibility.TabIndex = 16
        Me.lblDocumentAccessibility.Text = "[Config_Accessability_Document]"
        Me.lblDocumentAccessibility.Visible = False
        '
        'chkAllowDragPlacement
        '
        Me.chkAllowDragPlacement.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkAllowDragPlacement, 2)
        Me.chkAllowDragPlacement.DefaultState = True
        Me.chkAllowDragPlacement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkAllowDragPlacement.ExplicitOffMode = False
        Me.chkAllowDragPlacement.Location = New System.Drawing.Point(3, 404)
        Me.chkAllowDragPlacement.Name = "chkAllowDragPlacement"
        Me.chkAllowDragPlacement.Size = New System.Drawing.Size(486, 24)
        Me.chkAllowDragPlacement.State = Microsoft.VisualBasic.TriState.True
        Me.chkAllowDragPlacement.TabIndex = 14
        Me.chkAllowDragPlacement.Text = "[Config_Allow_Drag_Placement]"
        '
        'chkShowMouseStep
        '
        Me.chkShowMouseStep.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkShowMouseStep, 2)
        Me.chkShowMouseStep.DefaultState = True
        Me.chkShowMouseStep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShowMouseStep.ExplicitOffMode = False
        Me.chkShowMouseStep.Location = New System.Drawing.Point(3, 136)
        Me.chkShowMouseStep.Name = "chkShowMouseStep"
        Me.chkShowMouseStep.Size = New System.Drawing.Size(486, 24)
        Me.chkShowMouseStep.State = Microsoft.VisualBasic.TriState.True
        Me.chkShowMouseStep.TabIndex = 1
        Me.chkShowMouseStep.Text = "[Config_Show_MouseStepButton]"
        '
        'chkShowToggleSelect
        '
        Me.chkShowToggleSelect.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkShowToggleSelect, 2)
        Me.chkShowToggleSelect.DefaultState = True
        Me.chkShowToggleSelect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShowToggleSelect.ExplicitOffMode = False
        Me.chkShowToggleSelect.Location = New System.Drawing.Point(3, 196)
        Me.chkShowToggleSelect.Name = "chkShowToggleSelect"
        Me.chkShowToggleSelect.Size = New System.Drawing.Size(486, 24)
        Me.chkShowToggleSelect.State = Microsoft.VisualBasic.TriState.True
        Me.chkShowToggleSelect.TabIndex = 4
        Me.chkShowToggleSelect.Text = "[Config_Show_ToggleSelectButton]"
        '
        'chkVIBackground
        '
        Me.chkVIBackground.Checked = True
        Me.chkVIBackground.DefaultState = True
        Me.chkVIBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkVIBackground.ExplicitOffMode = False
        Me.chkVIBackground.Location = New System.Drawing.Point(3, 464)
        Me.chkVIBackground.Name = "chkVIBackground"
        Me.chkVIBackground.Size = New System.Drawing.Size(235, 24)
        Me.chkVIBackground.State = Microsoft.VisualBasic.TriState.True
        Me.chkVIBackground.TabIndex = 17
        Me.chkVIBackground.Text = "[Config_VI_Background]"
        '
        'ctrVIBackground
        '
        Me.ctrVIBackground.AllowTransparent = False
        Me.ctrVIBackground.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ctrVIBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctrVIBackground.Location = New System.Drawing.Point(244, 464)
        Me.ctrVIBackground.Name = "ctrVIBackground"
        Me.ctrVIBackground.Size = New System.Drawing.Size(245, 24)
        Me.ctrVIBackground.TabIndex = 18
        Me.ctrVIBackground.UseSettings = False
        Me.ctrVIBackground.Visible = False
        '
        'lnkTeacher
        '
        Me.lnkTeacher.AutoSize = True
        Me.lnkTeacher.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.pnlAccess.SetColumnSpan(Me.lnkTeacher, 2)
        Me.lnkTeacher.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkTeacher.ForeColor = System.Drawing.Color.Red
        Me.lnkTeacher.Location = New System.Drawing.Point(3, 20)
        Me.lnkTeacher.Name = "lnkTeacher"
        Me.lnkTeacher.Size = New System.Drawing.Size(486, 13)
        Me.lnkTeacher.TabIndex = 19
        Me.lnkTeacher.TabStop = True
        Me.lnkTeacher.Text = "[Config_Access_Teacher]"
        Me.lnkTeacher.Visible = False
        '
        'chkAngle45
        '
        Me.chkAngle45.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkAngle45, 2)
        Me.chkAngle45.DefaultState = True
        Me.chkAngle45.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkAngle45.ExplicitOffMode = False
        Me.chkAngle45.Location = New System.Drawing.Point(3, 344)
        Me.chkAngle45.Name = "chkAngle45"
        Me.chkAngle45.Size = New System.Drawing.Size(486, 24)
        Me.chkAngle45.State = Microsoft.VisualBasic.TriState.True
        Me.chkAngle45.TabIndex = 20
        Me.chkAngle45.Text = "[Config_AngleSnap_45]"
        '
        'pnlWizard
        '
        Me.pnlAccess.SetColumnSpan(Me.pnlWizard, 2)
        Me.pnlWizard.Controls.Add(Me.lnkWizard)
        Me.pnlWizard.Controls.Add(lblWizardIcon)
        Me.pnlWizard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWizard.Location = New System.Drawing.Point(3, 36)
        Me.pnlWizard.MaximumSize = New System.Drawing.Size(0, 48)
        Me.pnlWizard.MinimumSize = New System.Drawing.Size(0, 48)
        Me.pnlWizard.Name = "pnlWizard"
        Me.pnlWizard.Size = New System.Drawing.Size(486, 48)
        Me.pnlWizard.TabIndex = 27
        '
        'lnkWizard
        '
        Me.lnkWizard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkWizard.Location = New System.Drawing.Point(48, 0)
        Me.lnkWizard.Name = "lnkWizard"
        Me.lnkWizard.Size = New System.Drawing.Size(438, 48)
        Me.lnkWizard.TabIndex = 26
        Me.lnkWizard.TabStop = True
        Me.lnkWizard.Text = "[Config_Access_Wizard]"
        Me.lnkWizard.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkShowPointerButtons
        '
        Me.chkShowPointerButtons.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkShowPointerButtons, 2)
        Me.chkShowPointerButtons.DefaultState = True
        Me.chkShowPointerButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShowPointerButtons.ExplicitOffMode = False
        Me.chkShowPointerButtons.Location = New System.Drawing.Point(3, 374)
        Me.chkShowPointerButtons.Name = "chkShowPointerButtons"
        Me.chkShowPointerButtons.Size = New System.Drawing.Size(486, 24)
        Me.chkShowPointerButtons.State = Microsoft.VisualBasic.TriState.True
        Me.chkShowPointerButtons.TabIndex = 28
        Me.chkShowPointerButtons.Text = "[Config_DisplayPointerButtons_Access]"
        '
        'chkPinchZoom
        '
        Me.chkPinchZoom.Checked = True
        Me.pnlAccess.SetColumnSpan(Me.chkPinchZoom, 2)
        Me.chkPinchZoom.DefaultState = True
        Me.chkPinchZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkPinchZoom.ExplicitOffMode = False
        Me.chkPinchZoom.Location = New System.Drawing.Point(3, 434)
        Me.chkPinchZoom.Name = "chkPinchZoom"
        Me.chkPinchZoom.Size = New System.Drawing.Size(486, 24)
        Me.chkPinchZoom.State = Microsoft.VisualBasic.TriState.True
        Me.chkPinchZoom.TabIndex = 29
        Me.chkPinchZoom.Text = "[Config_Pinch_Zoom]"
        '
        'cfgAccessibility
        '
        Me.Controls.Add(Me.pnlAccess)
        Me.Name = "cfgAccessibility"
        Me.Size = New System.Drawing.Size(492, 583)
        FlowLayoutPanel4.ResumeLayout(False)
        FlowLayoutPanel4.PerformLayout()
        CType(Me.nudMouseSmall, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMouseMedium, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMouseLarge, System.ComponentModel.ISupportInitialize).EndInit()
        FlowLayoutPanel1.ResumeLayout(False)
        FlowLayoutPanel1.PerformLayout()
        Me.pnlAccess.ResumeLayout(False)
        Me.pnlAccess.PerformLayout()
        Me.pnlWizard.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlAccess As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chkSeparateCursors As Splash.ThreeCheck
    Private WithEvents lblKeyboardUser As System.Windows.Forms.Label
    Private WithEvents chkDisplayJumps As Splash.ThreeCheck
    Private WithEvents chkShapesMenu As Splash.ThreeCheck
    Private WithEvents lblDocumentAccessibility As System.Windows.Forms.Label
    Private WithEvents rdoMouseDefault As System.Windows.Forms.RadioButton
    Private WithEvents rdoMouseCustom As System.Windows.Forms.RadioButton
    Private WithEvents nudMouseSmall As System.Windows.Forms.NumericUpDown
    Private WithEvents nudMouseMedium As System.Windows.Forms.NumericUpDown
    Private WithEvents nudMouseLarge As System.Windows.Forms.NumericUpDown
    Private WithEvents chkAllowDragPlacement As Splash.ThreeCheck
    Private WithEvents chkShowMouseStep As Splash.ThreeCheck
    Private WithEvents chkShowToggleSelect As Splash.ThreeCheck
    Private WithEvents chkVIBackground As Splash.ThreeCheck
    Private WithEvents ctrVIBackground As Splash.ColourPicker
    Private WithEvents lnkTeacher As System.Windows.Forms.LinkLabel
    Private WithEvents chkAngle45 As Splash.ThreeCheck
    Private WithEvents ctrVIText As Splash.ColourPicker
    Private WithEvents chkVIText As Splash.ThreeCheck
    Private WithEvents cmbAccessMethod As Splash.ConfigCombo
    Private WithEvents lnkWizard As System.Windows.Forms.LinkLabel
    Private WithEvents pnlWizard As System.Windows.Forms.Panel
    Private WithEvents chkShowPointerButtons As ThreeCheck
    Private WithEvents chkPinchZoom As Splash.ThreeCheck

End Class
