<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim pnlOtherUsers As System.Windows.Forms.FlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.imgOtherUser = New System.Windows.Forms.PictureBox()
        Dim Label24 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim pnlBottom As System.Windows.Forms.Panel = New System.Windows.Forms.Panel()
        Me.txtSearch = New Splash.frmEditConfig.TextBoxAllKeys()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Dim Label21 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim FlowLayoutPanel7 As System.Windows.Forms.FlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnChangeView = New System.Windows.Forms.Button()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.ctrActivitySeparator2 = New System.Windows.Forms.Label()
        Me.ctrActivitySeparator1 = New System.Windows.Forms.Label()
        Me.ctrSystemSeparator = New System.Windows.Forms.Label()
        Me.pnlTopOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.rdoSystem = New Splash.IconRadio()
        Me.rdoUser = New Splash.IconRadio()
        Me.rdoActivityBoth = New Splash.IconRadio()
        Me.rdoActivityUser = New Splash.IconRadio()
        Me.rdoDocumentBoth = New Splash.IconRadio()
        Me.rdoDocumentUser = New Splash.IconRadio()
        Me.lblLevel = New System.Windows.Forms.Label()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlSections = New Splash.SelectionPanel()
        Me.tmrPrompt = New System.Windows.Forms.Timer(Me.components)
        Me.tmrSearch = New System.Windows.Forms.Timer(Me.components)
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        pnlOtherUsers.SuspendLayout()
        CType(Me.imgOtherUser, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlBottom.SuspendLayout()
        FlowLayoutPanel7.SuspendLayout()
        Me.pnlTopOuter.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlOtherUsers
        '
        pnlOtherUsers.Controls.Add(Me.imgOtherUser)
        pnlOtherUsers.Dock = System.Windows.Forms.DockStyle.Left
        pnlOtherUsers.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        pnlOtherUsers.Location = New System.Drawing.Point(416, 0)
        pnlOtherUsers.Name = "pnlOtherUsers"
        pnlOtherUsers.Size = New System.Drawing.Size(20, 64)
        pnlOtherUsers.TabIndex = 8
        '
        'imgOtherUser
        '
        Me.imgOtherUser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgOtherUser.Image = My.Resources.AM.Activity_Numbers_48
        Me.imgOtherUser.Location = New System.Drawing.Point(0, 0)
        Me.imgOtherUser.Margin = New System.Windows.Forms.Padding(0)
        Me.imgOtherUser.Name = "imgOtherUser"
        Me.imgOtherUser.Size = New System.Drawing.Size(21, 21)
        Me.imgOtherUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgOtherUser.TabIndex = 0
        Me.imgOtherUser.TabStop = False
        '
        'Label24
        '
        Label24.Dock = System.Windows.Forms.DockStyle.Left
        Label24.Image = My.Resources.AM.ConfigFlow
        Label24.Location = New System.Drawing.Point(64, 0)
        Label24.Name = "Label24"
        Label24.Size = New System.Drawing.Size(24, 64)
        Label24.TabIndex = 4
        '
        'pnlBottom
        '
        pnlBottom.Controls.Add(Me.txtSearch)
        pnlBottom.Controls.Add(Me.Label56)
        pnlBottom.Controls.Add(Me.btnOK)
        pnlBottom.Controls.Add(Me.btnCancel)
        pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        pnlBottom.Location = New System.Drawing.Point(0, 622)
        pnlBottom.Name = "pnlBottom"
        pnlBottom.Padding = New System.Windows.Forms.Padding(4, 6, 8, 4)
        pnlBottom.Size = New System.Drawing.Size(1083, 41)
        pnlBottom.TabIndex = 48
        '
        'txtSearch
        '
        Me.txtSearch.AcceptsReturn = True
        Me.txtSearch.Dock = System.Windows.Forms.DockStyle.Left
        Me.txtSearch.Location = New System.Drawing.Point(65, 6)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(183, 23)
        Me.txtSearch.TabIndex = 48
        Me.ttMain.SetToolTip(Me.txtSearch, "[Config_Search_Tooltip]")
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label56.Location = New System.Drawing.Point(4, 6)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(61, 17)
        Me.Label56.TabIndex = 47
        Me.Label56.Text = "[Search]"
        '
        'btnOK
        '
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOK.Location = New System.Drawing.Point(779, 6)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(5)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(144, 31)
        Me.btnOK.TabIndex = 45
        Me.btnOK.Text = "[OK]"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnCancel.Location = New System.Drawing.Point(923, 6)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(10, 5, 10, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(152, 31)
        Me.btnCancel.TabIndex = 46
        Me.btnCancel.Text = "[Cancel]"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Label21.Dock = System.Windows.Forms.DockStyle.Left
        Label21.Image = My.Resources.AM.ConfigFlow
        Label21.Location = New System.Drawing.Point(328, 0)
        Label21.Name = "Label21"
        Label21.Size = New System.Drawing.Size(24, 64)
        Label21.TabIndex = 10
        '
        'FlowLayoutPanel7
        '
        FlowLayoutPanel7.Controls.Add(Me.btnChangeView)
        FlowLayoutPanel7.Controls.Add(Me.lblMode)
        FlowLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        FlowLayoutPanel7.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        FlowLayoutPanel7.Location = New System.Drawing.Point(809, 3)
        FlowLayoutPanel7.Name = "FlowLayoutPanel7"
        FlowLayoutPanel7.Size = New System.Drawing.Size(271, 58)
        FlowLayoutPanel7.TabIndex = 49
        '
        'btnChangeView
        '
        Me.btnChangeView.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChangeView.Image = My.Resources.AM.ChangeView_24
        Me.btnChangeView.Location = New System.Drawing.Point(234, 3)
        Me.btnChangeView.Name = "btnChangeView"
        Me.btnChangeView.Size = New System.Drawing.Size(34, 29)
        Me.btnChangeView.TabIndex = 50
        Me.btnChangeView.UseVisualStyleBackColor = True
        '
        'lblMode
        '
        Me.lblMode.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblMode.AutoSize = True
        Me.lblMode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblMode.Location = New System.Drawing.Point(123, 9)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(105, 17)
        Me.lblMode.TabIndex = 49
        Me.lblMode.Text = "Standard mode"
        '
        'ctrActivitySeparator2
        '
        Me.ctrActivitySeparator2.Dock = System.Windows.Forms.DockStyle.Left
        Me.ctrActivitySeparator2.Image = My.Resources.AM.ConfigFlow
        Me.ctrActivitySeparator2.Location = New System.Drawing.Point(240, 0)
        Me.ctrActivitySeparator2.Name = "ctrActivitySeparator2"
        Me.ctrActivitySeparator2.Size = New System.Drawing.Size(24, 64)
        Me.ctrActivitySeparator2.TabIndex = 6
        Me.ctrActivitySeparator2.Visible = False
        '
        'ctrActivitySeparator1
        '
        Me.ctrActivitySeparator1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ctrActivitySeparator1.Image = My.Resources.AM.ConfigFlow
        Me.ctrActivitySeparator1.Location = New System.Drawing.Point(152, 0)
        Me.ctrActivitySeparator1.Name = "ctrActivitySeparator1"
        Me.ctrActivitySeparator1.Size = New System.Drawing.Size(24, 64)
        Me.ctrActivitySeparator1.TabIndex = 5
        Me.ctrActivitySeparator1.Visible = False
        '
        'ctrSystemSeparator
        '
        Me.ctrSystemSeparator.Dock = System.Windows.Forms.DockStyle.Left
        Me.ctrSystemSeparator.Image = My.Resources.AM.ConfigFlow
        Me.ctrSystemSeparator.Location = New System.Drawing.Point(436, 0)
        Me.ctrSystemSeparator.Name = "ctrSystemSeparator"
        Me.ctrSystemSeparator.Size = New System.Drawing.Size(24, 64)
        Me.ctrSystemSeparator.TabIndex = 12
        Me.ctrSystemSeparator.Visible = False
        '
        'pnlTopOuter
        '
        Me.pnlTopOuter.ColumnCount = 3
        Me.pnlTopOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlTopOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 530.0!))
        Me.pnlTopOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlTopOuter.Controls.Add(Me.pnlTop, 1, 0)
        Me.pnlTopOuter.Controls.Add(Me.lblLevel, 0, 1)
        Me.pnlTopOuter.Controls.Add(FlowLayoutPanel7, 2, 0)
        Me.pnlTopOuter.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopOuter.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopOuter.Name = "pnlTopOuter"
        Me.pnlTopOuter.RowCount = 2
        Me.pnlTopOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.pnlTopOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlTopOuter.Size = New System.Drawing.Size(1083, 88)
        Me.pnlTopOuter.TabIndex = 57
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.rdoSystem)
        Me.pnlTop.Controls.Add(Me.ctrSystemSeparator)
        Me.pnlTop.Controls.Add(pnlOtherUsers)
        Me.pnlTop.Controls.Add(Me.rdoUser)
        Me.pnlTop.Controls.Add(Label21)
        Me.pnlTop.Controls.Add(Me.rdoActivityBoth)
        Me.pnlTop.Controls.Add(Me.ctrActivitySeparator2)
        Me.pnlTop.Controls.Add(Me.rdoActivityUser)
        Me.pnlTop.Controls.Add(Me.ctrActivitySeparator1)
        Me.pnlTop.Controls.Add(Me.rdoDocumentBoth)
        Me.pnlTop.Controls.Add(Label24)
        Me.pnlTop.Controls.Add(Me.rdoDocumentUser)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(276, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(530, 64)
        Me.pnlTop.TabIndex = 47
        '
        'rdoSystem
        '
        Me.rdoSystem.Blend = ButtonPanel.BlendDirection.Off
        Me.rdoSystem.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoSystem.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoSystem.Image = My.Resources.AM.Config_System_48
        Me.rdoSystem.LargeImage = My.Resources.AM.Config_System
        Me.rdoSystem.Location = New System.Drawing.Point(460, 0)
        Me.rdoSystem.Margin = New System.Windows.Forms.Padding(0)
        Me.rdoSystem.Name = "rdoSystem"
        Me.rdoSystem.Size = New System.Drawing.Size(64, 64)
        Me.rdoSystem.TabIndex = 3
        Me.rdoSystem.Text = "IconRadio4"
        Me.rdoSystem.Visible = False
        '
        'rdoUser
        '
        Me.rdoUser.Blend = ButtonPanel.BlendDirection.Off
        Me.rdoUser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoUser.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoUser.Image = Nothing
        Me.rdoUser.LargeImage = My.Resources.AM.User_User_128
        Me.rdoUser.Location = New System.Drawing.Point(352, 0)
        Me.rdoUser.Margin = New System.Windows.Forms.Padding(16, 0, 16, 0)
        Me.rdoUser.Name = "rdoUser"
        Me.rdoUser.Size = New System.Drawing.Size(64, 64)
        Me.rdoUser.TabIndex = 2
        Me.rdoUser.Text = "IconRadio3"
        '
        'rdoActivityBoth
        '
        Me.rdoActivityBoth.Blend = ButtonPanel.BlendDirection.Off
        Me.rdoActivityBoth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoActivityBoth.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoActivityBoth.Image = My.Resources.AM.Activity_Painting_48
        Me.rdoActivityBoth.LargeImage = My.Resources.AM.Activity_Painting
        Me.rdoActivityBoth.Location = New System.Drawing.Point(264, 0)
        Me.rdoActivityBoth.Margin = New System.Windows.Forms.Padding(16, 0, 16, 0)
        Me.rdoActivityBoth.Name = "rdoActivityBoth"
        Me.rdoActivityBoth.Size = New System.Drawing.Size(64, 64)
        Me.rdoActivityBoth.TabIndex = 11
        Me.rdoActivityBoth.Text = "IconRadio2"
        Me.rdoActivityBoth.Visible = False
        '
        'rdoActivityUser
        '
        Me.rdoActivityUser.Blend = ButtonPanel.BlendDirection.Off
        Me.rdoActivityUser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoActivityUser.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoActivityUser.Image = My.Resources.AM.Activity_Painting_48
        Me.rdoActivityUser.LargeImage = My.Resources.AM.Activity_Painting
        Me.rdoActivityUser.Location = New System.Drawing.Point(176, 0)
        Me.rdoActivityUser.Margin = New System.Windows.Forms.Padding(16, 0, 16, 0)
        Me.rdoActivityUser.Name = "rdoActivityUser"
        Me.rdoActivityUser.Size = New System.Drawing.Size(64, 64)
        Me.rdoActivityUser.TabIndex = 1
        Me.rdoActivityUser.Text = "IconRadio2"
        Me.rdoActivityUser.Visible = False
        '
        'rdoDocumentBoth
        '
        Me.rdoDocumentBoth.Blend = ButtonPanel.BlendDirection.Off
        Me.rdoDocumentBoth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoDocumentBoth.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoDocumentBoth.Image = My.Resources.AM.ConfigDocument_Both_64
        Me.rdoDocumentBoth.LargeImage = My.Resources.AM.ConfigDocument_Both_64
        Me.rdoDocumentBoth.Location = New System.Drawing.Point(88, 0)
        Me.rdoDocumentBoth.Margin = New System.Windows.Forms.Padding(16, 0, 16, 0)
        Me.rdoDocumentBoth.Name = "rdoDocumentBoth"
        Me.rdoDocumentBoth.Size = New System.Drawing.Size(64, 64)
        Me.rdoDocumentBoth.TabIndex = 9
        Me.rdoDocumentBoth.Text = "IconRadio1"
        '
        'rdoDocumentUser
        '
        Me.rdoDocumentUser.Blend = ButtonPanel.BlendDirection.Off
        Me.rdoDocumentUser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoDocumentUser.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoDocumentUser.Image = My.Resources.AM.ConfigDocument_User_64
        Me.rdoDocumentUser.LargeImage = My.Resources.AM.ConfigDocument_User_64
        Me.rdoDocumentUser.Location = New System.Drawing.Point(0, 0)
        Me.rdoDocumentUser.Margin = New System.Windows.Forms.Padding(16, 0, 16, 0)
        Me.rdoDocumentUser.Name = "rdoDocumentUser"
        Me.rdoDocumentUser.Size = New System.Drawing.Size(64, 64)
        Me.rdoDocumentUser.TabIndex = 0
        Me.rdoDocumentUser.Text = "IconRadio1"
        '
        'lblLevel
        '
        Me.pnlTopOuter.SetColumnSpan(Me.lblLevel, 3)
        Me.lblLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLevel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLevel.Location = New System.Drawing.Point(3, 64)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(1077, 24)
        Me.lblLevel.TabIndex = 48
        Me.lblLevel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlSections
        '
        Me.pnlSections.AutoScroll = True
        Me.pnlSections.BackColor = System.Drawing.SystemColors.Window
        Me.pnlSections.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlSections.Location = New System.Drawing.Point(0, 88)
        Me.pnlSections.Name = "pnlSections"
        Me.pnlSections.Padding = New System.Windows.Forms.Padding(3)
        Me.pnlSections.SelectedColour = System.Drawing.SystemColors.Highlight
        Me.pnlSections.SelectedTextColour = System.Drawing.Color.White
        Me.pnlSections.Size = New System.Drawing.Size(168, 534)
        Me.pnlSections.TabIndex = 64
        '
        'tmrPrompt
        '
        Me.tmrPrompt.Enabled = True
        Me.tmrPrompt.Interval = 200
        '
        'tmrSearch
        '
        Me.tmrSearch.Interval = 600
        '
        'frmEditConfig
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(1083, 663)
        Me.Controls.Add(Me.pnlSections)
        Me.Controls.Add(pnlBottom)
        Me.Controls.Add(Me.pnlTopOuter)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(700, 400)
        Me.Name = "frmEditConfig"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "[Config_Title]"
        pnlOtherUsers.ResumeLayout(False)
        CType(Me.imgOtherUser, System.ComponentModel.ISupportInitialize).EndInit()
        pnlBottom.ResumeLayout(False)
        pnlBottom.PerformLayout()
        FlowLayoutPanel7.ResumeLayout(False)
        FlowLayoutPanel7.PerformLayout()
        Me.pnlTopOuter.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
    Private WithEvents rdoSystem As Splash.IconRadio
    Private WithEvents rdoUser As Splash.IconRadio
    Private WithEvents rdoActivityUser As Splash.IconRadio
    Private WithEvents rdoDocumentUser As Splash.IconRadio
    Private WithEvents lblMode As System.Windows.Forms.Label
    Private WithEvents pnlTop As System.Windows.Forms.Panel
    Private WithEvents imgOtherUser As System.Windows.Forms.PictureBox
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Private WithEvents lblLevel As System.Windows.Forms.Label
    Private WithEvents pnlTopOuter As System.Windows.Forms.TableLayoutPanel
    Private WithEvents rdoDocumentBoth As Splash.IconRadio
    Private WithEvents rdoActivityBoth As Splash.IconRadio
    Private WithEvents ctrActivitySeparator2 As System.Windows.Forms.Label
    Private WithEvents ctrActivitySeparator1 As System.Windows.Forms.Label
    Private WithEvents ctrSystemSeparator As System.Windows.Forms.Label
    Private WithEvents btnChangeView As System.Windows.Forms.Button
    Private WithEvents tmrPrompt As System.Windows.Forms.Timer
    Private WithEvents tmrSearch As System.Windows.Forms.Timer
    Private WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Private WithEvents Label56 As System.Windows.Forms.Label
    Private WithEvents txtSearch As Splash.frmEditConfig.TextBoxAllKeys
    Private WithEvents pnlSections As Splash.SelectionPanel
End Class
