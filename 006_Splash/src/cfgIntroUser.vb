''' <summary>
''' Configuration page that fills an intro link with user text, shows sample controls only in
''' advanced mode, and switches to the document-user level when the link is clicked.
''' </summary>
Public Class cfgIntroUser

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()
        ' The %0 placeholder is filled before AutoLink runs on the label.
        Me.lnkIntroUser.Text = Strings.Item("Config_Intro_User", False).Replace("%0", Misc.AM.GetUserText(m_eUser))
        Strings.AutoLink(Me.lnkIntroUser)
        Me.lblIntroUser2.Visible = frmEditConfig.Advanced
        Me.chkSample.Visible = frmEditConfig.Advanced
        Me.lblSample.Visible = frmEditConfig.Advanced
        ' The link is hidden when no document is open.
        Me.lnkIntroUser.Visible = (Misc.AM.CurrentDocument IsNot Nothing)
    End Sub

    Private Sub lnkIntroUser_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkIntroUser.LinkClicked
        Form.SetLevel(Config.Levels.DocumentUser, Nothing)
    End Sub
End Class
