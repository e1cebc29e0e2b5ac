''' <summary>
''' Wizard page that applies the settings used for eye-gaze access.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessEyegaze
    Implements IWizardPage

    ''' <summary>
    ''' Set only by Display; Commit dereferences it, so Display must run first or Commit fails
    ''' on Nothing.
    ''' </summary>
    Private m_objState As WizardAccessState

    ''' <summary>
    ''' Commit the configuration changes.
    ''' </summary>
    ''' <param name="objExistingNext">The next page that is in the list: used to decide whether to add a next page at all</param>
    ''' <returns>The next wizard page in the sequence.</returns>
    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        ' These four values are written on every commit whatever was stored before; the page
        ' has no controls to change them.
        m_objState.Config.Write("Toolbar_Button_Size", Config.Toolbar_ButtonSize_Large)
        m_objState.Config.Write("Shape_Resize", False)
        m_objState.Config.Write("Tooltips", False)
        m_objState.Config.Write("Angle_45", True)

        'Go to choose Visual options.
        If TypeOf objExistingNext Is wizAccessVI Then
            ' Returning the page already in the list keeps that instance and its state,
            ' instead of adding a new page after this one.
            Return objExistingNext
        Else
            Return New wizAccessVI
        End If
    End Function

    ''' <summary>
    ''' Get the page ready for display to the user.
    ''' </summary>
    ''' <param name="objState">The state object for the wizard</param>
    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        ' Throws InvalidCastException if the wizard passes any state other than
        ' WizardAccessState.
        m_objState = DirectCast(objState, WizardAccessState)

        objState.Image = My.Resources.AM.Access_Eyegaze_160
        objState.PageTitle = Strings.Item("Config_Access_Method_Eyegaze", False) & " " & Strings.Item("Wizard_Access_MethodSettings", False)
        objState.ProgressValue = 3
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
    ''' Create a new instance of the <see cref="wizAccessEyegaze"/> class.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
