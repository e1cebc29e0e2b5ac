<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgShapeSequence
    Inherits Splash.ConfigPage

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
        Me.lstSequence = New Splash.TileList()
        Me.lstUnused = New Splash.TileList()
        Me.lblRight = New System.Windows.Forms.Label()
        Me.lblLeft = New System.Windows.Forms.Label()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.lnkHeader = New System.Windows.Forms.LinkLabel()
        Me.lblFooter = New System.Windows.Forms.Label()
        Dim Label1 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim tblMain As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        tblMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.BackColor = System.Drawing.Color.PowderBlue
        tblMain.SetColumnSpan(Label1, 2)
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label1.Location = New System.Drawing.Point(3, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(488, 20)
        Label1.TabIndex = 2
        Label1.Text = "[Config_Sequence]"
        '
        'tblMain
        '
        tblMain.ColumnCount = 2
        tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        tblMain.Controls.Add(Label1, 0, 0)
        tblMain.Controls.Add(Me.lstSequence, 0, 4)
        tblMain.Controls.Add(Me.lstUnused, 1, 4)
        tblMain.Controls.Add(Me.lblRight, 1, 3)
        tblMain.Controls.Add(Me.lblLeft, 0, 3)
        tblMain.Controls.Add(Me.chkEnable, 0, 2)
        tblMain.Controls.Add(Me.lnkHeader, 0, 1)
        tblMain.Controls.Add(Me.lblFooter, 0, 5)
        tblMain.Dock = System.Windows.Forms.DockStyle.Fill
        tblMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        tblMain.Location = New System.Drawing.Point(0, 0)
        tblMain.Name = "tblMain"
        tblMain.RowCount = 6
        tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        tblMain.Size = New System.Drawing.Size(494, 504)
        tblMain.TabIndex = 2
        '
        'lstSequence
        '
        Me.lstSequence.AllowDrop = True
        Me.lstSequence.AllowSelection = False
        Me.lstSequence.AutoScroll = True
        Me.lstSequence.AutoScrollMinSize = New System.Drawing.Size(10, 0)
        Me.lstSequence.BackColor = System.Drawing.Color.White
        Me.lstSequence.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSequence.Location = New System.Drawing.Point(3, 84)
        Me.lstSequence.Name = "lstSequence"
        Me.lstSequence.Size = New System.Drawing.Size(241, 397)
        Me.lstSequence.TabIndex = 0
        Me.lstSequence.TileSize = New System.Drawing.Size(56, 56)
        '
        'lstUnused
        '
        Me.lstUnused.AllowDrop = True
        Me.lstUnused.AutoScroll = True
        Me.lstUnused.AutoScrollMinSize = New System.Drawing.Size(10, 0)
        Me.lstUnused.BackColor = System.Drawing.Color.White
        Me.lstUnused.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstUnused.Location = New System.Drawing.Point(250, 84)
        Me.lstUnused.Name = "lstUnused"
        Me.lstUnused.NoRearrange = True
        Me.lstUnused.Size = New System.Drawing.Size(241, 397)
        Me.lstUnused.TabIndex = 1
        Me.lstUnused.Text = "TileList1"
        Me.lstUnused.TileSize = New System.Drawing.Size(56, 56)
        '
        'lblRight
        '
        Me.lblRight.AutoSize = True
        Me.lblRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRight.Location = New System.Drawing.Point(250, 64)
        Me.lblRight.Name = "lblRight"
        Me.lblRight.Size = New System.Drawing.Size(241, 17)
        Me.lblRight.TabIndex = 5
        Me.lblRight.Text = "[Config_SequenceRight]"
        '
        'lblLeft
        '
        Me.lblLeft.AutoSize = True
        Me.lblLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLeft.Location = New System.Drawing.Point(3, 64)
        Me.lblLeft.Name = "lblLeft"
        Me.lblLeft.Size = New System.Drawing.Size(241, 17)
        Me.lblLeft.TabIndex = 4
        Me.lblLeft.Text = "[Config_SequenceLeft]"
        '
        'chkEnable
        '
        Me.chkEnable.AutoSize = True
        Me.chkEnable.Checked = True
        Me.chkEnable.CheckState = System.Windows.Forms.CheckState.Checked
        tblMain.SetColumnSpan(Me.chkEnable, 2)
        Me.chkEnable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkEnable.Location = New System.Drawing.Point(3, 40)
        Me.chkEnable.Name = "chkEnable"
        Me.chkEnable.Size = New System.Drawing.Size(488, 21)
        Me.chkEnable.TabIndex = 6
        Me.chkEnable.Text = "[Config_SequenceEnable]"
        Me.chkEnable.UseVisualStyleBackColor = True
        '
        'lnkHeader
        '
        Me.lnkHeader.AutoSize = True
        tblMain.SetColumnSpan(Me.lnkHeader, 2)
        Me.lnkHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkHeader.Location = New System.Drawing.Point(3, 20)
        Me.lnkHeader.Name = "lnkHeader"
        Me.lnkHeader.Size = New System.Drawing.Size(488, 17)
        Me.lnkHeader.TabIndex = 7
        Me.lnkHeader.TabStop = True
        Me.lnkHeader.Text = "[Config_SequenceTitle]"
        '
        'lblFooter
        '
        Me.lblFooter.AutoSize = True
        tblMain.SetColumnSpan(Me.lblFooter, 2)
        Me.lblFooter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFooter.Location = New System.Drawing.Point(3, 484)
        Me.lblFooter.Name = "lblFooter"
        Me.lblFooter.Size = New System.Drawing.Size(488, 20)
        Me.lblFooter.TabIndex = 8
        Me.lblFooter.Text = "[Config_Drag]"
        '
        'cfgShapeSequence
        '
        Me.Controls.Add(tblMain)
        Me.Name = "cfgShapeSequence"
        Me.Size = New System.Drawing.Size(494, 504)
        tblMain.ResumeLayout(False)
        tblMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lstSequence As TileList
    Private WithEvents lstUnused As TileList
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Private WithEvents lnkHeader As System.Windows.Forms.LinkLabel
    Private WithEvents lblLeft As System.Windows.Forms.Label
    Private WithEvents lblRight As System.Windows.Forms.Label
    Private WithEvents lblFooter As System.Windows.Forms.Label
End Class
