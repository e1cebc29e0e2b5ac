<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessKeyboard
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkStepButton = New Splash.WrappingCheckBox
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
        pnlMain.Controls.Add(Me.Label2, 0, 1)
        pnlMain.Controls.Add(Me.chkStepButton, 0, 2)
        pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        pnlMain.Location = New System.Drawing.Point(0, 0)
        pnlMain.Name = "TableLayoutPanel1"
        pnlMain.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        pnlMain.RowCount = 4
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        pnlMain.Size = New System.Drawing.Size(431, 370)
        pnlMain.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        pnlMain.SetColumnSpan(Me.Label2, 2)
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(424, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "[Wizard_Access_Keyboard_Info2]"
        '
        'chkStepButton
        '
        Me.chkStepButton.AutoSize = True
        Me.chkStepButton.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        pnlMain.SetColumnSpan(Me.chkStepButton, 2)
        Me.chkStepButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkStepButton.Location = New System.Drawing.Point(3, 16)
        Me.chkStepButton.Name = "chkStepButton"
        Me.chkStepButton.Size = New System.Drawing.Size(424, 17)
        Me.chkStepButton.TabIndex = 2
        Me.chkStepButton.Text = "[Config_Show_MouseStepButton]"
        Me.chkStepButton.UseVisualStyleBackColor = True
        '
        'wizAccessKeyboard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(pnlMain)
        Me.Name = "wizAccessKeyboard"
        Me.Size = New System.Drawing.Size(431, 370)
        pnlMain.ResumeLayout(False)
        pnlMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents chkStepButton As Splash.WrappingCheckBox

End Class
