<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgShapeSettings
    Inherits Splash.ConfigPage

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
    Dim Label9 As System.Windows.Forms.Label
    Dim Label41 As System.Windows.Forms.Label
    Dim Label42 As System.Windows.Forms.Label
    Dim Label1 As System.Windows.Forms.Label
    Dim Label3 As System.Windows.Forms.Label
    Dim FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
        Me.rdoRuler1 = New System.Windows.Forms.RadioButton()
        Me.rdoRuler2 = New System.Windows.Forms.RadioButton()
        Me.rdoRuler5 = New System.Windows.Forms.RadioButton()
        Me.rdoRuler10 = New System.Windows.Forms.RadioButton()
        Me.rdoRulerDefault = New System.Windows.Forms.RadioButton()
        Me.pnlShapes = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkHundredGridZero = New Splash.ThreeCheck()
        Me.chkNumberGridSingle = New Splash.ThreeCheck()
        Me.chkNumberLineTail = New Splash.ThreeCheck()
        Me.pnlRadiusStep = New System.Windows.Forms.FlowLayoutPanel()
        Me.nudRadiusStep = New System.Windows.Forms.NumericUpDown()
        Me.lblRadiusStepNote = New System.Windows.Forms.Label()
        Me.chkDecimalBetween = New Splash.ThreeCheck()
        Me.chkNumberGridMoveMouse = New Splash.ThreeCheck()
        Me.chkSplatterShapeOnly = New Splash.ThreeCheck()
        Me.chkTransformCopy = New Splash.ThreeCheck()
        Me.infoDecimalBetween = New System.Windows.Forms.PictureBox()
        Me.chkNumberLineSound = New Splash.ThreeCheck()
        Me.chkTallyGrid = New Splash.ThreeCheck()
        Label9 = New System.Windows.Forms.Label()
        Label41 = New System.Windows.Forms.Label()
        Label42 = New System.Windows.Forms.Label()
        Label1 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        FlowLayoutPanel1.SuspendLayout()
        Me.pnlShapes.SuspendLayout()
        Me.pnlRadiusStep.SuspendLayout()
        CType(Me.nudRadiusStep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.infoDecimalBetween, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label9
        '
        Label9.AutoSize = True
        Label9.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlShapes.SetColumnSpan(Label9, 3)
        Label9.Dock = System.Windows.Forms.DockStyle.Top
        Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label9.Location = New System.Drawing.Point(3, 0)
        Label9.Name = "Label9"
        Label9.Size = New System.Drawing.Size(738, 20)
        Label9.TabIndex = 1
        Label9.Text = "[Config_ShapesTitle]"
        '
        'Label41
        '
        Label41.AutoSize = True
        Label41.Location = New System.Drawing.Point(3, 0)
        Label41.Name = "Label41"
        Label41.Size = New System.Drawing.Size(110, 13)
        Label41.TabIndex = 7
        Label41.Text = "[Config_Radius_Step]"
        '
        'Label42
        '
        Label42.AutoSize = True
        Label42.Location = New System.Drawing.Point(187, 0)
        Label42.Name = "Label42"
        Label42.Size = New System.Drawing.Size(29, 13)
        Label42.TabIndex = 9
        Label42.Text = "[mm]"
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(3, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(100, 13)
        Label1.TabIndex = 16
        Label1.Text = "[Config_RulerTicks]"
        '
        'Label3
        '
        Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(263, 5)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(29, 13)
        Label3.TabIndex = 21
        Label3.Text = "[mm]"
        '
        'FlowLayoutPanel1
        '
        FlowLayoutPanel1.AutoSize = True
        FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlShapes.SetColumnSpan(FlowLayoutPanel1, 2)
        FlowLayoutPanel1.Controls.Add(Label1)
        FlowLayoutPanel1.Controls.Add(Me.rdoRuler1)
        FlowLayoutPanel1.Controls.Add(Me.rdoRuler2)
        FlowLayoutPanel1.Controls.Add(Me.rdoRuler5)
        FlowLayoutPanel1.Controls.Add(Me.rdoRuler10)
        FlowLayoutPanel1.Controls.Add(Label3)
        FlowLayoutPanel1.Controls.Add(Me.rdoRulerDefault)
        FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        FlowLayoutPanel1.Location = New System.Drawing.Point(30, 339)
        FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        FlowLayoutPanel1.Size = New System.Drawing.Size(714, 23)
        FlowLayoutPanel1.TabIndex = 18
        '
        'rdoRuler1
        '
        Me.rdoRuler1.AutoSize = True
        Me.rdoRuler1.Location = New System.Drawing.Point(109, 3)
        Me.rdoRuler1.Name = "rdoRuler1"
        Me.rdoRuler1.Size = New System.Drawing.Size(31, 17)
        Me.rdoRuler1.TabIndex = 17
        Me.rdoRuler1.TabStop = True
        Me.rdoRuler1.Tag = "1"
        Me.rdoRuler1.Text = "1"
        Me.rdoRuler1.UseVisualStyleBackColor = True
        '
        'rdoRuler2
        '
        Me.rdoRuler2.AutoSize = True
        Me.rdoRuler2.Location = New System.Drawing.Point(146, 3)
        Me.rdoRuler2.Name = "rdoRuler2"
        Me.rdoRuler2.Size = New System.Drawing.Size(31, 17)
        Me.rdoRuler2.TabIndex = 18
        Me.rdoRuler2.TabStop = True
        Me.rdoRuler2.Tag = "2"
        Me.rdoRuler2.Text = "2"
        Me.rdoRuler2.UseVisualStyleBackColor = True
        '
        'rdoRuler5
        '
        Me.rdoRuler5.AutoSize = True
        Me.rdoRuler5.Location = New System.Drawing.Point(183, 3)
        Me.rdoRuler5.Name = "rdoRuler5"
        Me.rdoRuler5.Size = New System.Drawing.Size(31, 17)
        Me.rdoRuler5.TabIndex = 19
        Me.rdoRuler5.TabStop = True
        Me.rdoRuler5.Tag = "5"
        Me.rdoRuler5.Text = "5"
        Me.rdoRuler5.UseVisualStyleBackColor = True
        '
        'rdoRuler10
        '
        Me.rdoRuler10.AutoSize = True
        Me.rdoRuler10.Location = New System.Drawing.Point(220, 3)
        Me.rdoRuler10.Name = "rdoRuler10"
        Me.rdoRuler10.Size = New System.Drawing.Size(37, 17)
        Me.rdoRuler10.TabIndex = 20
        Me.rdoRuler10.TabStop = True
        Me.rdoRuler10.Tag = "10"
        Me.rdoRuler10.Text = "10"
        Me.rdoRuler10.UseVisualStyleBackColor = True
        '
        'rdoRulerDefault
        '
        Me.rdoRulerDefault.AutoSize = True
        Me.rdoRulerDefault.Location = New System.Drawing.Point(298, 3)
        Me.rdoRulerDefault.Name = "rdoRulerDefault"
        Me.rdoRulerDefault.Size = New System.Drawing.Size(101, 17)
        Me.rdoRulerDefault.TabIndex = 22
        Me.rdoRulerDefault.TabStop = True
        Me.rdoRulerDefault.Tag = "0"
        Me.rdoRulerDefault.Text = "[Config_Default]"
        Me.rdoRulerDefault.UseVisualStyleBackColor = True
        '
        'pnlShapes
        '
        Me.pnlShapes.ColumnCount = 3
        Me.pnlShapes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlShapes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlShapes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlShapes.Controls.Add(Me.chkTallyGrid, 1, 11)
        Me.pnlShapes.Controls.Add(Me.Label2, 1, 13)
        Me.pnlShapes.Controls.Add(Me.chkHundredGridZero, 1, 6)
        Me.pnlShapes.Controls.Add(Label9, 0, 0)
        Me.pnlShapes.Controls.Add(Me.chkNumberGridSingle, 1, 1)
        Me.pnlShapes.Controls.Add(Me.chkNumberLineTail, 1, 7)
        Me.pnlShapes.Controls.Add(Me.pnlRadiusStep, 1, 4)
        Me.pnlShapes.Controls.Add(Me.lblRadiusStepNote, 1, 5)
        Me.pnlShapes.Controls.Add(Me.chkDecimalBetween, 1, 2)
        Me.pnlShapes.Controls.Add(Me.chkNumberGridMoveMouse, 1, 3)
        Me.pnlShapes.Controls.Add(Me.chkSplatterShapeOnly, 1, 9)
        Me.pnlShapes.Controls.Add(Me.chkTransformCopy, 1, 10)
        Me.pnlShapes.Controls.Add(Me.infoDecimalBetween, 0, 2)
        Me.pnlShapes.Controls.Add(Me.chkNumberLineSound, 1, 8)
        Me.pnlShapes.Controls.Add(FlowLayoutPanel1, 1, 12)
        Me.pnlShapes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlShapes.Location = New System.Drawing.Point(0, 0)
        Me.pnlShapes.Name = "pnlShapes"
        Me.pnlShapes.RowCount = 17
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlShapes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlShapes.Size = New System.Drawing.Size(744, 483)
        Me.pnlShapes.TabIndex = 54
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.pnlShapes.SetColumnSpan(Me.Label2, 2)
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(33, 362)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(708, 20)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "[Config_RulerTicks_Note]"
        '
        'chkHundredGridZero
        '
        Me.chkHundredGridZero.AlwaysUseAdvanced = False
        Me.chkHundredGridZero.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkHundredGridZero, 2)
        Me.chkHundredGridZero.DefaultState = True
        Me.chkHundredGridZero.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkHundredGridZero.ExplicitOffMode = False
        Me.chkHundredGridZero.Location = New System.Drawing.Point(33, 162)
        Me.chkHundredGridZero.Name = "chkHundredGridZero"
        Me.chkHundredGridZero.Size = New System.Drawing.Size(708, 24)
        Me.chkHundredGridZero.State = Microsoft.VisualBasic.TriState.True
        Me.chkHundredGridZero.TabIndex = 3
        Me.chkHundredGridZero.Text = "[Config_HundredGrid_Zero]"
        '
        'chkNumberGridSingle
        '
        Me.chkNumberGridSingle.AlwaysUseAdvanced = False
        Me.chkNumberGridSingle.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkNumberGridSingle, 2)
        Me.chkNumberGridSingle.DefaultState = True
        Me.chkNumberGridSingle.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkNumberGridSingle.ExplicitOffMode = False
        Me.chkNumberGridSingle.Location = New System.Drawing.Point(33, 23)
        Me.chkNumberGridSingle.Name = "chkNumberGridSingle"
        Me.chkNumberGridSingle.Size = New System.Drawing.Size(708, 24)
        Me.chkNumberGridSingle.State = Microsoft.VisualBasic.TriState.True
        Me.chkNumberGridSingle.TabIndex = 2
        Me.chkNumberGridSingle.Text = "[Config_NumberGridSingle]"
        '
        'chkNumberLineTail
        '
        Me.chkNumberLineTail.AlwaysUseAdvanced = False
        Me.chkNumberLineTail.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkNumberLineTail, 2)
        Me.chkNumberLineTail.DefaultState = True
        Me.chkNumberLineTail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkNumberLineTail.ExplicitOffMode = False
        Me.chkNumberLineTail.Location = New System.Drawing.Point(33, 192)
        Me.chkNumberLineTail.Name = "chkNumberLineTail"
        Me.chkNumberLineTail.Size = New System.Drawing.Size(708, 24)
        Me.chkNumberLineTail.State = Microsoft.VisualBasic.TriState.True
        Me.chkNumberLineTail.TabIndex = 6
        Me.chkNumberLineTail.Text = "[Config_NumberLine_Tail]"
        '
        'pnlRadiusStep
        '
        Me.pnlShapes.SetColumnSpan(Me.pnlRadiusStep, 2)
        Me.pnlRadiusStep.Controls.Add(Label41)
        Me.pnlRadiusStep.Controls.Add(Me.nudRadiusStep)
        Me.pnlRadiusStep.Controls.Add(Label42)
        Me.pnlRadiusStep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRadiusStep.Location = New System.Drawing.Point(33, 113)
        Me.pnlRadiusStep.Name = "pnlRadiusStep"
        Me.pnlRadiusStep.Size = New System.Drawing.Size(708, 30)
        Me.pnlRadiusStep.TabIndex = 8
        '
        'nudRadiusStep
        '
        Me.nudRadiusStep.DecimalPlaces = 1
        Me.nudRadiusStep.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudRadiusStep.Location = New System.Drawing.Point(119, 3)
        Me.nudRadiusStep.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudRadiusStep.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudRadiusStep.Name = "nudRadiusStep"
        Me.nudRadiusStep.Size = New System.Drawing.Size(62, 20)
        Me.nudRadiusStep.TabIndex = 8
        Me.nudRadiusStep.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'lblRadiusStepNote
        '
        Me.lblRadiusStepNote.AutoSize = True
        Me.pnlShapes.SetColumnSpan(Me.lblRadiusStepNote, 2)
        Me.lblRadiusStepNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRadiusStepNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRadiusStepNote.Location = New System.Drawing.Point(33, 146)
        Me.lblRadiusStepNote.Name = "lblRadiusStepNote"
        Me.lblRadiusStepNote.Size = New System.Drawing.Size(708, 13)
        Me.lblRadiusStepNote.TabIndex = 9
        Me.lblRadiusStepNote.Text = "[Config_Radius_Step_Note]"
        '
        'chkDecimalBetween
        '
        Me.chkDecimalBetween.AlwaysUseAdvanced = False
        Me.chkDecimalBetween.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkDecimalBetween, 2)
        Me.chkDecimalBetween.DefaultState = True
        Me.chkDecimalBetween.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDecimalBetween.ExplicitOffMode = False
        Me.chkDecimalBetween.Location = New System.Drawing.Point(33, 53)
        Me.chkDecimalBetween.Name = "chkDecimalBetween"
        Me.chkDecimalBetween.Size = New System.Drawing.Size(708, 24)
        Me.chkDecimalBetween.State = Microsoft.VisualBasic.TriState.True
        Me.chkDecimalBetween.TabIndex = 10
        Me.chkDecimalBetween.Text = "[Config_Decimal_Between]"
        '
        'chkNumberGridMoveMouse
        '
        Me.chkNumberGridMoveMouse.AlwaysUseAdvanced = False
        Me.chkNumberGridMoveMouse.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkNumberGridMoveMouse, 2)
        Me.chkNumberGridMoveMouse.DefaultState = True
        Me.chkNumberGridMoveMouse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkNumberGridMoveMouse.ExplicitOffMode = False
        Me.chkNumberGridMoveMouse.Location = New System.Drawing.Point(33, 83)
        Me.chkNumberGridMoveMouse.Name = "chkNumberGridMoveMouse"
        Me.chkNumberGridMoveMouse.Size = New System.Drawing.Size(708, 24)
        Me.chkNumberGridMoveMouse.State = Microsoft.VisualBasic.TriState.True
        Me.chkNumberGridMoveMouse.TabIndex = 11
        Me.chkNumberGridMoveMouse.Text = "[Config_NumberGrid_MouseMove]"
        '
        'chkSplatterShapeOnly
        '
        Me.chkSplatterShapeOnly.AlwaysUseAdvanced = False
        Me.chkSplatterShapeOnly.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkSplatterShapeOnly, 2)
        Me.chkSplatterShapeOnly.DefaultState = True
        Me.chkSplatterShapeOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSplatterShapeOnly.ExplicitOffMode = False
        Me.chkSplatterShapeOnly.Location = New System.Drawing.Point(33, 252)
        Me.chkSplatterShapeOnly.Name = "chkSplatterShapeOnly"
        Me.chkSplatterShapeOnly.Size = New System.Drawing.Size(708, 24)
        Me.chkSplatterShapeOnly.State = Microsoft.VisualBasic.TriState.True
        Me.chkSplatterShapeOnly.TabIndex = 12
        Me.chkSplatterShapeOnly.Text = "[Config_Splatter_ShapeOnly]"
        '
        'chkTransformCopy
        '
        Me.chkTransformCopy.AlwaysUseAdvanced = False
        Me.chkTransformCopy.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkTransformCopy, 2)
        Me.chkTransformCopy.DefaultState = True
        Me.chkTransformCopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkTransformCopy.ExplicitOffMode = False
        Me.chkTransformCopy.Location = New System.Drawing.Point(33, 282)
        Me.chkTransformCopy.Name = "chkTransformCopy"
        Me.chkTransformCopy.Size = New System.Drawing.Size(708, 24)
        Me.chkTransformCopy.State = Microsoft.VisualBasic.TriState.True
        Me.chkTransformCopy.TabIndex = 13
        Me.chkTransformCopy.Text = "[Config_TransformStartsCopy]"
        '
        'infoDecimalBetween
        '
        Me.infoDecimalBetween.Image = My.Resources.AM.info_24
        Me.infoDecimalBetween.Location = New System.Drawing.Point(3, 53)
        Me.infoDecimalBetween.Name = "infoDecimalBetween"
        Me.infoDecimalBetween.Size = New System.Drawing.Size(24, 24)
        Me.infoDecimalBetween.TabIndex = 14
        Me.infoDecimalBetween.TabStop = False
        Me.infoDecimalBetween.Visible = False
        '
        'chkNumberLineSound
        '
        Me.chkNumberLineSound.AlwaysUseAdvanced = False
        Me.chkNumberLineSound.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkNumberLineSound, 2)
        Me.chkNumberLineSound.DefaultState = True
        Me.chkNumberLineSound.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkNumberLineSound.ExplicitOffMode = False
        Me.chkNumberLineSound.Location = New System.Drawing.Point(33, 222)
        Me.chkNumberLineSound.Name = "chkNumberLineSound"
        Me.chkNumberLineSound.Size = New System.Drawing.Size(708, 24)
        Me.chkNumberLineSound.State = Microsoft.VisualBasic.TriState.True
        Me.chkNumberLineSound.TabIndex = 15
        Me.chkNumberLineSound.Text = "[Config_NumberLineSound]"
        '
        'chkTallyGrid
        '
        Me.chkTallyGrid.AlwaysUseAdvanced = False
        Me.chkTallyGrid.Checked = True
        Me.pnlShapes.SetColumnSpan(Me.chkTallyGrid, 2)
        Me.chkTallyGrid.DefaultState = True
        Me.chkTallyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkTallyGrid.ExplicitOffMode = False
        Me.chkTallyGrid.Location = New System.Drawing.Point(33, 312)
        Me.chkTallyGrid.Name = "chkTallyGrid"
        Me.chkTallyGrid.Size = New System.Drawing.Size(708, 24)
        Me.chkTallyGrid.State = Microsoft.VisualBasic.TriState.True
        Me.chkTallyGrid.TabIndex = 19
        Me.chkTallyGrid.Text = "[Config_TallyAlwaysGrid]"
        '
        'cfgShapeSettings
        '
        Me.Controls.Add(Me.pnlShapes)
        Me.Name = "cfgShapeSettings"
        Me.Size = New System.Drawing.Size(744, 483)
        FlowLayoutPanel1.ResumeLayout(False)
        FlowLayoutPanel1.PerformLayout()
        Me.pnlShapes.ResumeLayout(False)
        Me.pnlShapes.PerformLayout()
        Me.pnlRadiusStep.ResumeLayout(False)
        Me.pnlRadiusStep.PerformLayout()
        CType(Me.nudRadiusStep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.infoDecimalBetween, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlShapes As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chkHundredGridZero As Splash.ThreeCheck
    Private WithEvents chkNumberGridSingle As Splash.ThreeCheck
    Private WithEvents chkNumberLineTail As Splash.ThreeCheck
    Private WithEvents pnlRadiusStep As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents nudRadiusStep As System.Windows.Forms.NumericUpDown
    Private WithEvents lblRadiusStepNote As System.Windows.Forms.Label
    Private WithEvents chkDecimalBetween As Splash.ThreeCheck
    Private WithEvents chkNumberGridMoveMouse As Splash.ThreeCheck
    Private WithEvents chkSplatterShapeOnly As Splash.ThreeCheck
    Private WithEvents chkTransformCopy As Splash.ThreeCheck
    Private WithEvents infoDecimalBetween As System.Windows.Forms.PictureBox
    Private WithEvents chkNumberLineSound As Splash.ThreeCheck
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents rdoRuler1 As System.Windows.Forms.RadioButton
    Private WithEvents rdoRuler2 As System.Windows.Forms.RadioButton
    Private WithEvents rdoRuler5 As System.Windows.Forms.RadioButton
    Private WithEvents rdoRuler10 As System.Windows.Forms.RadioButton
    Private WithEvents rdoRulerDefault As System.Windows.Forms.RadioButton
    Private WithEvents chkTallyGrid As Splash.ThreeCheck

End Class
