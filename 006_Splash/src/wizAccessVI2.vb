''' <summary>
''' Second visual-impairment page, opened from wizAccessVI, that chooses between huge and larger
''' toolbar buttons. Display ticks the box only when the stored Toolbar_Button_Size equals the huge
''' value, and an unset key reads as 0. Commit writes the chosen size and moves on to
''' wizAccessSpeech, reusing an existing instance of that page.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessVI2
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit

        ' Either choice writes a size, so leaving the box clear stores Larger rather than removing
        ' the key.
        m_objState.Config.Write("Toolbar_Button_Size", If(chkHugeButtons.Checked, Config.Toolbar_ButtonSize_Huge, Config.Toolbar_ButtonSize_Larger))

        If TypeOf objExistingNext Is wizAccessSpeech Then Return objExistingNext

        Return New wizAccessSpeech
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = objState

        chkHugeButtons.Checked = m_objState.Config.ReadInteger("Toolbar_Button_Size", 0) = Config.Toolbar_ButtonSize_Huge
        objState.ProgressValue = 6
        objState.Image = My.Resources.AM.Wizard_Access_VI
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding

    End Sub

    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            IsLast = False
        End Get
    End Property
End Class
