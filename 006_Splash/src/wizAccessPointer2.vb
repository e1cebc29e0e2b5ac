''' <summary>
''' Wizard page for the Angle_45 setting and larger toolbar buttons, leading next to wizAccessVI.
''' Display stores the shared state and sets the image, a title chosen by access method, both
''' checkboxes and progress step 4. Commit writes through that stored state, so Display must run
''' first.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessPointer2
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage _
        Implements IWizardPage.Commit

        ' Angle_45 is only ever stored as True; unchecking removes the key.
        If chk45.Checked Then
            m_objState.Config.Write("Angle_45", True)
        Else
            m_objState.Config.RemoveValue("Angle_45")
        End If

        If chkLarge.Checked Then
            ' A size already at or above Toolbar_ButtonSize_Larger is left alone, so checking the
            ' box never shrinks a bigger setting. Only a smaller or absent size is raised to that
            ' value.
            If m_objState.Config.ReadInteger("Toolbar_Button_Size", Nothing) < Config.Toolbar_ButtonSize_Larger Then
                m_objState.Config.Write("Toolbar_Button_Size", Config.Toolbar_ButtonSize_Larger)
            End If
        Else
            ' Unchecking removes the size entirely, even a stored size larger than
            ' Toolbar_ButtonSize_Larger.
            m_objState.Config.RemoveValue("Toolbar_Button_Size")
        End If


        If TypeOf (objExistingNext) Is wizAccessVI Then
            Return objExistingNext
        Else
            Return New wizAccessVI
        End If

    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display

        m_objState = CType(objState, WizardAccessState)

        objState.Image = My.Resources.AM.Access_Pointer_160
        If m_objState.Config.ReadInteger("Access_Method", Nothing) = Config.AccessMethods.Pointer Then
            objState.PageTitle = Strings.Item("Config_Access_Method_Pointer") & " " & Strings.Item("Wizard_Access_MethodSettings")
        Else
            objState.PageTitle = Strings.Item("Wizard_Access_Both_PointerTitle")
        End If
        chk45.Checked = m_objState.Config.ReadBoolean("Angle_45") = TriState.True
        ' Uses the same threshold as Commit: any stored size at or above the larger size counts as
        ' checked.
        chkLarge.Checked = m_objState.Config.ReadInteger("Toolbar_Button_Size", Nothing) >= Config.Toolbar_ButtonSize_Larger

        ' Step 4 of 8, one after the first pointer page.
        objState.ProgressValue = 4

    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
        'Nop
    End Sub

    ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
