<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessVI2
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
        Me.chkHugeButtons = New Splash.WrappingCheckBox()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim Label1 As System.Windows.Forms.Label
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Label1 = New System.Windows.Forms.Label()
        TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.Controls.Add(Me.chkHugeButtons, 0, 1)
        TableLayoutPanel1.Controls.Add(Label1, 0, 2)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 6
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(486, 409)
        TableLayoutPanel1.TabIndex = 0
        '
        'chkHugeButtons
        '
        Me.chkHugeButtons.AutoSize = True
        Me.chkHugeButtons.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        TableLayoutPanel1.SetColumnSpan(Me.chkHugeButtons, 2)
        Me.chkHugeButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkHugeButtons.Location = New System.Drawing.Point(3, 3)
        Me.chkHugeButtons.Name = "chkHugeButtons"
        Me.chkHugeButtons.Size = New System.Drawing.Size(480, 17)
        Me.chkHugeButtons.TabIndex = 1
        Me.chkHugeButtons.Text = "[Wizard_Access_VI_HugeButtons]"
        Me.chkHugeButtons.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Label1.AutoSize = True
        TableLayoutPanel1.SetColumnSpan(Label1, 2)
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.Location = New System.Drawing.Point(3, 23)
        Label1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 5)
        Label1.Name = "Label2"
        Label1.Size = New System.Drawing.Size(480, 13)
        Label1.TabIndex = 2
        Label1.Text = "[Wizard_Access_VI_Buttons]"
        '
        'wizAccessVI2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.Name = "wizAccessVI2"
        Me.Size = New System.Drawing.Size(486, 409)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents chkHugeButtons As WrappingCheckBox

End Class
