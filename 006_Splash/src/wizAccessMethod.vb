''' <summary>
''' First page of the access wizard, where the user picks an access method. Its choice decides which
''' settings page comes next: pointer, keyboard, both or eyegaze. The panel's selected index is
''' stored as "Access_Method" and also cast straight to Config.AccessMethods. The UserSelected
''' handler keeps the explanation labels and the shared CanContinue flag in step with the selection.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessMethod
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Sub New()
        InitializeComponent()

        ' One panel item is added per enum value in GetValues order, with text and image keys
        ' built from the value's name, for example "Config_Access_Method_Keyboard" and
        ' "Access_Keyboard".
        For Each eMethod As Config.AccessMethods In [Enum].GetValues(GetType(Config.AccessMethods))
            Me.pnlSelection.AddWithImage(Strings.Item("Config_Access_Method_" & eMethod.ToString), GUIUtilities.RM.GetObject("Access_" & eMethod.ToString))
        Next
    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        Dim objWriter As IWizardPage

        ' The raw panel index is saved, not a method name, so item order must keep matching the
        ' enum values.
        m_objState.Config.Write("Access_Method", Me.pnlSelection.SelectedIndex)
        ' Saved key shortcuts are discarded whenever a method other than Pointer is chosen.
        If Me.Selected <> Config.AccessMethods.Pointer Then
            m_objState.Config.RemoveValue("KeyShortcuts")
        End If

        Select Case Me.Selected
            Case Config.AccessMethods.Pointer
                If TypeOf objExistingNext Is wizAccessPointer Then
                    objWriter = objExistingNext
                Else
                    objWriter = New wizAccessPointer
                End If

            Case Config.AccessMethods.Keyboard
                If TypeOf objExistingNext Is wizAccessKeyboard Then
                    objWriter = objExistingNext
                Else
                    objWriter = New wizAccessKeyboard
                End If

            Case Config.AccessMethods.Both
                If TypeOf objExistingNext Is wizAccessBoth Then
                    objWriter = objExistingNext
                Else
                    objWriter = New wizAccessBoth
                End If

            Case Config.AccessMethods.Eyegaze
                If TypeOf objExistingNext Is wizAccessEyegaze Then
                    objWriter = objExistingNext
                Else
                    objWriter = New wizAccessEyegaze
                End If

            ' Any index outside the four named methods, such as -1 with nothing selected, falls
            ' through to a new pointer page.
            Case Else
                objWriter = New wizAccessPointer

        End Select

        Return objWriter
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = objState

        objState.Image = My.Resources.AM.Wizard_Access_Start

        ' The index is restored from config before the handler runs, so the labels describe the
        ' saved method.
        Me.pnlSelection.SelectedIndex = m_objState.Config.ReadInteger("Access_Method")
        ' The handler is called directly to refresh the labels and CanContinue for the loaded
        ' selection. It writes m_objState, which is why m_objState is assigned first.
        pnlSelection_UserSelected(pnlSelection, Nothing)
        objState.PageTitle = Strings.Item("Wizard_Access_Method")
        objState.ProgressValue = 1
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
    End Sub

    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property Selected() As Config.AccessMethods
        Get
            ' The index is converted without range checks, so -1 yields a negative enum value,
            ' which the handler tests for.
            Return CType(Me.pnlSelection.SelectedIndex, Config.AccessMethods)
        End Get
    End Property

    Private Sub pnlSelection_UserSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlSelection.UserSelected
        ' A valid choice shows its title and the explanation keyed by the enum name (for Eyegaze,
        ' "Wizard_Access_Info_Eyegaze") and enables Continue. Otherwise a prompt is shown and
        ' Continue stays disabled.
        If Me.Selected >= 0 Then
            Me.lblExplainTitle.Text = Strings.Item("Wizard_Access_Method_Selected") & vbNewLine & Strings.Item("Config_Access_Method_" & Me.Selected.ToString)
            Me.lblExplain.Text = Strings.Item("Wizard_Access_Info_" & Me.Selected.ToString)
            m_objState.CanContinue = pnlSelection.SelectedIndex >= 0
            Me.lblExplain.Visible = True
        Else
            Me.lblExplainTitle.Text = Strings.Item("Wizard_Access_Method_Select")
            Me.lblExplain.Visible = False
            m_objState.CanContinue = False
        End If
    End Sub

End Class
