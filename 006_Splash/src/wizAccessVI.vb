''' <summary>
''' Wizard page that asks whether visual-impairment adjustments should be applied, and records the
''' answer in the shared configuration. Display takes the wizard state, preselects Yes when
''' Selection_Bounds or VI_ReplaceBackground is already on, and enables Continue once a choice is
''' made. Commit writes or removes a fixed set of display keys and picks the next page. After Yes
''' that is wizAccessVI2 unless the access method is Eyegaze; otherwise it is wizAccessComplete.
''' </summary>
<System.ComponentModel.ToolboxItem(False)> _
Public Class wizAccessVI
    Implements IWizardPage

    Private m_objState As WizardAccessState

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' An existing next page of the wanted type is returned as is, so going back and forward keeps
    ''' that page's instance instead of rebuilding it.
    ''' </summary>
    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit

        If rdoYes.Checked = True Then
            m_objState.Config.Write("Moving_Shadow", False)
            m_objState.Config.Write("Selection_Bounds", True)
            m_objState.Config.Write("Measure_Large_Text", True)
            m_objState.Config.Write("Show_InfoMeasurement", False)
            m_objState.Config.Write("Show_PageList", False)
            ' Access_Method defaults to Both when unset, so only an explicit Eyegaze value skips
            ' the resize, tooltip and tool-size keys and sends Yes straight to the completion
            ' page.
            If m_objState.Config.ReadInteger("Access_Method", Config.AccessMethods.Both) <> Config.AccessMethods.Eyegaze Then
                m_objState.Config.Write("Shape_Resize", False)
                m_objState.Config.Write("Tooltips", False)
                m_objState.Config.RemoveValue("Smaller_Tools")
                If TypeOf objExistingNext Is wizAccessVI2 Then Return objExistingNext

                Return New wizAccessVI2
            Else
                ' No resizer tool for Scanning
            End If
        Else
            ' Removing the keys rather than writing False lets each setting fall back to its
            ' default when it is next read.
            m_objState.Config.RemoveValue("Moving_Shadow")
            m_objState.Config.RemoveValue("Selection_Bounds")
            m_objState.Config.RemoveValue("Measure_Large_Text")
            m_objState.Config.RemoveValue("Show_InfoMeasurement")
            m_objState.Config.RemoveValue("Show_PageList")
            If m_objState.Config.ReadInteger("Access_Method", Config.AccessMethods.Both) <> Config.AccessMethods.Eyegaze Then
                m_objState.Config.RemoveValue("Shape_Resize")
                m_objState.Config.RemoveValue("Tooltips")
            Else
                ' No resizer tool for Scanning
            End If
        End If

        If TypeOf objExistingNext Is wizAccessComplete Then Return objExistingNext

        Return New wizAccessComplete

    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = objState

        objState.Image = My.Resources.AM.Wizard_Access_VI
        objState.PageTitle = Strings.Item("Wizard_Access_VI_Title", False)

        ' Only rdoYes is set here; rdoNo keeps whatever state it already has.
        rdoYes.Checked = m_objState.Config.ReadBoolean("Selection_Bounds") = TriState.True OrElse m_objState.Config.ReadBoolean("VI_ReplaceBackground") = TriState.True

        objState.ProgressValue = 5

        m_objState.CanContinue = rdoYes.Checked Or rdoNo.Checked

    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding

    End Sub

    Public ReadOnly Property IsLast() As Boolean Implements IWizardPage.IsLast
        Get
            IsLast = False
        End Get
    End Property

    Private Sub rdoYes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoYes.CheckedChanged
        tblMain.SuspendLayout()
        ' bullet4 and its label are only ever hidden here, never shown again.
        If m_objState.Config.ReadInteger("Access_Method", Config.AccessMethods.Both) = Config.AccessMethods.Eyegaze Then
            bullet4.Visible = False
            lblInfo4.Visible = False
        End If

        tblMain.ResumeLayout()

    End Sub
    Private Sub rdoEither_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoNo.CheckedChanged, rdoYes.CheckedChanged

        ' Skips the update until Display has supplied the state.
        If Not m_objState Is Nothing Then
            m_objState.CanContinue = rdoYes.Checked Or rdoNo.Checked

        End If
    End Sub
End Class
