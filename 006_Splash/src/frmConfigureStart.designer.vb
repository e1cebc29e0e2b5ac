<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureStart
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
        Me.lblSelectUser = New System.Windows.Forms.Label()
        Me.rdoChooseUser = New System.Windows.Forms.RadioButton()
        Me.rdoUserMenu = New System.Windows.Forms.RadioButton()
        Me.rdoDocument = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cmbUser = New System.Windows.Forms.ComboBox()
        Me.lblItemSelect = New System.Windows.Forms.Label()
        Me.btnItem = New System.Windows.Forms.Button()
        Me.lblItem = New System.Windows.Forms.Label()
        Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(8, 8)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(89, 17)
        Label1.TabIndex = 0
        Label1.Text = "[Start_Label]"
        '
        'lblSelectUser
        '
        Me.lblSelectUser.AutoSize = True
        Me.lblSelectUser.Location = New System.Drawing.Point(16, 128)
        Me.lblSelectUser.Name = "lblSelectUser"
        Me.lblSelectUser.Size = New System.Drawing.Size(123, 17)
        Me.lblSelectUser.TabIndex = 6
        Me.lblSelectUser.Text = "[Start_SelectUser]"
        '
        'rdoChooseUser
        '
        Me.rdoChooseUser.AutoSize = True
        Me.rdoChooseUser.Location = New System.Drawing.Point(16, 32)
        Me.rdoChooseUser.Name = "rdoChooseUser"
        Me.rdoChooseUser.Size = New System.Drawing.Size(150, 21)
        Me.rdoChooseUser.TabIndex = 1
        Me.rdoChooseUser.TabStop = True
        Me.rdoChooseUser.Text = "[Start_ChooseUser]"
        Me.rdoChooseUser.UseVisualStyleBackColor = True
        '
        'rdoUserMenu
        '
        Me.rdoUserMenu.AutoSize = True
        Me.rdoUserMenu.Location = New System.Drawing.Point(16, 64)
        Me.rdoUserMenu.Name = "rdoUserMenu"
        Me.rdoUserMenu.Size = New System.Drawing.Size(137, 21)
        Me.rdoUserMenu.TabIndex = 2
        Me.rdoUserMenu.TabStop = True
        Me.rdoUserMenu.Text = "[Start_UserMenu]"
        Me.rdoUserMenu.UseVisualStyleBackColor = True
        '
        'rdoDocument
        '
        Me.rdoDocument.AutoSize = True
        Me.rdoDocument.Location = New System.Drawing.Point(16, 96)
        Me.rdoDocument.Name = "rdoDocument"
        Me.rdoDocument.Size = New System.Drawing.Size(136, 21)
        Me.rdoDocument.TabIndex = 3
        Me.rdoDocument.TabStop = True
        Me.rdoDocument.Text = "[Start_Document]"
        Me.rdoDocument.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(248, 296)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 32)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "[OK]"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(352, 296)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 32)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "[Cancel]"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cmbUser
        '
        Me.cmbUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUser.FormattingEnabled = True
        Me.cmbUser.Location = New System.Drawing.Point(16, 152)
        Me.cmbUser.Name = "cmbUser"
        Me.cmbUser.Size = New System.Drawing.Size(352, 24)
        Me.cmbUser.TabIndex = 7
        '
        'lblItemSelect
        '
        Me.lblItemSelect.Location = New System.Drawing.Point(232, 16)
        Me.lblItemSelect.Name = "lblItemSelect"
        Me.lblItemSelect.Size = New System.Drawing.Size(432, 88)
        Me.lblItemSelect.TabIndex = 8
        Me.lblItemSelect.Text = "[Start_ItemSelectLabel]"
        Me.lblItemSelect.Visible = False
        '
        'btnItem
        '
        Me.btnItem.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnItem.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btnItem.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnItem.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.btnItem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnItem.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnItem.Location = New System.Drawing.Point(16, 208)
        Me.btnItem.Name = "btnItem"
        Me.btnItem.Size = New System.Drawing.Size(416, 80)
        Me.btnItem.TabIndex = 9
        Me.btnItem.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnItem.UseVisualStyleBackColor = True
        Me.btnItem.Visible = False
        '
        'lblItem
        '
        Me.lblItem.AutoSize = True
        Me.lblItem.Location = New System.Drawing.Point(16, 184)
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Size = New System.Drawing.Size(119, 17)
        Me.lblItem.TabIndex = 10
        Me.lblItem.Text = "[Start_SelectItem]"
        '
        'frmConfigureStart
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(448, 338)
        Me.Controls.Add(Me.lblItem)
        Me.Controls.Add(Me.btnItem)
        Me.Controls.Add(Me.lblItemSelect)
        Me.Controls.Add(Me.cmbUser)
        Me.Controls.Add(Me.lblSelectUser)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rdoDocument)
        Me.Controls.Add(Me.rdoUserMenu)
        Me.Controls.Add(Me.rdoChooseUser)
        Me.Controls.Add(Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigureStart"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "[Start_Title]"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents rdoChooseUser As System.Windows.Forms.RadioButton
    Private WithEvents rdoUserMenu As System.Windows.Forms.RadioButton
    Private WithEvents rdoDocument As System.Windows.Forms.RadioButton
    Private WithEvents btnOK As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents cmbUser As System.Windows.Forms.ComboBox
    Friend WithEvents lblSelectUser As System.Windows.Forms.Label
    Private WithEvents lblItemSelect As System.Windows.Forms.Label
    Private WithEvents btnItem As System.Windows.Forms.Button
    Private WithEvents lblItem As System.Windows.Forms.Label
End Class
