<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCreatePackage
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
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim Label6 As System.Windows.Forms.Label
        Dim Label7 As System.Windows.Forms.Label
        Dim Label9 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCreatePackage))
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.btnSourceBrowse = New System.Windows.Forms.Button()
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.btnOutputBrowse = New System.Windows.Forms.Button()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.cmbLanguage = New System.Windows.Forms.ComboBox()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmbLicence = New System.Windows.Forms.ComboBox()
        Me.chkInclusive = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtVersion = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.rdoWorksheets = New System.Windows.Forms.RadioButton()
        Me.rdoImages = New System.Windows.Forms.RadioButton()
        Me.chkChangeIDsExternal = New System.Windows.Forms.CheckBox()
        Me.chkIncludeName = New System.Windows.Forms.CheckBox()
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        Label6 = New System.Windows.Forms.Label()
        Label7 = New System.Windows.Forms.Label()
        Label9 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.Image = My.Resources.AM.folder
        Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Label1.Location = New System.Drawing.Point(16, 8)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(232, 32)
        Label1.TabIndex = 2
        Label1.Text = "Folder containing resources:"
        Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Label2.Image = My.Resources.AM.Verb_SaveAsWorksheet
        Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Label2.Location = New System.Drawing.Point(16, 72)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(120, 32)
        Label2.TabIndex = 5
        Label2.Text = "File to save:"
        Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Label3.Location = New System.Drawing.Point(16, 136)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(544, 56)
        Label3.TabIndex = 8
        Label3.Text = resources.GetString("Label3.Text")
        '
        'Label5
        '
        Label5.Location = New System.Drawing.Point(16, 256)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(80, 24)
        Label5.TabIndex = 10
        Label5.Text = "Name:"
        Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Label6.Location = New System.Drawing.Point(16, 336)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(80, 24)
        Label6.TabIndex = 12
        Label6.Text = "Language:"
        Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Label7.Location = New System.Drawing.Point(16, 416)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(80, 24)
        Label7.TabIndex = 14
        Label7.Text = "Unique ID:"
        Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Label9.Location = New System.Drawing.Point(8, 504)
        Label9.Name = "Label9"
        Label9.Size = New System.Drawing.Size(208, 24)
        Label9.TabIndex = 20
        Label9.Text = "With flags:"
        Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnCreate
        '
        Me.btnCreate.Enabled = False
        Me.btnCreate.Location = New System.Drawing.Point(304, 536)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(139, 32)
        Me.btnCreate.TabIndex = 0
        Me.btnCreate.Text = "Create package"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(464, 536)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(104, 32)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(16, 40)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.ReadOnly = True
        Me.txtSource.Size = New System.Drawing.Size(472, 23)
        Me.txtSource.TabIndex = 3
        '
        'btnSourceBrowse
        '
        Me.btnSourceBrowse.Location = New System.Drawing.Point(496, 40)
        Me.btnSourceBrowse.Name = "btnSourceBrowse"
        Me.btnSourceBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnSourceBrowse.TabIndex = 4
        Me.btnSourceBrowse.Text = "Browse"
        Me.btnSourceBrowse.UseVisualStyleBackColor = True
        '
        'txtOutput
        '
        Me.txtOutput.Location = New System.Drawing.Point(16, 104)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.Size = New System.Drawing.Size(472, 23)
        Me.txtOutput.TabIndex = 6
        '
        'btnOutputBrowse
        '
        Me.btnOutputBrowse.Location = New System.Drawing.Point(496, 104)
        Me.btnOutputBrowse.Name = "btnOutputBrowse"
        Me.btnOutputBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnOutputBrowse.TabIndex = 7
        Me.btnOutputBrowse.Text = "Browse"
        Me.btnOutputBrowse.UseVisualStyleBackColor = True
        '
        'dlgFolder
        '
        Me.dlgFolder.ShowNewFolderButton = False
        '
        'dlgSave
        '
        Me.dlgSave.Filter = "*.splix|*.splix"
        Me.dlgSave.OverwritePrompt = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 200)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(544, 64)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = resources.GetString("Label4.Text")
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(104, 256)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(464, 23)
        Me.txtName.TabIndex = 11
        '
        'cmbLanguage
        '
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.FormattingEnabled = True
        Me.cmbLanguage.Items.AddRange(New Object() {"any", "en", "sv", "nl", "de", "fr"})
        Me.cmbLanguage.Location = New System.Drawing.Point(104, 336)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(96, 24)
        Me.cmbLanguage.TabIndex = 13
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(104, 416)
        Me.txtID.Name = "txtID"
        Me.txtID.ReadOnly = True
        Me.txtID.Size = New System.Drawing.Size(352, 23)
        Me.txtID.TabIndex = 15
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 472)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(208, 24)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Requires licence for product:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbLicence
        '
        Me.cmbLicence.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLicence.FormattingEnabled = True
        Me.cmbLicence.Location = New System.Drawing.Point(224, 472)
        Me.cmbLicence.Name = "cmbLicence"
        Me.cmbLicence.Size = New System.Drawing.Size(232, 24)
        Me.cmbLicence.TabIndex = 19
        '
        'chkInclusive
        '
        Me.chkInclusive.AutoSize = True
        Me.chkInclusive.Location = New System.Drawing.Point(224, 504)
        Me.chkInclusive.Name = "chkInclusive"
        Me.chkInclusive.Size = New System.Drawing.Size(130, 21)
        Me.chkInclusive.TabIndex = 21
        Me.chkInclusive.Tag = "10000"
        Me.chkInclusive.Text = "Inclusive images"
        Me.chkInclusive.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(0, 368)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(96, 24)
        Me.Label10.TabIndex = 22
        Me.Label10.Text = "Version:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtVersion
        '
        Me.txtVersion.Location = New System.Drawing.Point(104, 368)
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.Size = New System.Drawing.Size(144, 23)
        Me.txtVersion.TabIndex = 23
        Me.txtVersion.Text = "1.00.0"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(256, 368)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(320, 40)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "Must be in form nN.NN.N  (where N is required digit, n is optional)"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(16, 312)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(77, 24)
        Me.Label12.TabIndex = 25
        Me.Label12.Text = "Contains:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'rdoWorksheets
        '
        Me.rdoWorksheets.AutoSize = True
        Me.rdoWorksheets.Checked = True
        Me.rdoWorksheets.Location = New System.Drawing.Point(104, 312)
        Me.rdoWorksheets.Name = "rdoWorksheets"
        Me.rdoWorksheets.Size = New System.Drawing.Size(101, 21)
        Me.rdoWorksheets.TabIndex = 26
        Me.rdoWorksheets.TabStop = True
        Me.rdoWorksheets.Text = "Worksheets"
        Me.rdoWorksheets.UseVisualStyleBackColor = True
        '
        'rdoImages
        '
        Me.rdoImages.AutoSize = True
        Me.rdoImages.Location = New System.Drawing.Point(216, 312)
        Me.rdoImages.Name = "rdoImages"
        Me.rdoImages.Size = New System.Drawing.Size(107, 21)
        Me.rdoImages.TabIndex = 27
        Me.rdoImages.Text = "Image library"
        Me.rdoImages.UseVisualStyleBackColor = True
        '
        'chkChangeIDsExternal
        '
        Me.chkChangeIDsExternal.AutoSize = True
        Me.chkChangeIDsExternal.Enabled = False
        Me.chkChangeIDsExternal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkChangeIDsExternal.Location = New System.Drawing.Point(104, 440)
        Me.chkChangeIDsExternal.Name = "chkChangeIDsExternal"
        Me.chkChangeIDsExternal.Size = New System.Drawing.Size(341, 19)
        Me.chkChangeIDsExternal.TabIndex = 28
        Me.chkChangeIDsExternal.Text = "Change document IDs which clash with OTHER packages"
        Me.chkChangeIDsExternal.UseVisualStyleBackColor = True
        '
        'chkIncludeName
        '
        Me.chkIncludeName.AutoSize = True
        Me.chkIncludeName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeName.Location = New System.Drawing.Point(106, 279)
        Me.chkIncludeName.Name = "chkIncludeName"
        Me.chkIncludeName.Size = New System.Drawing.Size(371, 19)
        Me.chkIncludeName.TabIndex = 30
        Me.chkIncludeName.Text = "Include this as top level folder when resources displayed to user"
        Me.chkIncludeName.UseVisualStyleBackColor = True
        '
        'frmCreatePackage
        '
        Me.AcceptButton = Me.btnCreate
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(583, 577)
        Me.Controls.Add(Me.chkIncludeName)
        Me.Controls.Add(Me.chkChangeIDsExternal)
        Me.Controls.Add(Me.rdoImages)
        Me.Controls.Add(Me.rdoWorksheets)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtVersion)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.chkInclusive)
        Me.Controls.Add(Label9)
        Me.Controls.Add(Me.cmbLicence)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Label7)
        Me.Controls.Add(Me.cmbLanguage)
        Me.Controls.Add(Label6)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Me.btnOutputBrowse)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Label2)
        Me.Controls.Add(Me.btnSourceBrowse)
        Me.Controls.Add(Me.txtSource)
        Me.Controls.Add(Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCreate)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCreatePackage"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create resource package"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnCreate As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents txtSource As System.Windows.Forms.TextBox
    Private WithEvents btnSourceBrowse As System.Windows.Forms.Button
    Private WithEvents txtOutput As System.Windows.Forms.TextBox
    Private WithEvents btnOutputBrowse As System.Windows.Forms.Button
    Private WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents txtName As System.Windows.Forms.TextBox
    Private WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Private WithEvents txtID As System.Windows.Forms.TextBox
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Private WithEvents chkInclusive As System.Windows.Forms.CheckBox
    Private WithEvents cmbLicence As System.Windows.Forms.ComboBox
    Friend WithEvents txtVersion As System.Windows.Forms.TextBox
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents rdoWorksheets As System.Windows.Forms.RadioButton
    Private WithEvents rdoImages As System.Windows.Forms.RadioButton
    Private WithEvents chkChangeIDsExternal As System.Windows.Forms.CheckBox
    Private WithEvents chkIncludeName As System.Windows.Forms.CheckBox
End Class
