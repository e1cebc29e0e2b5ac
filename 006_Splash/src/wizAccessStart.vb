''' <summary>
''' First page of the access wizard: explains it. It is always followed by wizAccessMethod.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessStart
    Inherits System.Windows.Forms.UserControl
    Implements IWizardPage

    Private m_objState As WizardAccessState
    Private ReadOnly lblInfo As Label

    Public Sub New()
        lblInfo = New Label With {.Dock = DockStyle.Fill, .Text = "[Wizard_Access_Start_Info]"}
        Controls.Add(lblInfo)
    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        If TypeOf objExistingNext Is wizAccessMethod Then Return objExistingNext
        Return New wizAccessMethod
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = CType(objState, WizardAccessState)
        ' A new user is told the settings are for them; otherwise they change the current user's
        lblInfo.Text = Strings.Item(If(m_objState.NewUser, "Wizard_Access_Start_NewUser", "Wizard_Access_Start_Info"), False)
        objState.PageTitle = Strings.Item("Wizard_Access", False)
        objState.Image = My.Resources.AM.Wizard_Access_Start
        objState.ProgressValue = 0
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
    End Sub

    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

End Class
