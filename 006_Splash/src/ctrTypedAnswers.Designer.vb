<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrTypedAnswers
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
        Me.chkTypingNumbers = New System.Windows.Forms.CheckBox()
        Me.btnTextFlowDown = New System.Windows.Forms.Button()
        Me.btnTextFlowUp = New System.Windows.Forms.Button()
        Me.lnkSetUserText = New System.Windows.Forms.LinkLabel()
        Me.chkTypingShowFlow = New System.Windows.Forms.CheckBox()
        Me.chkTypedAnswers = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'chkTypingNumbers
        '
        Me.chkTypingNumbers.Location = New System.Drawing.Point(0, 72)
        Me.chkTypingNumbers.Name = "chkTypingNumbers"
        Me.chkTypingNumbers.Size = New System.Drawing.Size(184, 22)
        Me.chkTypingNumbers.TabIndex = 11
        Me.chkTypingNumbers.Text = "[Advanced_Typed_Numbers]"
        Me.chkTypingNumbers.UseVisualStyleBackColor = True
        '
        'btnTextFlowDown
        '
        Me.btnTextFlowDown.Image = My.Resources.AM.NumberPadDown_24
        Me.btnTextFlowDown.Location = New System.Drawing.Point(24, 96)
        Me.btnTextFlowDown.Name = "btnTextFlowDown"
        Me.btnTextFlowDown.Size = New System.Drawing.Size(24, 32)
        Me.btnTextFlowDown.TabIndex = 10
        Me.btnTextFlowDown.UseVisualStyleBackColor = True
        '
        'btnTextFlowUp
        '
        Me.btnTextFlowUp.Image = My.Resources.AM.NumberPadUp_24
        Me.btnTextFlowUp.Location = New System.Drawing.Point(0, 96)
        Me.btnTextFlowUp.Name = "btnTextFlowUp"
        Me.btnTextFlowUp.Size = New System.Drawing.Size(24, 32)
        Me.btnTextFlowUp.TabIndex = 9
        Me.btnTextFlowUp.UseVisualStyleBackColor = True
        '
        'lnkSetUserText
        '
        Me.lnkSetUserText.Location = New System.Drawing.Point(48, 96)
        Me.lnkSetUserText.Name = "lnkSetUserText"
        Me.lnkSetUserText.Size = New System.Drawing.Size(136, 40)
        Me.lnkSetUserText.TabIndex = 8
        Me.lnkSetUserText.TabStop = True
        Me.lnkSetUserText.Text = "[Advanced_Typed_SetCurrent]"
        '
        'chkTypingShowFlow
        '
        Me.chkTypingShowFlow.Location = New System.Drawing.Point(0, 40)
        Me.chkTypingShowFlow.Name = "chkTypingShowFlow"
        Me.chkTypingShowFlow.Size = New System.Drawing.Size(184, 32)
        Me.chkTypingShowFlow.TabIndex = 7
        Me.chkTypingShowFlow.Text = "[Advanced_Typed_Show_Flow]"
        Me.chkTypingShowFlow.UseVisualStyleBackColor = True
        '
        'chkTypedAnswers
        '
        Me.chkTypedAnswers.Location = New System.Drawing.Point(0, 0)
        Me.chkTypedAnswers.Name = "chkTypedAnswers"
        Me.chkTypedAnswers.Size = New System.Drawing.Size(184, 44)
        Me.chkTypedAnswers.TabIndex = 6
        Me.chkTypedAnswers.Text = "[Advanced_Typed_Option]"
        Me.chkTypedAnswers.UseVisualStyleBackColor = True
        '
        'ctrTypedAnswers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkTypingNumbers)
        Me.Controls.Add(Me.btnTextFlowDown)
        Me.Controls.Add(Me.btnTextFlowUp)
        Me.Controls.Add(Me.lnkSetUserText)
        Me.Controls.Add(Me.chkTypingShowFlow)
        Me.Controls.Add(Me.chkTypedAnswers)
        Me.MinimumSize = New System.Drawing.Size(184, 139)
        Me.Name = "ctrTypedAnswers"
        Me.Size = New System.Drawing.Size(184, 139)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkTypingNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents btnTextFlowDown As System.Windows.Forms.Button
    Friend WithEvents btnTextFlowUp As System.Windows.Forms.Button
    Friend WithEvents lnkSetUserText As System.Windows.Forms.LinkLabel
    Friend WithEvents chkTypingShowFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chkTypedAnswers As System.Windows.Forms.CheckBox

End Class
