<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgSaving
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
        Dim Label54 As System.Windows.Forms.Label
        Me.pnlSave = New System.Windows.Forms.TableLayoutPanel()
        Me.lnkSaveTeacher = New System.Windows.Forms.LinkLabel()
        Me.chkSaveShadowWorksheet = New System.Windows.Forms.CheckBox()
        Me.lnkDeleteShadow = New System.Windows.Forms.LinkLabel()
        Me.chkSaveSimplified = New System.Windows.Forms.CheckBox()
        Me.lblSaveToHeading = New System.Windows.Forms.Label()
        Me.rdoSaveWindows = New System.Windows.Forms.RadioButton()
        Me.rdoSaveFolder = New System.Windows.Forms.RadioButton()
        Me.rdoSaveMenu = New System.Windows.Forms.RadioButton()
        Me.txtSaveFolder = New System.Windows.Forms.TextBox()
        Me.txtSaveMenu = New System.Windows.Forms.TextBox()
        Me.btnSaveFolder = New System.Windows.Forms.Button()
        Me.btnSaveMenu = New System.Windows.Forms.Button()
        Me.lblClosingQuestion = New System.Windows.Forms.Label()
        Me.cmbClosing = New System.Windows.Forms.ComboBox()
        Me.lblSaveFilenameNote = New System.Windows.Forms.Label()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Label54 = New System.Windows.Forms.Label()
        Me.pnlSave.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label54
        '
        Label54.AutoSize = True
        Label54.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlSave.SetColumnSpan(Label54, 3)
        Label54.Dock = System.Windows.Forms.DockStyle.Top
        Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label54.Location = New System.Drawing.Point(3, 0)
        Label54.Name = "Label54"
        Label54.Size = New System.Drawing.Size(484, 20)
        Label54.TabIndex = 1
        Label54.Text = "[Config_Save]"
        '
        'pnlSave
        '
        Me.pnlSave.ColumnCount = 3
        Me.pnlSave.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlSave.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlSave.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.pnlSave.Controls.Add(Label54, 0, 0)
        Me.pnlSave.Controls.Add(Me.lnkSaveTeacher, 0, 1)
        Me.pnlSave.Controls.Add(Me.chkSaveShadowWorksheet, 0, 2)
        Me.pnlSave.Controls.Add(Me.lnkDeleteShadow, 0, 3)
        Me.pnlSave.Controls.Add(Me.chkSaveSimplified, 0, 4)
        Me.pnlSave.Controls.Add(Me.lblSaveToHeading, 0, 5)
        Me.pnlSave.Controls.Add(Me.rdoSaveWindows, 0, 6)
        Me.pnlSave.Controls.Add(Me.rdoSaveFolder, 0, 7)
        Me.pnlSave.Controls.Add(Me.rdoSaveMenu, 0, 8)
        Me.pnlSave.Controls.Add(Me.txtSaveFolder, 1, 7)
        Me.pnlSave.Controls.Add(Me.txtSaveMenu, 1, 8)
        Me.pnlSave.Controls.Add(Me.btnSaveFolder, 2, 7)
        Me.pnlSave.Controls.Add(Me.btnSaveMenu, 2, 8)
        Me.pnlSave.Controls.Add(Me.lblClosingQuestion, 0, 10)
        Me.pnlSave.Controls.Add(Me.cmbClosing, 0, 11)
        Me.pnlSave.Controls.Add(Me.lblSaveFilenameNote, 0, 9)
        Me.pnlSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSave.Location = New System.Drawing.Point(0, 0)
        Me.pnlSave.Name = "pnlSave"
        Me.pnlSave.RowCount = 14
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlSave.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlSave.Size = New System.Drawing.Size(490, 493)
        Me.pnlSave.TabIndex = 69
        '
        'lnkSaveTeacher
        '
        Me.lnkSaveTeacher.AutoSize = True
        Me.pnlSave.SetColumnSpan(Me.lnkSaveTeacher, 3)
        Me.lnkSaveTeacher.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkSaveTeacher.Location = New System.Drawing.Point(3, 20)
        Me.lnkSaveTeacher.Name = "lnkSaveTeacher"
        Me.lnkSaveTeacher.Size = New System.Drawing.Size(484, 13)
        Me.lnkSaveTeacher.TabIndex = 3
        Me.lnkSaveTeacher.TabStop = True
        Me.lnkSaveTeacher.Text = "[Config_Save_Teacher]"
        Me.lnkSaveTeacher.Visible = False
        '
        'chkSaveShadowWorksheet
        '
        Me.chkSaveShadowWorksheet.AutoSize = True
        Me.pnlSave.SetColumnSpan(Me.chkSaveShadowWorksheet, 3)
        Me.chkSaveShadowWorksheet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSaveShadowWorksheet.Location = New System.Drawing.Point(3, 36)
        Me.chkSaveShadowWorksheet.Name = "chkSaveShadowWorksheet"
        Me.chkSaveShadowWorksheet.Size = New System.Drawing.Size(484, 17)
        Me.chkSaveShadowWorksheet.TabIndex = 4
        Me.chkSaveShadowWorksheet.Text = "[Config_Save_ShadowWorksheet]"
        Me.chkSaveShadowWorksheet.UseVisualStyleBackColor = True
        '
        'lnkDeleteShadow
        '
        Me.lnkDeleteShadow.AutoSize = True
        Me.pnlSave.SetColumnSpan(Me.lnkDeleteShadow, 3)
        Me.lnkDeleteShadow.Location = New System.Drawing.Point(3, 56)
        Me.lnkDeleteShadow.Name = "lnkDeleteShadow"
        Me.lnkDeleteShadow.Size = New System.Drawing.Size(150, 13)
        Me.lnkDeleteShadow.TabIndex = 5
        Me.lnkDeleteShadow.TabStop = True
        Me.lnkDeleteShadow.Text = "[Config_Save_ShadowDelete]"
        Me.lnkDeleteShadow.Visible = False
        '
        'chkSaveSimplified
        '
        Me.chkSaveSimplified.AutoSize = True
        Me.pnlSave.SetColumnSpan(Me.chkSaveSimplified, 3)
        Me.chkSaveSimplified.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSaveSimplified.Location = New System.Drawing.Point(3, 85)
        Me.chkSaveSimplified.Margin = New System.Windows.Forms.Padding(3, 16, 3, 3)
        Me.chkSaveSimplified.Name = "chkSaveSimplified"
        Me.chkSaveSimplified.Size = New System.Drawing.Size(484, 17)
        Me.chkSaveSimplified.TabIndex = 6
        Me.chkSaveSimplified.Text = "[Config_Save_Simple]"
        Me.chkSaveSimplified.UseVisualStyleBackColor = True
        '
        'lblSaveToHeading
        '
        Me.lblSaveToHeading.AutoSize = True
        Me.pnlSave.SetColumnSpan(Me.lblSaveToHeading, 3)
        Me.lblSaveToHeading.Location = New System.Drawing.Point(3, 105)
        Me.lblSaveToHeading.Name = "lblSaveToHeading"
        Me.lblSaveToHeading.Size = New System.Drawing.Size(118, 13)
        Me.lblSaveToHeading.TabIndex = 7
        Me.lblSaveToHeading.Text = "[Config_Save_SaveTo]"
        '
        'rdoSaveWindows
        '
        Me.rdoSaveWindows.AutoSize = True
        Me.rdoSaveWindows.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rdoSaveWindows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rdoSaveWindows.Location = New System.Drawing.Point(3, 121)
        Me.rdoSaveWindows.Name = "rdoSaveWindows"
        Me.rdoSaveWindows.Size = New System.Drawing.Size(222, 17)
        Me.rdoSaveWindows.TabIndex = 8
        Me.rdoSaveWindows.TabStop = True
        Me.rdoSaveWindows.Text = "[Config_Save_Windows]"
        Me.rdoSaveWindows.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.rdoSaveWindows.UseVisualStyleBackColor = True
        '
        'rdoSaveFolder
        '
        Me.rdoSaveFolder.AutoSize = True
        Me.rdoSaveFolder.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rdoSaveFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rdoSaveFolder.Location = New System.Drawing.Point(3, 144)
        Me.rdoSaveFolder.Name = "rdoSaveFolder"
        Me.rdoSaveFolder.Size = New System.Drawing.Size(222, 23)
        Me.rdoSaveFolder.TabIndex = 9
        Me.rdoSaveFolder.TabStop = True
        Me.rdoSaveFolder.Text = "[Config_Save_Folder]"
        Me.rdoSaveFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rdoSaveFolder.UseVisualStyleBackColor = True
        '
        'rdoSaveMenu
        '
        Me.rdoSaveMenu.AutoSize = True
        Me.rdoSaveMenu.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rdoSaveMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rdoSaveMenu.Location = New System.Drawing.Point(3, 173)
        Me.rdoSaveMenu.Name = "rdoSaveMenu"
        Me.rdoSaveMenu.Size = New System.Drawing.Size(222, 23)
        Me.rdoSaveMenu.TabIndex = 10
        Me.rdoSaveMenu.TabStop = True
        Me.rdoSaveMenu.Text = "[Config_Save_Menu]"
        Me.rdoSaveMenu.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rdoSaveMenu.UseVisualStyleBackColor = True
        '
        'txtSaveFolder
        '
        Me.txtSaveFolder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.txtSaveFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSaveFolder.Location = New System.Drawing.Point(231, 144)
        Me.txtSaveFolder.Name = "txtSaveFolder"
        Me.txtSaveFolder.ReadOnly = True
        Me.txtSaveFolder.Size = New System.Drawing.Size(222, 20)
        Me.txtSaveFolder.TabIndex = 11
        '
        'txtSaveMenu
        '
        Me.txtSaveMenu.Cursor = System.Windows.Forms.Cursors.Hand
        Me.txtSaveMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSaveMenu.Location = New System.Drawing.Point(231, 173)
        Me.txtSaveMenu.Name = "txtSaveMenu"
        Me.txtSaveMenu.ReadOnly = True
        Me.txtSaveMenu.Size = New System.Drawing.Size(222, 20)
        Me.txtSaveMenu.TabIndex = 12
        '
        'btnSaveFolder
        '
        Me.btnSaveFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSaveFolder.Location = New System.Drawing.Point(457, 142)
        Me.btnSaveFolder.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSaveFolder.Name = "btnSaveFolder"
        Me.btnSaveFolder.Size = New System.Drawing.Size(32, 27)
        Me.btnSaveFolder.TabIndex = 13
        Me.btnSaveFolder.Text = "..."
        Me.btnSaveFolder.UseVisualStyleBackColor = True
        '
        'btnSaveMenu
        '
        Me.btnSaveMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSaveMenu.Location = New System.Drawing.Point(457, 171)
        Me.btnSaveMenu.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSaveMenu.Name = "btnSaveMenu"
        Me.btnSaveMenu.Size = New System.Drawing.Size(32, 27)
        Me.btnSaveMenu.TabIndex = 14
        Me.btnSaveMenu.Text = "..."
        Me.btnSaveMenu.UseVisualStyleBackColor = True
        '
        'lblClosingQuestion
        '
        Me.lblClosingQuestion.AutoSize = True
        Me.pnlSave.SetColumnSpan(Me.lblClosingQuestion, 3)
        Me.lblClosingQuestion.Location = New System.Drawing.Point(3, 220)
        Me.lblClosingQuestion.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.lblClosingQuestion.Name = "lblClosingQuestion"
        Me.lblClosingQuestion.Size = New System.Drawing.Size(114, 13)
        Me.lblClosingQuestion.TabIndex = 15
        Me.lblClosingQuestion.Text = "[Config_Save_Closing]"
        '
        'cmbClosing
        '
        Me.pnlSave.SetColumnSpan(Me.cmbClosing, 2)
        Me.cmbClosing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbClosing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbClosing.FormattingEnabled = True
        Me.cmbClosing.Location = New System.Drawing.Point(3, 236)
        Me.cmbClosing.Name = "cmbClosing"
        Me.cmbClosing.Size = New System.Drawing.Size(450, 21)
        Me.cmbClosing.TabIndex = 16
        '
        'lblSaveFilenameNote
        '
        Me.lblSaveFilenameNote.AutoSize = True
        Me.pnlSave.SetColumnSpan(Me.lblSaveFilenameNote, 2)
        Me.lblSaveFilenameNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSaveFilenameNote.Location = New System.Drawing.Point(3, 199)
        Me.lblSaveFilenameNote.Name = "lblSaveFilenameNote"
        Me.lblSaveFilenameNote.Size = New System.Drawing.Size(450, 13)
        Me.lblSaveFilenameNote.TabIndex = 17
        Me.lblSaveFilenameNote.Text = "[Config_Save_FilenameNote]"
        '
        'cfgSaving
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.pnlSave)
        Me.Name = "cfgSaving"
        Me.Size = New System.Drawing.Size(490, 493)
        Me.pnlSave.ResumeLayout(False)
        Me.pnlSave.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlSave As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lnkSaveTeacher As System.Windows.Forms.LinkLabel
    Private WithEvents chkSaveShadowWorksheet As System.Windows.Forms.CheckBox
    Private WithEvents lnkDeleteShadow As System.Windows.Forms.LinkLabel
    Private WithEvents chkSaveSimplified As System.Windows.Forms.CheckBox
    Private WithEvents lblSaveToHeading As System.Windows.Forms.Label
    Private WithEvents rdoSaveWindows As System.Windows.Forms.RadioButton
    Private WithEvents rdoSaveFolder As System.Windows.Forms.RadioButton
    Private WithEvents rdoSaveMenu As System.Windows.Forms.RadioButton
    Private WithEvents txtSaveFolder As System.Windows.Forms.TextBox
    Private WithEvents txtSaveMenu As System.Windows.Forms.TextBox
    Private WithEvents btnSaveFolder As System.Windows.Forms.Button
    Private WithEvents btnSaveMenu As System.Windows.Forms.Button
    Private WithEvents lblClosingQuestion As System.Windows.Forms.Label
    Private WithEvents cmbClosing As System.Windows.Forms.ComboBox
    Private WithEvents lblSaveFilenameNote As System.Windows.Forms.Label
    Private WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog

End Class
