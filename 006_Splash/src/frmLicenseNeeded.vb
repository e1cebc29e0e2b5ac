''' <summary>
''' Shown at start when no valid licence is held. The user may paste a licence text; the form closes
''' with OK only once a licence which verifies has been added to the system config.
''' </summary>
Public Class frmLicenseNeeded
    Inherits Form

    Private ReadOnly lblExplain As New Label With {.Dock = DockStyle.Top, .Height = 60}
    Private ReadOnly txtLicence As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly lblError As New Label With {.Dock = DockStyle.Bottom, .Height = 40, .ForeColor = Color.DarkRed}
    Private ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
    ''' <summary>
    ''' Quit closes the form with Cancel, both through its DialogResult and as CancelButton. btnOK
    ''' has no DialogResult, so pressing it only runs btnOK_Click.
    ''' </summary>
    Private ReadOnly btnQuit As New Button With {.AutoSize = True, .DialogResult = DialogResult.Cancel}
    Private ReadOnly btnOK As New Button With {.AutoSize = True}

    Public Sub New()
        Text = Strings.Item("License_Needed_Title", False)
        lblExplain.Text = Strings.Item("License_Needed", False)
        btnOK.Text = Strings.Item("License_Enter", False)
        btnQuit.Text = Strings.Item("Quit", False)
        ClientSize = New Size(520, 260)
        StartPosition = FormStartPosition.CenterScreen
        pnlButtons.Controls.AddRange(New Control() {btnQuit, btnOK})
        Controls.AddRange(New Control() {txtLicence, lblError, pnlButtons, lblExplain})
        AcceptButton = btnOK
        CancelButton = btnQuit
        AddHandler btnOK.Click, AddressOf btnOK_Click
    End Sub

    ''' <summary>
    ''' An invalid licence shows its error and leaves the form open for another attempt. A valid one
    ''' is stored in the system config and saved, logged, and reported to Engine. Only after all
    ''' that does the form close with OK.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Dim objLicence As New Licence(txtLicence.Text, False)
        If Not objLicence.Valid Then
            lblError.Text = objLicence.ErrorMessage
            Return
        End If
        Config.SystemConfig.SetLicence(objLicence)
        Config.SystemConfig.SetAgeAndLicence()
        Misc.AM.SaveSystemConfig()
        Misc.AM.LogPermanent.WriteLine("Licence entered: " & objLicence.Name)
        Engine.OnLicencesChanged()
        DialogResult = DialogResult.OK
    End Sub

End Class
