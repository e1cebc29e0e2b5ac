<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizBackPages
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
        Me.lblPage = New System.Windows.Forms.Label()
        Me.scrPage = New System.Windows.Forms.HScrollBar()
        Me.btnDiscard = New System.Windows.Forms.Button()
        Me.btnKeepOne = New System.Windows.Forms.Button()
        Dim Label1 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.Location = New System.Drawing.Point(3, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(338, 17)
        Label1.TabIndex = 0
        Label1.Text = "[WizardBackFile_Pages]"
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.ColumnCount = 1
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.Controls.Add(Label1, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.lblPage, 0, 2)
        TableLayoutPanel1.Controls.Add(Me.scrPage, 0, 3)
        TableLayoutPanel1.Controls.Add(Me.btnDiscard, 0, 4)
        TableLayoutPanel1.Controls.Add(Me.btnKeepOne, 0, 5)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 8
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(344, 327)
        TableLayoutPanel1.TabIndex = 0
        '
        'lblPage
        '
        Me.lblPage.AutoSize = True
        Me.lblPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPage.Location = New System.Drawing.Point(3, 65)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(338, 17)
        Me.lblPage.TabIndex = 1
        Me.lblPage.Text = "Page 1 of N"
        Me.lblPage.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'scrPage
        '
        Me.scrPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scrPage.LargeChange = 1
        Me.scrPage.Location = New System.Drawing.Point(30, 82)
        Me.scrPage.Margin = New System.Windows.Forms.Padding(30, 0, 30, 0)
        Me.scrPage.Maximum = 2
        Me.scrPage.Minimum = 1
        Me.scrPage.Name = "scrPage"
        Me.scrPage.Size = New System.Drawing.Size(284, 32)
        Me.scrPage.TabIndex = 2
        Me.scrPage.Value = 1
        '
        'btnDiscard
        '
        Me.btnDiscard.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnDiscard.AutoSize = True
        Me.btnDiscard.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnDiscard.Location = New System.Drawing.Point(82, 117)
        Me.btnDiscard.Name = "btnDiscard"
        Me.btnDiscard.Size = New System.Drawing.Size(179, 27)
        Me.btnDiscard.TabIndex = 3
        Me.btnDiscard.Text = "[WizardBackFile_Discard]"
        Me.btnDiscard.UseVisualStyleBackColor = True
        '
        'btnKeepOne
        '
        Me.btnKeepOne.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnKeepOne.AutoSize = True
        Me.btnKeepOne.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnKeepOne.Location = New System.Drawing.Point(76, 150)
        Me.btnKeepOne.Name = "btnKeepOne"
        Me.btnKeepOne.Size = New System.Drawing.Size(191, 27)
        Me.btnKeepOne.TabIndex = 4
        Me.btnKeepOne.Text = "[WizardBackFile_KeepOne]"
        Me.btnKeepOne.UseVisualStyleBackColor = True
        '
        'wizBackPages
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "wizBackPages"
        Me.Size = New System.Drawing.Size(344, 327)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lblPage As System.Windows.Forms.Label
    Private WithEvents btnKeepOne As System.Windows.Forms.Button
    Private WithEvents scrPage As System.Windows.Forms.HScrollBar
    Private WithEvents btnDiscard As System.Windows.Forms.Button

End Class
