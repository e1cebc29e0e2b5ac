<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizWorksheetOptions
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
        Me.chkTypedAnswers = New Splash.WrappingCheckBox()
        Me.chkProtect = New Splash.WrappingCheckBox()
        Me.chkInfoLine = New Splash.WrappingCheckBox()
        Me.chkPalettes = New Splash.WrappingCheckBox()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.ColumnCount = 1
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.Controls.Add(Me.chkTypedAnswers, 0, 3)
        TableLayoutPanel1.Controls.Add(Me.chkProtect, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.chkInfoLine, 0, 2)
        TableLayoutPanel1.Controls.Add(Me.chkPalettes, 0, 1)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 5
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(455, 275)
        TableLayoutPanel1.TabIndex = 0
        '
        'chkTypedAnswers
        '
        Me.chkTypedAnswers.AutoSize = True
        Me.chkTypedAnswers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkTypedAnswers.Location = New System.Drawing.Point(3, 84)
        Me.chkTypedAnswers.Name = "chkTypedAnswers"
        Me.chkTypedAnswers.Size = New System.Drawing.Size(449, 21)
        Me.chkTypedAnswers.TabIndex = 19
        Me.chkTypedAnswers.Text = "[Worksheet_TypedAnswers]"
        Me.chkTypedAnswers.UseVisualStyleBackColor = True
        '
        'chkProtect
        '
        Me.chkProtect.AutoSize = True
        Me.chkProtect.Checked = True
        Me.chkProtect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkProtect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkProtect.Location = New System.Drawing.Point(3, 3)
        Me.chkProtect.Name = "chkProtect"
        Me.chkProtect.Size = New System.Drawing.Size(449, 21)
        Me.chkProtect.TabIndex = 16
        Me.chkProtect.Text = "[Worksheet_Protect]"
        Me.chkProtect.UseVisualStyleBackColor = True
        '
        'chkInfoLine
        '
        Me.chkInfoLine.AutoSize = True
        Me.chkInfoLine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkInfoLine.Location = New System.Drawing.Point(3, 57)
        Me.chkInfoLine.Name = "chkInfoLine"
        Me.chkInfoLine.Size = New System.Drawing.Size(449, 21)
        Me.chkInfoLine.TabIndex = 18
        Me.chkInfoLine.Text = "[Worksheet_InfoLine]"
        Me.chkInfoLine.UseVisualStyleBackColor = True
        '
        'chkPalettes
        '
        Me.chkPalettes.AutoSize = True
        Me.chkPalettes.Checked = True
        Me.chkPalettes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPalettes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkPalettes.Location = New System.Drawing.Point(3, 30)
        Me.chkPalettes.Name = "chkPalettes"
        Me.chkPalettes.Size = New System.Drawing.Size(449, 21)
        Me.chkPalettes.TabIndex = 17
        Me.chkPalettes.Text = "[Worksheet_StylePalettes]"
        Me.chkPalettes.UseVisualStyleBackColor = True
        '
        'wizWorksheetOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "wizWorksheetOptions"
        Me.Size = New System.Drawing.Size(455, 275)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents chkTypedAnswers As Splash.WrappingCheckBox
    Private WithEvents chkProtect As Splash.WrappingCheckBox
    Private WithEvents chkInfoLine As Splash.WrappingCheckBox
    Private WithEvents chkPalettes As Splash.WrappingCheckBox

End Class
