<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrProtectPalette
    Inherits PalettePanel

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
        Me.lnkProtectPassword = New System.Windows.Forms.LinkLabel()
        Me.chkProtectInvisible = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkAllowCreate = New System.Windows.Forms.CheckBox()
        Me.chkAllowResize = New System.Windows.Forms.CheckBox()
        Me.chkProtectShape = New System.Windows.Forms.CheckBox()
        Me.chkAllowColour = New System.Windows.Forms.CheckBox()
        Me.chkAllowMove = New System.Windows.Forms.CheckBox()
        Me.chkAllowText = New System.Windows.Forms.CheckBox()
        Me.lblAllow = New System.Windows.Forms.Label()
        Me.chkShowExcluded = New System.Windows.Forms.CheckBox()
        Me.cmbProtection = New System.Windows.Forms.ComboBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lnkProtectPassword
        '
        Me.lnkProtectPassword.AutoSize = True
        Me.lnkProtectPassword.Dock = System.Windows.Forms.DockStyle.Top
        Me.lnkProtectPassword.Location = New System.Drawing.Point(0, 95)
        Me.lnkProtectPassword.Name = "lnkProtectPassword"
        Me.lnkProtectPassword.Size = New System.Drawing.Size(99, 13)
        Me.lnkProtectPassword.TabIndex = 9
        Me.lnkProtectPassword.TabStop = True
        Me.lnkProtectPassword.Text = "[Protect_Password]"
        '
        'chkProtectInvisible
        '
        Me.chkProtectInvisible.AutoSize = True
        Me.chkProtectInvisible.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkProtectInvisible.Location = New System.Drawing.Point(0, 78)
        Me.chkProtectInvisible.Name = "chkProtectInvisible"
        Me.chkProtectInvisible.Size = New System.Drawing.Size(180, 17)
        Me.chkProtectInvisible.TabIndex = 7
        Me.chkProtectInvisible.Text = "[Protect_Invisible]"
        Me.chkProtectInvisible.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkAllowCreate)
        Me.Panel1.Controls.Add(Me.chkAllowResize)
        Me.Panel1.Controls.Add(Me.chkProtectShape)
        Me.Panel1.Controls.Add(Me.chkAllowColour)
        Me.Panel1.Controls.Add(Me.chkAllowMove)
        Me.Panel1.Controls.Add(Me.chkAllowText)
        Me.Panel1.Controls.Add(Me.lblAllow)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 38)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(180, 40)
        Me.Panel1.TabIndex = 11
        '
        'chkAllowCreate
        '
        Me.chkAllowCreate.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAllowCreate.Image = My.Resources.AM.ProtectCreateWithin_16
        Me.chkAllowCreate.Location = New System.Drawing.Point(144, 16)
        Me.chkAllowCreate.Name = "chkAllowCreate"
        Me.chkAllowCreate.Size = New System.Drawing.Size(24, 24)
        Me.chkAllowCreate.TabIndex = 11
        Me.chkAllowCreate.Tag = "128"
        Me.chkAllowCreate.UseVisualStyleBackColor = True
        '
        'chkAllowResize
        '
        Me.chkAllowResize.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAllowResize.Image = My.Resources.AM.ProtectResize_16
        Me.chkAllowResize.Location = New System.Drawing.Point(96, 16)
        Me.chkAllowResize.Name = "chkAllowResize"
        Me.chkAllowResize.Size = New System.Drawing.Size(24, 24)
        Me.chkAllowResize.TabIndex = 4
        Me.chkAllowResize.Tag = "8"
        Me.chkAllowResize.UseVisualStyleBackColor = True
        '
        'chkProtectShape
        '
        Me.chkProtectShape.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkProtectShape.Image = My.Resources.AM.lock_32
        Me.chkProtectShape.Location = New System.Drawing.Point(0, 0)
        Me.chkProtectShape.Name = "chkProtectShape"
        Me.chkProtectShape.Size = New System.Drawing.Size(40, 40)
        Me.chkProtectShape.TabIndex = 1
        Me.chkProtectShape.UseVisualStyleBackColor = True
        '
        'chkAllowColour
        '
        Me.chkAllowColour.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAllowColour.Image = My.Resources.AM.ProtectColour_16
        Me.chkAllowColour.Location = New System.Drawing.Point(48, 16)
        Me.chkAllowColour.Name = "chkAllowColour"
        Me.chkAllowColour.Size = New System.Drawing.Size(24, 24)
        Me.chkAllowColour.TabIndex = 2
        Me.chkAllowColour.Tag = "2"
        Me.chkAllowColour.UseVisualStyleBackColor = True
        '
        'chkAllowMove
        '
        Me.chkAllowMove.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAllowMove.Image = My.Resources.AM.ProtectMove_16
        Me.chkAllowMove.Location = New System.Drawing.Point(72, 16)
        Me.chkAllowMove.Name = "chkAllowMove"
        Me.chkAllowMove.Size = New System.Drawing.Size(24, 24)
        Me.chkAllowMove.TabIndex = 3
        Me.chkAllowMove.Tag = "4"
        Me.chkAllowMove.UseVisualStyleBackColor = True
        '
        'chkAllowText
        '
        Me.chkAllowText.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAllowText.Image = My.Resources.AM.ProtectText_16
        Me.chkAllowText.Location = New System.Drawing.Point(120, 16)
        Me.chkAllowText.Name = "chkAllowText"
        Me.chkAllowText.Size = New System.Drawing.Size(24, 24)
        Me.chkAllowText.TabIndex = 5
        Me.chkAllowText.Tag = "16"
        Me.chkAllowText.UseVisualStyleBackColor = True
        '
        'lblAllow
        '
        Me.lblAllow.Location = New System.Drawing.Point(48, 0)
        Me.lblAllow.Name = "lblAllow"
        Me.lblAllow.Size = New System.Drawing.Size(120, 16)
        Me.lblAllow.TabIndex = 6
        Me.lblAllow.Text = "[Protect_Allow]"
        '
        'chkShowExcluded
        '
        Me.chkShowExcluded.AutoSize = True
        Me.chkShowExcluded.Checked = True
        Me.chkShowExcluded.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowExcluded.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShowExcluded.Location = New System.Drawing.Point(0, 21)
        Me.chkShowExcluded.Name = "chkShowExcluded"
        Me.chkShowExcluded.Size = New System.Drawing.Size(180, 17)
        Me.chkShowExcluded.TabIndex = 12
        Me.chkShowExcluded.Text = "[Protect_Show_ExcludedArea]"
        Me.chkShowExcluded.UseVisualStyleBackColor = True
        Me.chkShowExcluded.Visible = False
        '
        'cmbProtection
        '
        Me.cmbProtection.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbProtection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProtection.FormattingEnabled = True
        Me.cmbProtection.Location = New System.Drawing.Point(0, 0)
        Me.cmbProtection.Name = "cmbProtection"
        Me.cmbProtection.Size = New System.Drawing.Size(180, 21)
        Me.cmbProtection.TabIndex = 13
        '
        'ctrProtectPalette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lnkProtectPassword)
        Me.Controls.Add(Me.chkProtectInvisible)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.chkShowExcluded)
        Me.Controls.Add(Me.cmbProtection)
        Me.MinimumSize = New System.Drawing.Size(180, 113)
        Me.Name = "ctrProtectPalette"
        Me.Size = New System.Drawing.Size(180, 113)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lnkProtectPassword As System.Windows.Forms.LinkLabel
    Friend WithEvents chkProtectInvisible As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkAllowCreate As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowResize As System.Windows.Forms.CheckBox
    Friend WithEvents chkProtectShape As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowColour As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowMove As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowText As System.Windows.Forms.CheckBox
    Friend WithEvents lblAllow As System.Windows.Forms.Label
    Friend WithEvents chkShowExcluded As System.Windows.Forms.CheckBox
    Friend WithEvents cmbProtection As System.Windows.Forms.ComboBox
End Class
