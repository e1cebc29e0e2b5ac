''' <summary>
''' Keyboard-method settings page. Display loads the mouse step-button option from the shared config
''' into the checkbox. Commit writes it back and always continues to wizAccessKeyboard2. m_objState
''' is set only in Display, so Display must run before Commit.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessKeyboard
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        If Me.chkStepButton.Checked Then
            m_objState.Config.Write("Show_MouseStepButton", True)
        Else
            ' Unchecking removes the key rather than writing False, so the option returns to its
            ' unset state.
            m_objState.Config.RemoveValue("Show_MouseStepButton")
        End If
        ' The page already queued next is reused when it has the right type; a new one is built
        ' only when the path has changed.
        If TypeOf objExistingNext Is wizAccessKeyboard2 Then
            Return objExistingNext
        Else
            Return New wizAccessKeyboard2
        End If
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = objState

        ' Only an explicit TriState.True ticks the box; False and unset both leave it clear.
        Me.chkStepButton.Checked = (m_objState.Config.ReadBoolean("Show_MouseStepButton") = TriState.True)
        objState.PageTitle = Strings.Item("Config_Access_Method_Keyboard") & " " & Strings.Item("Wizard_Access_MethodSettings")
        objState.Image = My.Resources.AM.Access_Keyboard_160
        objState.ProgressValue = 3
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
    End Sub


    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

End Class
