Partial Class cfgIntroUser
    Inherits Splash.ConfigPage

    Private WithEvents lblSample As System.Windows.Forms.Label
    Private WithEvents lblIntroUser2 As System.Windows.Forms.Label
    Private WithEvents chkSample As Splash.ThreeCheck
    Private WithEvents lnkIntroUser As System.Windows.Forms.LinkLabel
    Private WithEvents pnlIntroUser As System.Windows.Forms.TableLayoutPanel

    Private Sub InitializeComponent()
        Me.lblSample = New System.Windows.Forms.Label()
        Me.lblIntroUser2 = New System.Windows.Forms.Label()
        Me.chkSample = New Splash.ThreeCheck()
        Me.pnlIntroUser = New System.Windows.Forms.TableLayoutPanel()
        Me.lnkIntroUser = New System.Windows.Forms.LinkLabel()
        Dim Label3 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim Label20 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Me.pnlIntroUser.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSample
        '
        Me.lblSample.AutoSize = True
        Me.pnlIntroUser.SetColumnSpan(Me.lblSample, 2)
        Me.lblSample.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSample.Location = New System.Drawing.Point(3, 82)
        Me.lblSample.Name = "lblSample"
        Me.lblSample.Size = New System.Drawing.Size(405, 13)
        Me.lblSample.TabIndex = 5
        Me.lblSample.Text = "[Config_Sample_3Check2]"
        '
        'Label3
        '
        Label3.AutoSize = True
        Me.pnlIntroUser.SetColumnSpan(Label3, 2)
        Label3.Dock = System.Windows.Forms.DockStyle.Top
        Label3.Location = New System.Drawing.Point(3, 101)
        Label3.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Label3.Name = "lblIntro3"
        Label3.Size = New System.Drawing.Size(405, 13)
        Label3.TabIndex = 3
        Label3.Text = "[Config_Intro_User3]"
        '
        'lblIntroUser2
        '
        Me.lblIntroUser2.AutoSize = True
        Me.pnlIntroUser.SetColumnSpan(Me.lblIntroUser2, 2)
        Me.lblIntroUser2.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblIntroUser2.Location = New System.Drawing.Point(3, 39)
        Me.lblIntroUser2.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.lblIntroUser2.Name = "lblIntroUser2"
        Me.lblIntroUser2.Size = New System.Drawing.Size(405, 13)
        Me.lblIntroUser2.TabIndex = 2
        Me.lblIntroUser2.Text = "[Config_Intro_User2]"
        '
        'Label20
        '
        Label20.AutoSize = True
        Label20.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlIntroUser.SetColumnSpan(Label20, 2)
        Label20.Dock = System.Windows.Forms.DockStyle.Top
        Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label20.Location = New System.Drawing.Point(3, 0)
        Label20.Name = "Label20"
        Label20.Size = New System.Drawing.Size(405, 20)
        Label20.TabIndex = 0
        Label20.Text = "[Config_Introduction]"
        '
        'chkSample
        '
        Me.chkSample.Checked = True
        Me.pnlIntroUser.SetColumnSpan(Me.chkSample, 2)
        Me.chkSample.DefaultState = True
        Me.chkSample.ExplicitOffMode = False
        Me.chkSample.Location = New System.Drawing.Point(3, 55)
        Me.chkSample.Name = "chkSample"
        Me.chkSample.Size = New System.Drawing.Size(188, 24)
        Me.chkSample.TabIndex = 4
        Me.chkSample.Text = "[Config_Sample_3Check]"
        '
        'pnlIntroUser
        '
        Me.pnlIntroUser.ColumnCount = 2
        Me.pnlIntroUser.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlIntroUser.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlIntroUser.Controls.Add(Me.lblSample, 0, 4)
        Me.pnlIntroUser.Controls.Add(Label3, 0, 5)
        Me.pnlIntroUser.Controls.Add(Me.lblIntroUser2, 0, 2)
        Me.pnlIntroUser.Controls.Add(Label20, 0, 0)
        Me.pnlIntroUser.Controls.Add(Me.chkSample, 0, 3)
        Me.pnlIntroUser.Controls.Add(Me.lnkIntroUser, 0, 1)
        Me.pnlIntroUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIntroUser.Location = New System.Drawing.Point(0, 0)
        Me.pnlIntroUser.Name = "pnlIntroUser"
        Me.pnlIntroUser.RowCount = 10
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlIntroUser.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlIntroUser.Size = New System.Drawing.Size(411, 340)
        Me.pnlIntroUser.TabIndex = 57
        '
        'lnkIntroUser
        '
        Me.lnkIntroUser.AutoSize = True
        Me.pnlIntroUser.SetColumnSpan(Me.lnkIntroUser, 2)
        Me.lnkIntroUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkIntroUser.Location = New System.Drawing.Point(3, 20)
        Me.lnkIntroUser.Name = "lnkIntroUser"
        Me.lnkIntroUser.Size = New System.Drawing.Size(405, 13)
        Me.lnkIntroUser.TabIndex = 6
        Me.lnkIntroUser.TabStop = True
        Me.lnkIntroUser.Text = "[Config_Intro_User]"
        '
        'cfgIntroUser
        '
        Me.Controls.Add(Me.pnlIntroUser)
        Me.Name = "cfgIntroUser"
        Me.Size = New System.Drawing.Size(411, 340)
        Me.pnlIntroUser.ResumeLayout(False)
        Me.pnlIntroUser.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
