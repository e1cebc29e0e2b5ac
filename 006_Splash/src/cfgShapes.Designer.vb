<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgShapes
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
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Panel3 As System.Windows.Forms.Panel
        Me.components = New System.ComponentModel.Container
        Me.pnlShapeSection = New System.Windows.Forms.Panel
        Me.pnlShapeFolders = New System.Windows.Forms.Panel
        Me.chkShapeExplicitOnly = New System.Windows.Forms.CheckBox
        Me.pnlShapeFooter = New System.Windows.Forms.FlowLayoutPanel
        Me.lblShapeName = New System.Windows.Forms.Label
        Me.pnlShapeInclude = New System.Windows.Forms.FlowLayoutPanel
        Me.rdoShapeNo = New System.Windows.Forms.RadioButton
        Me.rdoShapeYes = New System.Windows.Forms.RadioButton
        Me.rdoShapeDefault = New System.Windows.Forms.RadioButton
        Me.btnModifyPaletteShape = New System.Windows.Forms.Button
        Me.btnDeletePaletteShape = New System.Windows.Forms.Button
        Me.lblPaletteShapeDeleteNote = New System.Windows.Forms.Label
        Me.pnlPaletteShapeMove = New System.Windows.Forms.Panel
        Me.btnPaletteShapeBottom = New System.Windows.Forms.Button
        Me.btnPaletteShapeDown = New System.Windows.Forms.Button
        Me.btnPaletteShapeUp = New System.Windows.Forms.Button
        Me.btnPaletteShapeTop = New System.Windows.Forms.Button
        Me.lblShapeOverridden = New System.Windows.Forms.Label
        Me.pnlShapeFolder = New System.Windows.Forms.FlowLayoutPanel
        Me.rdoShapeFolderOff = New System.Windows.Forms.RadioButton
        Me.rdoShapeFolderSet = New System.Windows.Forms.RadioButton
        Me.cmbShapeFolder = New System.Windows.Forms.ComboBox
        Me.lblShapeWarning = New System.Windows.Forms.Label
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.lblShapesTitleIcon = New System.Windows.Forms.Label
        Me.lblShapesTitle = New System.Windows.Forms.Label
        Me.mnuShapePopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConfigAllShapesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShowAllShapesFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHideAllShapesFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDefaultAllShapesFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRenameShapeFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShapeMoveFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShapeMoveFolderUp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShapeMoveFolderDown = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShapeHeaderPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShowAllShapes = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHideAllShapes = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDefaultAllShapes = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSetFolderVisibility = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuResetFolderVisibility = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCleanHiddenShapes = New System.Windows.Forms.ToolStripMenuItem
        Label1 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Panel3 = New System.Windows.Forms.Panel
        Me.pnlShapeSection.SuspendLayout()
        Me.pnlShapeFooter.SuspendLayout()
        Me.pnlShapeInclude.SuspendLayout()
        Me.pnlPaletteShapeMove.SuspendLayout()
        Me.pnlShapeFolder.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.mnuShapePopup.SuspendLayout()
        Me.mnuShapeHeaderPopup.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(3, 3)
        Label1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(115, 13)
        Label1.TabIndex = 0
        Label1.Text = "[Config_IncludeShape]"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Dock = System.Windows.Forms.DockStyle.Left
        Label2.Location = New System.Drawing.Point(3, 0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(109, 27)
        Label2.TabIndex = 0
        Label2.Text = "[Config_ShapeFolder]"
        Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Panel3.Location = New System.Drawing.Point(0, 32)
        Panel3.Name = "Panel3"
        Panel3.Size = New System.Drawing.Size(598, 8)
        Panel3.TabIndex = 5
        '
        'pnlShapeSection
        '
        Me.pnlShapeSection.Controls.Add(Me.pnlShapeFolders)
        Me.pnlShapeSection.Controls.Add(Me.chkShapeExplicitOnly)
        Me.pnlShapeSection.Controls.Add(Me.pnlShapeFooter)
        Me.pnlShapeSection.Controls.Add(Panel3)
        Me.pnlShapeSection.Controls.Add(Me.FlowLayoutPanel1)
        Me.pnlShapeSection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlShapeSection.Location = New System.Drawing.Point(0, 0)
        Me.pnlShapeSection.Name = "pnlShapeSection"
        Me.pnlShapeSection.Size = New System.Drawing.Size(598, 547)
        Me.pnlShapeSection.TabIndex = 50
        '
        'pnlShapeFolders
        '
        Me.pnlShapeFolders.AutoScroll = True
        Me.pnlShapeFolders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlShapeFolders.Location = New System.Drawing.Point(0, 57)
        Me.pnlShapeFolders.Name = "pnlShapeFolders"
        Me.pnlShapeFolders.Size = New System.Drawing.Size(598, 338)
        Me.pnlShapeFolders.TabIndex = 2
        '
        'chkShapeExplicitOnly
        '
        Me.chkShapeExplicitOnly.AutoSize = True
        Me.chkShapeExplicitOnly.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShapeExplicitOnly.Location = New System.Drawing.Point(0, 40)
        Me.chkShapeExplicitOnly.Name = "chkShapeExplicitOnly"
        Me.chkShapeExplicitOnly.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.chkShapeExplicitOnly.Size = New System.Drawing.Size(598, 17)
        Me.chkShapeExplicitOnly.TabIndex = 4
        Me.chkShapeExplicitOnly.Text = "[Config_ShapeExplicitOnly]"
        Me.chkShapeExplicitOnly.UseVisualStyleBackColor = True
        '
        'pnlShapeFooter
        '
        Me.pnlShapeFooter.BackColor = System.Drawing.Color.White
        Me.pnlShapeFooter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlShapeFooter.Controls.Add(Me.lblShapeName)
        Me.pnlShapeFooter.Controls.Add(Me.pnlShapeInclude)
        Me.pnlShapeFooter.Controls.Add(Me.lblPaletteShapeDeleteNote)
        Me.pnlShapeFooter.Controls.Add(Me.lblShapeOverridden)
        Me.pnlShapeFooter.Controls.Add(Me.pnlShapeFolder)
        Me.pnlShapeFooter.Controls.Add(Me.lblShapeWarning)
        Me.pnlShapeFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlShapeFooter.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.pnlShapeFooter.Location = New System.Drawing.Point(0, 395)
        Me.pnlShapeFooter.Name = "pnlShapeFooter"
        Me.pnlShapeFooter.Size = New System.Drawing.Size(598, 152)
        Me.pnlShapeFooter.TabIndex = 0
        '
        'lblShapeName
        '
        Me.lblShapeName.BackColor = System.Drawing.Color.LightCyan
        Me.lblShapeName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShapeName.Location = New System.Drawing.Point(3, 0)
        Me.lblShapeName.Name = "lblShapeName"
        Me.lblShapeName.Size = New System.Drawing.Size(661, 19)
        Me.lblShapeName.TabIndex = 0
        Me.lblShapeName.Text = "Label1"
        Me.lblShapeName.Visible = False
        '
        'pnlShapeInclude
        '
        Me.pnlShapeInclude.Controls.Add(Label1)
        Me.pnlShapeInclude.Controls.Add(Me.rdoShapeNo)
        Me.pnlShapeInclude.Controls.Add(Me.rdoShapeYes)
        Me.pnlShapeInclude.Controls.Add(Me.rdoShapeDefault)
        Me.pnlShapeInclude.Controls.Add(Me.btnModifyPaletteShape)
        Me.pnlShapeInclude.Controls.Add(Me.btnDeletePaletteShape)
        Me.pnlShapeInclude.Controls.Add(Me.pnlPaletteShapeMove)
        Me.pnlShapeInclude.Location = New System.Drawing.Point(3, 22)
        Me.pnlShapeInclude.Name = "pnlShapeInclude"
        Me.pnlShapeInclude.Size = New System.Drawing.Size(660, 31)
        Me.pnlShapeInclude.TabIndex = 1
        Me.pnlShapeInclude.Visible = False
        '
        'rdoShapeNo
        '
        Me.rdoShapeNo.AutoSize = True
        Me.rdoShapeNo.Location = New System.Drawing.Point(124, 3)
        Me.rdoShapeNo.Name = "rdoShapeNo"
        Me.rdoShapeNo.Size = New System.Drawing.Size(45, 17)
        Me.rdoShapeNo.TabIndex = 2
        Me.rdoShapeNo.TabStop = True
        Me.rdoShapeNo.Text = "[No]"
        Me.rdoShapeNo.UseVisualStyleBackColor = True
        '
        'rdoShapeYes
        '
        Me.rdoShapeYes.AutoSize = True
        Me.rdoShapeYes.Location = New System.Drawing.Point(175, 3)
        Me.rdoShapeYes.Name = "rdoShapeYes"
        Me.rdoShapeYes.Size = New System.Drawing.Size(49, 17)
        Me.rdoShapeYes.TabIndex = 1
        Me.rdoShapeYes.TabStop = True
        Me.rdoShapeYes.Text = "[Yes]"
        Me.rdoShapeYes.UseVisualStyleBackColor = True
        '
        'rdoShapeDefault
        '
        Me.rdoShapeDefault.AutoSize = True
        Me.rdoShapeDefault.Location = New System.Drawing.Point(230, 3)
        Me.rdoShapeDefault.Name = "rdoShapeDefault"
        Me.rdoShapeDefault.Size = New System.Drawing.Size(101, 17)
        Me.rdoShapeDefault.TabIndex = 3
        Me.rdoShapeDefault.TabStop = True
        Me.rdoShapeDefault.Text = "[Config_Default]"
        Me.rdoShapeDefault.UseVisualStyleBackColor = True
        '
        'btnModifyPaletteShape
        '
        Me.btnModifyPaletteShape.AutoSize = True
        Me.btnModifyPaletteShape.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnModifyPaletteShape.Location = New System.Drawing.Point(337, 3)
        Me.btnModifyPaletteShape.Name = "btnModifyPaletteShape"
        Me.btnModifyPaletteShape.Size = New System.Drawing.Size(110, 23)
        Me.btnModifyPaletteShape.TabIndex = 6
        Me.btnModifyPaletteShape.Text = "[Config_Modify_PS]"
        Me.btnModifyPaletteShape.UseVisualStyleBackColor = True
        Me.btnModifyPaletteShape.Visible = False
        '
        'btnDeletePaletteShape
        '
        Me.btnDeletePaletteShape.AutoSize = True
        Me.btnDeletePaletteShape.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnDeletePaletteShape.Location = New System.Drawing.Point(453, 3)
        Me.btnDeletePaletteShape.Name = "btnDeletePaletteShape"
        Me.btnDeletePaletteShape.Size = New System.Drawing.Size(54, 23)
        Me.btnDeletePaletteShape.TabIndex = 4
        Me.btnDeletePaletteShape.Text = "[Delete]"
        Me.btnDeletePaletteShape.UseVisualStyleBackColor = True
        Me.btnDeletePaletteShape.Visible = False
        '
        'lblPaletteShapeDeleteNote
        '
        Me.lblPaletteShapeDeleteNote.AutoSize = True
        Me.lblPaletteShapeDeleteNote.Location = New System.Drawing.Point(3, 56)
        Me.lblPaletteShapeDeleteNote.Name = "lblPaletteShapeDeleteNote"
        Me.lblPaletteShapeDeleteNote.Size = New System.Drawing.Size(123, 13)
        Me.lblPaletteShapeDeleteNote.TabIndex = 7
        Me.lblPaletteShapeDeleteNote.Text = "[Config_DeletePS_Note]"
        Me.lblPaletteShapeDeleteNote.Visible = False
        '
        'pnlPaletteShapeMove
        '
        Me.pnlPaletteShapeMove.Controls.Add(Me.btnPaletteShapeBottom)
        Me.pnlPaletteShapeMove.Controls.Add(Me.btnPaletteShapeDown)
        Me.pnlPaletteShapeMove.Controls.Add(Me.btnPaletteShapeUp)
        Me.pnlPaletteShapeMove.Controls.Add(Me.btnPaletteShapeTop)
        Me.pnlPaletteShapeMove.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlPaletteShapeMove.Location = New System.Drawing.Point(3, 30)
        Me.pnlPaletteShapeMove.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.pnlPaletteShapeMove.Name = "pnlPaletteShapeMove"
        Me.pnlPaletteShapeMove.Size = New System.Drawing.Size(161, 0)
        Me.pnlPaletteShapeMove.TabIndex = 5
        Me.pnlPaletteShapeMove.Visible = False
        '
        'btnPaletteShapeBottom
        '
        Me.btnPaletteShapeBottom.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnPaletteShapeBottom.Image = My.Resources.AM.MoveBottom_24
        Me.btnPaletteShapeBottom.Location = New System.Drawing.Point(96, 0)
        Me.btnPaletteShapeBottom.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.btnPaletteShapeBottom.Name = "btnPaletteShapeBottom"
        Me.btnPaletteShapeBottom.Size = New System.Drawing.Size(32, 0)
        Me.btnPaletteShapeBottom.TabIndex = 8
        Me.btnPaletteShapeBottom.UseVisualStyleBackColor = True
        '
        'btnPaletteShapeDown
        '
        Me.btnPaletteShapeDown.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnPaletteShapeDown.Image = My.Resources.AM.MoveDown_24
        Me.btnPaletteShapeDown.Location = New System.Drawing.Point(64, 0)
        Me.btnPaletteShapeDown.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.btnPaletteShapeDown.Name = "btnPaletteShapeDown"
        Me.btnPaletteShapeDown.Size = New System.Drawing.Size(32, 0)
        Me.btnPaletteShapeDown.TabIndex = 7
        Me.btnPaletteShapeDown.UseVisualStyleBackColor = True
        '
        'btnPaletteShapeUp
        '
        Me.btnPaletteShapeUp.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnPaletteShapeUp.Image = My.Resources.AM.MoveUp_24
        Me.btnPaletteShapeUp.Location = New System.Drawing.Point(32, 0)
        Me.btnPaletteShapeUp.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.btnPaletteShapeUp.Name = "btnPaletteShapeUp"
        Me.btnPaletteShapeUp.Size = New System.Drawing.Size(32, 0)
        Me.btnPaletteShapeUp.TabIndex = 6
        Me.btnPaletteShapeUp.UseVisualStyleBackColor = True
        '
        'btnPaletteShapeTop
        '
        Me.btnPaletteShapeTop.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnPaletteShapeTop.Image = My.Resources.AM.MoveTop_24
        Me.btnPaletteShapeTop.Location = New System.Drawing.Point(0, 0)
        Me.btnPaletteShapeTop.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.btnPaletteShapeTop.Name = "btnPaletteShapeTop"
        Me.btnPaletteShapeTop.Size = New System.Drawing.Size(32, 0)
        Me.btnPaletteShapeTop.TabIndex = 5
        Me.btnPaletteShapeTop.UseVisualStyleBackColor = True
        '
        'lblShapeOverridden
        '
        Me.lblShapeOverridden.AutoSize = True
        Me.lblShapeOverridden.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblShapeOverridden.Location = New System.Drawing.Point(3, 69)
        Me.lblShapeOverridden.Name = "lblShapeOverridden"
        Me.lblShapeOverridden.Size = New System.Drawing.Size(132, 13)
        Me.lblShapeOverridden.TabIndex = 2
        Me.lblShapeOverridden.Text = "[Config_ShapeOverridden]"
        Me.lblShapeOverridden.Visible = False
        '
        'pnlShapeFolder
        '
        Me.pnlShapeFolder.AutoSize = True
        Me.pnlShapeFolder.Controls.Add(Label2)
        Me.pnlShapeFolder.Controls.Add(Me.rdoShapeFolderOff)
        Me.pnlShapeFolder.Controls.Add(Me.rdoShapeFolderSet)
        Me.pnlShapeFolder.Controls.Add(Me.cmbShapeFolder)
        Me.pnlShapeFolder.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlShapeFolder.Location = New System.Drawing.Point(3, 85)
        Me.pnlShapeFolder.Name = "pnlShapeFolder"
        Me.pnlShapeFolder.Size = New System.Drawing.Size(661, 27)
        Me.pnlShapeFolder.TabIndex = 3
        Me.pnlShapeFolder.Visible = False
        '
        'rdoShapeFolderOff
        '
        Me.rdoShapeFolderOff.AutoSize = True
        Me.rdoShapeFolderOff.Location = New System.Drawing.Point(118, 3)
        Me.rdoShapeFolderOff.Name = "rdoShapeFolderOff"
        Me.rdoShapeFolderOff.Size = New System.Drawing.Size(101, 17)
        Me.rdoShapeFolderOff.TabIndex = 1
        Me.rdoShapeFolderOff.TabStop = True
        Me.rdoShapeFolderOff.Text = "[Config_Default]"
        Me.rdoShapeFolderOff.UseVisualStyleBackColor = True
        '
        'rdoShapeFolderSet
        '
        Me.rdoShapeFolderSet.AutoSize = True
        Me.rdoShapeFolderSet.Location = New System.Drawing.Point(225, 3)
        Me.rdoShapeFolderSet.Name = "rdoShapeFolderSet"
        Me.rdoShapeFolderSet.Size = New System.Drawing.Size(102, 17)
        Me.rdoShapeFolderSet.TabIndex = 2
        Me.rdoShapeFolderSet.TabStop = True
        Me.rdoShapeFolderSet.Text = "[Config_Specify]"
        Me.rdoShapeFolderSet.UseVisualStyleBackColor = True
        '
        'cmbShapeFolder
        '
        Me.cmbShapeFolder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbShapeFolder.FormattingEnabled = True
        Me.cmbShapeFolder.Location = New System.Drawing.Point(333, 3)
        Me.cmbShapeFolder.Name = "cmbShapeFolder"
        Me.cmbShapeFolder.Size = New System.Drawing.Size(121, 21)
        Me.cmbShapeFolder.TabIndex = 3
        '
        'lblShapeWarning
        '
        Me.lblShapeWarning.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblShapeWarning.AutoSize = True
        Me.lblShapeWarning.ForeColor = System.Drawing.Color.Red
        Me.lblShapeWarning.Location = New System.Drawing.Point(3, 115)
        Me.lblShapeWarning.Name = "lblShapeWarning"
        Me.lblShapeWarning.Size = New System.Drawing.Size(66, 13)
        Me.lblShapeWarning.TabIndex = 4
        Me.lblShapeWarning.Text = "Warning line"
        Me.lblShapeWarning.Visible = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.BackColor = System.Drawing.Color.PowderBlue
        Me.FlowLayoutPanel1.Controls.Add(Me.lblShapesTitleIcon)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblShapesTitle)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(598, 32)
        Me.FlowLayoutPanel1.TabIndex = 3
        '
        'lblShapesTitleIcon
        '
        Me.lblShapesTitleIcon.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblShapesTitleIcon.Image = My.Resources.AM.DropDown
        Me.lblShapesTitleIcon.Location = New System.Drawing.Point(3, 0)
        Me.lblShapesTitleIcon.Name = "lblShapesTitleIcon"
        Me.lblShapesTitleIcon.Size = New System.Drawing.Size(39, 32)
        Me.lblShapesTitleIcon.TabIndex = 0
        '
        'lblShapesTitle
        '
        Me.lblShapesTitle.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblShapesTitle.AutoSize = True
        Me.lblShapesTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShapesTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShapesTitle.Location = New System.Drawing.Point(48, 5)
        Me.lblShapesTitle.Name = "lblShapesTitle"
        Me.lblShapesTitle.Size = New System.Drawing.Size(240, 22)
        Me.lblShapesTitle.TabIndex = 1
        Me.lblShapesTitle.Text = "[Config_AvailableShapes]"
        Me.lblShapesTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mnuShapePopup
        '
        Me.mnuShapePopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfigAllShapesToolStripMenuItem, Me.mnuRenameShapeFolder, Me.mnuShapeMoveFolder})
        Me.mnuShapePopup.Name = "mnuShapePopup"
        Me.mnuShapePopup.Size = New System.Drawing.Size(232, 70)
        '
        'ConfigAllShapesToolStripMenuItem
        '
        Me.ConfigAllShapesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShowAllShapesFolder, Me.mnuHideAllShapesFolder, Me.mnuDefaultAllShapesFolder})
        Me.ConfigAllShapesToolStripMenuItem.Name = "ConfigAllShapesToolStripMenuItem"
        Me.ConfigAllShapesToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.ConfigAllShapesToolStripMenuItem.Text = "[Config_AllShapes]"
        '
        'mnuShowAllShapesFolder
        '
        Me.mnuShowAllShapesFolder.Name = "mnuShowAllShapesFolder"
        Me.mnuShowAllShapesFolder.Size = New System.Drawing.Size(161, 22)
        Me.mnuShowAllShapesFolder.Text = "[Config_Show]"
        '
        'mnuHideAllShapesFolder
        '
        Me.mnuHideAllShapesFolder.Name = "mnuHideAllShapesFolder"
        Me.mnuHideAllShapesFolder.Size = New System.Drawing.Size(161, 22)
        Me.mnuHideAllShapesFolder.Text = "[Config_Hide]"
        '
        'mnuDefaultAllShapesFolder
        '
        Me.mnuDefaultAllShapesFolder.Name = "mnuDefaultAllShapesFolder"
        Me.mnuDefaultAllShapesFolder.Size = New System.Drawing.Size(161, 22)
        Me.mnuDefaultAllShapesFolder.Text = "[Config_Default]"
        '
        'mnuRenameShapeFolder
        '
        Me.mnuRenameShapeFolder.Name = "mnuRenameShapeFolder"
        Me.mnuRenameShapeFolder.Size = New System.Drawing.Size(231, 22)
        Me.mnuRenameShapeFolder.Text = "[Config_RenameShapeFolder]"
        '
        'mnuShapeMoveFolder
        '
        Me.mnuShapeMoveFolder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShapeMoveFolderUp, Me.mnuShapeMoveFolderDown})
        Me.mnuShapeMoveFolder.Name = "mnuShapeMoveFolder"
        Me.mnuShapeMoveFolder.Size = New System.Drawing.Size(231, 22)
        Me.mnuShapeMoveFolder.Text = "[Config_MoveFolder]"
        '
        'mnuShapeMoveFolderUp
        '
        Me.mnuShapeMoveFolderUp.Name = "mnuShapeMoveFolderUp"
        Me.mnuShapeMoveFolderUp.Size = New System.Drawing.Size(166, 22)
        Me.mnuShapeMoveFolderUp.Text = "[List_MoveUp]"
        '
        'mnuShapeMoveFolderDown
        '
        Me.mnuShapeMoveFolderDown.Name = "mnuShapeMoveFolderDown"
        Me.mnuShapeMoveFolderDown.Size = New System.Drawing.Size(166, 22)
        Me.mnuShapeMoveFolderDown.Text = "[List_MoveDown]"
        '
        'mnuShapeHeaderPopup
        '
        Me.mnuShapeHeaderPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.mnuSetFolderVisibility, Me.mnuResetFolderVisibility, Me.mnuCleanHiddenShapes})
        Me.mnuShapeHeaderPopup.Name = "mnuShapeHeaderPopup"
        Me.mnuShapeHeaderPopup.Size = New System.Drawing.Size(229, 92)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShowAllShapes, Me.mnuHideAllShapes, Me.mnuDefaultAllShapes})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(228, 22)
        Me.ToolStripMenuItem1.Text = "[Config_AllShapes]"
        '
        'mnuShowAllShapes
        '
        Me.mnuShowAllShapes.Name = "mnuShowAllShapes"
        Me.mnuShowAllShapes.Size = New System.Drawing.Size(175, 22)
        Me.mnuShowAllShapes.Text = "[Config_ShowAll]"
        '
        'mnuHideAllShapes
        '
        Me.mnuHideAllShapes.Name = "mnuHideAllShapes"
        Me.mnuHideAllShapes.Size = New System.Drawing.Size(175, 22)
        Me.mnuHideAllShapes.Text = "[Config_HideAll]"
        '
        'mnuDefaultAllShapes
        '
        Me.mnuDefaultAllShapes.Name = "mnuDefaultAllShapes"
        Me.mnuDefaultAllShapes.Size = New System.Drawing.Size(175, 22)
        Me.mnuDefaultAllShapes.Text = "[Config_DefaultAll]"
        '
        'mnuSetFolderVisibility
        '
        Me.mnuSetFolderVisibility.Name = "mnuSetFolderVisibility"
        Me.mnuSetFolderVisibility.Size = New System.Drawing.Size(228, 22)
        Me.mnuSetFolderVisibility.Text = "[Config_SetAllShowFolder]"
        '
        'mnuResetFolderVisibility
        '
        Me.mnuResetFolderVisibility.Name = "mnuResetFolderVisibility"
        Me.mnuResetFolderVisibility.Size = New System.Drawing.Size(228, 22)
        Me.mnuResetFolderVisibility.Text = "[Config_ResetAllShowFolder]"
        '
        'mnuCleanHiddenShapes
        '
        Me.mnuCleanHiddenShapes.Name = "mnuCleanHiddenShapes"
        Me.mnuCleanHiddenShapes.Size = New System.Drawing.Size(228, 22)
        Me.mnuCleanHiddenShapes.Text = "Remove Off values from data"
        Me.mnuCleanHiddenShapes.Visible = False
        '
        'cfgShapes
        '
        Me.Controls.Add(Me.pnlShapeSection)
        Me.Name = "cfgShapes"
        Me.Size = New System.Drawing.Size(598, 547)
        Me.pnlShapeSection.ResumeLayout(False)
        Me.pnlShapeSection.PerformLayout()
        Me.pnlShapeFooter.ResumeLayout(False)
        Me.pnlShapeFooter.PerformLayout()
        Me.pnlShapeInclude.ResumeLayout(False)
        Me.pnlShapeInclude.PerformLayout()
        Me.pnlPaletteShapeMove.ResumeLayout(False)
        Me.pnlShapeFolder.ResumeLayout(False)
        Me.pnlShapeFolder.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.mnuShapePopup.ResumeLayout(False)
        Me.mnuShapeHeaderPopup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlShapeSection As System.Windows.Forms.Panel
    Private WithEvents pnlShapeFolders As System.Windows.Forms.Panel
    Private WithEvents chkShapeExplicitOnly As System.Windows.Forms.CheckBox
    Private WithEvents pnlShapeFooter As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents lblShapeName As System.Windows.Forms.Label
    Private WithEvents pnlShapeInclude As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents rdoShapeNo As System.Windows.Forms.RadioButton
    Private WithEvents rdoShapeYes As System.Windows.Forms.RadioButton
    Private WithEvents rdoShapeDefault As System.Windows.Forms.RadioButton
    Private WithEvents btnModifyPaletteShape As System.Windows.Forms.Button
    Private WithEvents btnDeletePaletteShape As System.Windows.Forms.Button
    Private WithEvents pnlPaletteShapeMove As System.Windows.Forms.Panel
    Private WithEvents btnPaletteShapeBottom As System.Windows.Forms.Button
    Private WithEvents btnPaletteShapeDown As System.Windows.Forms.Button
    Private WithEvents btnPaletteShapeUp As System.Windows.Forms.Button
    Private WithEvents btnPaletteShapeTop As System.Windows.Forms.Button
    Private WithEvents lblShapeOverridden As System.Windows.Forms.Label
    Private WithEvents pnlShapeFolder As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents rdoShapeFolderOff As System.Windows.Forms.RadioButton
    Private WithEvents rdoShapeFolderSet As System.Windows.Forms.RadioButton
    Private WithEvents cmbShapeFolder As System.Windows.Forms.ComboBox
    Private WithEvents lblShapeWarning As System.Windows.Forms.Label
    Private WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents lblShapesTitleIcon As System.Windows.Forms.Label
    Private WithEvents lblShapesTitle As System.Windows.Forms.Label
    Private WithEvents mnuShapePopup As System.Windows.Forms.ContextMenuStrip
    Private WithEvents ConfigAllShapesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuRenameShapeFolder As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuShapeMoveFolder As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuShowAllShapesFolder As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuHideAllShapesFolder As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuDefaultAllShapesFolder As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuShapeMoveFolderUp As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuShapeMoveFolderDown As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuShapeHeaderPopup As System.Windows.Forms.ContextMenuStrip
    Private WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuShowAllShapes As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuHideAllShapes As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuDefaultAllShapes As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuSetFolderVisibility As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuResetFolderVisibility As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuCleanHiddenShapes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblPaletteShapeDeleteNote As System.Windows.Forms.Label
End Class
