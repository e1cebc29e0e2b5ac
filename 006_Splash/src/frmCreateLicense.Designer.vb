<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCreateLicense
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
        Me.components = New System.ComponentModel.Container
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim lblBottomMessage As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.txtLicense = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbKey = New System.Windows.Forms.ComboBox
        Me.chkExpires = New System.Windows.Forms.CheckBox
        Me.dtExpires = New System.Windows.Forms.DateTimePicker
        Me.cmbLevel = New System.Windows.Forms.ComboBox
        Me.btnCreate = New System.Windows.Forms.Button
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblServer = New System.Windows.Forms.Label
        Me.tmrInitialise = New System.Windows.Forms.Timer(Me.components)
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbLanguage = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtContact = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkInclusive = New System.Windows.Forms.CheckBox
        Me.cmbProduct = New System.Windows.Forms.ComboBox
        Label2 = New System.Windows.Forms.Label
        Label3 = New System.Windows.Forms.Label
        lblBottomMessage = New System.Windows.Forms.Label
        Label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label2
        '
        Label2.Location = New System.Drawing.Point(72, 40)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(60, 13)
        Label2.TabIndex = 4
        Label2.Text = "Key to use:"
        Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Label3.Location = New System.Drawing.Point(96, 104)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(36, 13)
        Label3.TabIndex = 8
        Label3.Text = "Level:"
        '
        'lblBottomMessage
        '
        lblBottomMessage.Location = New System.Drawing.Point(16, 480)
        lblBottomMessage.Name = "lblBottomMessage"
        lblBottomMessage.Size = New System.Drawing.Size(240, 32)
        lblBottomMessage.TabIndex = 11
        lblBottomMessage.Text = "(The license is automatically copied to the clipboard when you click the Create " & _
            "button)"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Location = New System.Drawing.Point(80, 136)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(47, 13)
        Label4.TabIndex = 23
        Label4.Text = "Product:"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Location = New System.Drawing.Point(264, 480)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(128, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'txtLicense
        '
        Me.txtLicense.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtLicense.Location = New System.Drawing.Point(16, 336)
        Me.txtLicense.Multiline = True
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.ReadOnly = True
        Me.txtLicense.Size = New System.Drawing.Size(376, 104)
        Me.txtLicense.TabIndex = 1
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(136, 8)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(264, 20)
        Me.txtName.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(140, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Name (appears in licence):"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbKey
        '
        Me.cmbKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbKey.FormattingEnabled = True
        Me.cmbKey.Location = New System.Drawing.Point(136, 40)
        Me.cmbKey.Name = "cmbKey"
        Me.cmbKey.Size = New System.Drawing.Size(64, 21)
        Me.cmbKey.TabIndex = 5
        '
        'chkExpires
        '
        Me.chkExpires.AutoSize = True
        Me.chkExpires.Location = New System.Drawing.Point(136, 72)
        Me.chkExpires.Name = "chkExpires"
        Me.chkExpires.Size = New System.Drawing.Size(60, 17)
        Me.chkExpires.TabIndex = 6
        Me.chkExpires.Text = "Expires"
        Me.chkExpires.UseVisualStyleBackColor = True
        '
        'dtExpires
        '
        Me.dtExpires.Enabled = False
        Me.dtExpires.Location = New System.Drawing.Point(208, 72)
        Me.dtExpires.Name = "dtExpires"
        Me.dtExpires.Size = New System.Drawing.Size(144, 20)
        Me.dtExpires.TabIndex = 7
        '
        'cmbLevel
        '
        Me.cmbLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLevel.FormattingEnabled = True
        Me.cmbLevel.Items.AddRange(New Object() {"Demo", "User", "PowerUser", "Distributor"})
        Me.cmbLevel.Location = New System.Drawing.Point(136, 104)
        Me.cmbLevel.Name = "cmbLevel"
        Me.cmbLevel.Size = New System.Drawing.Size(121, 21)
        Me.cmbLevel.TabIndex = 9
        '
        'btnCreate
        '
        Me.btnCreate.Location = New System.Drawing.Point(16, 304)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(75, 23)
        Me.btnCreate.TabIndex = 10
        Me.btnCreate.Text = "Create:"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(112, 304)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(192, 24)
        Me.lblVersion.TabIndex = 12
        Me.lblVersion.Text = "License will be created for version: "
        '
        'lblServer
        '
        Me.lblServer.BackColor = System.Drawing.Color.Bisque
        Me.lblServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServer.Location = New System.Drawing.Point(16, 448)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(376, 23)
        Me.lblServer.TabIndex = 13
        Me.lblServer.Text = "Contacting server..."
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tmrInitialise
        '
        Me.tmrInitialise.Enabled = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(32, 240)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 23)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Language:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbLanguage
        '
        Me.cmbLanguage.FormattingEnabled = True
        Me.cmbLanguage.Items.AddRange(New Object() {"en", "sv"})
        Me.cmbLanguage.Location = New System.Drawing.Point(136, 240)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(88, 21)
        Me.cmbLanguage.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 272)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(124, 23)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Contact email (optional):"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtContact
        '
        Me.txtContact.Location = New System.Drawing.Point(136, 272)
        Me.txtContact.Name = "txtContact"
        Me.txtContact.Size = New System.Drawing.Size(240, 20)
        Me.txtContact.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(16, 216)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(261, 13)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Other info stored on server (not encoded into licence):"
        '
        'chkInclusive
        '
        Me.chkInclusive.AutoSize = True
        Me.chkInclusive.Checked = True
        Me.chkInclusive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInclusive.Location = New System.Drawing.Point(24, 184)
        Me.chkInclusive.Name = "chkInclusive"
        Me.chkInclusive.Size = New System.Drawing.Size(147, 17)
        Me.chkInclusive.TabIndex = 20
        Me.chkInclusive.Text = "Includes Inclusive images"
        Me.chkInclusive.UseVisualStyleBackColor = True
        '
        'cmbProduct
        '
        Me.cmbProduct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProduct.FormattingEnabled = True
        Me.cmbProduct.Location = New System.Drawing.Point(136, 136)
        Me.cmbProduct.Name = "cmbProduct"
        Me.cmbProduct.Size = New System.Drawing.Size(192, 21)
        Me.cmbProduct.TabIndex = 24
        '
        'frmCreateLicense
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(413, 526)
        Me.Controls.Add(Me.cmbProduct)
        Me.Controls.Add(Label4)
        Me.Controls.Add(Me.chkInclusive)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtContact)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbLanguage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(lblBottomMessage)
        Me.Controls.Add(Me.btnCreate)
        Me.Controls.Add(Me.cmbLevel)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Me.dtExpires)
        Me.Controls.Add(Me.chkExpires)
        Me.Controls.Add(Me.cmbKey)
        Me.Controls.Add(Label2)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.txtLicense)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCreateLicense"
        Me.ShowInTaskbar = False
        Me.Text = "Create license"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnClose As System.Windows.Forms.Button
    Private WithEvents txtLicense As System.Windows.Forms.TextBox
    Private WithEvents txtName As System.Windows.Forms.TextBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents cmbKey As System.Windows.Forms.ComboBox
    Private WithEvents chkExpires As System.Windows.Forms.CheckBox
    Private WithEvents dtExpires As System.Windows.Forms.DateTimePicker
    Private WithEvents cmbLevel As System.Windows.Forms.ComboBox
    Private WithEvents btnCreate As System.Windows.Forms.Button
    Private WithEvents lblVersion As System.Windows.Forms.Label
    Private WithEvents tmrInitialise As System.Windows.Forms.Timer
    Private WithEvents lblServer As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents txtContact As System.Windows.Forms.TextBox
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents chkInclusive As System.Windows.Forms.CheckBox
    Private WithEvents cmbProduct As System.Windows.Forms.ComboBox
End Class
