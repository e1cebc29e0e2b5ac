<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessPointer2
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
        Me.chk45 = New Splash.WrappingCheckBox()
        Me.chkLarge = New Splash.WrappingCheckBox()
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
        TableLayoutPanel1.Controls.Add(Me.chk45, 0, 1)
        TableLayoutPanel1.Controls.Add(Me.chkLarge, 0, 2)
        TableLayoutPanel1.Controls.Add(Label1, 0, 3)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        TableLayoutPanel1.RowCount = 7
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(459, 352)
        TableLayoutPanel1.TabIndex = 0
        '
        'chk45
        '
        Me.chk45.AutoSize = True
        Me.chk45.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        TableLayoutPanel1.SetColumnSpan(Me.chk45, 2)
        Me.chk45.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chk45.Location = New System.Drawing.Point(3, 3)
        Me.chk45.Margin = New System.Windows.Forms.Padding(3, 3, 3, 5)
        Me.chk45.Name = "chk45"
        Me.chk45.Size = New System.Drawing.Size(452, 17)
        Me.chk45.TabIndex = 5
        Me.chk45.Text = "[Config_AngleSnap_45]"
        Me.chk45.UseVisualStyleBackColor = True
        '
        'chkLarge
        '
        Me.chkLarge.AutoSize = True
        Me.chkLarge.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        TableLayoutPanel1.SetColumnSpan(Me.chkLarge, 2)
        Me.chkLarge.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkLarge.Location = New System.Drawing.Point(3, 28)
        Me.chkLarge.Name = "chkLarge"
        Me.chkLarge.Size = New System.Drawing.Size(452, 17)
        Me.chkLarge.TabIndex = 6
        Me.chkLarge.Text = "[Wizard_Access_Pointer_LargeButtons]"
        Me.chkLarge.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Label1.AutoSize = True
        TableLayoutPanel1.SetColumnSpan(Label1, 2)
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.Location = New System.Drawing.Point(3, 48)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(452, 13)
        Label1.TabIndex = 7
        Label1.Text = "[Wizard_Access_Pointer_LargeButtonsInfo]"
        '
        'wizAccessPointer2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.Name = "wizAccessPointer2"
        Me.Size = New System.Drawing.Size(459, 352)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents chkLarge As WrappingCheckBox
    Private WithEvents chk45 As WrappingCheckBox

End Class
