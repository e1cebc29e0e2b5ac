<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizWorksheetStart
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
        Me.lblScreen = New System.Windows.Forms.Label()
        Me.lblA4 = New System.Windows.Forms.Label()
        Me.rdoA4 = New Splash.IconRadio()
        Me.rdoScreen = New Splash.IconRadio()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim Label1 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim Label2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.Controls.Add(Me.lblScreen, 1, 3)
        TableLayoutPanel1.Controls.Add(Label1, 0, 1)
        TableLayoutPanel1.Controls.Add(Me.lblA4, 1, 2)
        TableLayoutPanel1.Controls.Add(Me.rdoA4, 0, 2)
        TableLayoutPanel1.Controls.Add(Me.rdoScreen, 0, 3)
        TableLayoutPanel1.Controls.Add(Label2, 0, 0)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 4
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(568, 421)
        TableLayoutPanel1.TabIndex = 2
        '
        'lblScreen
        '
        Me.lblScreen.Location = New System.Drawing.Point(104, 227)
        Me.lblScreen.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblScreen.Name = "lblScreen"
        Me.lblScreen.Size = New System.Drawing.Size(460, 89)
        Me.lblScreen.TabIndex = 3
        Me.lblScreen.Text = "[Worksheet_Screen]"
        Me.lblScreen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Label1.AutoSize = True
        TableLayoutPanel1.SetColumnSpan(Label1, 2)
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.Location = New System.Drawing.Point(4, 17)
        Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(560, 17)
        Label1.TabIndex = 0
        Label1.Text = "[Worksheet_Size]"
        '
        'lblA4
        '
        Me.lblA4.Location = New System.Drawing.Point(104, 34)
        Me.lblA4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblA4.Name = "lblA4"
        Me.lblA4.Size = New System.Drawing.Size(460, 85)
        Me.lblA4.TabIndex = 2
        Me.lblA4.Text = "[Worksheet_A4]"
        Me.lblA4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoA4
        '
        Me.rdoA4.Blend = Splash.ButtonPanel.BlendDirection.Off
        Me.rdoA4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoA4.Image = My.Resources.AM.WorksheetA4_64
        Me.rdoA4.LargeImage = Nothing
        Me.rdoA4.Location = New System.Drawing.Point(4, 38)
        Me.rdoA4.Margin = New System.Windows.Forms.Padding(4)
        Me.rdoA4.Name = "rdoA4"
        Me.rdoA4.Size = New System.Drawing.Size(92, 89)
        Me.rdoA4.TabIndex = 0
        Me.rdoA4.Text = "IconRadio1"
        '
        'rdoScreen
        '
        Me.rdoScreen.Blend = Splash.ButtonPanel.BlendDirection.Off
        Me.rdoScreen.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoScreen.Image = My.Resources.AM.WorksheetFullScreen_64
        Me.rdoScreen.LargeImage = Nothing
        Me.rdoScreen.Location = New System.Drawing.Point(4, 231)
        Me.rdoScreen.Margin = New System.Windows.Forms.Padding(4)
        Me.rdoScreen.Name = "rdoScreen"
        Me.rdoScreen.Size = New System.Drawing.Size(92, 89)
        Me.rdoScreen.TabIndex = 1
        Me.rdoScreen.Text = "IconRadio2"
        '
        'Label2
        '
        Label2.AutoSize = True
        TableLayoutPanel1.SetColumnSpan(Label2, 2)
        Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Label2.Location = New System.Drawing.Point(3, 0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(562, 17)
        Label2.TabIndex = 4
        Label2.Text = "[WizardWorksheetFull_Intro]"
        '
        'wizWorksheetStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "wizWorksheetStart"
        Me.Size = New System.Drawing.Size(568, 421)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lblScreen As System.Windows.Forms.Label
    Private WithEvents lblA4 As System.Windows.Forms.Label
    Private WithEvents rdoScreen As Splash.IconRadio
    Private WithEvents rdoA4 As Splash.IconRadio

End Class
