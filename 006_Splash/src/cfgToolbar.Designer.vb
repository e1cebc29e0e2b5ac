<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgToolbar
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
        Me.components = New System.ComponentModel.Container()
        Dim Label38 As System.Windows.Forms.Label
        Dim Label39 As System.Windows.Forms.Label
        Dim FlowLayoutPanel3 As System.Windows.Forms.FlowLayoutPanel
        Dim Label40 As System.Windows.Forms.Label
        Dim Panel1 As System.Windows.Forms.Panel
        Dim Label53 As System.Windows.Forms.Label
        Me.pnlToolbar = New System.Windows.Forms.TableLayoutPanel()
        Me.tvToolbarExisting = New System.Windows.Forms.TreeView()
        Me.tvToolbarAvailable = New System.Windows.Forms.TreeView()
        Me.btnToolbarAdd = New System.Windows.Forms.Button()
        Me.btnToolbarRemove = New System.Windows.Forms.Button()
        Me.lnkToolbarClear = New System.Windows.Forms.LinkLabel()
        Me.lnkToolbarReset = New System.Windows.Forms.LinkLabel()
        Me.lblToolbarDisplayNote = New System.Windows.Forms.Label()
        Me.chkToolbarOnlyExplicit = New System.Windows.Forms.CheckBox()
        Me.lblToolbarExplicitWarning = New System.Windows.Forms.Label()
        Me.txtToolbarSearch = New System.Windows.Forms.TextBox()
        Me.tmrSearch = New System.Windows.Forms.Timer(Me.components)
        Label38 = New System.Windows.Forms.Label()
        Label39 = New System.Windows.Forms.Label()
        FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Label40 = New System.Windows.Forms.Label()
        Panel1 = New System.Windows.Forms.Panel()
        Label53 = New System.Windows.Forms.Label()
        Me.pnlToolbar.SuspendLayout()
        FlowLayoutPanel3.SuspendLayout()
        Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlToolbar
        '
        Me.pnlToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.pnlToolbar.ColumnCount = 3
        Me.pnlToolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.20796!))
        Me.pnlToolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 9.584086!))
        Me.pnlToolbar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.20796!))
        Me.pnlToolbar.Controls.Add(Me.tvToolbarExisting, 2, 2)
        Me.pnlToolbar.Controls.Add(Me.tvToolbarAvailable, 0, 2)
        Me.pnlToolbar.Controls.Add(Label38, 0, 0)
        Me.pnlToolbar.Controls.Add(Label39, 0, 1)
        Me.pnlToolbar.Controls.Add(Me.btnToolbarAdd, 1, 3)
        Me.pnlToolbar.Controls.Add(Me.btnToolbarRemove, 1, 4)
        Me.pnlToolbar.Controls.Add(FlowLayoutPanel3, 2, 1)
        Me.pnlToolbar.Controls.Add(Me.lblToolbarDisplayNote, 0, 8)
        Me.pnlToolbar.Controls.Add(Me.chkToolbarOnlyExplicit, 0, 7)
        Me.pnlToolbar.Controls.Add(Me.lblToolbarExplicitWarning, 0, 9)
        Me.pnlToolbar.Controls.Add(Panel1, 0, 6)
        Me.pnlToolbar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlToolbar.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolbar.Name = "pnlToolbar"
        Me.pnlToolbar.RowCount = 10
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlToolbar.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlToolbar.Size = New System.Drawing.Size(532, 494)
        Me.pnlToolbar.TabIndex = 62
        '
        'tvToolbarExisting
        '
        Me.tvToolbarExisting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvToolbarExisting.HideSelection = False
        Me.tvToolbarExisting.Location = New System.Drawing.Point(293, 63)
        Me.tvToolbarExisting.Name = "tvToolbarExisting"
        Me.pnlToolbar.SetRowSpan(Me.tvToolbarExisting, 5)
        Me.tvToolbarExisting.ShowLines = False
        Me.tvToolbarExisting.ShowPlusMinus = False
        Me.tvToolbarExisting.ShowRootLines = False
        Me.tvToolbarExisting.Size = New System.Drawing.Size(236, 378)
        Me.tvToolbarExisting.TabIndex = 6
        '
        'tvToolbarAvailable
        '
        Me.tvToolbarAvailable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvToolbarAvailable.HideSelection = False
        Me.tvToolbarAvailable.Location = New System.Drawing.Point(3, 63)
        Me.tvToolbarAvailable.Name = "tvToolbarAvailable"
        Me.pnlToolbar.SetRowSpan(Me.tvToolbarAvailable, 4)
        Me.tvToolbarAvailable.ShowLines = False
        Me.tvToolbarAvailable.ShowPlusMinus = False
        Me.tvToolbarAvailable.ShowRootLines = False
        Me.tvToolbarAvailable.Size = New System.Drawing.Size(234, 354)
        Me.tvToolbarAvailable.TabIndex = 1
        '
        'Label38
        '
        Label38.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlToolbar.SetColumnSpan(Label38, 3)
        Label38.Dock = System.Windows.Forms.DockStyle.Fill
        Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label38.Location = New System.Drawing.Point(3, 0)
        Label38.Name = "Label38"
        Label38.Size = New System.Drawing.Size(526, 24)
        Label38.TabIndex = 0
        Label38.Text = "[Config_Toolbar]"
        '
        'Label39
        '
        Label39.AutoSize = True
        Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label39.Location = New System.Drawing.Point(3, 24)
        Label39.Name = "Label39"
        Label39.Size = New System.Drawing.Size(182, 17)
        Label39.TabIndex = 1
        Label39.Text = "[Config_ToolbarActions]"
        '
        'btnToolbarAdd
        '
        Me.btnToolbarAdd.AutoSize = True
        Me.btnToolbarAdd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnToolbarAdd.Enabled = False
        Me.btnToolbarAdd.Location = New System.Drawing.Point(243, 210)
        Me.btnToolbarAdd.Name = "btnToolbarAdd"
        Me.btnToolbarAdd.Size = New System.Drawing.Size(44, 27)
        Me.btnToolbarAdd.TabIndex = 4
        Me.btnToolbarAdd.Text = ">>"
        Me.btnToolbarAdd.UseVisualStyleBackColor = True
        '
        'btnToolbarRemove
        '
        Me.btnToolbarRemove.AutoSize = True
        Me.btnToolbarRemove.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnToolbarRemove.Enabled = False
        Me.btnToolbarRemove.Location = New System.Drawing.Point(243, 243)
        Me.btnToolbarRemove.Name = "btnToolbarRemove"
        Me.btnToolbarRemove.Size = New System.Drawing.Size(44, 27)
        Me.btnToolbarRemove.TabIndex = 5
        Me.btnToolbarRemove.Text = "<<"
        Me.btnToolbarRemove.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel3
        '
        FlowLayoutPanel3.AutoSize = True
        FlowLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        FlowLayoutPanel3.Controls.Add(Label40)
        FlowLayoutPanel3.Controls.Add(Me.lnkToolbarClear)
        FlowLayoutPanel3.Controls.Add(Me.lnkToolbarReset)
        FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        FlowLayoutPanel3.Location = New System.Drawing.Point(293, 27)
        FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        FlowLayoutPanel3.Size = New System.Drawing.Size(236, 30)
        FlowLayoutPanel3.TabIndex = 8
        '
        'Label40
        '
        Label40.AutoSize = True
        Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label40.Location = New System.Drawing.Point(3, 0)
        Label40.Name = "Label40"
        Label40.Size = New System.Drawing.Size(185, 17)
        Label40.TabIndex = 2
        Label40.Text = "[Config_ToolbarExisting]"
        '
        'lnkToolbarClear
        '
        Me.lnkToolbarClear.AutoSize = True
        Me.lnkToolbarClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkToolbarClear.Location = New System.Drawing.Point(3, 17)
        Me.lnkToolbarClear.Name = "lnkToolbarClear"
        Me.lnkToolbarClear.Size = New System.Drawing.Size(109, 13)
        Me.lnkToolbarClear.TabIndex = 3
        Me.lnkToolbarClear.TabStop = True
        Me.lnkToolbarClear.Text = "[Config_ToolbarClear]"
        '
        'lnkToolbarReset
        '
        Me.lnkToolbarReset.AutoSize = True
        Me.lnkToolbarReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkToolbarReset.Location = New System.Drawing.Point(118, 17)
        Me.lnkToolbarReset.Name = "lnkToolbarReset"
        Me.lnkToolbarReset.Size = New System.Drawing.Size(113, 13)
        Me.lnkToolbarReset.TabIndex = 4
        Me.lnkToolbarReset.TabStop = True
        Me.lnkToolbarReset.Text = "[Config_ToolbarReset]"
        '
        'lblToolbarDisplayNote
        '
        Me.lblToolbarDisplayNote.AutoSize = True
        Me.pnlToolbar.SetColumnSpan(Me.lblToolbarDisplayNote, 3)
        Me.lblToolbarDisplayNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblToolbarDisplayNote.Location = New System.Drawing.Point(3, 467)
        Me.lblToolbarDisplayNote.Name = "lblToolbarDisplayNote"
        Me.lblToolbarDisplayNote.Size = New System.Drawing.Size(526, 13)
        Me.lblToolbarDisplayNote.TabIndex = 7
        Me.lblToolbarDisplayNote.Text = "Label41"
        '
        'chkToolbarOnlyExplicit
        '
        Me.chkToolbarOnlyExplicit.AutoSize = True
        Me.pnlToolbar.SetColumnSpan(Me.chkToolbarOnlyExplicit, 3)
        Me.chkToolbarOnlyExplicit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkToolbarOnlyExplicit.Location = New System.Drawing.Point(3, 447)
        Me.chkToolbarOnlyExplicit.Name = "chkToolbarOnlyExplicit"
        Me.chkToolbarOnlyExplicit.Size = New System.Drawing.Size(526, 17)
        Me.chkToolbarOnlyExplicit.TabIndex = 9
        Me.chkToolbarOnlyExplicit.Text = "[Config_ToolbarOnlyExplicit]"
        Me.chkToolbarOnlyExplicit.UseVisualStyleBackColor = True
        '
        'lblToolbarExplicitWarning
        '
        Me.lblToolbarExplicitWarning.AutoSize = True
        Me.pnlToolbar.SetColumnSpan(Me.lblToolbarExplicitWarning, 3)
        Me.lblToolbarExplicitWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblToolbarExplicitWarning.ForeColor = System.Drawing.Color.Red
        Me.lblToolbarExplicitWarning.Location = New System.Drawing.Point(3, 480)
        Me.lblToolbarExplicitWarning.Name = "lblToolbarExplicitWarning"
        Me.lblToolbarExplicitWarning.Size = New System.Drawing.Size(526, 14)
        Me.lblToolbarExplicitWarning.TabIndex = 10
        Me.lblToolbarExplicitWarning.Text = "[Config_Toolbar_NoEffectDocumentBlocks]"
        Me.lblToolbarExplicitWarning.Visible = False
        '
        'Panel1
        '
        Panel1.AutoSize = True
        Panel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Panel1.Controls.Add(Me.txtToolbarSearch)
        Panel1.Controls.Add(Label53)
        Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Panel1.Location = New System.Drawing.Point(0, 420)
        Panel1.Margin = New System.Windows.Forms.Padding(0)
        Panel1.Name = "Panel1"
        Panel1.Size = New System.Drawing.Size(240, 24)
        Panel1.TabIndex = 11
        '
        'txtToolbarSearch
        '
        Me.txtToolbarSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtToolbarSearch.Location = New System.Drawing.Point(47, 0)
        Me.txtToolbarSearch.Name = "txtToolbarSearch"
        Me.txtToolbarSearch.Size = New System.Drawing.Size(193, 20)
        Me.txtToolbarSearch.TabIndex = 1
        '
        'Label53
        '
        Label53.AutoSize = True
        Label53.Dock = System.Windows.Forms.DockStyle.Left
        Label53.Location = New System.Drawing.Point(0, 0)
        Label53.Name = "Label53"
        Label53.Size = New System.Drawing.Size(47, 13)
        Label53.TabIndex = 0
        Label53.Text = "[Search]"
        '
        'tmrSearch
        '
        Me.tmrSearch.Interval = 600
        '
        'cfgToolbar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.pnlToolbar)
        Me.Name = "cfgToolbar"
        Me.Size = New System.Drawing.Size(532, 494)
        Me.pnlToolbar.ResumeLayout(False)
        Me.pnlToolbar.PerformLayout()
        FlowLayoutPanel3.ResumeLayout(False)
        FlowLayoutPanel3.PerformLayout()
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlToolbar As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tvToolbarExisting As System.Windows.Forms.TreeView
    Private WithEvents tvToolbarAvailable As System.Windows.Forms.TreeView
    Private WithEvents btnToolbarAdd As System.Windows.Forms.Button
    Private WithEvents btnToolbarRemove As System.Windows.Forms.Button
    Private WithEvents lnkToolbarClear As System.Windows.Forms.LinkLabel
    Private WithEvents lnkToolbarReset As System.Windows.Forms.LinkLabel
    Private WithEvents lblToolbarDisplayNote As Label
    Private WithEvents chkToolbarOnlyExplicit As CheckBox
    Private WithEvents lblToolbarExplicitWarning As Label
    Private WithEvents txtToolbarSearch As System.Windows.Forms.TextBox
    Private WithEvents tmrSearch As System.Windows.Forms.Timer
End Class
