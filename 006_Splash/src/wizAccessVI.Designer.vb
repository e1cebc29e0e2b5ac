<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessVI
    Inherits System.Windows.Forms.UserControl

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
        Me.tblMain = New System.Windows.Forms.TableLayoutPanel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.rdoNo = New System.Windows.Forms.RadioButton()
        Me.rdoYes = New System.Windows.Forms.RadioButton()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.bullet2 = New System.Windows.Forms.Label()
        Me.bullet3 = New System.Windows.Forms.Label()
        Me.bullet4 = New System.Windows.Forms.Label()
        Me.lblInfo2 = New System.Windows.Forms.Label()
        Me.lblInfo3 = New System.Windows.Forms.Label()
        Me.lblInfo4 = New System.Windows.Forms.Label()
        Dim Label1 As System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label()
        Me.tblMain.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Me.tblMain.SetColumnSpan(Label1, 2)
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.Location = New System.Drawing.Point(3, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(404, 13)
        Label1.TabIndex = 0
        Label1.Text = "[Wizard_Access_VI_Question]"
        '
        'tblMain
        '
        Me.tblMain.ColumnCount = 2
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMain.Controls.Add(Label1, 0, 0)
        Me.tblMain.Controls.Add(Me.FlowLayoutPanel1, 0, 1)
        Me.tblMain.Controls.Add(Me.lblInfo, 1, 2)
        Me.tblMain.Controls.Add(Me.bullet2, 0, 3)
        Me.tblMain.Controls.Add(Me.bullet3, 0, 4)
        Me.tblMain.Controls.Add(Me.bullet4, 0, 5)
        Me.tblMain.Controls.Add(Me.lblInfo2, 1, 3)
        Me.tblMain.Controls.Add(Me.lblInfo3, 1, 4)
        Me.tblMain.Controls.Add(Me.lblInfo4, 1, 5)
        Me.tblMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Location = New System.Drawing.Point(0, 0)
        Me.tblMain.Name = "tblMain"
        Me.tblMain.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.tblMain.RowCount = 7
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.Size = New System.Drawing.Size(411, 385)
        Me.tblMain.TabIndex = 0
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMain.SetColumnSpan(Me.FlowLayoutPanel1, 2)
        Me.FlowLayoutPanel1.Controls.Add(Me.rdoNo)
        Me.FlowLayoutPanel1.Controls.Add(Me.rdoYes)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 13)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(410, 23)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'rdoNo
        '
        Me.rdoNo.AutoSize = True
        Me.rdoNo.Location = New System.Drawing.Point(10, 3)
        Me.rdoNo.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
        Me.rdoNo.Name = "rdoNo"
        Me.rdoNo.Size = New System.Drawing.Size(45, 17)
        Me.rdoNo.TabIndex = 0
        Me.rdoNo.TabStop = True
        Me.rdoNo.Text = "[No]"
        Me.rdoNo.UseVisualStyleBackColor = True
        '
        'rdoYes
        '
        Me.rdoYes.AutoSize = True
        Me.rdoYes.Location = New System.Drawing.Point(68, 3)
        Me.rdoYes.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
        Me.rdoYes.Name = "rdoYes"
        Me.rdoYes.Size = New System.Drawing.Size(49, 17)
        Me.rdoYes.TabIndex = 1
        Me.rdoYes.TabStop = True
        Me.rdoYes.Text = "[Yes]"
        Me.rdoYes.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInfo.Location = New System.Drawing.Point(23, 36)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(384, 13)
        Me.lblInfo.TabIndex = 2
        Me.lblInfo.Text = "[Wizard_Access_VI_Info1]"
        '
        'bullet2
        '
        Me.bullet2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bullet2.AutoSize = True
        Me.bullet2.Image = My.Resources.AM.Bullet
        Me.bullet2.Location = New System.Drawing.Point(3, 49)
        Me.bullet2.MinimumSize = New System.Drawing.Size(16, 16)
        Me.bullet2.Name = "bullet2"
        Me.bullet2.Size = New System.Drawing.Size(16, 16)
        Me.bullet2.TabIndex = 5
        '
        'bullet3
        '
        Me.bullet3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bullet3.AutoSize = True
        Me.bullet3.Image = My.Resources.AM.Bullet
        Me.bullet3.Location = New System.Drawing.Point(3, 65)
        Me.bullet3.MinimumSize = New System.Drawing.Size(16, 16)
        Me.bullet3.Name = "bullet3"
        Me.bullet3.Size = New System.Drawing.Size(16, 16)
        Me.bullet3.TabIndex = 6
        '
        'bullet4
        '
        Me.bullet4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bullet4.AutoSize = True
        Me.bullet4.Image = My.Resources.AM.Bullet
        Me.bullet4.Location = New System.Drawing.Point(3, 81)
        Me.bullet4.MinimumSize = New System.Drawing.Size(16, 16)
        Me.bullet4.Name = "bullet4"
        Me.bullet4.Size = New System.Drawing.Size(16, 16)
        Me.bullet4.TabIndex = 7
        '
        'lblInfo2
        '
        Me.lblInfo2.AutoSize = True
        Me.lblInfo2.Location = New System.Drawing.Point(23, 49)
        Me.lblInfo2.Name = "lblInfo2"
        Me.lblInfo2.Size = New System.Drawing.Size(133, 13)
        Me.lblInfo2.TabIndex = 9
        Me.lblInfo2.Text = "[Wizard_Access_VI_Info2]"
        '
        'lblInfo3
        '
        Me.lblInfo3.AutoSize = True
        Me.lblInfo3.Location = New System.Drawing.Point(23, 65)
        Me.lblInfo3.Name = "lblInfo3"
        Me.lblInfo3.Size = New System.Drawing.Size(133, 13)
        Me.lblInfo3.TabIndex = 10
        Me.lblInfo3.Text = "[Wizard_Access_VI_Info3]"
        '
        'lblInfo4
        '
        Me.lblInfo4.AutoSize = True
        Me.lblInfo4.Location = New System.Drawing.Point(23, 81)
        Me.lblInfo4.Name = "lblInfo4"
        Me.lblInfo4.Size = New System.Drawing.Size(133, 13)
        Me.lblInfo4.TabIndex = 11
        Me.lblInfo4.Text = "[Wizard_Access_VI_Info4]"
        '
        'wizAccessVI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblMain)
        Me.Name = "wizAccessVI"
        Me.Size = New System.Drawing.Size(411, 385)
        Me.tblMain.ResumeLayout(False)
        Me.tblMain.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents rdoNo As System.Windows.Forms.RadioButton
    Private WithEvents rdoYes As System.Windows.Forms.RadioButton
    Private WithEvents lblInfo As System.Windows.Forms.Label
    Private WithEvents lblInfo2 As System.Windows.Forms.Label
    Private WithEvents lblInfo3 As System.Windows.Forms.Label
    Private WithEvents lblInfo4 As System.Windows.Forms.Label
    Private WithEvents bullet2 As System.Windows.Forms.Label
    Private WithEvents bullet3 As System.Windows.Forms.Label
    Private WithEvents bullet4 As System.Windows.Forms.Label
    Friend WithEvents tblMain As System.Windows.Forms.TableLayoutPanel

End Class
