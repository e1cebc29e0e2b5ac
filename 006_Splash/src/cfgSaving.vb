''' <summary>
''' A settings page for saving: whether a shadow worksheet is kept, whether simplified saving is
''' used, where it saves (the Windows dialog, a menu folder or a disk folder) and what happens on
''' closing. OnDisplay fills the controls from m_objConfig while m_bolFilling is set, so the change
''' handlers skip their writes during filling. It then calls ReflectSave to set which controls are
''' enabled. The handlers write "Save_To", "Save_Discard" and "Save_ShadowWorksheet" as the user
''' makes changes. CheckSaveSettings returns False when the chosen settings still need the user's
''' attention.
''' </summary>
Public Class cfgSaving
    Inherits ConfigPage

    Public Overrides Sub OnDisplay()

        MyBase.OnDisplay()
        ' While this flag is True, every CheckedChanged or SelectedIndexChanged handler raised by
        ' the assignments below does nothing.
        m_bolFilling = True

        ' A teacher only gets a link to switch to the user view. The shadow and simplified
        ' checkboxes can be edited only for Users.User.
        lnkSaveTeacher.Visible = (m_eUser = Users.Teacher)
        chkSaveShadowWorksheet.Enabled = (m_eUser = Users.User)
        chkSaveSimplified.Enabled = (m_eUser = Users.User)

        chkSaveShadowWorksheet.Checked = (m_objConfig.ReadBoolean("Save_ShadowWorksheet") = TriState.True)
        ' The delete link appears only for a user whose shadow folder exists and holds at least
        ' one file.
        lnkDeleteShadow.Visible = (m_eUser = Users.User) AndAlso
         IO.Directory.Exists(AM.CurrentUserShadowWorksheetPath) AndAlso
         (From strWorksheet In IO.Directory.GetFiles(AM.CurrentUserShadowWorksheetPath, "*.*") Select strWorksheet).Any

        ' The items are added only on the first display, so showing the page again adds no
        ' duplicates. Their order matters: the selected index is stored as Save_Discard, and
        ' CheckSaveSettings treats index 1 as "save".
        If cmbClosing.Items.Count = 0 Then
            cmbClosing.Items.Add(Strings.Item("Config_Save_Closing_Default", False))
            cmbClosing.Items.Add(Strings.Item("Config_Save_Closing_Save", False))
            cmbClosing.Items.Add(Strings.Item("Config_Save_Closing_Discard", False))
        End If

        ' For example, the Windows option with Save_Discard 2 still shows simplified saving as
        ' checked, because the closing choice is not the default.
        chkSaveSimplified.Checked = (m_objConfig.SaveOption <> Config.SaveOptions.Windows) OrElse (m_objConfig.ReadInteger("Save_Discard", 0) <> 0)
        cmbClosing.SelectedIndex = m_objConfig.ReadInteger("Save_Discard", 0)

        Select Case m_objConfig.SaveOption
            Case Config.SaveOptions.Windows
                rdoSaveWindows.Checked = True

            Case Config.SaveOptions.AutoMenu
                rdoSaveMenu.Checked = True
                ' Tag keeps the full path and Text shows only its last segment. The radio handlers
                ' write Tag back into Save_To.
                txtSaveMenu.Tag = m_objConfig.SaveAutoPath
                txtSaveMenu.Text = IO.Path.GetFileName(txtSaveMenu.Tag)

            Case Config.SaveOptions.AutoFolder
                rdoSaveFolder.Checked = True
                txtSaveFolder.Tag = m_objConfig.SaveAutoPath
                txtSaveFolder.Text = IO.Path.GetFileName(txtSaveFolder.Tag)

            Case Else
                LogSubError("m_objConfig.SaveOption", False, False)

        End Select

        m_bolFilling = False
        ' This runs after the flag is cleared, because ReflectSave does nothing while filling.
        ReflectSave(Me, Nothing)

    End Sub

    Private Sub lnkSaveTeacher_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSaveTeacher.LinkClicked
        Form.SetUserTeacher(Users.User)
    End Sub

    Private Sub chkSaveShadowWorksheet_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkSaveShadowWorksheet.CheckedChanged
        If m_bolFilling = False Then
            ' The Checked state is written directly as the Save_ShadowWorksheet value.
            m_objConfig.Write("Save_ShadowWorksheet", chkSaveShadowWorksheet.Checked)
        End If
    End Sub

    Private Sub lnkDeleteShadow_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDeleteShadow.LinkClicked

        If MsgBox(Strings.Item("Config_Save_ShadowConfirm", False), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Try
                ' If a delete throws, the loop stops, the message is shown and the link stays
                ' visible.
                For Each strFile As String In IO.Directory.GetFiles(AM.CurrentUserShadowWorksheetPath, "*.*")
                    IO.File.Delete(strFile)
                Next strFile
                ' Each StartResource among the first user's start items is told that its shadow
                ' file changed.
                Config.User(0).Start.Iterate(Sub(s)
                                                 If TypeOf s Is StartResource Then DirectCast(s, StartResource).ShadowFileChanged()
                                             End Sub)
                MsgBox(Strings.Item("Config_Save_Deleted", False))
                lnkDeleteShadow.Visible = False
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

    End Sub

    Private Sub ReflectSave(sender As System.Object, e As System.EventArgs) Handles chkSaveShadowWorksheet.CheckedChanged, chkSaveSimplified.CheckedChanged, rdoSaveWindows.CheckedChanged, rdoSaveMenu.CheckedChanged, rdoSaveFolder.CheckedChanged

        If m_bolFilling = False Then

            ' ReflectSave only enables or shows controls. It writes nothing to the configuration.
            rdoSaveFolder.Enabled = chkSaveSimplified.Checked
            rdoSaveMenu.Enabled = chkSaveSimplified.Checked
            rdoSaveWindows.Enabled = chkSaveSimplified.Checked

            txtSaveFolder.Enabled = chkSaveSimplified.Checked AndAlso rdoSaveFolder.Checked
            txtSaveMenu.Enabled = chkSaveSimplified.Checked AndAlso rdoSaveMenu.Checked

            cmbClosing.Enabled = chkSaveSimplified.Checked
            lblSaveToHeading.Enabled = chkSaveSimplified.Checked
            lblClosingQuestion.Enabled = chkSaveSimplified.Checked

            ' The file-name note is shown only when saving goes to a menu or folder.
            lblSaveFilenameNote.Visible = chkSaveSimplified.Checked AndAlso rdoSaveWindows.Checked = False

        End If

    End Sub

    Private Sub btnSaveFolder_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveFolder.Click
        ' The button is ignored unless the folder option is selected.
        If rdoSaveFolder.Checked AndAlso dlgFolder.ShowDialog() = DialogResult.OK Then
            txtSaveFolder.Tag = dlgFolder.SelectedPath
            ' Save_To is stored as a "Folder:" or "Menu:" prefix followed by the full path.
            m_objConfig.Write("Save_To", "Folder:" & dlgFolder.SelectedPath)
            txtSaveFolder.Text = IO.Path.GetFileName(dlgFolder.SelectedPath)
        End If
    End Sub

    Private Sub btnSaveMenu_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveMenu.Click
        If rdoSaveMenu.Checked Then
            ' A Nothing result means no folder was chosen, so nothing changes.
            Dim strFolder As String = frmChooseMenuFolder.Display(frmChooseMenuFolder.Modes.SelectFolder, AM.UserIndex)
            If strFolder IsNot Nothing Then
                txtSaveMenu.Tag = strFolder
                m_objConfig.Write("Save_To", "Menu:" & strFolder)
                txtSaveMenu.Text = IO.Path.GetFileName(strFolder)
            End If
        End If
    End Sub

    Private Sub rdoSaveWindows_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoSaveWindows.CheckedChanged
        If m_bolFilling = False AndAlso rdoSaveWindows.Checked Then
            ' The Windows option is stored as the absence of Save_To.
            m_objConfig.RemoveValue("Save_To")
        End If
    End Sub

    Private Sub rdoSaveMenuCheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoSaveMenu.CheckedChanged
        If m_bolFilling = False AndAlso rdoSaveMenu.Checked Then
            ' If no menu folder has been chosen yet, Tag is empty and the value written is only
            ' "Menu:". CheckSaveSettings then finds the empty Text.
            m_objConfig.Write("Save_To", "Menu:" & CStr(txtSaveMenu.Tag))
        End If
    End Sub

    Private Sub rdoSaveFolder_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoSaveFolder.CheckedChanged
        If m_bolFilling = False AndAlso rdoSaveFolder.Checked Then
            m_objConfig.Write("Save_To", "Folder:" & CStr(txtSaveFolder.Tag))
        End If
    End Sub

    Private Sub cmbClosing_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbClosing.SelectedIndexChanged
        If m_bolFilling = False Then m_objConfig.Write("Save_Discard", cmbClosing.SelectedIndex)
    End Sub

    Public Function CheckSaveSettings() As Boolean

        ' Only the user level, when not in the teacher view, is checked here.
        If m_eLevel <> Config.Levels.User OrElse m_eUser = Users.Teacher Then
            Return True

        ElseIf chkSaveSimplified.Checked = False Then
            ' With simplified saving off, both keys are removed and the method falls through to
            ' return True.
            m_objConfig.RemoveValue("Save_To")
            m_objConfig.RemoveValue("Save_Discard")

        ElseIf cmbClosing.SelectedIndex = 1 AndAlso rdoSaveWindows.Checked AndAlso MsgBox(Strings.Item("Config_Save_AutoSaveNoLocation", False), MsgBoxStyle.YesNo) = MsgBoxResult.No Then
            Form.Section = frmEditConfig.Sections.Save
            Return False

        ElseIf (rdoSaveFolder.Checked AndAlso txtSaveFolder.Text = "") OrElse (rdoSaveMenu.Checked AndAlso txtSaveMenu.Text = "") Then
            MsgBox(Strings.Item("Config_Save_LocationNotSet", False))
            Return False

        End If

        Return True

    End Function

End Class
