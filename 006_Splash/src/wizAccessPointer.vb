''' <summary>
''' Wizard page that lets the user turn off drag placement and then leads to the second pointer
''' page. Display stores the shared state, fills the checkbox from the config and sets the image,
''' title and progress. Commit writes through that stored state, so Display must run before it.
''' Commit reuses an existing next page of the right type.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessPointer
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage _
        Implements IWizardPage.Commit

        ' Only the disabled case is stored; unchecking removes the key, so no explicit value
        ' remains.
        If chkNoDrag.Checked Then
            m_objState.Config.Write("Allow_Drag_Placement", False)
        Else
            m_objState.Config.RemoveValue("Allow_Drag_Placement")
        End If

        ' Reusing the existing page keeps it when the user moves back and forward, instead of
        ' building a new one each time.
        If TypeOf (objExistingNext) Is wizAccessPointer2 Then
            Return objExistingNext
        Else
            Return New wizAccessPointer2
        End If

    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display

        m_objState = CType(objState, WizardAccessState)

        ' Checked only when the stored value reads as TriState.False; any other result leaves the
        ' box unchecked.
        chkNoDrag.Checked = (m_objState.Config.ReadBoolean("Allow_Drag_Placement") = TriState.False)

        ' The info label and its bullet show only when the access method is exactly Pointer.
        lblInfo.Visible = (m_objState.Config.ReadInteger("Access_Method", Nothing) = Config.AccessMethods.Pointer)
        bullet1.Visible = (m_objState.Config.ReadInteger("Access_Method", Nothing) = Config.AccessMethods.Pointer)

        objState.Image = My.Resources.AM.Access_Pointer_160
        If m_objState.Config.ReadInteger("Access_Method", Nothing) = Config.AccessMethods.Pointer Then
            objState.PageTitle = Strings.Item("Config_Access_Method_Pointer") & " " & Strings.Item("Wizard_Access_MethodSettings")
        Else
            objState.PageTitle = Strings.Item("Wizard_Access_Both_PointerTitle")
        End If

        ' Step 3 of the state's maximum of 8.
        objState.ProgressValue = 3

    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
        'Nop
    End Sub

    ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property
End Class
