<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessKeyboard2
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkSplitCursors = New Splash.WrappingCheckBox
        Dim pnlMain As System.Windows.Forms.TableLayoutPanel
        pnlMain = New System.Windows.Forms.TableLayoutPanel
        pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        pnlMain.ColumnCount = 2
        pnlMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        pnlMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        pnlMain.Controls.Add(Me.Label1, 0, 0)
        pnlMain.Controls.Add(Me.chkSplitCursors, 0, 1)
        pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        pnlMain.Location = New System.Drawing.Point(0, 0)
        pnlMain.Name = "TableLayoutPanel1"
        pnlMain.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        pnlMain.RowCount = 3
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        pnlMain.Size = New System.Drawing.Size(455, 444)
        pnlMain.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        pnlMain.SetColumnSpan(Me.Label1, 2)
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(448, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "[Wizard_Access_Keyboard_SplitCursors]"
        '
        'chkSplitCursors
        '
        Me.chkSplitCursors.AutoSize = True
        pnlMain.SetColumnSpan(Me.chkSplitCursors, 2)
        Me.chkSplitCursors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSplitCursors.Location = New System.Drawing.Point(3, 16)
        Me.chkSplitCursors.Name = "chkSplitCursors"
        Me.chkSplitCursors.Size = New System.Drawing.Size(448, 17)
        Me.chkSplitCursors.TabIndex = 1
        Me.chkSplitCursors.Text = "[Config_Separate_Cursors]"
        Me.chkSplitCursors.UseVisualStyleBackColor = True
        '
        'wizAccessKeyboard2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(pnlMain)
        Me.Name = "wizAccessKeyboard2"
        Me.Size = New System.Drawing.Size(455, 444)
        pnlMain.ResumeLayout(False)
        pnlMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents chkSplitCursors As Splash.WrappingCheckBox

End Class
