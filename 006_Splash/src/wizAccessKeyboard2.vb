''' <summary>
''' Second keyboard-method settings page. Display shows the separate-cursors option from the shared
''' config. Commit stores it and always continues to wizAccessVI. Display must run before Commit,
''' because it is what assigns m_objState.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessKeyboard2
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        If Me.chkSplitCursors.Checked Then
            m_objState.Config.Write("Separate_Cursors", True)
        Else
            ' Clearing the box deletes the key instead of storing False, leaving the setting
            ' unset.
            m_objState.Config.RemoveValue("Separate_Cursors")
        End If
        ' An existing wizAccessVI queued next is kept; any other page type is replaced by a new
        ' one.
        If TypeOf objExistingNext Is wizAccessVI Then
            Return objExistingNext
        Else
            Return New wizAccessVI
        End If
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = objState

        ' The checkbox is ticked only when the stored value reads as TriState.True.
        Me.chkSplitCursors.Checked = (m_objState.Config.ReadBoolean("Separate_Cursors") = TriState.True)
        objState.PageTitle = Strings.Item("Config_Access_Method_Keyboard") & " " & Strings.Item("Wizard_Access_MethodSettings")
        objState.Image = My.Resources.AM.Wizard_Access_SplitCursors_160
        objState.ProgressValue = 4
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
    End Sub


    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

End Class
