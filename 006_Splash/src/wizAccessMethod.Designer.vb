<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizAccessMethod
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
        Dim pnlMain As System.Windows.Forms.TableLayoutPanel
        Me.lblExplainTitle = New System.Windows.Forms.Label
        Me.lblExplain = New System.Windows.Forms.Label
        Me.pnlSelection = New Splash.SelectionPanel
        pnlMain = New System.Windows.Forms.TableLayoutPanel
        pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        pnlMain.ColumnCount = 2
        pnlMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        pnlMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        pnlMain.Controls.Add(Me.pnlSelection, 0, 1)
        pnlMain.Controls.Add(Me.lblExplainTitle, 1, 1)
        pnlMain.Controls.Add(Me.lblExplain, 1, 2)
        pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        pnlMain.Location = New System.Drawing.Point(0, 0)
        pnlMain.Margin = New System.Windows.Forms.Padding(0)
        pnlMain.Name = "pnlMain"
        pnlMain.RowCount = 4
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        pnlMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        pnlMain.Size = New System.Drawing.Size(422, 411)
        pnlMain.TabIndex = 0
        '
        'lblExplainTitle
        '
        Me.lblExplainTitle.AutoSize = True
        Me.lblExplainTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExplainTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExplainTitle.Location = New System.Drawing.Point(214, 8)
        Me.lblExplainTitle.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.lblExplainTitle.Name = "lblExplainTitle"
        Me.lblExplainTitle.Size = New System.Drawing.Size(205, 20)
        Me.lblExplainTitle.TabIndex = 2
        Me.lblExplainTitle.Text = "Label2"
        '
        'lblExplain
        '
        Me.lblExplain.AutoSize = True
        Me.lblExplain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExplain.Location = New System.Drawing.Point(214, 33)
        Me.lblExplain.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lblExplain.Name = "lblExplain"
        Me.lblExplain.Size = New System.Drawing.Size(205, 358)
        Me.lblExplain.TabIndex = 3
        Me.lblExplain.Text = "Label2"
        '
        'pnlSelection
        '
        Me.pnlSelection.AutoScroll = True
        Me.pnlSelection.BackColor = System.Drawing.Color.White
        Me.pnlSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSelection.Location = New System.Drawing.Point(3, 8)
        Me.pnlSelection.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.pnlSelection.MinimumItemHeight = 46
        Me.pnlSelection.Name = "pnlSelection"
        Me.pnlSelection.Padding = New System.Windows.Forms.Padding(3)
        pnlMain.SetRowSpan(Me.pnlSelection, 2)
        Me.pnlSelection.SelectedColour = System.Drawing.SystemColors.Highlight
        Me.pnlSelection.SelectedTextColour = System.Drawing.Color.Empty
        Me.pnlSelection.Size = New System.Drawing.Size(205, 380)
        Me.pnlSelection.TabIndex = 1
        '
        'wizAccessMethod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(pnlMain)
        Me.Name = "wizAccessMethod"
        Me.Size = New System.Drawing.Size(422, 411)
        pnlMain.ResumeLayout(False)
        pnlMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlSelection As Splash.SelectionPanel
    Private WithEvents lblExplainTitle As System.Windows.Forms.Label
    Private WithEvents lblExplain As System.Windows.Forms.Label

End Class
