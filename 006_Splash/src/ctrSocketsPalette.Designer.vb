<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrSocketsPalette
    Inherits Splash.PalettePanel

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
        Me.txtSocketClassification = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlSocketGender = New System.Windows.Forms.FlowLayoutPanel()
        Me.rdoSocketMale = New System.Windows.Forms.RadioButton()
        Me.rdoSocketFemale = New System.Windows.Forms.RadioButton()
        Me.rdoSocketNoGender = New System.Windows.Forms.RadioButton()
        Me.chkSocketShapeSnap = New System.Windows.Forms.CheckBox()
        Me.chkSocketConnector = New System.Windows.Forms.CheckBox()
        Me.rdoSocketFixed = New System.Windows.Forms.RadioButton()
        Me.rdoSocketAuto = New System.Windows.Forms.RadioButton()
        Me.pnlSocketGender.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSocketClassification
        '
        Me.txtSocketClassification.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtSocketClassification.Location = New System.Drawing.Point(0, 144)
        Me.txtSocketClassification.Name = "txtSocketClassification"
        Me.txtSocketClassification.Size = New System.Drawing.Size(207, 20)
        Me.txtSocketClassification.TabIndex = 16
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Location = New System.Drawing.Point(0, 128)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(207, 16)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "[Sockets_Classification]"
        '
        'pnlSocketGender
        '
        Me.pnlSocketGender.AutoSize = True
        Me.pnlSocketGender.Controls.Add(Me.rdoSocketMale)
        Me.pnlSocketGender.Controls.Add(Me.rdoSocketFemale)
        Me.pnlSocketGender.Controls.Add(Me.rdoSocketNoGender)
        Me.pnlSocketGender.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSocketGender.Location = New System.Drawing.Point(0, 82)
        Me.pnlSocketGender.Name = "pnlSocketGender"
        Me.pnlSocketGender.Size = New System.Drawing.Size(207, 46)
        Me.pnlSocketGender.TabIndex = 14
        '
        'rdoSocketMale
        '
        Me.rdoSocketMale.AutoSize = True
        Me.rdoSocketMale.Location = New System.Drawing.Point(0, 3)
        Me.rdoSocketMale.Margin = New System.Windows.Forms.Padding(0, 3, 1, 3)
        Me.rdoSocketMale.Name = "rdoSocketMale"
        Me.rdoSocketMale.Size = New System.Drawing.Size(85, 17)
        Me.rdoSocketMale.TabIndex = 6
        Me.rdoSocketMale.TabStop = True
        Me.rdoSocketMale.Text = "[Sockets_M]"
        Me.rdoSocketMale.UseVisualStyleBackColor = True
        '
        'rdoSocketFemale
        '
        Me.rdoSocketFemale.AutoSize = True
        Me.rdoSocketFemale.Location = New System.Drawing.Point(87, 3)
        Me.rdoSocketFemale.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.rdoSocketFemale.Name = "rdoSocketFemale"
        Me.rdoSocketFemale.Size = New System.Drawing.Size(82, 17)
        Me.rdoSocketFemale.TabIndex = 5
        Me.rdoSocketFemale.TabStop = True
        Me.rdoSocketFemale.Text = "[Sockets_F]"
        Me.rdoSocketFemale.UseVisualStyleBackColor = True
        '
        'rdoSocketNoGender
        '
        Me.rdoSocketNoGender.AutoSize = True
        Me.rdoSocketNoGender.Location = New System.Drawing.Point(1, 26)
        Me.rdoSocketNoGender.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.rdoSocketNoGender.Name = "rdoSocketNoGender"
        Me.rdoSocketNoGender.Size = New System.Drawing.Size(141, 17)
        Me.rdoSocketNoGender.TabIndex = 4
        Me.rdoSocketNoGender.TabStop = True
        Me.rdoSocketNoGender.Text = "[Sockets_IgnoreGender]"
        Me.rdoSocketNoGender.UseVisualStyleBackColor = True
        '
        'chkSocketShapeSnap
        '
        Me.chkSocketShapeSnap.AutoSize = True
        Me.chkSocketShapeSnap.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkSocketShapeSnap.Location = New System.Drawing.Point(0, 65)
        Me.chkSocketShapeSnap.Name = "chkSocketShapeSnap"
        Me.chkSocketShapeSnap.Size = New System.Drawing.Size(207, 17)
        Me.chkSocketShapeSnap.TabIndex = 13
        Me.chkSocketShapeSnap.Text = "[Sockets_ShapeSnap]"
        Me.chkSocketShapeSnap.UseVisualStyleBackColor = True
        '
        'chkSocketConnector
        '
        Me.chkSocketConnector.AutoSize = True
        Me.chkSocketConnector.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkSocketConnector.Location = New System.Drawing.Point(0, 48)
        Me.chkSocketConnector.Name = "chkSocketConnector"
        Me.chkSocketConnector.Size = New System.Drawing.Size(207, 17)
        Me.chkSocketConnector.TabIndex = 12
        Me.chkSocketConnector.Text = "[Sockets_Connector]"
        Me.chkSocketConnector.UseVisualStyleBackColor = True
        '
        'rdoSocketFixed
        '
        Me.rdoSocketFixed.Dock = System.Windows.Forms.DockStyle.Top
        Me.rdoSocketFixed.Image = My.Resources.AM.SocketFixedVector_20
        Me.rdoSocketFixed.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rdoSocketFixed.Location = New System.Drawing.Point(0, 24)
        Me.rdoSocketFixed.Name = "rdoSocketFixed"
        Me.rdoSocketFixed.Size = New System.Drawing.Size(207, 24)
        Me.rdoSocketFixed.TabIndex = 11
        Me.rdoSocketFixed.TabStop = True
        Me.rdoSocketFixed.Text = "[Sockets_FixedExit]"
        Me.rdoSocketFixed.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.rdoSocketFixed.UseVisualStyleBackColor = True
        '
        'rdoSocketAuto
        '
        Me.rdoSocketAuto.Dock = System.Windows.Forms.DockStyle.Top
        Me.rdoSocketAuto.Image = My.Resources.AM.SocketAutoVector_20
        Me.rdoSocketAuto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rdoSocketAuto.Location = New System.Drawing.Point(0, 0)
        Me.rdoSocketAuto.Name = "rdoSocketAuto"
        Me.rdoSocketAuto.Size = New System.Drawing.Size(207, 24)
        Me.rdoSocketAuto.TabIndex = 10
        Me.rdoSocketAuto.TabStop = True
        Me.rdoSocketAuto.Text = "[Sockets_AutoExit]"
        Me.rdoSocketAuto.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.rdoSocketAuto.UseVisualStyleBackColor = True
        '
        'ctrSocketsPalette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtSocketClassification)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.pnlSocketGender)
        Me.Controls.Add(Me.chkSocketShapeSnap)
        Me.Controls.Add(Me.chkSocketConnector)
        Me.Controls.Add(Me.rdoSocketFixed)
        Me.Controls.Add(Me.rdoSocketAuto)
        Me.MinimumSize = New System.Drawing.Size(207, 169)
        Me.Name = "ctrSocketsPalette"
        Me.Size = New System.Drawing.Size(207, 169)
        Me.pnlSocketGender.ResumeLayout(False)
        Me.pnlSocketGender.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtSocketClassification As System.Windows.Forms.TextBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents pnlSocketGender As FlowLayoutPanel
    Friend WithEvents rdoSocketMale As RadioButton
    Friend WithEvents rdoSocketFemale As RadioButton
    Friend WithEvents rdoSocketNoGender As RadioButton
    Friend WithEvents chkSocketShapeSnap As CheckBox
    Friend WithEvents chkSocketConnector As CheckBox
    Friend WithEvents rdoSocketFixed As RadioButton
    Friend WithEvents rdoSocketAuto As RadioButton
End Class
