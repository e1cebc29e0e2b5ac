<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReviewResources
    Inherits System.Windows.Forms.Form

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
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim pnlDisplay As System.Windows.Forms.FlowLayoutPanel
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Me.chkConfigAll = New System.Windows.Forms.CheckBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.rdoPath = New System.Windows.Forms.RadioButton()
        Me.rdoTools = New System.Windows.Forms.RadioButton()
        Me.rdoScreen = New System.Windows.Forms.RadioButton()
        Me.rdoProtection = New System.Windows.Forms.RadioButton()
        Me.rdoInfo = New System.Windows.Forms.RadioButton()
        Me.rdoContent = New System.Windows.Forms.RadioButton()
        Me.lstMain = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colModDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCreateDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colTools = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCustomTools = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colToolsOnly = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colScreen = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colScreenOnly = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colPages = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colPageSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colZoom = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colGrid = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colActivity = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colProtected = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colPassword = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colTyped = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRestricted = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colAge = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colKeywords = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSubject = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFlags = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lnkEdit = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnApplyDelta = New System.Windows.Forms.Button()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lnkExportText = New System.Windows.Forms.LinkLabel()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        pnlDisplay = New System.Windows.Forms.FlowLayoutPanel()
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        TableLayoutPanel1.SuspendLayout()
        pnlDisplay.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        TableLayoutPanel1.Controls.Add(Me.chkConfigAll, 1, 3)
        TableLayoutPanel1.Controls.Add(Me.btnClose, 1, 4)
        TableLayoutPanel1.Controls.Add(pnlDisplay, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.lstMain, 0, 1)
        TableLayoutPanel1.Controls.Add(Label2, 0, 4)
        TableLayoutPanel1.Controls.Add(Me.Label3, 0, 2)
        TableLayoutPanel1.Controls.Add(Me.btnApplyDelta, 1, 2)
        TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 3)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 5
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.Size = New System.Drawing.Size(821, 510)
        TableLayoutPanel1.TabIndex = 0
        '
        'chkConfigAll
        '
        Me.chkConfigAll.AutoSize = True
        Me.chkConfigAll.Location = New System.Drawing.Point(709, 457)
        Me.chkConfigAll.Name = "chkConfigAll"
        Me.chkConfigAll.Size = New System.Drawing.Size(107, 21)
        Me.chkConfigAll.TabIndex = 8
        Me.chkConfigAll.Text = "...apply to all"
        Me.chkConfigAll.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(709, 484)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'pnlDisplay
        '
        pnlDisplay.AutoSize = True
        pnlDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        TableLayoutPanel1.SetColumnSpan(pnlDisplay, 2)
        pnlDisplay.Controls.Add(Label1)
        pnlDisplay.Controls.Add(Me.rdoPath)
        pnlDisplay.Controls.Add(Me.rdoTools)
        pnlDisplay.Controls.Add(Me.rdoScreen)
        pnlDisplay.Controls.Add(Me.rdoProtection)
        pnlDisplay.Controls.Add(Me.rdoInfo)
        pnlDisplay.Controls.Add(Me.rdoContent)
        pnlDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        pnlDisplay.Location = New System.Drawing.Point(3, 3)
        pnlDisplay.Name = "pnlDisplay"
        pnlDisplay.Size = New System.Drawing.Size(815, 27)
        pnlDisplay.TabIndex = 1
        '
        'Label1
        '
        Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(3, 5)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(58, 17)
        Label1.TabIndex = 0
        Label1.Text = "Display:"
        Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rdoPath
        '
        Me.rdoPath.AutoSize = True
        Me.rdoPath.Location = New System.Drawing.Point(67, 3)
        Me.rdoPath.Name = "rdoPath"
        Me.rdoPath.Size = New System.Drawing.Size(88, 21)
        Me.rdoPath.TabIndex = 1
        Me.rdoPath.Text = "File folder"
        Me.rdoPath.UseVisualStyleBackColor = True
        '
        'rdoTools
        '
        Me.rdoTools.AutoSize = True
        Me.rdoTools.Location = New System.Drawing.Point(161, 3)
        Me.rdoTools.Name = "rdoTools"
        Me.rdoTools.Size = New System.Drawing.Size(61, 21)
        Me.rdoTools.TabIndex = 2
        Me.rdoTools.Text = "Tools"
        Me.rdoTools.UseVisualStyleBackColor = True
        '
        'rdoScreen
        '
        Me.rdoScreen.AutoSize = True
        Me.rdoScreen.Location = New System.Drawing.Point(228, 3)
        Me.rdoScreen.Name = "rdoScreen"
        Me.rdoScreen.Size = New System.Drawing.Size(111, 21)
        Me.rdoScreen.TabIndex = 5
        Me.rdoScreen.TabStop = True
        Me.rdoScreen.Text = "Screen areas"
        Me.rdoScreen.UseVisualStyleBackColor = True
        '
        'rdoProtection
        '
        Me.rdoProtection.AutoSize = True
        Me.rdoProtection.Location = New System.Drawing.Point(345, 3)
        Me.rdoProtection.Name = "rdoProtection"
        Me.rdoProtection.Size = New System.Drawing.Size(90, 21)
        Me.rdoProtection.TabIndex = 3
        Me.rdoProtection.Text = "Protection"
        Me.rdoProtection.UseVisualStyleBackColor = True
        '
        'rdoInfo
        '
        Me.rdoInfo.AutoSize = True
        Me.rdoInfo.Checked = True
        Me.rdoInfo.Location = New System.Drawing.Point(441, 3)
        Me.rdoInfo.Name = "rdoInfo"
        Me.rdoInfo.Size = New System.Drawing.Size(98, 21)
        Me.rdoInfo.TabIndex = 4
        Me.rdoInfo.TabStop = True
        Me.rdoInfo.Text = "Search Info"
        Me.rdoInfo.UseVisualStyleBackColor = True
        '
        'rdoContent
        '
        Me.rdoContent.AutoSize = True
        Me.rdoContent.Location = New System.Drawing.Point(545, 3)
        Me.rdoContent.Name = "rdoContent"
        Me.rdoContent.Size = New System.Drawing.Size(75, 21)
        Me.rdoContent.TabIndex = 6
        Me.rdoContent.TabStop = True
        Me.rdoContent.Text = "Content"
        Me.rdoContent.UseVisualStyleBackColor = True
        '
        'lstMain
        '
        Me.lstMain.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colPath, Me.colModDate, Me.colCreateDate, Me.colTools, Me.colCustomTools, Me.colToolsOnly, Me.colScreen, Me.colScreenOnly, Me.colPages, Me.colPageSize, Me.colZoom, Me.colGrid, Me.colActivity, Me.colProtected, Me.colPassword, Me.colTyped, Me.colRestricted, Me.colAge, Me.colKeywords, Me.colSubject, Me.colFlags})
        TableLayoutPanel1.SetColumnSpan(Me.lstMain, 2)
        Me.lstMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMain.FullRowSelect = True
        Me.lstMain.HideSelection = False
        Me.lstMain.Location = New System.Drawing.Point(3, 36)
        Me.lstMain.MultiSelect = False
        Me.lstMain.Name = "lstMain"
        Me.lstMain.ShowGroups = False
        Me.lstMain.Size = New System.Drawing.Size(815, 382)
        Me.lstMain.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstMain.TabIndex = 2
        Me.lstMain.UseCompatibleStateImageBehavior = False
        Me.lstMain.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Name"
        Me.colName.Width = 200
        '
        'colPath
        '
        Me.colPath.Text = "Location"
        '
        'colModDate
        '
        Me.colModDate.DisplayIndex = 18
        Me.colModDate.Text = "Modified"
        '
        'colCreateDate
        '
        Me.colCreateDate.DisplayIndex = 19
        Me.colCreateDate.Text = "Created"
        '
        'colTools
        '
        Me.colTools.DisplayIndex = 2
        Me.colTools.Text = "Tools"
        '
        'colCustomTools
        '
        Me.colCustomTools.DisplayIndex = 21
        Me.colCustomTools.Text = "Custom"
        '
        'colToolsOnly
        '
        Me.colToolsOnly.DisplayIndex = 3
        Me.colToolsOnly.Text = "Only"
        '
        'colScreen
        '
        Me.colScreen.DisplayIndex = 4
        Me.colScreen.Text = "Screen areas"
        '
        'colScreenOnly
        '
        Me.colScreenOnly.DisplayIndex = 5
        Me.colScreenOnly.Text = "Only"
        '
        'colPages
        '
        Me.colPages.DisplayIndex = 6
        Me.colPages.Text = "Pages"
        '
        'colPageSize
        '
        Me.colPageSize.DisplayIndex = 7
        Me.colPageSize.Text = "Size"
        '
        'colZoom
        '
        Me.colZoom.DisplayIndex = 8
        Me.colZoom.Text = "Zoom"
        '
        'colGrid
        '
        Me.colGrid.DisplayIndex = 9
        Me.colGrid.Text = "Grid snap"
        '
        'colActivity
        '
        Me.colActivity.DisplayIndex = 20
        Me.colActivity.Text = "Activity"
        '
        'colProtected
        '
        Me.colProtected.DisplayIndex = 10
        Me.colProtected.Text = "Prot."
        Me.colProtected.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'colPassword
        '
        Me.colPassword.DisplayIndex = 11
        Me.colPassword.Text = "P/W"
        Me.colPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'colTyped
        '
        Me.colTyped.DisplayIndex = 12
        Me.colTyped.Text = "Typed"
        Me.colTyped.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'colRestricted
        '
        Me.colRestricted.DisplayIndex = 13
        Me.colRestricted.Text = "Rest. where user creates"
        Me.colRestricted.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'colAge
        '
        Me.colAge.DisplayIndex = 14
        Me.colAge.Text = "Ages"
        '
        'colKeywords
        '
        Me.colKeywords.DisplayIndex = 15
        Me.colKeywords.Text = "Keywords"
        '
        'colSubject
        '
        Me.colSubject.DisplayIndex = 16
        Me.colSubject.Text = "Subject"
        '
        'colFlags
        '
        Me.colFlags.DisplayIndex = 17
        Me.colFlags.Text = "Flags"
        '
        'lnkEdit
        '
        Me.lnkEdit.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lnkEdit.AutoSize = True
        Me.lnkEdit.Location = New System.Drawing.Point(3, 0)
        Me.lnkEdit.Name = "lnkEdit"
        Me.lnkEdit.Size = New System.Drawing.Size(120, 17)
        Me.lnkEdit.TabIndex = 3
        Me.lnkEdit.TabStop = True
        Me.lnkEdit.Text = "Open file in editor"
        '
        'Label2
        '
        Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Label2.AutoSize = True
        Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label2.Location = New System.Drawing.Point(3, 489)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(456, 13)
        Label2.TabIndex = 4
        Label2.Text = "Note: if file is edited, changes will not be reflected here until this screen is " &
    "closed and re-opened"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 421)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(700, 33)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Double click any line to see preview image for document.  If any line has a red b" &
    "ackground indicates accessibility settings set within the document"
        '
        'btnApplyDelta
        '
        Me.btnApplyDelta.AutoSize = True
        Me.btnApplyDelta.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnApplyDelta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnApplyDelta.Enabled = False
        Me.btnApplyDelta.Location = New System.Drawing.Point(709, 424)
        Me.btnApplyDelta.Name = "btnApplyDelta"
        Me.btnApplyDelta.Size = New System.Drawing.Size(109, 27)
        Me.btnApplyDelta.TabIndex = 6
        Me.btnApplyDelta.Text = "Change config"
        Me.btnApplyDelta.UseVisualStyleBackColor = True
        '
        'dlgOpen
        '
        Me.dlgOpen.Filter = "Configuration difference file(*.delta)|*.delta"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.lnkEdit)
        Me.FlowLayoutPanel1.Controls.Add(Me.lnkExportText)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 454)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(706, 27)
        Me.FlowLayoutPanel1.TabIndex = 9
        '
        'lnkExportText
        '
        Me.lnkExportText.AutoSize = True
        Me.lnkExportText.Location = New System.Drawing.Point(129, 0)
        Me.lnkExportText.Name = "lnkExportText"
        Me.lnkExportText.Size = New System.Drawing.Size(84, 17)
        Me.lnkExportText.TabIndex = 4
        Me.lnkExportText.TabStop = True
        Me.lnkExportText.Text = "Save all text"
        '
        'dlgSave
        '
        Me.dlgSave.Filter = "*.txt|*.txt"
        '
        'frmReviewResources
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(821, 510)
        Me.Controls.Add(TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmReviewResources"
        Me.ShowIcon = False
        Me.Text = "Review resources"
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        pnlDisplay.ResumeLayout(False)
        pnlDisplay.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents btnClose As Button
    Private WithEvents lstMain As ListView
    Private WithEvents colName As ColumnHeader
    Private WithEvents colPath As ColumnHeader
    Private WithEvents colTools As ColumnHeader
    Private WithEvents colProtected As ColumnHeader
    Private WithEvents colPassword As ColumnHeader
    Private WithEvents colTyped As ColumnHeader
    Private WithEvents colRestricted As ColumnHeader
    Private WithEvents colAge As ColumnHeader
    Private WithEvents colKeywords As ColumnHeader
    Private WithEvents colSubject As ColumnHeader
    Private WithEvents colFlags As ColumnHeader
    Private WithEvents colPages As ColumnHeader
    Private WithEvents rdoPath As RadioButton
    Private WithEvents rdoTools As RadioButton
    Private WithEvents rdoProtection As RadioButton
    Private WithEvents rdoInfo As RadioButton
    Private WithEvents colPageSize As ColumnHeader
    Private WithEvents colToolsOnly As ColumnHeader
    Private WithEvents rdoScreen As RadioButton
    Private WithEvents colScreenOnly As ColumnHeader
    Private WithEvents colScreen As ColumnHeader
    Private WithEvents colZoom As ColumnHeader
    Private WithEvents lnkEdit As LinkLabel
    Private WithEvents Label3 As Label
    Private WithEvents btnApplyDelta As Button
    Private WithEvents dlgOpen As OpenFileDialog
    Private WithEvents colGrid As ColumnHeader
    Private WithEvents rdoContent As RadioButton
    Private WithEvents colModDate As ColumnHeader
    Private WithEvents colCreateDate As ColumnHeader
    Private WithEvents colActivity As ColumnHeader
    Private WithEvents colCustomTools As ColumnHeader
    Private WithEvents chkConfigAll As CheckBox
    Private WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Private WithEvents lnkExportText As LinkLabel
    Private WithEvents dlgSave As SaveFileDialog
End Class
