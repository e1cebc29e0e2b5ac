''' <summary>
''' Chooses how a user's buttons are drawn: the action buttons or the buttons that select
''' </summary>
Public Class frmUserButtonStyle
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Which buttons; the value is the index in Config.ButtonStyle
    ''' </summary>
    Public Enum enumButtonStyle
        ActionButtons = 0
        SelectionButtons = 1
    End Enum

    Private ReadOnly m_colRadios As New List(Of RadioButton)

    ''' <summary>
    ''' Sets the style in the config when OK is pressed
    ''' </summary>
    Public Shared Function Display(ByVal objConfig As Config, ByVal eWhich As enumButtonStyle) As DialogResult
        ButtonStyle.EnsureConfigUserDefaultsSet(objConfig)
        Dim objStyle As ButtonStyle = objConfig.ButtonStyle(eWhich)
        Using frm As New frmUserButtonStyle(eWhich, objStyle.ImageType)
            Display = frm.ShowDialog
            If Display = DialogResult.OK Then
                For Each rdo As RadioButton In frm.m_colRadios
                    If rdo.Checked Then objStyle.ImageType = CType(rdo.Tag, ButtonStyle.ImageTypes)
                Next
            End If
        End Using
    End Function

    Private Sub New(ByVal eWhich As enumButtonStyle, ByVal eCurrent As ButtonStyle.ImageTypes)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(8)}
        For Each eType As ButtonStyle.ImageTypes In [Enum].GetValues(GetType(ButtonStyle.ImageTypes))
            Dim rdo As New RadioButton With {.Text = "[Config_ButtonStyle_" & eType.ToString & "]", .Tag = eType, .AutoSize = True, .Checked = (eType = eCurrent)}
            m_colRadios.Add(rdo)
            pnl.Controls.Add(rdo)
        Next
        LayOutDialog(Me, pnl, New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK}, New Size(320, 160), "[Config_ButtonStyle_" & eWhich.ToString & "]")
    End Sub

End Class
