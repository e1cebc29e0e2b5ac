''' <summary>
''' Shows a learner's start menu as a tree, to choose a folder of it or an item to start with
''' </summary>
Public Class frmChooseMenuFolder
    Inherits System.Windows.Forms.Form

    Public Enum Modes
        ''' <summary>
        ''' Choose a folder; gives its path within the menu
        ''' </summary>
        SelectFolder
        ''' <summary>
        ''' Choose an activity, resource or file; gives its ID, or the file's path
        ''' </summary>
        SelectContentItem
    End Enum

    Private ReadOnly m_eMode As Modes
    ''' <summary>
    ''' What the selected item gives, or Nothing
    ''' </summary>
    Private m_strResult As String
    Private WithEvents tvMenu As TreeView
    Private ReadOnly btnOK As Button

    ''' <summary>
    ''' Returns the chosen folder's path, or Nothing if cancelled (SelectFolder); the chosen item's
    ''' ID or file, or "" if cancelled (SelectContentItem)
    ''' </summary>
    ''' <param name="intUserIndex">The learner whose menu is shown; the number of learners means the teacher</param>
    Public Shared Function Display(ByVal eMode As Modes, ByVal intUserIndex As Integer) As String
        Using frm As New frmChooseMenuFolder(eMode, GetRoot(intUserIndex))
            If frm.ShowDialog <> DialogResult.OK Then Return If(eMode = Modes.SelectFolder, Nothing, "")
            Return frm.m_strResult
        End Using
    End Function

    Private Shared Function GetRoot(ByVal intUserIndex As Integer) As StartPage
        If intUserIndex < 0 OrElse intUserIndex >= Misc.AM.Usernames.Count Then Return StartRoot.GetTeacherRoot
        Dim objRoot As StartPage = Misc.AM.Userconfigs(intUserIndex).Start
        If objRoot Is Nothing Then objRoot = StartRoot.GetDefaultUserPage(intUserIndex)
        Return objRoot
    End Function

    ''' <summary>
    ''' What choosing the item gives, or Nothing if it cannot be chosen in this mode
    ''' </summary>
    Private Shared Function Result(ByVal eMode As Modes, ByVal objItem As StartItem) As String
        If eMode = Modes.SelectFolder Then Return If(TypeOf objItem Is StartPage, objItem.Path, Nothing)
        If TypeOf objItem Is StartActivity Then Return CType(objItem, StartActivity).ActivityID.ToString
        If TypeOf objItem Is StartResource Then Return CType(objItem, StartResource).ID.ToString
        If TypeOf objItem Is StartUserFile Then Return CType(objItem, StartUserFile).File
        Return Nothing
    End Function

    Private Sub New(ByVal eMode As Modes, ByVal objRoot As StartPage)
        m_eMode = eMode
        tvMenu = New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Dim ndeRoot As TreeNode = tvMenu.Nodes.Add(Strings.Item("Intro_Menu_Root", False))
        ndeRoot.Tag = objRoot
        AddItems(ndeRoot, objRoot)
        ndeRoot.Expand()
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        Dim btnCancel As New Button With {.Text = "[Cancel]", .DialogResult = DialogResult.Cancel}
        btnOK = New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK, .Enabled = False}
        pnlButtons.Controls.AddRange({btnCancel, btnOK})
        Controls.Add(tvMenu)
        Controls.Add(pnlButtons)
        AcceptButton = btnOK
        CancelButton = btnCancel
        ShowInTaskbar = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 420)
        Text = If(eMode = Modes.SelectFolder, "[Intro_Choose_Folder]", "[Intro_Choose_Item]")
        Strings.Translate(Me, Nothing)
    End Sub

    Private Sub AddItems(ByVal ndeParent As TreeNode, ByVal objPage As StartPage)
        For Each objItem As StartItem In objPage.Items
            ' Only folders are shown when a folder is chosen
            If m_eMode = Modes.SelectFolder AndAlso Not TypeOf objItem Is StartPage Then Continue For
            Dim nde As TreeNode = ndeParent.Nodes.Add(objItem.Text)
            nde.Tag = objItem
            If TypeOf objItem Is StartPage Then AddItems(nde, CType(objItem, StartPage))
        Next
    End Sub

    Private Sub tvMenu_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvMenu.AfterSelect
        m_strResult = If(e.Node Is Nothing, Nothing, Result(m_eMode, CType(e.Node.Tag, StartItem)))
        btnOK.Enabled = m_strResult IsNot Nothing
    End Sub

End Class
