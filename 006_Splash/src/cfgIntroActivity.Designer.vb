<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgIntroActivity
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
        Dim Label27 As System.Windows.Forms.Label
        Dim Label28 As System.Windows.Forms.Label
        Dim Label29 As System.Windows.Forms.Label
        Dim Label30 As System.Windows.Forms.Label
        Dim Label11 As System.Windows.Forms.Label
        Dim Label12 As System.Windows.Forms.Label
        Dim FlowLayoutPanel5 As System.Windows.Forms.FlowLayoutPanel
        Me.lnkActivityExport = New System.Windows.Forms.LinkLabel()
        Me.lnkActivityRename = New System.Windows.Forms.LinkLabel()
        Me.lblActivityAge = New System.Windows.Forms.Label()
        Me.pnlIntroActivity = New System.Windows.Forms.TableLayoutPanel()
        Me.lblIntroActivity = New System.Windows.Forms.Label()
        Me.ThreeCheck3 = New Splash.ThreeCheck()
        Me.pnlActivityIcon = New System.Windows.Forms.Panel()
        Me.btnChangeActivityIcon = New System.Windows.Forms.Button()
        Me.pnlPreviewActivityIcon = New Splash.PreviewPanel()
        Me.lblActivityID = New System.Windows.Forms.Label()
        Me.txtActivityAge = New System.Windows.Forms.TextBox()
        Me.lnkReset = New System.Windows.Forms.LinkLabel()
        Label27 = New System.Windows.Forms.Label()
        Label28 = New System.Windows.Forms.Label()
        Label29 = New System.Windows.Forms.Label()
        Label30 = New System.Windows.Forms.Label()
        Label11 = New System.Windows.Forms.Label()
        Label12 = New System.Windows.Forms.Label()
        FlowLayoutPanel5 = New System.Windows.Forms.FlowLayoutPanel()
        FlowLayoutPanel5.SuspendLayout()
        Me.pnlIntroActivity.SuspendLayout()
        Me.pnlActivityIcon.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label27
        '
        Label27.AutoSize = True
        Me.pnlIntroActivity.SetColumnSpan(Label27, 2)
        Label27.Dock = System.Windows.Forms.DockStyle.Top
        Label27.Location = New System.Drawing.Point(3, 88)
        Label27.Name = "Label27"
        Label27.Size = New System.Drawing.Size(554, 13)
        Label27.TabIndex = 5
        Label27.Text = "[Config_Sample_3Check2]"
        '
        'Label28
        '
        Label28.AutoSize = True
        Me.pnlIntroActivity.SetColumnSpan(Label28, 2)
        Label28.Dock = System.Windows.Forms.DockStyle.Top
        Label28.Location = New System.Drawing.Point(3, 107)
        Label28.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Label28.Name = "Label28"
        Label28.Size = New System.Drawing.Size(554, 13)
        Label28.TabIndex = 3
        Label28.Text = "[Config_Intro_Activity3]"
        '
        'Label29
        '
        Label29.AutoSize = True
        Me.pnlIntroActivity.SetColumnSpan(Label29, 2)
        Label29.Dock = System.Windows.Forms.DockStyle.Top
        Label29.Location = New System.Drawing.Point(3, 45)
        Label29.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Label29.Name = "Label29"
        Label29.Size = New System.Drawing.Size(554, 13)
        Label29.TabIndex = 2
        Label29.Text = "[Config_Intro_Activity2]"
        '
        'Label30
        '
        Label30.AutoSize = True
        Label30.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlIntroActivity.SetColumnSpan(Label30, 2)
        Label30.Dock = System.Windows.Forms.DockStyle.Top
        Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label30.Location = New System.Drawing.Point(3, 0)
        Label30.Name = "Label30"
        Label30.Size = New System.Drawing.Size(554, 20)
        Label30.TabIndex = 0
        Label30.Text = "[Config_Introduction]"
        '
        'Label11
        '
        Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label11.Location = New System.Drawing.Point(8, 80)
        Label11.Name = "Label11"
        Label11.Size = New System.Drawing.Size(168, 56)
        Label11.TabIndex = 0
        Label11.Text = "[Config_Activity_Icon_Note]"
        Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label12
        '
        Label12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label12.Location = New System.Drawing.Point(8, 8)
        Label12.Name = "Label12"
        Label12.Size = New System.Drawing.Size(168, 40)
        Label12.TabIndex = 2
        Label12.Text = "[Config_Activity_Icon]"
        Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlowLayoutPanel5
        '
        Me.pnlIntroActivity.SetColumnSpan(FlowLayoutPanel5, 2)
        FlowLayoutPanel5.Controls.Add(Me.lnkActivityExport)
        FlowLayoutPanel5.Controls.Add(Me.lnkActivityRename)
        FlowLayoutPanel5.Controls.Add(Me.lnkReset)
        FlowLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        FlowLayoutPanel5.Location = New System.Drawing.Point(3, 278)
        FlowLayoutPanel5.Name = "FlowLayoutPanel5"
        FlowLayoutPanel5.Size = New System.Drawing.Size(554, 22)
        FlowLayoutPanel5.TabIndex = 8
        '
        'lnkActivityExport
        '
        Me.lnkActivityExport.AutoSize = True
        Me.lnkActivityExport.Location = New System.Drawing.Point(3, 0)
        Me.lnkActivityExport.Name = "lnkActivityExport"
        Me.lnkActivityExport.Size = New System.Drawing.Size(119, 13)
        Me.lnkActivityExport.TabIndex = 7
        Me.lnkActivityExport.TabStop = True
        Me.lnkActivityExport.Text = "[Config_Activity_Export]"
        Me.lnkActivityExport.Visible = False
        '
        'lnkActivityRename
        '
        Me.lnkActivityRename.AutoSize = True
        Me.lnkActivityRename.Location = New System.Drawing.Point(128, 0)
        Me.lnkActivityRename.Name = "lnkActivityRename"
        Me.lnkActivityRename.Size = New System.Drawing.Size(53, 13)
        Me.lnkActivityRename.TabIndex = 8
        Me.lnkActivityRename.TabStop = True
        Me.lnkActivityRename.Text = "[Rename]"
        '
        'lblActivityAge
        '
        Me.lblActivityAge.AutoSize = True
        Me.lblActivityAge.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActivityAge.Location = New System.Drawing.Point(3, 316)
        Me.lblActivityAge.Name = "lblActivityAge"
        Me.lblActivityAge.Size = New System.Drawing.Size(274, 26)
        Me.lblActivityAge.TabIndex = 0
        Me.lblActivityAge.Text = "[Config_Activity_Age]"
        Me.lblActivityAge.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlIntroActivity
        '
        Me.pnlIntroActivity.ColumnCount = 2
        Me.pnlIntroActivity.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlIntroActivity.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlIntroActivity.Controls.Add(Label27, 0, 4)
        Me.pnlIntroActivity.Controls.Add(Label28, 0, 5)
        Me.pnlIntroActivity.Controls.Add(Label29, 0, 2)
        Me.pnlIntroActivity.Controls.Add(Label30, 0, 0)
        Me.pnlIntroActivity.Controls.Add(Me.lblIntroActivity, 0, 1)
        Me.pnlIntroActivity.Controls.Add(Me.ThreeCheck3, 0, 3)
        Me.pnlIntroActivity.Controls.Add(Me.pnlActivityIcon, 0, 7)
        Me.pnlIntroActivity.Controls.Add(FlowLayoutPanel5, 0, 8)
        Me.pnlIntroActivity.Controls.Add(Me.lblActivityID, 0, 9)
        Me.pnlIntroActivity.Controls.Add(Me.lblActivityAge, 0, 10)
        Me.pnlIntroActivity.Controls.Add(Me.txtActivityAge, 1, 10)
        Me.pnlIntroActivity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIntroActivity.Location = New System.Drawing.Point(0, 0)
        Me.pnlIntroActivity.Name = "pnlIntroActivity"
        Me.pnlIntroActivity.RowCount = 13
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlIntroActivity.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlIntroActivity.Size = New System.Drawing.Size(560, 498)
        Me.pnlIntroActivity.TabIndex = 59
        '
        'lblIntroActivity
        '
        Me.lblIntroActivity.AutoSize = True
        Me.pnlIntroActivity.SetColumnSpan(Me.lblIntroActivity, 2)
        Me.lblIntroActivity.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblIntroActivity.Location = New System.Drawing.Point(3, 26)
        Me.lblIntroActivity.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.lblIntroActivity.Name = "lblIntroActivity"
        Me.lblIntroActivity.Size = New System.Drawing.Size(554, 13)
        Me.lblIntroActivity.TabIndex = 1
        Me.lblIntroActivity.Text = "[Config_Intro_Activity]"
        '
        'ThreeCheck3
        '
        Me.ThreeCheck3.AlwaysUseAdvanced = False
        Me.ThreeCheck3.Checked = True
        Me.pnlIntroActivity.SetColumnSpan(Me.ThreeCheck3, 2)
        Me.ThreeCheck3.DefaultState = True
        Me.ThreeCheck3.ExplicitOffMode = False
        Me.ThreeCheck3.Location = New System.Drawing.Point(3, 61)
        Me.ThreeCheck3.Name = "ThreeCheck3"
        Me.ThreeCheck3.Size = New System.Drawing.Size(188, 24)
        Me.ThreeCheck3.State = Microsoft.VisualBasic.TriState.True
        Me.ThreeCheck3.TabIndex = 4
        Me.ThreeCheck3.Text = "[Config_Sample_3Check]"
        '
        'pnlActivityIcon
        '
        Me.pnlActivityIcon.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.pnlActivityIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlIntroActivity.SetColumnSpan(Me.pnlActivityIcon, 2)
        Me.pnlActivityIcon.Controls.Add(Label11)
        Me.pnlActivityIcon.Controls.Add(Me.btnChangeActivityIcon)
        Me.pnlActivityIcon.Controls.Add(Label12)
        Me.pnlActivityIcon.Controls.Add(Me.pnlPreviewActivityIcon)
        Me.pnlActivityIcon.Location = New System.Drawing.Point(115, 123)
        Me.pnlActivityIcon.Name = "pnlActivityIcon"
        Me.pnlActivityIcon.Size = New System.Drawing.Size(330, 149)
        Me.pnlActivityIcon.TabIndex = 6
        '
        'btnChangeActivityIcon
        '
        Me.btnChangeActivityIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChangeActivityIcon.AutoSize = True
        Me.btnChangeActivityIcon.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnChangeActivityIcon.Location = New System.Drawing.Point(8, 48)
        Me.btnChangeActivityIcon.Name = "btnChangeActivityIcon"
        Me.btnChangeActivityIcon.Size = New System.Drawing.Size(163, 23)
        Me.btnChangeActivityIcon.TabIndex = 1
        Me.btnChangeActivityIcon.Text = "[Config_Activity_Icon_Change]"
        Me.btnChangeActivityIcon.UseVisualStyleBackColor = True
        '
        'pnlPreviewActivityIcon
        '
        Me.pnlPreviewActivityIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPreviewActivityIcon.Image = Nothing
        Me.pnlPreviewActivityIcon.Location = New System.Drawing.Point(184, 8)
        Me.pnlPreviewActivityIcon.Name = "pnlPreviewActivityIcon"
        Me.pnlPreviewActivityIcon.Size = New System.Drawing.Size(132, 132)
        Me.pnlPreviewActivityIcon.TabIndex = 0
        '
        'lblActivityID
        '
        Me.lblActivityID.AutoSize = True
        Me.pnlIntroActivity.SetColumnSpan(Me.lblActivityID, 2)
        Me.lblActivityID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActivityID.Location = New System.Drawing.Point(3, 303)
        Me.lblActivityID.Name = "lblActivityID"
        Me.lblActivityID.Size = New System.Drawing.Size(554, 13)
        Me.lblActivityID.TabIndex = 9
        Me.lblActivityID.Text = "ID = "
        Me.lblActivityID.Visible = False
        '
        'txtActivityAge
        '
        Me.txtActivityAge.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtActivityAge.Location = New System.Drawing.Point(283, 319)
        Me.txtActivityAge.Name = "txtActivityAge"
        Me.txtActivityAge.Size = New System.Drawing.Size(274, 20)
        Me.txtActivityAge.TabIndex = 10
        '
        'lnkReset
        '
        Me.lnkReset.AutoSize = True
        Me.lnkReset.Location = New System.Drawing.Point(187, 0)
        Me.lnkReset.Name = "lnkReset"
        Me.lnkReset.Size = New System.Drawing.Size(113, 13)
        Me.lnkReset.TabIndex = 9
        Me.lnkReset.TabStop = True
        Me.lnkReset.Text = "[Config_ToolbarReset]"
        '
        'cfgIntroActivity
        '
        Me.Controls.Add(Me.pnlIntroActivity)
        Me.Name = "cfgIntroActivity"
        Me.Size = New System.Drawing.Size(560, 498)
        FlowLayoutPanel5.ResumeLayout(False)
        FlowLayoutPanel5.PerformLayout()
        Me.pnlIntroActivity.ResumeLayout(False)
        Me.pnlIntroActivity.PerformLayout()
        Me.pnlActivityIcon.ResumeLayout(False)
        Me.pnlActivityIcon.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlIntroActivity As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblIntroActivity As System.Windows.Forms.Label
    Private WithEvents ThreeCheck3 As Splash.ThreeCheck
    Private WithEvents pnlActivityIcon As System.Windows.Forms.Panel
    Private WithEvents btnChangeActivityIcon As System.Windows.Forms.Button
    Private WithEvents pnlPreviewActivityIcon As Splash.PreviewPanel
    Private WithEvents lnkActivityExport As System.Windows.Forms.LinkLabel
    Private WithEvents lnkActivityRename As System.Windows.Forms.LinkLabel
    Private WithEvents lblActivityID As System.Windows.Forms.Label
    Private WithEvents txtActivityAge As System.Windows.Forms.TextBox
    Private WithEvents lblActivityAge As System.Windows.Forms.Label
    Private WithEvents lnkReset As System.Windows.Forms.LinkLabel

End Class
