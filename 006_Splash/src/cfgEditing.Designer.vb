<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cfgEditing
    Inherits Splash.ConfigPage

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
        Me.chkAlwaysPixels = New Splash.ThreeCheck
        Me.chkWindowsColours = New Splash.ThreeCheck
        Me.chkContextMenu = New Splash.ThreeCheck
        Me.chkAdvancedGraphics = New Splash.ThreeCheck
        Me.chkMovingShadow = New Splash.ThreeCheck
        Me.chkShapeResize = New Splash.ThreeCheck
        Me.chkSelectorAfterCreate = New Splash.ThreeCheck
        Dim TableLayoutPanel17 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Dim Label8 As System.Windows.Forms.Label = New System.Windows.Forms.Label
        TableLayoutPanel17.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlDisplay
        '
        TableLayoutPanel17.ColumnCount = 2
        TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel17.Controls.Add(Me.chkAlwaysPixels, 0, 7)
        TableLayoutPanel17.Controls.Add(Me.chkWindowsColours, 0, 6)
        TableLayoutPanel17.Controls.Add(Me.chkContextMenu, 0, 5)
        TableLayoutPanel17.Controls.Add(Me.chkAdvancedGraphics, 0, 4)
        TableLayoutPanel17.Controls.Add(Me.chkMovingShadow, 0, 3)
        TableLayoutPanel17.Controls.Add(Me.chkShapeResize, 0, 2)
        TableLayoutPanel17.Controls.Add(Me.chkSelectorAfterCreate, 0, 1)
        TableLayoutPanel17.Controls.Add(Label8, 0, 0)
        TableLayoutPanel17.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel17.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel17.Name = "pnlDisplay"
        TableLayoutPanel17.RowCount = 9
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel17.Size = New System.Drawing.Size(433, 382)
        TableLayoutPanel17.TabIndex = 0
        '
        'chkAlwaysPixels
        '
        Me.chkAlwaysPixels.Checked = True
        TableLayoutPanel17.SetColumnSpan(Me.chkAlwaysPixels, 2)
        Me.chkAlwaysPixels.DefaultState = True
        Me.chkAlwaysPixels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkAlwaysPixels.ExplicitOffMode = False
        Me.chkAlwaysPixels.Location = New System.Drawing.Point(3, 203)
        Me.chkAlwaysPixels.Name = "chkAlwaysPixels"
        Me.chkAlwaysPixels.Size = New System.Drawing.Size(427, 24)
        Me.chkAlwaysPixels.State = Microsoft.VisualBasic.TriState.True
        Me.chkAlwaysPixels.TabIndex = 31
        Me.chkAlwaysPixels.Text = "[Config_Always_Pixels]"
        '
        'chkWindowsColours
        '
        Me.chkWindowsColours.Checked = True
        TableLayoutPanel17.SetColumnSpan(Me.chkWindowsColours, 2)
        Me.chkWindowsColours.DefaultState = True
        Me.chkWindowsColours.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkWindowsColours.ExplicitOffMode = False
        Me.chkWindowsColours.Location = New System.Drawing.Point(3, 173)
        Me.chkWindowsColours.Name = "chkWindowsColours"
        Me.chkWindowsColours.Size = New System.Drawing.Size(427, 24)
        Me.chkWindowsColours.State = Microsoft.VisualBasic.TriState.True
        Me.chkWindowsColours.TabIndex = 30
        Me.chkWindowsColours.Text = "[Config_Windows_Colours]"
        '
        'chkContextMenu
        '
        Me.chkContextMenu.Checked = True
        TableLayoutPanel17.SetColumnSpan(Me.chkContextMenu, 2)
        Me.chkContextMenu.DefaultState = True
        Me.chkContextMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkContextMenu.ExplicitOffMode = False
        Me.chkContextMenu.Location = New System.Drawing.Point(3, 143)
        Me.chkContextMenu.Name = "chkContextMenu"
        Me.chkContextMenu.Size = New System.Drawing.Size(427, 24)
        Me.chkContextMenu.State = Microsoft.VisualBasic.TriState.True
        Me.chkContextMenu.TabIndex = 29
        Me.chkContextMenu.Text = "[Config_Context_Menus]"
        '
        'chkAdvancedGraphics
        '
        Me.chkAdvancedGraphics.Checked = True
        TableLayoutPanel17.SetColumnSpan(Me.chkAdvancedGraphics, 2)
        Me.chkAdvancedGraphics.DefaultState = True
        Me.chkAdvancedGraphics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkAdvancedGraphics.ExplicitOffMode = False
        Me.chkAdvancedGraphics.Location = New System.Drawing.Point(3, 113)
        Me.chkAdvancedGraphics.Name = "chkAdvancedGraphics"
        Me.chkAdvancedGraphics.Size = New System.Drawing.Size(427, 24)
        Me.chkAdvancedGraphics.State = Microsoft.VisualBasic.TriState.True
        Me.chkAdvancedGraphics.TabIndex = 28
        Me.chkAdvancedGraphics.Text = "[Config_Advanced_Graphics]"
        '
        'chkMovingShadow
        '
        Me.chkMovingShadow.Checked = True
        TableLayoutPanel17.SetColumnSpan(Me.chkMovingShadow, 2)
        Me.chkMovingShadow.DefaultState = True
        Me.chkMovingShadow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkMovingShadow.ExplicitOffMode = False
        Me.chkMovingShadow.Location = New System.Drawing.Point(3, 83)
        Me.chkMovingShadow.Name = "chkMovingShadow"
        Me.chkMovingShadow.Size = New System.Drawing.Size(427, 24)
        Me.chkMovingShadow.State = Microsoft.VisualBasic.TriState.True
        Me.chkMovingShadow.TabIndex = 27
        Me.chkMovingShadow.Text = "[Config_Moving_Shadow]"
        '
        'chkShapeResize
        '
        Me.chkShapeResize.Checked = True
        TableLayoutPanel17.SetColumnSpan(Me.chkShapeResize, 2)
        Me.chkShapeResize.DefaultState = True
        Me.chkShapeResize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkShapeResize.ExplicitOffMode = False
        Me.chkShapeResize.Location = New System.Drawing.Point(3, 53)
        Me.chkShapeResize.Name = "chkShapeResize"
        Me.chkShapeResize.Size = New System.Drawing.Size(427, 24)
        Me.chkShapeResize.State = Microsoft.VisualBasic.TriState.True
        Me.chkShapeResize.TabIndex = 26
        Me.chkShapeResize.Tag = ""
        Me.chkShapeResize.Text = "[Config_Shape_Resize]"
        '
        'chkSelectorAfterCreate
        '
        Me.chkSelectorAfterCreate.Checked = True
        TableLayoutPanel17.SetColumnSpan(Me.chkSelectorAfterCreate, 2)
        Me.chkSelectorAfterCreate.DefaultState = True
        Me.chkSelectorAfterCreate.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkSelectorAfterCreate.ExplicitOffMode = False
        Me.chkSelectorAfterCreate.Location = New System.Drawing.Point(3, 23)
        Me.chkSelectorAfterCreate.Name = "chkSelectorAfterCreate"
        Me.chkSelectorAfterCreate.Size = New System.Drawing.Size(427, 24)
        Me.chkSelectorAfterCreate.State = Microsoft.VisualBasic.TriState.True
        Me.chkSelectorAfterCreate.TabIndex = 13
        Me.chkSelectorAfterCreate.Tag = ""
        Me.chkSelectorAfterCreate.Text = "[Config_SelectorAfterCreate]"
        '
        'Label8
        '
        Label8.AutoSize = True
        Label8.BackColor = System.Drawing.Color.PowderBlue
        TableLayoutPanel17.SetColumnSpan(Label8, 3)
        Label8.Dock = System.Windows.Forms.DockStyle.Top
        Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label8.Location = New System.Drawing.Point(3, 0)
        Label8.Name = "Label8"
        Label8.Size = New System.Drawing.Size(427, 20)
        Label8.TabIndex = 1
        Label8.Text = "[Config_Editing]"
        '
        'cfgEditing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel17)
        Me.Name = "cfgEditing"
        Me.Size = New System.Drawing.Size(433, 382)
        TableLayoutPanel17.ResumeLayout(False)
        TableLayoutPanel17.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents chkSelectorAfterCreate As Splash.ThreeCheck
    Private WithEvents chkShapeResize As Splash.ThreeCheck
    Private WithEvents chkMovingShadow As Splash.ThreeCheck
    Private WithEvents chkAdvancedGraphics As Splash.ThreeCheck
    Private WithEvents chkContextMenu As Splash.ThreeCheck
    Private WithEvents chkWindowsColours As Splash.ThreeCheck
    Private WithEvents chkAlwaysPixels As Splash.ThreeCheck
End Class
