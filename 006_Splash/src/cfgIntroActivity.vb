Imports System.IO
' Config page to handle intro activity configuration
Public Class cfgIntroActivity
    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()
        ' Display the current activityID
        If m_objDocument IsNot Nothing Then lblActivityID.Text = "ID=" & m_objDocument.ActivityID.ToString()

        ' Any other level leaves the controls as the designer set them.
        Select Case m_eLevel
            Case Config.Levels.ActivityUser
                ' Adjust help texts to user terminology
                lblIntroActivity.Text = Strings.Item("Config_Intro_Activity").Replace("%0", Activities.GetActivityText(False))

                ' Hide off limits features
                pnlActivityIcon.Visible = False
                lnkActivityExport.Visible = False
                lnkActivityRename.Visible = False
                lblActivityAge.Visible = False
                txtActivityAge.Visible = False

            Case Config.Levels.ActivityBoth
                ' Adjust help texts to user terminology
                lblIntroActivity.Text = Strings.Item("Config_Intro_Activity").Replace("%0", Activities.GetActivityText(False))

                ' Fill activity icon
                pnlActivityIcon.Visible = Licence.CurrentLevel >= Licence.Levels.Serious
                ' The icon is fetched even when the icon panel is hidden by the licence level.
                pnlPreviewActivityIcon.Image = Activities.GetActivityIcon(128)
                ' Show export activity settings
                lnkActivityExport.Visible = (Licence.CurrentLevel >= Licence.Levels.Serious)
                ' Show rename link
                lnkActivityRename.Visible = (Licence.CurrentLevel >= Licence.Levels.Serious)

                ' Fill age
                txtActivityAge.Text = m_objConfig.Document.Info.AgeRange
                lblActivityAge.Visible = (Licence.CurrentLevel >= Licence.Levels.Serious)
                txtActivityAge.Visible = (Licence.CurrentLevel >= Licence.Levels.Serious)
        End Select
    End Sub

    ' Handle activity icon loading from a file
    Private Sub btnChangeActivityIcon_Click(sender As Object, e As EventArgs) Handles btnChangeActivityIcon.Click
        ' Get the icon name
        Dim strIcon As String = FileDialog.ShowOpen(FileDialog.Context.Image, "", "")
        ' An empty name means no file was chosen, so the settings stay unchanged.
        If strIcon <> "" Then
            ' Get settings
            Dim objSettings As Document = Activities.GetActivitySettings
            If objSettings IsNot Nothing Then
                ' Read the icon
                objSettings.ActivityIcon = New MemoryImage(strIcon)
                ' Scale and crop square
                objSettings.ActivityIcon.ChangeToBitmap(New Size(144, 144))
                ' Show it
                pnlPreviewActivityIcon.Image = objSettings.ActivityIcon.GetImage

                ' We have changed settings
                WrittenToCurrent()
            End If
        End If
    End Sub
    ' Export the activity configuration to disk
    Private Sub lnkActivityExport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkActivityExport.LinkClicked
        ' Get the filename of the configuration file
        Dim strFile As String = FileDialog.ShowSave(FileDialog.Context.OtherTechnical, "*.amvcfg|*.amvcfg", "")
        ' Just copy it, no processing, in case it's been edited externally and Splash is not aware of something
        If strFile <> "" Then m_objConfig.Document.UserSettings.SaveTo(strFile)
    End Sub
    ' Rename an activity
    Private Sub lnkActivityRename_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkActivityRename.LinkClicked
        ' Settings are marked changed only when the dialog returns OK.
        Using frmRename As New frmActivityRename(m_objConfig.Document)
            If frmRename.ShowDialog = DialogResult.OK Then
                ' Rename is done in real time
                ' We have changed settings
                WrittenToCurrent()
            End If
        End Using
    End Sub
    ' *** Config data

    ' Handle activity age
    Private Sub txtActivityAge_TextChanged(sender As Object, e As EventArgs) Handles txtActivityAge.TextChanged
        ' While m_bolFilling is set, text changes are not written back, so filling the box does
        ' not count as a settings change.
        If m_bolFilling Then Exit Sub

        ' Assigning AgeRange can throw on text it rejects. The box turns Tomato and nothing is
        ' marked changed until a valid value turns it White again.
        Try
            m_objConfig.Document.Info.AgeRange = txtActivityAge.Text
            txtActivityAge.BackColor = Color.White
            ' We have changed settings
            WrittenToCurrent()
        Catch ex As Exception
            txtActivityAge.BackColor = Color.Tomato
        End Try
    End Sub

    Private Sub lnkReset_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkReset.LinkClicked
        ' The ID is read once, so the deferred code below resets the same activity whose file was
        ' checked here.
        Dim gidActivity As Guid = m_objConfig.Document.ID
        ' The reset only applies when the activity has its own file, at
        ' ConfigFolder/Activities/<activity ID>.amvcfg; without it the user is told there is
        ' nothing to reset.
        Dim strFile As String = Misc.AM.ConfigFolder & Path.DirectorySeparatorChar & "Activities" & Path.DirectorySeparatorChar & gidActivity.ToString() & ".amvcfg"
        If Not File.Exists(strFile) Then
            Call MessageBox.Show(Strings.Item("Config_Activity_ResetNone"))
            Return
        End If
        If MsgBox(Strings.Item("Config_Activity_Reset"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' Properly reset the activity configuration
            Form.PostSaveCode =
                Sub()
                    ' Remove file
                    Call File.Delete(strFile)
                    ' Restore sub-settings
                    Call Config.ActivityReset(gidActivity)
                End Sub
            ' Nothing is deleted or reset here. The work is stored on Form.PostSaveCode and the
            ' form is closed with OK.
            Form.DialogResult = DialogResult.OK
        End If
    End Sub
End Class
