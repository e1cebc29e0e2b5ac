''' <summary>
''' Settings page for using both the keyboard and a pointer: the keyboard settings, followed by the
''' pointer pages.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessBoth
    Inherits System.Windows.Forms.UserControl
    Implements IWizardPage

    ''' <summary>
    ''' Set only by Display, by casting the shared wizard state; Commit reads its Config, so Display
    ''' must have run on this page before Commit is called.
    ''' </summary>
    Private m_objState As WizardAccessState
    Private ReadOnly chkStepButton As WrappingCheckBox

    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3}
        tbl.Controls.Add(New Label With {.Text = "[Wizard_Access_Keyboard_Info2]", .AutoSize = True, .Dock = DockStyle.Fill, .Margin = New Padding(3, 3, 3, 12)}, 0, 0)
        chkStepButton = New WrappingCheckBox With {.Text = "[Config_Show_MouseStepButton]", .AutoSize = True, .Dock = DockStyle.Fill, .CheckAlign = ContentAlignment.TopLeft}
        tbl.Controls.Add(chkStepButton, 0, 1)
        Controls.Add(tbl)
    End Sub

    ''' <summary>
    ''' A ticked box stores True; an unticked one removes the value instead of storing False, so the
    ''' setting is left unset in this configuration.
    ''' </summary>
    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        If chkStepButton.Checked Then
            m_objState.Config.Write(Config.Show_MouseStepButton, True)
        Else
            m_objState.Config.RemoveValue(Config.Show_MouseStepButton)
        End If
        ' Returning the existing pointer page instead of a new one keeps that same instance, and
        ' whatever it holds, when the user goes back and forward again.
        If TypeOf objExistingNext Is wizAccessPointer Then Return objExistingNext
        Return New wizAccessPointer
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = CType(objState, WizardAccessState)
        ' Only an explicit True ticks the box: a stored False and an unset value both show
        ' unticked.
        chkStepButton.Checked = (m_objState.Config.ReadBoolean(Config.Show_MouseStepButton) = TriState.True)
        objState.PageTitle = Strings.Item("Config_Access_Method_Both", False) & " " & Strings.Item("Wizard_Access_MethodSettings", False)
        objState.Image = My.Resources.AM.Access_Both_160
        ' Progress step 2, where wizAccessStart sets 0.
        objState.ProgressValue = 2
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
    End Sub

    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

End Class
