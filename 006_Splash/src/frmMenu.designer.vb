Partial Class frmMenu
    Inherits FloatingHint.ContainerForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label9 As System.Windows.Forms.Label
        Dim Label8 As System.Windows.Forms.Label
        Dim Label13 As System.Windows.Forms.Label
        Dim Label18 As System.Windows.Forms.Label
        Dim Label19 As System.Windows.Forms.Label
        Dim Label10 As System.Windows.Forms.Label
        Dim Label11 As System.Windows.Forms.Label
        Dim Label12 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim pnlFileFooter As System.Windows.Forms.FlowLayoutPanel
        Dim Label6 As System.Windows.Forms.Label
        Dim StartButton1 As Splash.StartButton
        Dim StartButton2 As Splash.StartButton
        Dim StartButton3 As Splash.StartButton
        Dim StartButton4 As Splash.StartButton
        Dim Label7 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMenu))
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.rdoFileSplash = New System.Windows.Forms.RadioButton()
        Me.rdoFileAll = New System.Windows.Forms.RadioButton()
        Me.lblFileInfo = New System.Windows.Forms.Label()
        Me.btnUserSettings = New System.Windows.Forms.Button()
        Me.btnUserExport = New System.Windows.Forms.Button()
        Me.btnUserImport = New System.Windows.Forms.Button()
        Me.btnPlacingOK = New System.Windows.Forms.Button()
        Me.btnPlacingCancel = New System.Windows.Forms.Button()
        Me.lblLocationRoot = New System.Windows.Forms.Label()
        Me.pnlEditBody = New System.Windows.Forms.Panel()
        Me.pnlUsers = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlUserButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnUserAdd = New System.Windows.Forms.Button()
        Me.btnUserRename = New System.Windows.Forms.Button()
        Me.btnUserPicture = New System.Windows.Forms.Button()
        Me.btnDefaultPicture = New System.Windows.Forms.Button()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnUserDelete = New System.Windows.Forms.Button()
        Me.btnConfigureStart = New System.Windows.Forms.Button()
        Me.pnlActivities = New System.Windows.Forms.TableLayoutPanel()
        Me.btnAddActivity = New System.Windows.Forms.Button()
        Me.lstActivities = New System.Windows.Forms.ListView()
        Me.imlActivities = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlSoftware = New System.Windows.Forms.TableLayoutPanel()
        Me.lstSoftware = New System.Windows.Forms.ListView()
        Me.imlSoftware = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSoftwareAdd = New System.Windows.Forms.Button()
        Me.lblSoftwareWait = New System.Windows.Forms.Label()
        Me.pnlSearch = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlPreview = New System.Windows.Forms.Panel()
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me.tvFolders = New Splash.FolderTree()
        Me.tvResources = New System.Windows.Forms.TreeView()
        Me.pnlFiles = New System.Windows.Forms.Panel()
        Me.lblFilesNone = New System.Windows.Forms.Label()
        Me.lstFiles = New System.Windows.Forms.ListView()
        Me.iml16 = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlResourceSettings = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkOnlyAvailable = New System.Windows.Forms.CheckBox()
        Me.pnlAgeLine = New System.Windows.Forms.FlowLayoutPanel()
        Me.nudAgeMinimum = New System.Windows.Forms.NumericUpDown()
        Me.nudAgeMaximum = New System.Windows.Forms.NumericUpDown()
        Me.cmbSubject = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtResourceSearch = New System.Windows.Forms.TextBox()
        Me.btnAddFolder = New System.Windows.Forms.Button()
        Me.pnlInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlChooseStart = New System.Windows.Forms.TableLayoutPanel()
        Me.btnChooseStartConfirm = New System.Windows.Forms.Button()
        Me.lblStartDescribe = New System.Windows.Forms.Label()
        Me.btnChooseStartCancel = New System.Windows.Forms.Button()
        Me.pnlStart = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlStartButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.lnkStartUpgrade = New System.Windows.Forms.LinkLabel()
        Me.pnlTop = New frmMenu.DBPanel()
        Me.pnlUp = New System.Windows.Forms.Panel()
        Me.btnUserSettingsLeft = New Splash.RoundButton()
        Me.btnUp = New Splash.RoundButton()
        Me.btnHome = New Splash.RoundButton()
        Me.pnlDoubleClick = New System.Windows.Forms.Panel()
        Me.lblEditExplain = New System.Windows.Forms.Label()
        Me.pnlEdit = New System.Windows.Forms.TableLayoutPanel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pnlContentTypes = New Splash.SelectionPanel()
        Me.tmrTick = New System.Windows.Forms.Timer(Me.components)
        Me.pnlEditButtons = New System.Windows.Forms.Panel()
        Me.btnUndelete = New System.Windows.Forms.Button()
        Me.btnAddPage = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.tmrResourceSearch = New System.Windows.Forms.Timer(Me.components)
        Me.pnlAuto = New System.Windows.Forms.TableLayoutPanel()
        Me.lnkManual = New System.Windows.Forms.LinkLabel()
        Me.pnlLocation = New System.Windows.Forms.FlowLayoutPanel()
        Me.pnlPlacing = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlPlacingPreview = New Splash.PreviewPanel()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.imlSections = New System.Windows.Forms.ImageList(Me.components)
        Me.mnuTop = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSequence = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecent = New System.Windows.Forms.ToolStripMenuItem()
        Me.muQuit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConfigUser = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSupport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label9 = New System.Windows.Forms.Label()
        Label8 = New System.Windows.Forms.Label()
        Label13 = New System.Windows.Forms.Label()
        Label18 = New System.Windows.Forms.Label()
        Label19 = New System.Windows.Forms.Label()
        Label10 = New System.Windows.Forms.Label()
        Label11 = New System.Windows.Forms.Label()
        Label12 = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        pnlFileFooter = New System.Windows.Forms.FlowLayoutPanel()
        Label6 = New System.Windows.Forms.Label()
        StartButton1 = New Splash.StartButton()
        StartButton2 = New Splash.StartButton()
        StartButton3 = New Splash.StartButton()
        StartButton4 = New Splash.StartButton()
        Label7 = New System.Windows.Forms.Label()
        pnlFileFooter.SuspendLayout()
        Me.pnlEditBody.SuspendLayout()
        Me.pnlUsers.SuspendLayout()
        Me.pnlActivities.SuspendLayout()
        Me.pnlSoftware.SuspendLayout()
        Me.pnlSearch.SuspendLayout()
        Me.pnlFolders.SuspendLayout()
        Me.pnlFiles.SuspendLayout()
        Me.pnlResourceSettings.SuspendLayout()
        Me.pnlAgeLine.SuspendLayout()
        CType(Me.nudAgeMinimum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAgeMaximum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInfo.SuspendLayout()
        Me.pnlChooseStart.SuspendLayout()
        Me.pnlStart.SuspendLayout()
        Me.pnlStartButtons.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlUp.SuspendLayout()
        Me.pnlDoubleClick.SuspendLayout()
        Me.pnlEdit.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEditButtons.SuspendLayout()
        Me.pnlAuto.SuspendLayout()
        Me.pnlLocation.SuspendLayout()
        Me.pnlPlacing.SuspendLayout()
        Me.mnuTop.SuspendLayout()
        Me.SuspendLayout()
        'Label1
        Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(3, 6)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(59, 13)
        Label1.TabIndex = 0
        Label1.Text = "[Intro_Age]"
        'Label2
        Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(108, 6)
        Label2.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(10, 13)
        Label2.TabIndex = 2
        Label2.Text = "-"
        'Label9
        Label9.AutoSize = True
        Label9.Dock = System.Windows.Forms.DockStyle.Fill
        Label9.Location = New System.Drawing.Point(3, 0)
        Label9.Name = "Label9"
        Label9.Size = New System.Drawing.Size(450, 17)
        Label9.TabIndex = 0
        Label9.Text = "[Intro_Activities_Heading]"
        'Label8
        Label8.AutoSize = True
        Label8.Dock = System.Windows.Forms.DockStyle.Top
        Label8.Location = New System.Drawing.Point(131, 29)
        Label8.Margin = New System.Windows.Forms.Padding(3)
        Label8.Name = "Label8"
        Label8.Size = New System.Drawing.Size(250, 17)
        Label8.TabIndex = 8
        Label8.Text = "[Intro_InfoA]"
        'Label13
        Label13.AutoSize = True
        Label13.BackColor = System.Drawing.Color.White
        Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Label13.Location = New System.Drawing.Point(3, 3)
        Label13.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Label13.Name = "Label13"
        Label13.Size = New System.Drawing.Size(714, 61)
        Label13.TabIndex = 0
        Label13.Text = "[Intro_Auto_Folder]"
        Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'Label18
        Label18.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label18.AutoSize = True
        Label18.Location = New System.Drawing.Point(2, 2)
        Label18.Margin = New System.Windows.Forms.Padding(2)
        Label18.Name = "Label18"
        Label18.Size = New System.Drawing.Size(106, 17)
        Label18.TabIndex = 0
        Label18.Text = "[Intro_Location]"
        Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label19
        Label19.AutoSize = True
        Me.pnlPlacing.SetColumnSpan(Label19, 2)
        Label19.Location = New System.Drawing.Point(6, 3)
        Label19.Name = "Label19"
        Label19.Size = New System.Drawing.Size(98, 17)
        Label19.TabIndex = 0
        Label19.Text = "[Intro_Placing]"
        'Label10
        Label10.AutoSize = True
        Label10.BackColor = System.Drawing.Color.Honeydew
        Me.pnlUsers.SetColumnSpan(Label10, 4)
        Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label10.Location = New System.Drawing.Point(106, 0)
        Label10.Name = "Label10"
        Label10.Size = New System.Drawing.Size(406, 20)
        Label10.TabIndex = 8
        Label10.Text = "[User_Edit_Title]"
        Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'Label11
        Label11.AutoSize = True
        Label11.BackColor = System.Drawing.Color.AliceBlue
        Me.pnlChooseStart.SetColumnSpan(Label11, 2)
        Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label11.Location = New System.Drawing.Point(41, 6)
        Label11.Margin = New System.Windows.Forms.Padding(3)
        Label11.Name = "Label11"
        Label11.Size = New System.Drawing.Size(276, 20)
        Label11.TabIndex = 0
        Label11.Text = "[Start_ChooseTitle]"
        Label11.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'Label12
        Label12.AutoSize = True
        Me.pnlChooseStart.SetColumnSpan(Label12, 2)
        Label12.Dock = System.Windows.Forms.DockStyle.Fill
        Label12.Location = New System.Drawing.Point(58, 32)
        Label12.Margin = New System.Windows.Forms.Padding(20, 3, 20, 3)
        Label12.Name = "Label12"
        Label12.Size = New System.Drawing.Size(242, 20)
        Label12.TabIndex = 1
        Label12.Text = "[Start_ChooseExplain]"
        Label12.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'Label4
        Label4.AutoSize = True
        Label4.BackColor = System.Drawing.Color.AliceBlue
        Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label4.Location = New System.Drawing.Point(131, 3)
        Label4.Margin = New System.Windows.Forms.Padding(3)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(250, 20)
        Label4.TabIndex = 0
        Label4.Text = "[Intro_Title]"
        Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'Label5
        Label5.AutoSize = True
        Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Label5.Location = New System.Drawing.Point(131, 52)
        Label5.Margin = New System.Windows.Forms.Padding(3)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(250, 49)
        Label5.TabIndex = 9
        Label5.Text = "[Intro_InfoB]"
        'pnlFileFooter
        pnlFileFooter.Controls.Add(Me.btnAdd)
        pnlFileFooter.Controls.Add(Me.rdoFileSplash)
        pnlFileFooter.Controls.Add(Me.rdoFileAll)
        pnlFileFooter.Location = New System.Drawing.Point(394, 114)
        pnlFileFooter.Margin = New System.Windows.Forms.Padding(0)
        pnlFileFooter.Name = "pnlFileFooter"
        pnlFileFooter.Size = New System.Drawing.Size(316, 30)
        pnlFileFooter.TabIndex = 8
        'btnAdd
        Me.btnAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.AutoSize = True
        Me.btnAdd.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnAdd.Enabled = False
        Me.btnAdd.Location = New System.Drawing.Point(3, 0)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(69, 23)
        Me.btnAdd.TabIndex = 3
        Me.btnAdd.Text = "[Intro_Add]"
        Me.btnAdd.UseVisualStyleBackColor = True
        'rdoFileSplash
        Me.rdoFileSplash.AutoSize = True
        Me.rdoFileSplash.Checked = True
        Me.rdoFileSplash.Location = New System.Drawing.Point(78, 3)
        Me.rdoFileSplash.Name = "rdoFileSplash"
        Me.rdoFileSplash.Size = New System.Drawing.Size(117, 17)
        Me.rdoFileSplash.TabIndex = 5
        Me.rdoFileSplash.TabStop = True
        Me.rdoFileSplash.Text = "[Intro_Files_Splash]"
        Me.rdoFileSplash.UseVisualStyleBackColor = True
        'rdoFileAll
        Me.rdoFileAll.AutoSize = True
        Me.rdoFileAll.Location = New System.Drawing.Point(201, 3)
        Me.rdoFileAll.Name = "rdoFileAll"
        Me.rdoFileAll.Size = New System.Drawing.Size(EDITOPENGAP, 17)
        Me.rdoFileAll.TabIndex = 6
        Me.rdoFileAll.Text = "[Intro_Files_All]"
        Me.rdoFileAll.UseVisualStyleBackColor = True
        'Label6
        Label6.AutoSize = True
        Label6.BackColor = System.Drawing.Color.AliceBlue
        Me.pnlSoftware.SetColumnSpan(Label6, 2)
        Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label6.Location = New System.Drawing.Point(3, 0)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(458, 20)
        Label6.TabIndex = 0
        Label6.Text = "[Intro_Software_Title]"
        Label6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'StartButton1
        StartButton1.Cursor = System.Windows.Forms.Cursors.Hand
        StartButton1.Location = New System.Drawing.Point(3, 3)
        StartButton1.Name = "StartButton1"
        StartButton1.Size = New System.Drawing.Size(128, 128)
        StartButton1.TabIndex = 0
        StartButton1.Tag = "Painting"
        StartButton1.Text = "[Activity_Painting]"
        StartButton1.VariableValue = 0
        'StartButton2
        StartButton2.Cursor = System.Windows.Forms.Cursors.Hand
        StartButton2.Location = New System.Drawing.Point(137, 3)
        StartButton2.Name = "StartButton2"
        StartButton2.Size = New System.Drawing.Size(128, 128)
        StartButton2.TabIndex = 1
        StartButton2.Tag = "Shapes"
        StartButton2.Text = "[Activity_Shapes]"
        StartButton2.VariableValue = 0
        'StartButton3
        StartButton3.Cursor = System.Windows.Forms.Cursors.Hand
        StartButton3.Location = New System.Drawing.Point(271, 3)
        StartButton3.Name = "StartButton3"
        StartButton3.Size = New System.Drawing.Size(128, 128)
        StartButton3.TabIndex = 2
        StartButton3.Tag = "Numbers"
        StartButton3.Text = "[Activity_Numbers]"
        StartButton3.VariableValue = 0
        'StartButton4
        StartButton4.Cursor = System.Windows.Forms.Cursors.Hand
        StartButton4.Location = New System.Drawing.Point(405, 3)
        StartButton4.Name = "StartButton4"
        StartButton4.Size = New System.Drawing.Size(128, 128)
        StartButton4.TabIndex = 3
        StartButton4.Tag = "Worksheet"
        StartButton4.Text = "[Activity_Worksheet]"
        StartButton4.VariableValue = 0
        'Label7
        Label7.AutoSize = True
        Label7.BackColor = System.Drawing.Color.AliceBlue
        Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label7.Location = New System.Drawing.Point(3, 0)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(97, 20)
        Label7.TabIndex = 10
        Label7.Text = "[User_Edit_TitleLeft]"
        Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'lblFileInfo
        Me.lblFileInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFileInfo.Location = New System.Drawing.Point(812, 114)
        Me.lblFileInfo.Name = "lblFileInfo"
        Me.lblFileInfo.Size = New System.Drawing.Size(202, 30)
        Me.lblFileInfo.TabIndex = 4
        Me.lblFileInfo.Text = "Label20"
        Me.lblFileInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFileInfo.Visible = False
        'btnUserSettings
        Me.btnUserSettings.AutoSize = True
        Me.btnUserSettings.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnUserSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUserSettings.Image = My.Resources.AM.Verb_ConfigUser
        Me.btnUserSettings.Location = New System.Drawing.Point(106, 109)
        Me.btnUserSettings.Name = "btnUserSettings"
        Me.btnUserSettings.Size = New System.Drawing.Size(97, 48)
        Me.btnUserSettings.TabIndex = 7
        Me.btnUserSettings.Text = "[User_Edit_Settings]"
        Me.btnUserSettings.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUserSettings.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUserSettings.UseVisualStyleBackColor = True
        'btnUserExport
        Me.btnUserExport.AutoSize = True
        Me.btnUserExport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUserExport.Image = My.Resources.AM.Verb_Save
        Me.btnUserExport.Location = New System.Drawing.Point(209, 109)
        Me.btnUserExport.Name = "btnUserExport"
        Me.btnUserExport.Size = New System.Drawing.Size(97, 48)
        Me.btnUserExport.TabIndex = 4
        Me.btnUserExport.Text = "[User_Export]"
        Me.btnUserExport.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUserExport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUserExport.UseVisualStyleBackColor = True
        'btnUserImport
        Me.btnUserImport.AutoSize = True
        Me.btnUserImport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUserImport.Image = My.Resources.AM.Verb_Open
        Me.btnUserImport.Location = New System.Drawing.Point(312, 109)
        Me.btnUserImport.Name = "btnUserImport"
        Me.btnUserImport.Size = New System.Drawing.Size(97, 48)
        Me.btnUserImport.TabIndex = 5
        Me.btnUserImport.Text = "[User_Import]"
        Me.btnUserImport.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUserImport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUserImport.UseVisualStyleBackColor = True
        'btnPlacingOK
        Me.btnPlacingOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPlacingOK.Location = New System.Drawing.Point(6, 250)
        Me.btnPlacingOK.Name = "btnPlacingOK"
        Me.btnPlacingOK.Size = New System.Drawing.Size(118, 24)
        Me.btnPlacingOK.TabIndex = 0
        Me.btnPlacingOK.Text = "[Intro_Placing_Add]"
        Me.btnPlacingOK.UseVisualStyleBackColor = True
        'btnPlacingCancel
        Me.btnPlacingCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPlacingCancel.Location = New System.Drawing.Point(130, 250)
        Me.btnPlacingCancel.Name = "btnPlacingCancel"
        Me.btnPlacingCancel.Size = New System.Drawing.Size(EDITOPENGAP, 24)
        Me.btnPlacingCancel.TabIndex = 1
        Me.btnPlacingCancel.Text = "[Cancel]"
        Me.btnPlacingCancel.UseVisualStyleBackColor = True
        'lblLocationRoot
        Me.lblLocationRoot.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLocationRoot.AutoSize = True
        Me.lblLocationRoot.BackColor = System.Drawing.Color.Lavender
        Me.lblLocationRoot.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblLocationRoot.Location = New System.Drawing.Point(112, 2)
        Me.lblLocationRoot.Margin = New System.Windows.Forms.Padding(2)
        Me.lblLocationRoot.Name = "lblLocationRoot"
        Me.lblLocationRoot.Size = New System.Drawing.Size(32, 17)
        Me.lblLocationRoot.TabIndex = 1
        Me.lblLocationRoot.Text = "???"
        'pnlEditBody
        Me.pnlEditBody.Controls.Add(Me.pnlUsers)
        Me.pnlEditBody.Controls.Add(Me.pnlActivities)
        Me.pnlEditBody.Controls.Add(Me.pnlSoftware)
        Me.pnlEditBody.Controls.Add(Me.pnlSearch)
        Me.pnlEditBody.Controls.Add(Me.pnlInfo)
        Me.pnlEditBody.Controls.Add(Me.pnlChooseStart)
        Me.pnlEditBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEditBody.Location = New System.Drawing.Point(228, 0)
        Me.pnlEditBody.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlEditBody.Name = "pnlEditBody"
        Me.pnlEditBody.Size = New System.Drawing.Size(532, 152)
        Me.pnlEditBody.TabIndex = 2
        'pnlUsers
        Me.pnlUsers.BackColor = System.Drawing.Color.White
        Me.pnlUsers.ColumnCount = 6
        Me.pnlUsers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 19.99875!))
        Me.pnlUsers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.00075!))
        Me.pnlUsers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.00025!))
        Me.pnlUsers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.00025!))
        Me.pnlUsers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.pnlUsers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlUsers.Controls.Add(Me.pnlUserButtons, 0, 2)
        Me.pnlUsers.Controls.Add(Me.btnUserAdd, 0, 1)
        Me.pnlUsers.Controls.Add(Me.btnUserExport, 2, 3)
        Me.pnlUsers.Controls.Add(Label10, 1, 0)
        Me.pnlUsers.Controls.Add(Me.btnUserRename, 1, 1)
        Me.pnlUsers.Controls.Add(Me.btnUserPicture, 2, 1)
        Me.pnlUsers.Controls.Add(Me.btnDefaultPicture, 3, 1)
        Me.pnlUsers.Controls.Add(Me.FlowLayoutPanel3, 1, 2)
        Me.pnlUsers.Controls.Add(Me.btnUserSettings, 1, 3)
        Me.pnlUsers.Controls.Add(Me.btnUserDelete, 4, 1)
        Me.pnlUsers.Controls.Add(Label7, 0, 0)
        Me.pnlUsers.Controls.Add(Me.btnUserImport, 3, 3)
        Me.pnlUsers.Controls.Add(Me.btnConfigureStart, 0, 3)
        Me.pnlUsers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pnlUsers.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlUsers.Location = New System.Drawing.Point(189, 100)
        Me.pnlUsers.MinimumSize = New System.Drawing.Size(167, 12)
        Me.pnlUsers.Name = "pnlUsers"
        Me.pnlUsers.RowCount = 4
        Me.pnlUsers.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlUsers.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.pnlUsers.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.pnlUsers.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.pnlUsers.Size = New System.Drawing.Size(537, 160)
        Me.pnlUsers.TabIndex = 5
        'pnlUserButtons
        Me.pnlUserButtons.AutoSize = True
        Me.pnlUserButtons.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlUserButtons.Location = New System.Drawing.Point(3, 103)
        Me.pnlUserButtons.Name = "pnlUserButtons"
        Me.pnlUserButtons.Size = New System.Drawing.Size(0, 0)
        Me.pnlUserButtons.TabIndex = 2
        'btnUserAdd
        Me.btnUserAdd.AutoSize = True
        Me.btnUserAdd.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnUserAdd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUserAdd.Image = My.Resources.AM.AddUser
        Me.btnUserAdd.Location = New System.Drawing.Point(3, 23)
        Me.btnUserAdd.Name = "btnUserAdd"
        Me.btnUserAdd.Size = New System.Drawing.Size(97, 74)
        Me.btnUserAdd.TabIndex = 0
        Me.btnUserAdd.Text = "[User_Add]"
        Me.btnUserAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUserAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUserAdd.UseVisualStyleBackColor = True
        'btnUserRename
        Me.btnUserRename.AutoSize = True
        Me.btnUserRename.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnUserRename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUserRename.Image = My.Resources.AM.pencil_48
        Me.btnUserRename.Location = New System.Drawing.Point(106, 23)
        Me.btnUserRename.Name = "btnUserRename"
        Me.btnUserRename.Size = New System.Drawing.Size(97, 74)
        Me.btnUserRename.TabIndex = 3
        Me.btnUserRename.Text = "[User_Rename]"
        Me.btnUserRename.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUserRename.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUserRename.UseVisualStyleBackColor = True
        'btnUserPicture
        Me.btnUserPicture.AutoSize = True
        Me.btnUserPicture.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnUserPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUserPicture.Image = My.Resources.AM.CustomImage
        Me.btnUserPicture.Location = New System.Drawing.Point(209, 23)
        Me.btnUserPicture.Name = "btnUserPicture"
        Me.btnUserPicture.Size = New System.Drawing.Size(97, 74)
        Me.btnUserPicture.TabIndex = 4
        Me.btnUserPicture.Text = "[User_Change_Picture]"
        Me.btnUserPicture.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUserPicture.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUserPicture.UseVisualStyleBackColor = True
        'btnDefaultPicture
        Me.btnDefaultPicture.AutoSize = True
        Me.btnDefaultPicture.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnDefaultPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnDefaultPicture.Image = My.Resources.AM.CustomImage
        Me.btnDefaultPicture.Location = New System.Drawing.Point(312, 23)
        Me.btnDefaultPicture.Name = "btnDefaultPicture"
        Me.btnDefaultPicture.Size = New System.Drawing.Size(97, 74)
        Me.btnDefaultPicture.TabIndex = 5
        Me.btnDefaultPicture.Text = "[User_Default_Picture]"
        Me.btnDefaultPicture.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDefaultPicture.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDefaultPicture.UseVisualStyleBackColor = True
        'FlowLayoutPanel3
        Me.FlowLayoutPanel3.AutoSize = True
        Me.FlowLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel3.Location = New System.Drawing.Point(106, 103)
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        Me.FlowLayoutPanel3.Size = New System.Drawing.Size(97, 0)
        Me.FlowLayoutPanel3.TabIndex = 6
        'btnUserDelete
        Me.btnUserDelete.AutoSize = True
        Me.btnUserDelete.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnUserDelete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUserDelete.Image = My.Resources.AM.cross_32
        Me.btnUserDelete.Location = New System.Drawing.Point(415, 23)
        Me.btnUserDelete.Name = "btnUserDelete"
        Me.btnUserDelete.Size = New System.Drawing.Size(97, 74)
        Me.btnUserDelete.TabIndex = 1
        Me.btnUserDelete.Text = "[User_Delete]"
        Me.btnUserDelete.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUserDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUserDelete.UseVisualStyleBackColor = True
        'btnConfigureStart
        Me.btnConfigureStart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnConfigureStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfigureStart.Image = My.Resources.AM.icon321
        Me.btnConfigureStart.Location = New System.Drawing.Point(3, 109)
        Me.btnConfigureStart.Name = "btnConfigureStart"
        Me.btnConfigureStart.Size = New System.Drawing.Size(97, 48)
        Me.btnConfigureStart.TabIndex = 9
        Me.btnConfigureStart.Text = "[User_Configure_Startup]"
        Me.btnConfigureStart.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnConfigureStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnConfigureStart.UseVisualStyleBackColor = True
        'pnlActivities
        Me.pnlActivities.ColumnCount = 1
        Me.pnlActivities.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlActivities.Controls.Add(Label9, 0, 0)
        Me.pnlActivities.Controls.Add(Me.btnAddActivity, 0, 2)
        Me.pnlActivities.Controls.Add(Me.lstActivities, 0, 1)
        Me.pnlActivities.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlActivities.Location = New System.Drawing.Point(328, 80)
        Me.pnlActivities.Name = "pnlActivities"
        Me.pnlActivities.RowCount = 3
        Me.pnlActivities.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlActivities.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlActivities.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlActivities.Size = New System.Drawing.Size(456, 112)
        Me.pnlActivities.TabIndex = 4
        'btnAddActivity
        Me.btnAddActivity.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnAddActivity.AutoSize = True
        Me.btnAddActivity.Enabled = False
        Me.btnAddActivity.Location = New System.Drawing.Point(3, 83)
        Me.btnAddActivity.Margin = New System.Windows.Forms.Padding(3, 0, 3, 2)
        Me.btnAddActivity.Name = "btnAddActivity"
        Me.btnAddActivity.Size = New System.Drawing.Size(108, 27)
        Me.btnAddActivity.TabIndex = 7
        Me.btnAddActivity.Text = "[Intro_Add]"
        Me.btnAddActivity.UseVisualStyleBackColor = True
        'lstActivities
        Me.lstActivities.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstActivities.HideSelection = False
        Me.lstActivities.LargeImageList = Me.imlActivities
        Me.lstActivities.Location = New System.Drawing.Point(3, 20)
        Me.lstActivities.MultiSelect = False
        Me.lstActivities.Name = "lstActivities"
        Me.lstActivities.ShowGroups = False
        Me.lstActivities.Size = New System.Drawing.Size(450, 60)
        Me.lstActivities.TabIndex = 4
        Me.lstActivities.UseCompatibleStateImageBehavior = False
        'imlActivities
        Me.imlActivities.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imlActivities.ImageSize = New System.Drawing.Size(72, 72)
        Me.imlActivities.TransparentColor = System.Drawing.Color.Transparent
        'pnlSoftware
        Me.pnlSoftware.ColumnCount = 2
        Me.pnlSoftware.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlSoftware.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlSoftware.Controls.Add(Label6, 0, 0)
        Me.pnlSoftware.Controls.Add(Me.lstSoftware, 0, 1)
        Me.pnlSoftware.Controls.Add(Me.btnSoftwareAdd, 0, 2)
        Me.pnlSoftware.Controls.Add(Me.lblSoftwareWait, 1, 2)
        Me.pnlSoftware.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSoftware.Location = New System.Drawing.Point(488, 8)
        Me.pnlSoftware.Name = "pnlSoftware"
        Me.pnlSoftware.RowCount = 3
        Me.pnlSoftware.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSoftware.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlSoftware.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSoftware.Size = New System.Drawing.Size(464, 128)
        Me.pnlSoftware.TabIndex = 11
        'lstSoftware
        Me.pnlSoftware.SetColumnSpan(Me.lstSoftware, 2)
        Me.lstSoftware.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSoftware.FullRowSelect = True
        Me.lstSoftware.HideSelection = False
        Me.lstSoftware.LargeImageList = Me.imlSoftware
        Me.lstSoftware.Location = New System.Drawing.Point(3, 23)
        Me.lstSoftware.MultiSelect = False
        Me.lstSoftware.Name = "lstSoftware"
        Me.lstSoftware.ShowGroups = False
        Me.lstSoftware.Size = New System.Drawing.Size(458, 69)
        Me.lstSoftware.SmallImageList = Me.imlSoftware
        Me.lstSoftware.TabIndex = 1
        Me.lstSoftware.UseCompatibleStateImageBehavior = False
        Me.lstSoftware.View = System.Windows.Forms.View.Tile
        'imlSoftware
        Me.imlSoftware.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.imlSoftware.ImageSize = New System.Drawing.Size(32, 32)
        Me.imlSoftware.TransparentColor = System.Drawing.Color.Transparent
        'btnSoftwareAdd
        Me.btnSoftwareAdd.AutoSize = True
        Me.btnSoftwareAdd.Enabled = False
        Me.btnSoftwareAdd.Location = New System.Drawing.Point(3, 98)
        Me.btnSoftwareAdd.Name = "btnSoftwareAdd"
        Me.btnSoftwareAdd.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.btnSoftwareAdd.Size = New System.Drawing.Size(174, 27)
        Me.btnSoftwareAdd.TabIndex = 2
        Me.btnSoftwareAdd.Text = "[Intro_Software_Add]"
        Me.btnSoftwareAdd.UseVisualStyleBackColor = True
        'lblSoftwareWait
        Me.lblSoftwareWait.AutoSize = True
        Me.lblSoftwareWait.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.lblSoftwareWait.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSoftwareWait.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSoftwareWait.Location = New System.Drawing.Point(183, 95)
        Me.lblSoftwareWait.Name = "lblSoftwareWait"
        Me.lblSoftwareWait.Size = New System.Drawing.Size(278, 33)
        Me.lblSoftwareWait.TabIndex = 3
        Me.lblSoftwareWait.Text = "[Intro_Software_PleaseWait]"
        Me.lblSoftwareWait.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSoftwareWait.Visible = False
        'pnlSearch
        Me.pnlSearch.ColumnCount = 4
        Me.pnlSearch.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlSearch.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.pnlSearch.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlSearch.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.pnlSearch.Controls.Add(Me.lblFileInfo, 3, 1)
        Me.pnlSearch.Controls.Add(Me.pnlPreview, 3, 0)
        Me.pnlSearch.Controls.Add(Me.pnlFolders, 1, 0)
        Me.pnlSearch.Controls.Add(Me.pnlFiles, 2, 0)
        Me.pnlSearch.Controls.Add(Me.pnlResourceSettings, 0, 0)
        Me.pnlSearch.Controls.Add(Me.btnAddFolder, 1, 1)
        Me.pnlSearch.Controls.Add(pnlFileFooter, 2, 1)
        Me.pnlSearch.Location = New System.Drawing.Point(58, 17)
        Me.pnlSearch.Name = "pnlSearch"
        Me.pnlSearch.RowCount = 2
        Me.pnlSearch.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlSearch.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.pnlSearch.Size = New System.Drawing.Size(1017, 144)
        Me.pnlSearch.TabIndex = 2
        'pnlPreview
        Me.pnlPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPreview.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlPreview.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.pnlPreview.Location = New System.Drawing.Point(812, 3)
        Me.pnlPreview.Name = "pnlPreview"
        Me.pnlPreview.Size = New System.Drawing.Size(202, 108)
        Me.pnlPreview.TabIndex = 2
        'pnlFolders
        Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFolders.Controls.Add(Me.tvFolders)
        Me.pnlFolders.Controls.Add(Me.tvResources)
        Me.pnlFolders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFolders.Location = New System.Drawing.Point(190, 3)
        Me.pnlFolders.Name = "pnlFolders"
        Me.pnlFolders.Size = New System.Drawing.Size(201, 108)
        Me.pnlFolders.TabIndex = 4
        'tvFolders
        Me.tvFolders.BackColor = System.Drawing.Color.White
        Me.tvFolders.Location = New System.Drawing.Point(8, 56)
        Me.tvFolders.Name = "tvFolders"
        Me.tvFolders.Size = New System.Drawing.Size(112, 48)
        Me.tvFolders.TabIndex = 5
        'tvResources
        Me.tvResources.ImageKey = "NotePad"
        Me.tvResources.Location = New System.Drawing.Point(0, 8)
        Me.tvResources.Name = "tvResources"
        Me.tvResources.Size = New System.Drawing.Size(120, 40)
        Me.tvResources.TabIndex = 4
        'pnlFiles
        Me.pnlFiles.Controls.Add(Me.lblFilesNone)
        Me.pnlFiles.Controls.Add(Me.lstFiles)
        Me.pnlFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFiles.Location = New System.Drawing.Point(397, 3)
        Me.pnlFiles.Name = "pnlFiles"
        Me.pnlFiles.Size = New System.Drawing.Size(409, 108)
        Me.pnlFiles.TabIndex = 6
        'lblFilesNone
        Me.lblFilesNone.AutoSize = True
        Me.lblFilesNone.BackColor = System.Drawing.Color.White
        Me.lblFilesNone.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFilesNone.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblFilesNone.Location = New System.Drawing.Point(16, 32)
        Me.lblFilesNone.Name = "lblFilesNone"
        Me.lblFilesNone.Size = New System.Drawing.Size(112, 20)
        Me.lblFilesNone.TabIndex = 2
        Me.lblFilesNone.Text = "[Intro_NoFiles]"
        Me.lblFilesNone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblFilesNone.Visible = False
        'lstFiles
        Me.lstFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstFiles.LargeImageList = Me.iml16
        Me.lstFiles.Location = New System.Drawing.Point(0, 0)
        Me.lstFiles.MultiSelect = False
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.ShowGroups = False
        Me.lstFiles.Size = New System.Drawing.Size(409, 108)
        Me.lstFiles.SmallImageList = Me.iml16
        Me.lstFiles.TabIndex = 1
        Me.lstFiles.UseCompatibleStateImageBehavior = False
        Me.lstFiles.View = System.Windows.Forms.View.List
        'iml16
        Me.iml16.ImageStream = CType(resources.GetObject("iml16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml16.TransparentColor = System.Drawing.Color.Transparent
        Me.iml16.Images.SetKeyName(0, "NotePad")
        Me.iml16.Images.SetKeyName(1, "File")
        Me.iml16.Images.SetKeyName(2, "FileUnavailable")
        Me.iml16.Images.SetKeyName(3, "FileTemplate")
        'pnlResourceSettings
        Me.pnlResourceSettings.Controls.Add(Me.chkOnlyAvailable)
        Me.pnlResourceSettings.Controls.Add(Me.pnlAgeLine)
        Me.pnlResourceSettings.Controls.Add(Me.cmbSubject)
        Me.pnlResourceSettings.Controls.Add(Me.Label3)
        Me.pnlResourceSettings.Controls.Add(Me.txtResourceSearch)
        Me.pnlResourceSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlResourceSettings.Location = New System.Drawing.Point(3, 3)
        Me.pnlResourceSettings.Name = "pnlResourceSettings"
        Me.pnlResourceSettings.Size = New System.Drawing.Size(181, 108)
        Me.pnlResourceSettings.TabIndex = 5
        'chkOnlyAvailable
        Me.chkOnlyAvailable.Checked = True
        Me.chkOnlyAvailable.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOnlyAvailable.Location = New System.Drawing.Point(3, 3)
        Me.chkOnlyAvailable.Name = "chkOnlyAvailable"
        Me.chkOnlyAvailable.Size = New System.Drawing.Size(150, 37)
        Me.chkOnlyAvailable.TabIndex = 0
        Me.chkOnlyAvailable.Text = "[Intro_AvailableResources]"
        Me.chkOnlyAvailable.UseVisualStyleBackColor = True
        'pnlAgeLine
        Me.pnlAgeLine.Controls.Add(Label1)
        Me.pnlAgeLine.Controls.Add(Me.nudAgeMinimum)
        Me.pnlAgeLine.Controls.Add(Label2)
        Me.pnlAgeLine.Controls.Add(Me.nudAgeMaximum)
        Me.pnlAgeLine.Location = New System.Drawing.Point(3, 46)
        Me.pnlAgeLine.Name = "pnlAgeLine"
        Me.pnlAgeLine.Size = New System.Drawing.Size(173, 26)
        Me.pnlAgeLine.TabIndex = 1
        'nudAgeMinimum
        Me.nudAgeMinimum.Location = New System.Drawing.Point(68, 3)
        Me.nudAgeMinimum.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudAgeMinimum.Name = "nudAgeMinimum"
        Me.nudAgeMinimum.Size = New System.Drawing.Size(36, 20)
        Me.nudAgeMinimum.TabIndex = 1
        'nudAgeMaximum
        Me.nudAgeMaximum.Location = New System.Drawing.Point(122, 3)
        Me.nudAgeMaximum.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudAgeMaximum.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudAgeMaximum.Name = "nudAgeMaximum"
        Me.nudAgeMaximum.Size = New System.Drawing.Size(34, 20)
        Me.nudAgeMaximum.TabIndex = 3
        Me.nudAgeMaximum.Value = New Decimal(New Integer() {18, 0, 0, 0})
        'cmbSubject
        Me.cmbSubject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSubject.FormattingEnabled = True
        Me.cmbSubject.Location = New System.Drawing.Point(3, 78)
        Me.cmbSubject.Name = "cmbSubject"
        Me.cmbSubject.Size = New System.Drawing.Size(121, 21)
        Me.cmbSubject.TabIndex = 2
        Me.cmbSubject.Visible = False
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "[Intro_Search]"
        'txtResourceSearch
        Me.txtResourceSearch.Location = New System.Drawing.Point(3, 118)
        Me.txtResourceSearch.Name = "txtResourceSearch"
        Me.txtResourceSearch.Size = New System.Drawing.Size(133, 20)
        Me.txtResourceSearch.TabIndex = 4
        'btnAddFolder
        Me.btnAddFolder.AutoSize = True
        Me.btnAddFolder.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAddFolder.Enabled = False
        Me.btnAddFolder.Location = New System.Drawing.Point(190, 114)
        Me.btnAddFolder.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.btnAddFolder.Name = "btnAddFolder"
        Me.btnAddFolder.Size = New System.Drawing.Size(154, 30)
        Me.btnAddFolder.TabIndex = 7
        Me.btnAddFolder.Text = "[Intro_Add_Complete_Folder]"
        Me.btnAddFolder.UseVisualStyleBackColor = True
        'pnlInfo
        Me.pnlInfo.ColumnCount = 3
        Me.pnlInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.pnlInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.pnlInfo.Controls.Add(Label4, 1, 0)
        Me.pnlInfo.Controls.Add(Label8, 1, 1)
        Me.pnlInfo.Controls.Add(Label5, 1, 2)
        Me.pnlInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlInfo.Location = New System.Drawing.Point(424, 24)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.RowCount = 3
        Me.pnlInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlInfo.Size = New System.Drawing.Size(512, 104)
        Me.pnlInfo.TabIndex = 3
        'pnlChooseStart
        Me.pnlChooseStart.ColumnCount = 4
        Me.pnlChooseStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.pnlChooseStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.pnlChooseStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.pnlChooseStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.pnlChooseStart.Controls.Add(Label11, 1, 0)
        Me.pnlChooseStart.Controls.Add(Label12, 1, 1)
        Me.pnlChooseStart.Controls.Add(Me.btnChooseStartConfirm, 1, 4)
        Me.pnlChooseStart.Controls.Add(Me.lblStartDescribe, 1, 2)
        Me.pnlChooseStart.Controls.Add(Me.btnChooseStartCancel, 2, 4)
        Me.pnlChooseStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlChooseStart.Location = New System.Drawing.Point(128, 120)
        Me.pnlChooseStart.Name = "pnlChooseStart"
        Me.pnlChooseStart.Padding = New System.Windows.Forms.Padding(3)
        Me.pnlChooseStart.RowCount = 5
        Me.pnlChooseStart.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlChooseStart.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlChooseStart.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlChooseStart.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.pnlChooseStart.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlChooseStart.Size = New System.Drawing.Size(360, 137)
        Me.pnlChooseStart.TabIndex = 10
        Me.pnlChooseStart.Visible = False
        'btnChooseStartConfirm
        Me.btnChooseStartConfirm.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnChooseStartConfirm.Enabled = False
        Me.btnChooseStartConfirm.Location = New System.Drawing.Point(42, 110)
        Me.btnChooseStartConfirm.Name = "btnChooseStartConfirm"
        Me.btnChooseStartConfirm.Size = New System.Drawing.Size(133, 45)
        Me.btnChooseStartConfirm.TabIndex = 2
        Me.btnChooseStartConfirm.Text = "[Start_Confirm]"
        Me.btnChooseStartConfirm.UseVisualStyleBackColor = True
        'lblStartDescribe
        Me.lblStartDescribe.AutoSize = True
        Me.pnlChooseStart.SetColumnSpan(Me.lblStartDescribe, 2)
        Me.lblStartDescribe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStartDescribe.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartDescribe.Location = New System.Drawing.Point(58, 58)
        Me.lblStartDescribe.Margin = New System.Windows.Forms.Padding(20, 3, 20, 3)
        Me.lblStartDescribe.MinimumSize = New System.Drawing.Size(100, 40)
        Me.lblStartDescribe.Name = "lblStartDescribe"
        Me.lblStartDescribe.Size = New System.Drawing.Size(242, 40)
        Me.lblStartDescribe.TabIndex = 3
        Me.lblStartDescribe.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'btnChooseStartCancel
        Me.btnChooseStartCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnChooseStartCancel.Location = New System.Drawing.Point(187, 110)
        Me.btnChooseStartCancel.Name = "btnChooseStartCancel"
        Me.btnChooseStartCancel.Size = New System.Drawing.Size(125, 45)
        Me.btnChooseStartCancel.TabIndex = 4
        Me.btnChooseStartCancel.Text = "[Cancel]"
        Me.btnChooseStartCancel.UseVisualStyleBackColor = True
        'pnlStart
        Me.pnlStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlStart.ColumnCount = 4
        Me.pnlStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlStart.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.pnlStart.Controls.Add(Me.pnlStartButtons, 1, 2)
        Me.pnlStart.Controls.Add(Me.lnkStartUpgrade, 1, 3)
        Me.pnlStart.Controls.Add(Me.pnlTop, 0, 0)
        Me.pnlStart.Controls.Add(Me.pnlDoubleClick, 1, 1)
        Me.pnlStart.Location = New System.Drawing.Point(SLIDESTEP, 24)
        Me.pnlStart.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlStart.Name = "pnlStart"
        Me.pnlStart.RowCount = 4
        Me.pnlStart.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 27.77778!))
        Me.pnlStart.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.pnlStart.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 72.22222!))
        Me.pnlStart.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.pnlStart.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlStart.Size = New System.Drawing.Size(880, 629)
        Me.pnlStart.TabIndex = 67
        'pnlStartButtons
        Me.pnlStart.SetColumnSpan(Me.pnlStartButtons, 2)
        Me.pnlStartButtons.Controls.Add(StartButton1)
        Me.pnlStartButtons.Controls.Add(StartButton2)
        Me.pnlStartButtons.Controls.Add(StartButton3)
        Me.pnlStartButtons.Controls.Add(StartButton4)
        Me.pnlStartButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStartButtons.Location = New System.Drawing.Point(23, 188)
        Me.pnlStartButtons.Name = "pnlStartButtons"
        Me.pnlStartButtons.Size = New System.Drawing.Size(832, 412)
        Me.pnlStartButtons.TabIndex = 3
        'lnkStartUpgrade
        Me.lnkStartUpgrade.AutoSize = True
        Me.pnlStart.SetColumnSpan(Me.lnkStartUpgrade, 2)
        Me.lnkStartUpgrade.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkStartUpgrade.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkStartUpgrade.Location = New System.Drawing.Point(23, 603)
        Me.lnkStartUpgrade.Name = "lnkStartUpgrade"
        Me.lnkStartUpgrade.Size = New System.Drawing.Size(832, 26)
        Me.lnkStartUpgrade.TabIndex = 6
        Me.lnkStartUpgrade.TabStop = True
        Me.lnkStartUpgrade.Text = "[Start_Update_Available]"
        Me.lnkStartUpgrade.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lnkStartUpgrade.Visible = False
        'pnlTop
        Me.pnlStart.SetColumnSpan(Me.pnlTop, 4)
        Me.pnlTop.Controls.Add(Me.pnlUp)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 48.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(880, 161)
        Me.pnlTop.TabIndex = 7
        'pnlUp
        Me.pnlUp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pnlUp.BackColor = System.Drawing.Color.Transparent
        Me.pnlUp.Controls.Add(Me.btnUserSettingsLeft)
        Me.pnlUp.Controls.Add(Me.btnUp)
        Me.pnlUp.Controls.Add(Me.btnHome)
        Me.pnlUp.Location = New System.Drawing.Point(8, 8)
        Me.pnlUp.Name = "pnlUp"
        Me.pnlUp.Size = New System.Drawing.Size(56, 152)
        Me.pnlUp.TabIndex = 2
        'btnUserSettingsLeft
        Me.btnUserSettingsLeft.BackColor = System.Drawing.Color.Transparent
        Me.btnUserSettingsLeft.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnUserSettingsLeft.Image = My.Resources.AM.ConfigWheel
        Me.btnUserSettingsLeft.ImageName = "back"
        Me.btnUserSettingsLeft.Location = New System.Drawing.Point(4, 100)
        Me.btnUserSettingsLeft.Name = "btnUserSettingsLeft"
        Me.btnUserSettingsLeft.NoUser = False
        Me.btnUserSettingsLeft.Size = New System.Drawing.Size(48, 48)
        Me.btnUserSettingsLeft.TabIndex = 4
        Me.ttMain.SetToolTip(Me.btnUserSettingsLeft, "[User_Edit_Settings]")
        Me.btnUserSettingsLeft.Visible = False
        'btnUp
        Me.btnUp.BackColor = System.Drawing.Color.Transparent
        Me.btnUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnUp.Image = Nothing
        Me.btnUp.ImageName = "Verb_Start"
        Me.btnUp.Location = New System.Drawing.Point(4, 52)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.NoUser = False
        Me.btnUp.Size = New System.Drawing.Size(48, 48)
        Me.btnUp.TabIndex = 3
        Me.ttMain.SetToolTip(Me.btnUp, "[Intro_Tooltip_Back]")
        'btnHome
        Me.btnHome.BackColor = System.Drawing.Color.Transparent
        Me.btnHome.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnHome.Image = Nothing
        Me.btnHome.ImageName = "home"
        Me.btnHome.Location = New System.Drawing.Point(4, 4)
        Me.btnHome.Name = "btnHome"
        Me.btnHome.NoUser = False
        Me.btnHome.Size = New System.Drawing.Size(48, 48)
        Me.btnHome.TabIndex = 2
        Me.ttMain.SetToolTip(Me.btnHome, "[Intro_Tooltip_Home]")
        'pnlDoubleClick
        Me.pnlDoubleClick.AutoSize = True
        Me.pnlStart.SetColumnSpan(Me.pnlDoubleClick, 2)
        Me.pnlDoubleClick.Controls.Add(Me.lblEditExplain)
        Me.pnlDoubleClick.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDoubleClick.Location = New System.Drawing.Point(20, 161)
        Me.pnlDoubleClick.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlDoubleClick.Name = "pnlDoubleClick"
        Me.pnlDoubleClick.Size = New System.Drawing.Size(838, 24)
        Me.pnlDoubleClick.TabIndex = 8
        'lblEditExplain
        Me.lblEditExplain.AutoSize = True
        Me.lblEditExplain.BackColor = System.Drawing.Color.White
        Me.lblEditExplain.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEditExplain.Location = New System.Drawing.Point(56, 0)
        Me.lblEditExplain.Name = "lblEditExplain"
        Me.lblEditExplain.Padding = New System.Windows.Forms.Padding(1)
        Me.lblEditExplain.Size = New System.Drawing.Size(128, 19)
        Me.lblEditExplain.TabIndex = 69
        Me.lblEditExplain.Text = "[Intro_DoubleClick]"
        Me.lblEditExplain.Visible = False
        'pnlEdit
        Me.pnlEdit.BackColor = System.Drawing.SystemColors.Control
        Me.pnlEdit.ColumnCount = 3
        Me.pnlEdit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.pnlEdit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlEdit.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEdit.Controls.Add(Me.PictureBox1, 0, 0)
        Me.pnlEdit.Controls.Add(Me.pnlEditBody, 2, 0)
        Me.pnlEdit.Controls.Add(Me.pnlContentTypes, 1, 0)
        Me.pnlEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlEdit.Location = New System.Drawing.Point(160, 24)
        Me.pnlEdit.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.pnlEdit.Name = "pnlEdit"
        Me.pnlEdit.RowCount = 1
        Me.pnlEdit.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEdit.Size = New System.Drawing.Size(760, 152)
        Me.pnlEdit.TabIndex = 3
        'PictureBox1
        Me.PictureBox1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.PictureBox1.Image = My.Resources.AM.Verb_ConfigUser
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        'pnlContentTypes
        Me.pnlContentTypes.AutoScroll = True
        Me.pnlContentTypes.BackColor = System.Drawing.Color.White
        Me.pnlContentTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContentTypes.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlContentTypes.Location = New System.Drawing.Point(35, 3)
        Me.pnlContentTypes.MinimumItemHeight = 12
        Me.pnlContentTypes.Name = "pnlContentTypes"
        Me.pnlContentTypes.Padding = New System.Windows.Forms.Padding(3)
        Me.pnlContentTypes.SelectedColour = System.Drawing.SystemColors.Highlight
        Me.pnlContentTypes.SelectedTextColour = System.Drawing.Color.Empty
        Me.pnlContentTypes.Size = New System.Drawing.Size(190, 146)
        Me.pnlContentTypes.TabIndex = 3
        Me.pnlContentTypes.ToggleSelection = True
        'tmrTick
        Me.tmrTick.Enabled = True
        Me.tmrTick.Interval = 500
        'pnlEditButtons
        Me.pnlEditButtons.BackColor = System.Drawing.Color.White
        Me.pnlEditButtons.Controls.Add(Me.btnUndelete)
        Me.pnlEditButtons.Controls.Add(Me.btnAddPage)
        Me.pnlEditButtons.Controls.Add(Me.btnEdit)
        Me.pnlEditButtons.Controls.Add(Me.btnMoveDown)
        Me.pnlEditButtons.Controls.Add(Me.btnMoveUp)
        Me.pnlEditButtons.Controls.Add(Me.btnDelete)
        Me.pnlEditButtons.Location = New System.Drawing.Point(0, 208)
        Me.pnlEditButtons.Name = "pnlEditButtons"
        Me.pnlEditButtons.Padding = New System.Windows.Forms.Padding(3)
        Me.pnlEditButtons.Size = New System.Drawing.Size(54, 280)
        Me.pnlEditButtons.TabIndex = 68
        Me.pnlEditButtons.Visible = False
        'btnUndelete
        Me.btnUndelete.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnUndelete.Enabled = False
        Me.btnUndelete.Image = My.Resources.AM.Start_Undelete
        Me.btnUndelete.Location = New System.Drawing.Point(3, 228)
        Me.btnUndelete.Name = "btnUndelete"
        Me.btnUndelete.Size = New System.Drawing.Size(48, 45)
        Me.btnUndelete.TabIndex = 5
        Me.ttMain.SetToolTip(Me.btnUndelete, "[Intro_Tooltip_Undo]")
        Me.btnUndelete.UseVisualStyleBackColor = True
        'btnAddPage
        Me.btnAddPage.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAddPage.Enabled = False
        Me.btnAddPage.Image = My.Resources.AM.folder_add_32
        Me.btnAddPage.Location = New System.Drawing.Point(3, 183)
        Me.btnAddPage.Name = "btnAddPage"
        Me.btnAddPage.Size = New System.Drawing.Size(48, 45)
        Me.btnAddPage.TabIndex = 4
        Me.ttMain.SetToolTip(Me.btnAddPage, "[Intro_Tooltip_AddFolder]")
        Me.btnAddPage.UseVisualStyleBackColor = True
        'btnEdit
        Me.btnEdit.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEdit.Enabled = False
        Me.btnEdit.Image = My.Resources.AM.pencil
        Me.btnEdit.Location = New System.Drawing.Point(3, 138)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(48, 45)
        Me.btnEdit.TabIndex = 3
        Me.ttMain.SetToolTip(Me.btnEdit, "[Intro_Tooltip_Edit]")
        Me.btnEdit.UseVisualStyleBackColor = True
        'btnMoveDown
        Me.btnMoveDown.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnMoveDown.Enabled = False
        Me.btnMoveDown.Image = My.Resources.AM.Start_MoveDown
        Me.btnMoveDown.Location = New System.Drawing.Point(3, 93)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(48, 45)
        Me.btnMoveDown.TabIndex = 2
        Me.ttMain.SetToolTip(Me.btnMoveDown, "[Intro_Tooltip_Right]")
        Me.btnMoveDown.UseVisualStyleBackColor = True
        'btnMoveUp
        Me.btnMoveUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnMoveUp.Enabled = False
        Me.btnMoveUp.Image = My.Resources.AM.Start_MoveUp
        Me.btnMoveUp.Location = New System.Drawing.Point(3, 48)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(48, 45)
        Me.btnMoveUp.TabIndex = 1
        Me.ttMain.SetToolTip(Me.btnMoveUp, "[Intro_Tooltip_Left]")
        Me.btnMoveUp.UseVisualStyleBackColor = True
        'btnDelete
        Me.btnDelete.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnDelete.Enabled = False
        Me.btnDelete.Image = My.Resources.AM.trash
        Me.btnDelete.Location = New System.Drawing.Point(3, 3)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(48, 45)
        Me.btnDelete.TabIndex = 0
        Me.ttMain.SetToolTip(Me.btnDelete, "[Intro_Tooltip_Delete]")
        Me.btnDelete.UseVisualStyleBackColor = True
        'tmrResourceSearch
        Me.tmrResourceSearch.Interval = 1000
        'pnlAuto
        Me.pnlAuto.BackColor = System.Drawing.Color.DimGray
        Me.pnlAuto.ColumnCount = 1
        Me.pnlAuto.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlAuto.Controls.Add(Label13, 0, 0)
        Me.pnlAuto.Controls.Add(Me.lnkManual, 0, 1)
        Me.pnlAuto.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAuto.Location = New System.Drawing.Point(24, 456)
        Me.pnlAuto.Name = "pnlAuto"
        Me.pnlAuto.RowCount = 2
        Me.pnlAuto.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 66.66666!))
        Me.pnlAuto.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.pnlAuto.Size = New System.Drawing.Size(720, EDITOPENGAP)
        Me.pnlAuto.TabIndex = 69
        Me.pnlAuto.Visible = False
        'lnkManual
        Me.lnkManual.AutoSize = True
        Me.lnkManual.BackColor = System.Drawing.Color.White
        Me.lnkManual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkManual.Location = New System.Drawing.Point(3, SLIDESTEP)
        Me.lnkManual.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lnkManual.Name = "lnkManual"
        Me.lnkManual.Size = New System.Drawing.Size(714, 29)
        Me.lnkManual.TabIndex = 1
        Me.lnkManual.TabStop = True
        Me.lnkManual.Text = "[Intro_Make_Folder_Manual]"
        Me.lnkManual.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'pnlLocation
        Me.pnlLocation.BackColor = System.Drawing.Color.White
        Me.pnlLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLocation.Controls.Add(Label18)
        Me.pnlLocation.Controls.Add(Me.lblLocationRoot)
        Me.pnlLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlLocation.Location = New System.Drawing.Point(232, 632)
        Me.pnlLocation.Name = "pnlLocation"
        Me.pnlLocation.Size = New System.Drawing.Size(672, 32)
        Me.pnlLocation.TabIndex = 70
        Me.pnlLocation.Visible = False
        'pnlPlacing
        Me.pnlPlacing.ColumnCount = 2
        Me.pnlPlacing.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.pnlPlacing.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.pnlPlacing.Controls.Add(Me.btnPlacingCancel, 1, 2)
        Me.pnlPlacing.Controls.Add(Me.btnPlacingOK, 0, 2)
        Me.pnlPlacing.Controls.Add(Me.pnlPlacingPreview, 0, 1)
        Me.pnlPlacing.Controls.Add(Label19, 0, 0)
        Me.pnlPlacing.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlPlacing.Location = New System.Drawing.Point(760, 256)
        Me.pnlPlacing.Name = "pnlPlacing"
        Me.pnlPlacing.Padding = New System.Windows.Forms.Padding(3)
        Me.pnlPlacing.RowCount = 3
        Me.pnlPlacing.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlPlacing.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlPlacing.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlPlacing.Size = New System.Drawing.Size(232, 280)
        Me.pnlPlacing.TabIndex = 72
        Me.pnlPlacing.Visible = False
        'pnlPlacingPreview
        Me.pnlPlacing.SetColumnSpan(Me.pnlPlacingPreview, 2)
        Me.pnlPlacingPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPlacingPreview.Image = Nothing
        Me.pnlPlacingPreview.Location = New System.Drawing.Point(6, 23)
        Me.pnlPlacingPreview.Name = "pnlPlacingPreview"
        Me.pnlPlacingPreview.Size = New System.Drawing.Size(220, 221)
        Me.pnlPlacingPreview.TabIndex = 2
        'dlgFolder
        Me.dlgFolder.RootFolder = System.Environment.SpecialFolder.MyComputer
        'imlSections
        Me.imlSections.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imlSections.ImageSize = New System.Drawing.Size(32, 32)
        Me.imlSections.TransparentColor = System.Drawing.Color.Transparent
        'mnuTop
        Me.mnuTop.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuOptions, Me.mnuSupport})
        Me.mnuTop.Location = New System.Drawing.Point(0, 0)
        Me.mnuTop.Name = "mnuTop"
        Me.mnuTop.Size = New System.Drawing.Size(1009, 24)
        Me.mnuTop.TabIndex = 73
        Me.mnuTop.Text = "MenuStrip1"
        'mnuFile
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.mnuSequence, Me.mnuRecent, Me.muQuit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(81, 20)
        Me.mnuFile.Text = "[Menu_File]"
        'mnuOpen
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Size = New System.Drawing.Size(230, CSIDL_COMMON_STARTMENU)
        Me.mnuOpen.Text = "[Verb_Open]"
        'mnuSequence
        Me.mnuSequence.Name = "mnuSequence"
        Me.mnuSequence.Size = New System.Drawing.Size(230, CSIDL_COMMON_STARTMENU)
        Me.mnuSequence.Text = "[Menu_SequenceDocuments]"
        'mnuRecent
        Me.mnuRecent.Name = "mnuRecent"
        Me.mnuRecent.Size = New System.Drawing.Size(230, CSIDL_COMMON_STARTMENU)
        Me.mnuRecent.Text = "[Menu_Recent]"
        'muQuit
        Me.muQuit.Name = "muQuit"
        Me.muQuit.Size = New System.Drawing.Size(230, CSIDL_COMMON_STARTMENU)
        Me.muQuit.Text = "[Verb_Quit]"
        'mnuOptions
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConfigUser, Me.mnuEditMode})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(105, 20)
        Me.mnuOptions.Text = "[Menu_Options]"
        'mnuConfigUser
        Me.mnuConfigUser.Name = "mnuConfigUser"
        Me.mnuConfigUser.Size = New System.Drawing.Size(169, CSIDL_COMMON_STARTMENU)
        Me.mnuConfigUser.Text = "[Verb_ConfigUser]"
        'mnuEditMode
        Me.mnuEditMode.Name = "mnuEditMode"
        Me.mnuEditMode.Size = New System.Drawing.Size(169, CSIDL_COMMON_STARTMENU)
        Me.mnuEditMode.Text = "[Menu_EditMode]"
        'mnuSupport
        Me.mnuSupport.Name = "mnuSupport"
        Me.mnuSupport.Size = New System.Drawing.Size(61, 20)
        Me.mnuSupport.Text = "Support"
        Me.mnuSupport.Visible = False
        'frmMenu
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1009, 668)
        Me.Controls.Add(Me.pnlEdit)
        Me.Controls.Add(Me.pnlPlacing)
        Me.Controls.Add(Me.pnlLocation)
        Me.Controls.Add(Me.pnlAuto)
        Me.Controls.Add(Me.pnlEditButtons)
        Me.Controls.Add(Me.pnlStart)
        Me.Controls.Add(Me.mnuTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuTop
        Me.MinimumSize = New System.Drawing.Size(650, 550)
        Me.Name = "frmMenu"
        Me.Text = "Splash!"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        pnlFileFooter.ResumeLayout(False)
        pnlFileFooter.PerformLayout()
        Me.pnlEditBody.ResumeLayout(False)
        Me.pnlUsers.ResumeLayout(False)
        Me.pnlUsers.PerformLayout()
        Me.pnlActivities.ResumeLayout(False)
        Me.pnlActivities.PerformLayout()
        Me.pnlSoftware.ResumeLayout(False)
        Me.pnlSoftware.PerformLayout()
        Me.pnlSearch.ResumeLayout(False)
        Me.pnlSearch.PerformLayout()
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFiles.ResumeLayout(False)
        Me.pnlFiles.PerformLayout()
        Me.pnlResourceSettings.ResumeLayout(False)
        Me.pnlResourceSettings.PerformLayout()
        Me.pnlAgeLine.ResumeLayout(False)
        Me.pnlAgeLine.PerformLayout()
        CType(Me.nudAgeMinimum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAgeMaximum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
        Me.pnlChooseStart.ResumeLayout(False)
        Me.pnlChooseStart.PerformLayout()
        Me.pnlStart.ResumeLayout(False)
        Me.pnlStart.PerformLayout()
        Me.pnlStartButtons.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.pnlUp.ResumeLayout(False)
        Me.pnlDoubleClick.ResumeLayout(False)
        Me.pnlDoubleClick.PerformLayout()
        Me.pnlEdit.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEditButtons.ResumeLayout(False)
        Me.pnlAuto.ResumeLayout(False)
        Me.pnlAuto.PerformLayout()
        Me.pnlLocation.ResumeLayout(False)
        Me.pnlLocation.PerformLayout()
        Me.pnlPlacing.ResumeLayout(False)
        Me.pnlPlacing.PerformLayout()
        Me.mnuTop.ResumeLayout(False)
        Me.mnuTop.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
