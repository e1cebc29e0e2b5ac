''' <summary>
''' Hosts a wizard: shows the pages of a WizardState one after another, with Back, Next/Finish and
''' Cancel, and the state's title, image, explanation and progress.
''' </summary>
Public Class frmWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that Changed, NextRequested and PreviousRequested reach the handlers
    ''' below once New assigns it.
    ''' </summary>
    Private WithEvents m_objState As WizardState
    Private m_objPage As IWizardPage
    ''' <summary>
    ''' Pages before the current one, most recent last
    ''' </summary>
    Private ReadOnly m_colHistory As New List(Of IWizardPage)
    ''' <summary>
    ''' The page that followed each page last time, handed back to its Commit for reuse
    ''' </summary>
    Private ReadOnly m_colNext As New Dictionary(Of IWizardPage, IWizardPage)
    ''' <summary>
    ''' The step number shown, one more than the pages in history.
    ''' </summary>
    Private m_intStep As Integer

    ''' <summary>
    ''' Counts the wizards currently open, so IsDisplayed stays right even when one wizard opens
    ''' another.
    ''' </summary>
    Private Shared g_intOpen As Integer = 0

    Private WithEvents btnBack As Button
    Private WithEvents btnNext As Button
    Private WithEvents btnCancel As Button
    Private pnlPage As Panel
    Private picImage As PictureBox
    Private lblExplain As Label
    Private lblPageTitle As Label
    Private lblStep As Label
    Private prgProgress As ProgressBar
    Private ttMain As ToolTip

    ''' <summary>
    ''' Runs the wizard modally; OK once the last page has been committed and the state finished
    ''' </summary>
    Public Shared Function Display(ByVal objState As WizardState) As DialogResult
        g_intOpen += 1
        Try
            Using frm As New frmWizard(objState)
                Return frm.ShowDialog()
            End Using
        Finally
            ' The Finally block decrements the count and disposes the state whether the dialog
            ' ends with OK, Cancel or an exception.
            g_intOpen -= 1
            objState.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' True while any wizard is showing
    ''' </summary>
    Public Shared ReadOnly Property IsDisplayed As Boolean
        Get
            Return g_intOpen > 0
        End Get
    End Property

    Private Sub New(ByVal objState As WizardState)
        InitializeComponent()
        Strings.Translate(Me, ttMain)
        ' The state must be assigned before ShowPage, which reads and writes it.
        m_objState = objState
        ShowPage(objState.GetInitialPage)
    End Sub

    Private Sub InitializeComponent()
        ttMain = New ToolTip
        btnBack = New Button With {.Text = "[Wizard_Back]", .AutoSize = True, .MinimumSize = New Size(90, 28)}
        btnNext = New Button With {.Text = "[Wizard_Next]", .AutoSize = True, .MinimumSize = New Size(90, 28)}
        btnCancel = New Button With {.Text = "[Cancel]", .AutoSize = True, .MinimumSize = New Size(90, 28), .DialogResult = DialogResult.Cancel}
        lblStep = New Label With {.AutoSize = True, .Anchor = AnchorStyles.Left, .Margin = New Padding(3, 8, 3, 3)}
        prgProgress = New ProgressBar With {.Width = 160, .Height = 16, .Anchor = AnchorStyles.Left, .Margin = New Padding(3, 8, 3, 3), .Visible = False}
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Padding = New Padding(6)}
        pnlButtons.Controls.AddRange(New Control() {btnCancel, btnNext, btnBack, prgProgress, lblStep})
        picImage = New PictureBox With {.Dock = DockStyle.Top, .Height = 180, .SizeMode = PictureBoxSizeMode.Zoom}
        lblExplain = New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(6)}
        Dim pnlSide As New Panel With {.Dock = DockStyle.Left, .Width = 200, .BackColor = Color.White}
        pnlSide.Controls.Add(lblExplain)
        pnlSide.Controls.Add(picImage)
        lblPageTitle = New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Height = 36, .Font = New Font(Font.FontFamily, 12, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(8, 0, 0, 0)}
        pnlPage = New Panel With {.Dock = DockStyle.Fill, .Padding = New Padding(8)}
        Controls.Add(pnlPage)
        Controls.Add(lblPageTitle)
        Controls.Add(pnlSide)
        Controls.Add(pnlButtons)
        AcceptButton = btnNext
        CancelButton = btnCancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(760, 520)
    End Sub

#Region "Pages"
    ''' <summary>
    ''' Replaces the page shown. Pages see VisibleChanged as they are shown and hidden.
    ''' </summary>
    Private Sub ShowPage(ByVal objPage As IWizardPage)
        For Each ctrOld As Control In pnlPage.Controls
            ctrOld.Visible = False
        Next
        ' Controls.Clear only removes controls without disposing them, so earlier pages stay alive
        ' for Back and are disposed in FormClosed.
        pnlPage.Controls.Clear()
        m_objPage = objPage
        Dim ctr As Control = CType(objPage, Control)
        ' The page stays hidden while it is set up and filled, so it receives VisibleChanged to
        ' True only once it is ready.
        ctr.Visible = False
        ctr.Dock = DockStyle.Fill
        pnlPage.Controls.Add(ctr)
        Strings.Translate(ctr, ttMain)
        ' Reset before Display, so a page that must block Next has to set CanContinue to False
        ' itself.
        m_objState.CanContinue = True
        objPage.Display(m_objState)
        ' For example, with two pages in history this page is step 3.
        m_intStep = m_colHistory.Count + 1
        UpdateDisplay()
        ctr.Visible = True
        ctr.Select()
    End Sub

    Private Sub UpdateDisplay()
        Text = m_objState.Title
        lblPageTitle.Text = m_objState.PageTitle
        lblPageTitle.Visible = m_objState.PageTitle <> ""
        picImage.Image = m_objState.Image
        lblExplain.Text = m_objState.Explain
        prgProgress.Visible = m_objState.ProgressMaximum > 0
        If prgProgress.Visible Then
            prgProgress.Maximum = m_objState.ProgressMaximum
            ' Value is clamped because a ProgressBar throws outside 0 to Maximum; with a maximum
            ' of 10, a value of 12 shows as 10 and -1 shows as 0.
            prgProgress.Value = Math.Max(0, Math.Min(m_objState.ProgressMaximum, m_objState.ProgressValue))
        End If
        lblStep.Visible = m_objState.ShowStepCount
        lblStep.Text = Strings.Item("Wizard_Step", False).Replace("%0", m_intStep.ToString)
        btnBack.Enabled = m_colHistory.Count > 0
        btnNext.Enabled = m_objState.CanContinue
        btnNext.Text = Strings.Item(If(m_objPage IsNot Nothing AndAlso m_objPage.IsLast, "Wizard_Finish", "Wizard_Next"), False)
    End Sub

    Private Sub m_objState_Changed() Handles m_objState.Changed
        ' Changes raised before the first page is assigned are ignored.
        If m_objPage IsNot Nothing Then UpdateDisplay()
    End Sub

    Private Sub m_objState_NextRequested() Handles m_objState.NextRequested
        ' Deferred, so the page that asked finishes its own handler first
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf MoveNext)) Else MoveNext()
    End Sub

    Private Sub m_objState_PreviousRequested() Handles m_objState.PreviousRequested
        ' The same deferral as Next; before the window handle exists, BeginInvoke cannot be used,
        ' so the move runs at once.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf MoveBack)) Else MoveBack()
    End Sub

    ''' <summary>
    ''' Commits the current page and shows the next, or finishes after the last page
    ''' </summary>
    Private Sub MoveNext()
        If Not m_objState.CanContinue OrElse m_objPage Is Nothing Then Exit Sub
        Dim objExistingNext As IWizardPage = Nothing
        ' If the user went Back from here earlier, this holds the page that followed, so Commit
        ' can return it with its entries kept.
        m_colNext.TryGetValue(m_objPage, objExistingNext)
        ' Reset before Commit so only the page being committed can ask to be left out of the
        ' history.
        m_objState.ReplaceCurrentOnCommit = False
        Dim objNext As IWizardPage
        Try
            objNext = m_objPage.Commit(objExistingNext)
        Catch ex As UserException
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' A UserException keeps the wizard on this page; any other exception is not caught
            ' here.
            Exit Sub
        End Try
        ' Either the page says it is last or Commit returns no next page, and both end the wizard.
        If m_objPage.IsLast OrElse objNext Is Nothing Then
            Finish()
            Exit Sub
        End If
        m_objPage.Hiding()
        ' A replaced page is not added to history, so Back skips over it to the page before.
        If m_objState.ReplaceCurrentOnCommit Then
            m_objState.ReplaceCurrentOnCommit = False
        Else
            m_colNext(m_objPage) = objNext
            m_colHistory.Add(m_objPage)
        End If
        ShowPage(objNext)
    End Sub

    Private Sub MoveBack()
        If m_colHistory.Count = 0 Then Exit Sub
        m_objPage.Hiding()
        Dim objPrevious As IWizardPage = m_colHistory(m_colHistory.Count - 1)
        m_colHistory.RemoveAt(m_colHistory.Count - 1)
        ' Recording the page being left lets a later Next hand it back to Commit, e.g. A to B,
        ' Back, then Next offers B to A again.
        m_colNext(objPrevious) = m_objPage
        ShowPage(objPrevious)
    End Sub

    Private Sub Finish()
        Try
            ' If finishing fails with a UserException, the wizard stays open on the last page and
            ' the page is not told it is hiding.
            m_objState.OnFinish()
        Catch ex As UserException
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        m_objPage.Hiding()
        ' Setting DialogResult closes the modal form, so Display returns OK.
        DialogResult = DialogResult.OK
    End Sub
#End Region

#Region "Buttons"
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        MoveNext()
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        MoveBack()
    End Sub

    Private Sub frmWizard_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' On OK, Finish has already called Hiding, so it is called here only for Cancel or any
        ' other close.
        If DialogResult <> DialogResult.OK AndAlso m_objPage IsNot Nothing Then m_objPage.Hiding()
        ' Every page created during the run is disposed with the wizard
        Dim colPages As New HashSet(Of IWizardPage)(m_colHistory)
        colPages.UnionWith(m_colNext.Values)
        If m_objPage IsNot Nothing Then colPages.Add(m_objPage)
        For Each objPage As IWizardPage In colPages
            CType(objPage, Control).Dispose()
        Next
    End Sub
#End Region

End Class
