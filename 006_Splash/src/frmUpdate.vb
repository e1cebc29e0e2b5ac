''' <summary>
''' The upgrade to version 3: whether the licence allows it, the web page which offers it, and the
''' check made at start. No update service is known to this version, so the check at start only
''' records that it has been made.
''' </summary>
Public Class frmUpdate
    Inherits Form

    ''' <summary>
    ''' Set once the check at start has finished.
    ''' </summary>
    Public Shared UpdateCheckComplete As Boolean = False

    Private ReadOnly lblExplain As New Label With {.Dock = DockStyle.Fill}
    Private ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
    Private ReadOnly btnCancel As New Button With {.AutoSize = True, .DialogResult = DialogResult.Cancel}
    Private ReadOnly btnWeb As New Button With {.AutoSize = True}

    Public Sub New()
        Text = Strings.Item("Update_Title", False)
        lblExplain.Text = Strings.Item(If(LicenceIsV3(), "Update_CanV3", "Update_V3"), False)
        btnWeb.Text = Strings.Item("Update_Web", False)
        btnCancel.Text = Strings.Item("Cancel", False)
        ClientSize = New Size(420, 160)
        StartPosition = FormStartPosition.CenterScreen
        pnlButtons.Controls.AddRange(New Control() {btnCancel, btnWeb})
        Controls.AddRange(New Control() {lblExplain, pnlButtons})
        AddHandler btnWeb.Click, Sub()
                                     OpenV3Web(Me)
                                     DialogResult = DialogResult.OK
                                 End Sub
    End Sub

    ''' <summary>
    ''' True when the current licence allows version 3.
    ''' </summary>
    Public Shared Function LicenceIsV3() As Boolean
        Return Licence.CurrentApplication IsNot Nothing AndAlso Licence.CurrentApplication.Valid AndAlso Licence.CurrentApplication.MaximumVersion >= 3
    End Function

    Public Shared Sub OpenV3Web(ByVal frmSource As Form)
        Misc.AM.OpenURL(Server.TechURL & "upgrade.aspx?licence=" & If(LicenceIsV3(), "v3", "v2"), frmSource)
    End Sub

    Public Shared Sub StartupCheck()
        If Not AppCustomization.GetBoolean("AllowUpdate", True) Then Return
        Misc.AM.Log.WriteLine("Update check: no update service")
        UpdateCheckComplete = True
    End Sub

End Class
