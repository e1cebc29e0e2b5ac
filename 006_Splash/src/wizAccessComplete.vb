''' <summary>
''' Final page of the access-setup wizard. Display stores the shared state and sets the title, image
''' and progress value 8. Commit applies the final settings adjustments, notifies the engine and
''' returns Nothing; IsLast reports True, so no further page is offered.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessComplete
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        ' When the stored button size is at least the large size, seven toolbar verbs plus the
        ' measurement-info and prompt options are written as False; smaller sizes leave them
        ' untouched.
        If m_objState.Config.ReadInteger("Toolbar_Button_Size") >= Config.Toolbar_ButtonSize_Large Then
            For Each eVerb As frmMain.Verbs In New frmMain.Verbs() {frmMain.Verbs.Redo, frmMain.Verbs.Open, frmMain.Verbs.Zoom100, frmMain.Verbs.ZoomIn, frmMain.Verbs.ZoomOut, frmMain.Verbs.ZoomPage, frmMain.Verbs.EditPaper}
                m_objState.Config.Write(Config.ToolbarIncludeKey(eVerb), False)
            Next
            m_objState.Config.Write("Show_InfoMeasurement", False)
            m_objState.Config.Write("Show_Prompts", False)
        End If
        ' Runs after every write above, so the engine is told of the settings only once they are
        ' final.
        Engine.OnSettingsChanged()
        Return Nothing
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = objState
        objState.PageTitle = Strings.Item("Wizard_Complete")
        objState.Image = My.Resources.AM.Wizard_Complete
        objState.ProgressValue = 8
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding

    End Sub

    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return True
        End Get
    End Property

End Class
