<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessEyegaze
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
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label1 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Me.bullet1 = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.tblMain = New System.Windows.Forms.TableLayoutPanel
        Label2 = New System.Windows.Forms.Label
        Label3 = New System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Label4 = New System.Windows.Forms.Label
        Me.tblMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Label2.Location = New System.Drawing.Point(23, 16)
        Label2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 5)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(477, 13)
        Label2.TabIndex = 1
        Label2.Text = "[Wizard_Access_Eyegaze_Info]"
        '
        'Label3
        '
        Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label3.AutoSize = True
        Label3.Image = My.Resources.AM.Bullet
        Label3.Location = New System.Drawing.Point(3, 16)
        Label3.MinimumSize = New System.Drawing.Size(16, 16)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(16, 16)
        Label3.TabIndex = 4
        '
        'bullet1
        '
        Me.bullet1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bullet1.AutoSize = True
        Me.bullet1.Image = My.Resources.AM.Bullet
        Me.bullet1.Location = New System.Drawing.Point(3, 0)
        Me.bullet1.MinimumSize = New System.Drawing.Size(16, 16)
        Me.bullet1.Name = "bullet1"
        Me.bullet1.Size = New System.Drawing.Size(16, 16)
        Me.bullet1.TabIndex = 3
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(23, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(150, 13)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "[Wizard_Access_Pointer_Info]"
        '
        'tblMain
        '
        Me.tblMain.AutoScroll = True
        Me.tblMain.ColumnCount = 2
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMain.Controls.Add(Label4, 1, 4)
        Me.tblMain.Controls.Add(Label1, 0, 4)
        Me.tblMain.Controls.Add(Label3, 0, 1)
        Me.tblMain.Controls.Add(Me.lblInfo, 1, 0)
        Me.tblMain.Controls.Add(Label2, 1, 1)
        Me.tblMain.Controls.Add(Me.bullet1, 0, 0)
        Me.tblMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Location = New System.Drawing.Point(0, 0)
        Me.tblMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tblMain.Name = "tblMain"
        Me.tblMain.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.tblMain.RowCount = 5
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblMain.Size = New System.Drawing.Size(504, 351)
        Me.tblMain.TabIndex = 0
        '
        'Label1
        '
        Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label1.AutoSize = True
        Label1.Image = My.Resources.AM.Bullet
        Label1.Location = New System.Drawing.Point(3, 34)
        Label1.MinimumSize = New System.Drawing.Size(16, 16)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(16, 16)
        Label1.TabIndex = 5
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Label4.Location = New System.Drawing.Point(23, 34)
        Label4.Margin = New System.Windows.Forms.Padding(3, 0, 3, 5)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(477, 312)
        Label4.TabIndex = 6
        Label4.Text = "[Wizard_Access_Eyegaze_Info2]"
        '
        'wizAccessEyegaze
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblMain)
        Me.Name = "wizAccessEyegaze"
        Me.Size = New System.Drawing.Size(504, 351)
        Me.tblMain.ResumeLayout(False)
        Me.tblMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents tblMain As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblInfo As System.Windows.Forms.Label
    Private WithEvents bullet1 As System.Windows.Forms.Label
End Class
