<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessSpeech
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
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim Label2 As System.Windows.Forms.Label
        Me.chkSpeech = New Splash.WrappingCheckBox
        Me.chkColours = New Splash.WrappingCheckBox
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Label2 = New System.Windows.Forms.Label
        TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.Controls.Add(Label2, 0, 2)
        TableLayoutPanel1.Controls.Add(Me.chkSpeech, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.chkColours, 0, 4)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 6
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(486, 409)
        TableLayoutPanel1.TabIndex = 0
        '
        'Label2
        '
        Label2.AutoSize = True
        TableLayoutPanel1.SetColumnSpan(Label2, 2)
        Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Label2.Location = New System.Drawing.Point(3, 25)
        Label2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 5)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(480, 13)
        Label2.TabIndex = 2
        Label2.Text = "[Wizard_Access_VI_SpeechInfo]"
        '
        'chkSpeech
        '
        Me.chkSpeech.AutoSize = True
        Me.chkSpeech.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        TableLayoutPanel1.SetColumnSpan(Me.chkSpeech, 2)
        Me.chkSpeech.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSpeech.Location = New System.Drawing.Point(3, 3)
        Me.chkSpeech.Margin = New System.Windows.Forms.Padding(3, 3, 3, 5)
        Me.chkSpeech.Name = "chkSpeech"
        Me.chkSpeech.Size = New System.Drawing.Size(480, 17)
        Me.chkSpeech.TabIndex = 3
        Me.chkSpeech.Text = "[Wizard_Access_VI_Speech]"
        Me.chkSpeech.UseVisualStyleBackColor = True
        '
        'chkColours
        '
        Me.chkColours.AutoSize = True
        Me.chkColours.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        TableLayoutPanel1.SetColumnSpan(Me.chkColours, 2)
        Me.chkColours.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkColours.Location = New System.Drawing.Point(3, 46)
        Me.chkColours.Margin = New System.Windows.Forms.Padding(3, 3, 3, 5)
        Me.chkColours.Name = "chkColours"
        Me.chkColours.Size = New System.Drawing.Size(480, 17)
        Me.chkColours.TabIndex = 4
        Me.chkColours.Text = "[Wizard_Access_VI_Colours]"
        Me.chkColours.UseVisualStyleBackColor = True
        '
        'wizAccessSpeech
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.Name = "wizAccessSpeech"
        Me.Size = New System.Drawing.Size(486, 409)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents chkSpeech As Splash.WrappingCheckBox
    Private WithEvents chkColours As Splash.WrappingCheckBox

End Class
