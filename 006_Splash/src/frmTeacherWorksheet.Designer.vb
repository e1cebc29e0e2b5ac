<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTeacherWorksheet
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
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblName = New System.Windows.Forms.Label()
        Me.pnlRight = New System.Windows.Forms.FlowLayoutPanel()
        Me.rdoAddUser = New System.Windows.Forms.RadioButton()
        Me.lblAddUser = New System.Windows.Forms.Label()
        Me.lstUsers = New System.Windows.Forms.ListBox()
        Me.rdoTry = New System.Windows.Forms.RadioButton()
        Me.lblTryReturn = New System.Windows.Forms.Label()
        Me.lblTrySettings = New System.Windows.Forms.Label()
        Me.rdoModify = New System.Windows.Forms.RadioButton()
        Me.lblModify = New System.Windows.Forms.Label()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.pnlPreview = New Splash.PreviewPanel()
        Dim optIntro As System.Windows.Forms.Label
        optIntro = New System.Windows.Forms.Label()
        Me.pnlRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'optIntro
        '
        optIntro.Anchor = System.Windows.Forms.AnchorStyles.Left
        optIntro.AutoSize = True
        optIntro.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        optIntro.Location = New System.Drawing.Point(3, 0)
        optIntro.Name = "Label1"
        optIntro.Size = New System.Drawing.Size(138, 17)
        optIntro.TabIndex = 1
        optIntro.Text = "[Intro_Teacher_Top]"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(624, 360)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(104, 32)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "[Cancel]"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.[Regular], System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(16, 328)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(304, 88)
        Me.lblName.TabIndex = 2
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(optIntro)
        Me.pnlRight.Controls.Add(Me.rdoAddUser)
        Me.pnlRight.Controls.Add(Me.lblAddUser)
        Me.pnlRight.Controls.Add(Me.lstUsers)
        Me.pnlRight.Controls.Add(Me.rdoTry)
        Me.pnlRight.Controls.Add(Me.lblTryReturn)
        Me.pnlRight.Controls.Add(Me.lblTrySettings)
        Me.pnlRight.Controls.Add(Me.rdoModify)
        Me.pnlRight.Controls.Add(Me.lblModify)
        Me.pnlRight.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.pnlRight.Location = New System.Drawing.Point(336, 16)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(392, 328)
        Me.pnlRight.TabIndex = 0
        '
        'rdoAddUser
        '
        Me.rdoAddUser.AutoSize = True
        Me.rdoAddUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoAddUser.Location = New System.Drawing.Point(3, 23)
        Me.rdoAddUser.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.rdoAddUser.Name = "rdoAddUser"
        Me.rdoAddUser.Size = New System.Drawing.Size(209, 21)
        Me.rdoAddUser.TabIndex = 2
        Me.rdoAddUser.TabStop = True
        Me.rdoAddUser.Text = "[Intro_Teacher_AddUser]"
        Me.rdoAddUser.UseVisualStyleBackColor = True
        '
        'lblAddUser
        '
        Me.lblAddUser.AutoSize = True
        Me.lblAddUser.Location = New System.Drawing.Point(3, 47)
        Me.lblAddUser.Name = "lblAddUser"
        Me.lblAddUser.Size = New System.Drawing.Size(182, 17)
        Me.lblAddUser.TabIndex = 3
        Me.lblAddUser.Text = "[Intro_Teacher_SelectUser]"
        Me.lblAddUser.Visible = False
        '
        'lstUsers
        '
        Me.lstUsers.FormattingEnabled = True
        Me.lstUsers.ItemHeight = 16
        Me.lstUsers.Location = New System.Drawing.Point(3, 67)
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.Size = New System.Drawing.Size(389, 68)
        Me.lstUsers.TabIndex = 4
        Me.lstUsers.Visible = False
        '
        'rdoTry
        '
        Me.rdoTry.AutoSize = True
        Me.rdoTry.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoTry.Location = New System.Drawing.Point(3, 148)
        Me.rdoTry.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.rdoTry.Name = "rdoTry"
        Me.rdoTry.Size = New System.Drawing.Size(171, 21)
        Me.rdoTry.TabIndex = 5
        Me.rdoTry.TabStop = True
        Me.rdoTry.Text = "[Intro_Teacher_Try]"
        Me.rdoTry.UseVisualStyleBackColor = True
        '
        'lblTryReturn
        '
        Me.lblTryReturn.AutoSize = True
        Me.lblTryReturn.Location = New System.Drawing.Point(3, 172)
        Me.lblTryReturn.Name = "lblTryReturn"
        Me.lblTryReturn.Size = New System.Drawing.Size(177, 17)
        Me.lblTryReturn.TabIndex = 8
        Me.lblTryReturn.Text = "[Intro_Teacher_TryReturn]"
        Me.lblTryReturn.Visible = False
        '
        'lblTrySettings
        '
        Me.lblTrySettings.AutoSize = True
        Me.lblTrySettings.Location = New System.Drawing.Point(3, 189)
        Me.lblTrySettings.Name = "lblTrySettings"
        Me.lblTrySettings.Size = New System.Drawing.Size(51, 17)
        Me.lblTrySettings.TabIndex = 9
        Me.lblTrySettings.Text = "Label2"
        Me.lblTrySettings.Visible = False
        '
        'rdoModify
        '
        Me.rdoModify.AutoSize = True
        Me.rdoModify.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoModify.Location = New System.Drawing.Point(3, 216)
        Me.rdoModify.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.rdoModify.Name = "rdoModify"
        Me.rdoModify.Size = New System.Drawing.Size(194, 21)
        Me.rdoModify.TabIndex = 6
        Me.rdoModify.TabStop = True
        Me.rdoModify.Text = "[Intro_Teacher_Modify]"
        Me.rdoModify.UseVisualStyleBackColor = True
        '
        'lblModify
        '
        Me.lblModify.AutoSize = True
        Me.lblModify.Location = New System.Drawing.Point(3, 240)
        Me.lblModify.Name = "lblModify"
        Me.lblModify.Size = New System.Drawing.Size(184, 17)
        Me.lblModify.TabIndex = 11
        Me.lblModify.Text = "[Intro_Teacher_ModifyNote]"
        Me.lblModify.Visible = False
        '
        'btnGo
        '
        Me.btnGo.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnGo.Enabled = False
        Me.btnGo.Location = New System.Drawing.Point(496, 360)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(115, 32)
        Me.btnGo.TabIndex = 7
        Me.btnGo.Text = "[Intro_Teacher_Go]"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'pnlPreview
        '
        Me.pnlPreview.Image = Nothing
        Me.pnlPreview.Location = New System.Drawing.Point(8, 16)
        Me.pnlPreview.Name = "pnlPreview"
        Me.pnlPreview.Size = New System.Drawing.Size(312, 304)
        Me.pnlPreview.TabIndex = 6
        '
        'frmTeacherWorksheet
        '
        Me.AcceptButton = Me.btnGo
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(738, 401)
        Me.Controls.Add(Me.pnlPreview)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTeacherWorksheet"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "[Intro_Teacher_Title]"
        Me.pnlRight.ResumeLayout(False)
        Me.pnlRight.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents lblName As System.Windows.Forms.Label
    Private WithEvents pnlRight As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents btnGo As System.Windows.Forms.Button
    Private WithEvents rdoAddUser As System.Windows.Forms.RadioButton
    Private WithEvents lblAddUser As System.Windows.Forms.Label
    Private WithEvents lstUsers As System.Windows.Forms.ListBox
    Private WithEvents rdoTry As System.Windows.Forms.RadioButton
    Private WithEvents lblTryReturn As System.Windows.Forms.Label
    Private WithEvents lblTrySettings As System.Windows.Forms.Label
    Private WithEvents rdoModify As System.Windows.Forms.RadioButton
    Private WithEvents lblModify As System.Windows.Forms.Label
    Private WithEvents pnlPreview As PreviewPanel
End Class
