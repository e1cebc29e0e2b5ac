''' <summary>
''' Configure whether or not to use speech.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessSpeech
    Implements IWizardPage

    ''' <summary>
    ''' Set only by Display; Commit dereferences it, so Display must have run first.
    ''' </summary>
    Private m_objState As WizardAccessState

    ''' <summary>
    ''' Commit the configuration changes.
    ''' </summary>
    ''' <param name="objExistingNext">The next page that is in the list: used to decide whether to add a next page at all</param>
    ''' <returns>The next wizard page in the sequence.</returns>
    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        If chkSpeech.Checked Then
            m_objState.Config.Write("Use_Speech", True)
            m_objState.Config.Write("Speak_Selected", True)
            m_objState.Config.Write("Describe_Right_Click", True)
        Else
            ' Only Use_Speech is turned off here; Speak_Selected and Describe_Right_Click keep
            ' whatever values they already had.
            m_objState.Config.Write("Use_Speech", False)
        End If

        If chkColours.Checked Then
            m_objState.Config.Write("VI_ReplaceBackground", True)
            m_objState.Config.Write("VI_ChangeText", True)
            m_objState.Config.Write("VI_Background", Config.VI_Background_Default)
            m_objState.Config.Write("VI_TextColour", Config.VI_Text_Default)
        Else
            ' Unticking removes all four values rather than writing False, so any colours
            ' chosen earlier are dropped as well.
            m_objState.Config.RemoveValue("VI_ReplaceBackground")
            m_objState.Config.RemoveValue("VI_ChangeText")
            m_objState.Config.RemoveValue("VI_Background")
            m_objState.Config.RemoveValue("VI_TextColour")
        End If

        'Go to the final page.
        If TypeOf objExistingNext Is wizAccessComplete Then
            ' Reuse the existing completion page instead of adding another instance after this
            ' one.
            Return objExistingNext
        Else
            Return New wizAccessComplete
        End If
    End Function

    ''' <summary>
    ''' Get the page ready for display to the user.
    ''' </summary>
    ''' <param name="objState">The state object for the wizard</param>
    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = DirectCast(objState, WizardAccessState)

        chkSpeech.Checked = (m_objState.Config.ReadBoolean("Use_Speech") = TriState.True)
        ' Either flag alone ticks the box, and committing with it ticked then writes all four
        ' colour values.
        chkColours.Checked = (m_objState.Config.ReadBoolean("VI_ChangeText") = TriState.True) OrElse (m_objState.Config.ReadBoolean("VI_ReplaceBackground") = TriState.True)

        objState.ProgressValue = 7
        objState.Image = My.Resources.AM.Wizard_Access_VI
    End Sub

    ''' <summary>
    ''' The page is about to be hidden.
    ''' </summary>
    Public Sub Hiding() Implements IWizardPage.Hiding

    End Sub

    ''' <summary>
    ''' Whether this is the last page in the wizard.
    ''' </summary>
    ''' <value>Whether this is the last page in the wizard.</value>
    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Create a new instance of the <see cref="wizAccessSpeech"/> class.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
