' Manages the menu form's resource browser, start-page editing and user list. Disk folders go onto
' the current page either as one folder item or expanded into file items and nested folder pages;
' activities are added once each. Filter control changes start a timer, and its tick runs
' ResourceSearch, which rebuilds the file list from filters read off the controls. User add,
' rename, delete, import, export and picture changes keep AM.Usernames and AM.Userconfigs in step
' by index, then rebuild the root page and reselect a button; an m_intSelected equal to the user
' count stands for the teacher entry. A worker thread scans the Start Menu folders and reports
' back to the UI thread through Invoke.
Imports System.IO
Imports System.Text

Partial Public Class frmMenu
    Inherits FloatingHint.ContainerForm

    ''' <summary>
    ''' Asks how the selected tree folder should be used: as a live folder item, or expanded now
    ''' into separate items on the current page.
    ''' </summary>
    Private Sub AddDiskFolder()
        'Get options
        Dim frm As New frmStartFolderMethod(rdoFileAll.Checked)
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            If frm.Contents Then
                'Add the contents of the folder
                If frm.SubFolders AndAlso frm.AllFiles AndAlso CountFiles(tvFolders.SelectedPath) > 100 Then
                    MsgBox(Strings.Item("Intro_FolderMethod_TooMany"))
                    Exit Sub
                End If
                ' A False result means nothing matched anywhere in the tree, so nothing was added
                ' and the user is told.
                If Not AddDiskFolderContents(tvFolders.SelectedPath, m_objPage, frm.AllFiles, frm.SubFolders) Then
                    MsgBox(Strings.Item("Intro_FolderMethod_NoFiles"))
                End If
            Else
                'Add the folder
                Dim itmFolder As New StartUserFolder(tvFolders.SelectedPath, frm.AllFiles, m_objPage)
                m_objPage.Items.Add(itmFolder)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True if this folder or any folder below it added at least one item. A subfolder page
    ''' is attached to its parent only when that recursion returns True, so empty branches never
    ''' show up. For example, a folder with no matching files whose one subfolder holds a single
    ''' .splash file gets just that subfolder page, and still returns True.
    ''' </summary>
    Private Function AddDiskFolderContents(ByVal strFolder As String, ByVal objPage As StartPage, ByVal bolAllFiles As Boolean, ByVal bolSubFolders As Boolean) As Boolean
        'Add files in this page
        Dim bolAddedItems As Boolean = False
        For Each strFilename As String In Directory.GetFiles(strFolder)
            ' Unless all files were requested, only extensions that Document.IsSplashExtension
            ' accepts are added.
            If bolAllFiles OrElse Document.IsSplashExtension(Path.GetExtension(strFilename)) Then
                Dim itmFile As New StartUserFile(strFilename, objPage, Nothing)
                objPage.Items.Add(itmFile)
                bolAddedItems = True
            End If
        Next

        'Add the contents of this folder
        If bolSubFolders Then
            For Each strSub As String In Directory.GetDirectories(strFolder)
                Dim objOtherPage As New StartCustomFolder(objPage)
                ' GetFileNameWithoutExtension is applied to a directory name, so a folder called
                ' "Maths.v2" gets the page title "Maths".
                objOtherPage.Text = Path.GetFileNameWithoutExtension(strSub)
                ' Deeper levels always get True for subfolders, because this loop only runs when
                ' subfolders were requested in the first place.
                If AddDiskFolderContents(strSub, objOtherPage, bolAllFiles, True) Then
                    bolAddedItems = True
                    objPage.Items.Add(objOtherPage)
                End If
            Next
            Return bolAddedItems
        Else
            Return bolAddedItems
        End If
    End Function

    ''' <summary>
    ''' Re-runs the folder path handler so the folder view reflects the new file-type choice.
    ''' </summary>
    Private Sub rdoFileAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoFileAll.CheckedChanged
        tvFolders_PathChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Counts files recursively but stops visiting sibling subfolders once the running total passes
    ''' 1000. The result is exact below that and only a lower bound above it. Example: 50 top-level
    ''' files plus 980 in the first subfolder gives 1030, and the loop exits there. Each nested call
    ''' applies the same cap to its own total.
    ''' </summary>
    Private Function CountFiles(ByVal strFolder As String) As Integer
        Dim intTotal As Integer = 0
        intTotal = Directory.GetFiles(strFolder).Length
        For Each strDir As String In Directory.GetDirectories(strFolder)
            intTotal = intTotal + CountFiles(strDir)
            If intTotal > 1000 Then
                Exit For
            End If
        Next
        Return intTotal
    End Function

    ''' <summary>
    ''' Saves any changes made to the current page
    ''' </summary>
    Private Sub SaveChanges()
        ' m_bolChanged is set by page edits such as adding an activity or changing the current
        ' user's picture. It is cleared only after the user configs are written.
        If m_bolChanged Then
            Misc.AM.SaveUserConfigs(False)
            m_bolChanged = False
        End If
    End Sub

    Private Sub lstActivities_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstActivities.SelectedIndexChanged
        ' Activities cannot be added while an automatic page is shown.
        btnAddActivity.Enabled = lstActivities.SelectedItems.Count > 0 AndAlso (Not m_bolAutoPage)
    End Sub

    Private Sub btnAddActivity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddActivity.Click, lstActivities.DoubleClick
        ' The same handler serves double-clicks, so it repeats the guard the button's Enabled
        ' state normally provides.
        If lstActivities.SelectedItems.Count = 0 OrElse m_bolAutoPage Then Exit Sub

        'Check for existance
        Dim guidActivity As Guid = CType(lstActivities.SelectedItems(0).Tag, Guid)

        ' An activity may appear only once per page; matching is by ActivityID, not by text.
        Dim colFound = From itmExists In m_objPage.Items.OfType(Of StartActivity) _
                       Where itmExists.ActivityID = guidActivity
        If colFound.Any Then
            MsgBox(Strings.Item("Intro_AlreadyOnPage"))
            Exit Sub
        End If

        'Create a new activity
        Dim itmNewActivity As New StartActivity(guidActivity, m_objPage)
        itmNewActivity.Text = lstActivities.SelectedItems(0).Text
        m_objPage.Items.Add(itmNewActivity)
        m_bolChanged = True

        'Display the updated page
        DisplayPage(m_objPage)
    End Sub

    Private Sub btnUserSettingsLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserSettingsLeft.Click
        ' Edits Config.User(0). Only when the dialog returns OK are the engine notified and the
        ' page redrawn with the new settings.
        If frmEditConfig.EditConfig(Config.Levels.User, Nothing, Config.User(0)) = Windows.Forms.DialogResult.OK Then
            Engine.OnSettingsChanged()
            DisplayPage(m_objPage)
        End If
    End Sub

    Private Sub PopulateResourceTree()
        tvResources.Nodes.Clear()
        ' The root is the empty path. Child paths are built by appending the separator and the
        ' folder text, so a top-level folder "Maths" is queried as separator + "Maths".
        PopulateResourceTree("", tvResources.Nodes)
    End Sub

    Private Sub PopulateResourceTree(ByVal strPath As String, ByVal colNodes As TreeNodeCollection)
        Dim colFolders As List(Of StartItem) = AM.CombinedResources.GetFolderContents(strPath, New List(Of WorksheetList.Filter))
        colFolders.Sort()
        For Each objFolder In colFolders
            ' Only StartPage entries become tree nodes, each recursing into its own path; other
            ' item types are skipped.
            If TypeOf objFolder Is StartPage Then
                Dim nodNew As New TreeNode(objFolder.Text)
                nodNew.Tag = objFolder
                colNodes.Add(nodNew)
                PopulateResourceTree(strPath & Path.DirectorySeparatorChar & objFolder.Text, nodNew.Nodes)
            End If
        Next
    End Sub

    Private Sub tvResources_AfterSelect(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvResources.AfterSelect
        ResourceSearch()
        EnableFolderButton()
    End Sub

    ''' <summary>
    ''' Turns the delay timer off first so a pending tick does not run the search again. The list,
    ''' preview and empty label are cleared before any early exit, so leaving the Resources section
    ''' still leaves an empty view.
    ''' </summary>
    Private Sub ResourceSearch()
        tmrResourceSearch.Enabled = False
        lstFiles.Items.Clear()
        ClearPreview()
        lblFilesNone.Visible = False

        If m_eTopSection <> TopSections.Resources Then Exit Sub

        'Get the path
        Dim strPath As String = ""
        If tvResources.SelectedNode Is Nothing Then
            ' With no folder selected and neither a subject nor search text given, the list stays
            ' empty instead of showing every resource.
            If cmbSubject.SelectedIndex <= 0 AndAlso txtResourceSearch.Text = "" Then Exit Sub
        Else
            ' The search path comes from the object stored in the selected node's Tag.
            strPath = CType(tvResources.SelectedNode.Tag, StartResourceFolder).ResourceResourcePath
        End If

        'Define filters
        Dim lstFilters As New List(Of WorksheetList.Filter)

        'Kind of haptic filter
        If AM.CurrentConfig.Keyboard_User Then lstFilters.Add(New WorksheetList.NoFlagFilter(Document.UserFlags.RequiresMouse))
        ' Keyboard-only users hide items flagged as needing a mouse, and pointer-only users hide
        ' items needing a keyboard; both filters can apply at once.
        If AM.CurrentConfig.Pointer_User Then lstFilters.Add(New WorksheetList.NoFlagFilter(Document.UserFlags.RequiresKeyboard))

        'Text filter
        If txtResourceSearch.Text <> "" Then lstFilters.Add(New WorksheetList.TextFilter(txtResourceSearch.Text))

        'Subject filter
        If cmbSubject.SelectedIndex > 0 Then lstFilters.Add(New WorksheetList.SubjectFilter(CType(cmbSubject.SelectedIndex, Document.Subjects)))

        'Ages filter
        If nudAgeMaximum.Value < 20 OrElse nudAgeMinimum.Value > 0 Then lstFilters.Add(New WorksheetList.AgeFilter(CInt(nudAgeMinimum.Value), CInt(nudAgeMaximum.Value)))

        'Available filter
        If chkOnlyAvailable.Checked Then lstFilters.Add(New WorksheetList.AvailableFilter)

        'Get the files from the resource tree.
        Dim colFiles As List(Of WorksheetIndex) = AM.CombinedResources.GetFilesWithin(strPath, lstFilters)
        ' The sorted index entries are wrapped as StartResource items; unavailable ones are drawn
        ' grey with a separate icon rather than hidden, unless the availability filter removed
        ' them.
        colFiles.Sort()
        For Each wstIndex In colFiles
            Dim itmNew As New StartResource(wstIndex, Nothing)
            Dim itmNew2 As New ListViewItem(itmNew.Text, "File")
            itmNew2.Tag = itmNew
            itmNew2.ImageKey = "File"
            If Not itmNew.Available Then
                itmNew2.ForeColor = Color.Gray
                itmNew2.ImageKey = "FileUnavailable"
            End If
            lstFiles.Items.Add(itmNew2)
        Next

        'Complain if no files exist
        If colFiles.Count = 0 Then
            ' With no filters the folder itself is empty; otherwise the filters excluded
            ' everything, so the message differs.
            If lstFilters.Count = 0 Then
                lblFilesNone.Text = Strings.Item("Intro_NoFiles")
            Else
                lblFilesNone.Text = Strings.Item("Intro_NoMatchingFiles")
            End If
            ' Re-centres the label after its text changes, before showing it.
            pnlFiles_Resize(Me, EventArgs.Empty)
            lblFilesNone.Visible = True
        End If
    End Sub

    Private Sub ResourceFilter_GUIChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnlyAvailable.CheckedChanged, cmbSubject.SelectedIndexChanged, nudAgeMaximum.ValueChanged, nudAgeMinimum.ValueChanged, txtResourceSearch.TextChanged
        ' m_bolFilling suppresses this while the controls are being filled in code.
        If m_bolFilling Then Exit Sub
        'Slightly delay filters changing in case a user changes the value slowly
        tmrResourceSearch.Enabled = True
        lstFiles.Items.Clear()
        ClearPreview()
        lblFilesNone.Visible = False
        EnableFolderButton()
    End Sub

    Private Sub tmrResourceSearch_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrResourceSearch.Tick
        ResourceSearch()
    End Sub

    Private Sub pnlFiles_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlFiles.Resize
        ' Integer division centres the label: a 400×200 panel with a 100×20 label places it at
        ' (150, 90).
        lblFilesNone.Location = New Point(pnlFiles.Width \ 2 - lblFilesNone.Width \ 2, pnlFiles.Height \ 2 - lblFilesNone.Height \ 2)
    End Sub

    Private ReadOnly Property SelectedUser() As Integer
        Get
            ' An index at or past the user count is the teacher entry, reported as -1. Other
            ' values, including negative ones, pass through unchanged.
            If m_intSelected >= AM.Usernames.Count Then Return -1
            Return m_intSelected
        End Get
    End Property

    Private ReadOnly Property SelectedName() As String
        Get
            ' "__none" cannot clash with a real user, since CheckUserName rejects any name
            ' containing an underscore.
            If (Me.SelectedUser < 0) Then Return "__none"
            Return AM.Usernames(m_intSelected)
        End Get
    End Property

    Private Sub UpdateUserPanel()
        ' Deletion needs at least two users, so the last user can never be removed.
        btnUserDelete.Enabled = SelectedUser >= 0 AndAlso AM.Usernames.Count > 1
        btnUserRename.Enabled = SelectedUser >= 0
        btnUserExport.Enabled = SelectedUser >= 0
        ' Import is disabled only for the teacher entry. Picture buttons also work for the
        ' teacher, who has a separate default image.
        btnUserImport.Enabled = m_intSelected <> AM.Usernames.Count
        btnUserPicture.Enabled = m_intSelected >= 0
        btnDefaultPicture.Enabled = m_intSelected >= 0
        btnUserSettings.Enabled = SelectedUser >= 0
        If m_intSelected = AM.Usernames.Count Then
            btnDefaultPicture.Image = StartTeacher.GetDefaultTeacherImage(48)
        Else
            ' With no valid user selected, the infant product's default image is shown.
            btnDefaultPicture.Image = GUIUtilities.ResizeImage(StartUser.GetDefaultUserImage(If(SelectedUser >= 0, AM.Userconfigs(SelectedUser).NominalAge, LicenceBlock.Products.SplashInfant)), New Size(48, 48))
        End If

        If SelectedUser >= 0 Then
            Try
                If AM.Userconfigs(SelectedUser).Picture Is Nothing Then
                    btnUserPicture.Text = Strings.Item("User_Add_Picture")
                Else
                    btnUserPicture.Text = Strings.Item("User_Change_Picture")
                End If
                btnUserSettings.Text = Strings.Item("User_Edit_Settings") & ": " & AM.Usernames(SelectedUser)
            Catch ex As System.Exception
                LogSubError(ex)
            End Try
        Else
            btnUserSettings.Text = Strings.Item("User_Edit_Settings")
        End If
    End Sub

    ''' <summary>
    ''' Pending page changes are saved first, because adding a user switches the current user.
    ''' </summary>
    Private Sub btnUserAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserAdd.Click
        SaveChanges()
        Dim itmNewAge As LicenceBlock.Products = LicenceBlock.Products.SplashInfant
        Dim strPicture As String = ""
        Dim strName As String = frmNewUser.Display(itmNewAge, strPicture)
        If strName = "" Then Exit Sub

        ' "(import)" is a value returned by frmNewUser that switches to importing a user file
        ' under a newly typed name.
        If strName = "(import)" Then
            Dim strFilename As String = FileDialog.ShowOpen(FileDialog.Context.UserExport, _
                                 "[Filter_User]", _
                                 "")
            If strFilename = "" Then Exit Sub
            strName = InputBox(Strings.Item("User_Enter_Name"))
            If strName <> "" Then DoImport(strFilename, strName)
            Exit Sub
        End If

        'Strip out the name
        If String.Compare(strName, Strings.Item("User_Unnamed"), True) = 0 Then strName = ""

        'Check the name
        If Not CheckUserName(strName) Then Exit Sub

        'Add the user
        AM.Usernames.Add(strName)
        ' The name is added before its config, keeping both lists index-aligned. The config is
        ' loaded with an age-specific "user_<age>.amvcfg" name, and the chosen age is written into
        ' it.
        Dim cnfNew As Config = AM.LoadConfig(AM.UserConfigFile(strName), Config.Levels.User, "user_" & LicenceBlock.AgeString(itmNewAge) & ".amvcfg")
        cnfNew.Write("Nominal_Age_Product", CInt(itmNewAge))
        AM.Userconfigs.Add(cnfNew)

        'Change the current user
        AM.SelectUser(AM.Usernames.Count - 1)

        'Change the user Picture
        If strPicture <> "" Then
            ' ChangeUserPicture works on m_intSelected, so it is pointed at the new user first.
            m_intSelected = AM.Usernames.Count - 1
            ChangeUserPicture(strPicture)
        End If

        'Start the wizard
        frmWizard.Display(New WizardAccessState(True))
        ' Saves after the wizard so any settings it changed are kept.
        AM.SaveUserConfigs(False)

        'Refresh to allow changes
        UserChanged()
    End Sub

    ''' <summary>
    ''' Shared so other forms can validate names the same way. It shows its own message on each
    ''' failure except an empty name, which fails silently.
    ''' </summary>
    Friend Shared Function CheckUserName(ByVal strName As String) As Boolean
        If strName = "" Then Return False

        'Check the name does not exist
        If AM.Usernames.Any(Function(s As String) String.Compare(s, strName, True) = 0) Then
            MsgBox(Strings.Item("User_Name_Exists"))
            Return False
        End If

        'Teacher is special!
        If String.Compare(strName, "Teacher", True) = 0 Then
            MsgBox(Strings.Item("User_Name_Exists"))
            Return False
        End If

        'Check for illegal chars - _
        If strName.Contains("_") Then
            MsgBox(Strings.Item("User_Name_Illegal_Char").Replace("%0", "_"))
            Return False
        End If

        'Check for illegal chars - File name
        For Each chrIllegal In Path.GetInvalidFileNameChars
            If strName.Contains(chrIllegal) Then
                MsgBox(Strings.Item("User_Name_Illegal_Char").Replace("%0", chrIllegal))
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub btnUserDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserDelete.Click
        If AM.Usernames.Count <= 1 OrElse Me.SelectedUser < 0 Then Exit Sub
        If MsgBox(Strings.Item("User_Delete_Confirm"), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub

        ' DeleteCurrentUser works on the current user, so the selected one is made current first.
        AM.UserIndex = Me.SelectedUser
        AM.DeleteCurrentUser()

        'Update the page
        m_objRootPage = StartUserSelection.GetUserSelection(True)
        DisplayRootPage()
    End Sub

    Private Sub btnUserRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserRename.Click
        If Me.SelectedUser < 0 Then Exit Sub
        Dim strName As String = InputBox(Strings.Item("User_Enter_Name"))
        If strName = "" Then Exit Sub
        ' Re-entering the same name, in any case, does nothing.
        If String.Compare(strName, Me.SelectedName, True) = 0 Then Exit Sub

        'Strip out the name
        If String.Compare(strName, Strings.Item("User_Unnamed"), True) = 0 Then strName = ""

        'Check the name
        If Not CheckUserName(strName) Then Exit Sub

        Dim intUser As Integer = Me.SelectedUser
        ' strNew holds the user's existing name, used to find the old folder and config file.
        Dim strNew As String = AM.Usernames(intUser)

        'Rename the user's files
        Try
            ' The folder moves only if it exists, but the config file must move. The name list is
            ' changed only after both moves succeed, so a failure leaves the user as it was.
            If Directory.Exists(AM.UserPath(strNew)) Then Directory.Move(AM.UserPath(strNew), AM.UserPath(strName))
            File.Move(AM.ConfigFolder & Path.DirectorySeparatorChar & AM.UserConfigFile(strNew), AM.ConfigFolder & "\" & AM.UserConfigFile(strName))
        Catch ex As Exception
            LogSubError(ex)
            MsgBox(Strings.Item("User_Rename_FolderFailed"))
            Exit Sub
        End Try

        AM.Usernames(intUser) = strName

        'Update the page
        m_objRootPage = StartUserSelection.GetUserSelection(True)
        DisplayRootPage()

        'Update the panel
        SelectButton(intUser)
    End Sub

    Private Sub btnUserExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserExport.Click
        If Me.SelectedUser < 0 Then Exit Sub
        ' Suggests "<display name>.spluser" as the file name.
        Dim strFilename As String = FileDialog.ShowSave(FileDialog.Context.UserExport, _
                                 "[Filter_User]", _
                                 AM.UserDisplayName(Me.SelectedUser) & ".spluser")
        If strFilename = "" Then Exit Sub

        'Save the user if necessary
        If m_bolChanged Then
            AM.SaveUserConfigs(False)
            m_bolChanged = False
        End If

        Dim colFiles As New Dictionary(Of String, String)
        Dim colUserFiles As New List(Of String)

        'Get the config
        Dim cnfUser As Config = AM.Userconfigs(Me.SelectedUser)
        ' External files are collected into colFiles (its values are source paths) and user menu
        ' files into colUserFiles.
        If cnfUser.Start IsNot Nothing Then cnfUser.Start.ListExternalFiles(colFiles, colUserFiles)

        'Warn if there are more than a few files
        If colFiles.Count Then
            Select Case MsgBox(Strings.Item("Intro_Export_Include_Files"), MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.Cancel : Exit Sub
                Case MsgBoxResult.No : colFiles.Clear()
            End Select
        End If

        'Do the actual export
        Using objData As New DataWriter(strFilename, FileMarkers.Document)
            objData.Write(cnfUser.Document)

            'Write external files
            objData.Write(colFiles.Count)
            For Each kvpFile In colFiles.Values
                objData.Write(kvpFile)
                objData.EmbedFile(kvpFile, True)
            Next

            objData.Write(colUserFiles.Count)
            For Each strUserFile As String In colUserFiles
                objData.Write(strUserFile)
                ' User files are read from the user's MenuFiles folder as "<name>.splash".
                objData.EmbedFile(AM.UserPath(AM.Usernames(Me.SelectedUser)) & Path.DirectorySeparatorChar & "MenuFiles" & Path.DirectorySeparatorChar & strUserFile & ".splash", True)
            Next
        End Using
    End Sub

    Private Sub btnUserImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserImport.Click
        'Make sure the current config is correct - yes I know we save changes - but it's safer to do this
        If Me.SelectedUser >= 0 Then AM.SelectUser(Me.SelectedUser)
        SaveChanges()

        Dim strFilename As String = FileDialog.ShowOpen(FileDialog.Context.UserExport, _
                                 "[Filter_User]", _
                                 "")
        If strFilename = "" Then Exit Sub

        'Get the name of the user
        Dim frm As New frmImportUser(Path.GetFileNameWithoutExtension(strFilename), Me.SelectedUser >= 0)
        If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim strName As String = frm.ResultingName

        DoImport(strFilename, strName)
    End Sub

    Private Sub DoImport(ByVal strFilename As String, ByVal strNewName As String)
        ' A new name first creates a user from the default config for the current nominal age,
        ' makes it current and selects its button, so later steps using SelectedUser refer to it.
        If strNewName <> "" Then
            'Add the new user
            AM.Usernames.Add(strNewName)
            AM.Userconfigs.Add(Config.FromFile(AM.InternalFolder & Path.DirectorySeparatorChar & "user_" & AM.NominalAgeString & ".amvcfg", Config.Levels.User))

            'Change the current user
            AM.SelectUser(AM.Usernames.Count - 1)

            'Reload the page
            DisplayRootPage()

            'Select the user
            SelectButton(AM.Usernames.Count - 1)
        End If

        Dim objData As New DataReader(strFilename, FileMarkers.Document)
        Dim dcmImport As Document = Nothing
        Try
            ' A read failure shows the message and closes the reader before leaving.
            dcmImport = objData.ReadData(FileMarkers.Document)
            dcmImport.UpdateReferencesObjectsCreated(dcmImport, objData)
        Catch ex As Exception
            LogSubError(ex)
            MsgBox(Strings.Item("Intro_Import_Error").Replace("%0", ex.Message))
            objData.Close()
            Exit Sub
        End Try
        Dim cnfUser As Config = dcmImport.UserSettings

        'Embed external files
        Dim intCount As Integer = objData.ReadInt32
        ' External files are extracted into a folder the user picks, keeping only each file's name
        ' part. The document's references are then remapped to that folder.
        If intCount > 0 Then
            MsgBox(Strings.Item("Intro_Import_Included_Files"))
            If Not dlgFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                objData.Close()
                Exit Sub
            End If

            Dim strFailReason As String = ""
            Dim intFails As Integer = 0
            For intLoop As Integer = 0 To intCount - 1
                'Extract the file
                Try
                    Dim strName As String = objData.ReadString
                    Dim strFull As String = dlgFolder.SelectedPath & Path.DirectorySeparatorChar & Path.GetFileName(strName)
                    objData.ExtractEmbeddedFile(strFull)

                Catch ex As Exception
                    intFails = intFails + 1
                    ' Only the first failure's message is kept; later failures are just counted.
                    If intFails = 1 Then strFailReason = ex.Message
                    LogSubError(ex)
                End Try
            Next

            'Include a list of failed extractions
            If intFails > 0 AndAlso MsgBox(Strings.Item("Intro_Import_Included_Files_Failed").Replace("%0", intFails.ToString).Replace("%1", strFailReason), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                objData.Close()
                Exit Sub
            End If
            cnfUser.Start.RemapExternalFiles(dlgFolder.SelectedPath)
        End If

        'Read in user files
        If objData.Version >= 86 Then
            intCount = objData.ReadInt32
            For intLoop As Integer = 0 To intCount - 1
                ' Each entry is resolved with GetFullPath, so ".." parts are applied before
                ' checking. The check requires the base folder plus a separator, so "..\x" is
                ' rejected and so is a sibling folder like "MenuFilesX".
                Dim strBase As String = Path.GetFullPath(AM.UserPath(If(strNewName = "", Me.SelectedName, strNewName)) & Path.DirectorySeparatorChar & "MenuFiles")
                Dim strFile As String = Path.GetFullPath(strBase & Path.DirectorySeparatorChar & objData.ReadString & ".splash")
                Dim strPrefix As String = strBase.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
                If Not strFile.StartsWith(strPrefix, StringComparison.OrdinalIgnoreCase) Then
                    objData.Close()
                    MsgBox(Strings.Item("Intro_Import_Error").Replace("%0", strFile))
                    Exit Sub
                End If
                Dim strFolder As String = Path.GetDirectoryName(strFile)
                ' Entry names may include subfolders, which are created before extraction.
                If Not Directory.Exists(strFolder) Then Directory.CreateDirectory(strFolder)
                objData.ExtractEmbeddedFile(strFile)
            Next
        End If

        objData.Close()
        ' The imported settings replace the selected user's config.
        AM.Userconfigs(Me.SelectedUser) = cnfUser

        'Resave the user
        If AM.UserIndex = Me.SelectedUser Then
            Config.User(0) = cnfUser
            UserChanged()
            AM.SaveUserConfigs(False)
        End If
        UpdateUserPanel()
    End Sub

    Private Sub btnUserPicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserPicture.Click
        If m_intSelected < 0 Then Exit Sub

        Dim strFolder As String = AppCustomization.GetBrowzableResourceFolder("Avatars")
        ' The teacher entry browses a separate avatars folder.
        If m_intSelected >= AM.Usernames.Count Then
            strFolder = AppCustomization.GetBrowzableResourceFolder("Avatars_Teacher")
        End If

        Dim strFilename As String = FileDialog.ShowOpen(FileDialog.Context.AvatarImage, _
                         "", _
                         strFolder)
        If strFilename = "" Then Exit Sub

        ChangeUserPicture(strFilename)
    End Sub

    Private Sub btnDefaultPicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefaultPicture.Click
        ' For the teacher, the picture stored in Config.User(1) is cleared and saved, then the
        ' root page is rebuilt and the teacher button reselected.
        If m_intSelected >= AM.Usernames.Count Then
            Config.User(1).Picture = Nothing
            AM.SaveUserConfigs(False)
            If TypeOf m_objRootPage Is StartUserSelection Then
                m_objRootPage = StartUserSelection.GetUserSelection(True)
            End If
            DisplayRootPage()
            SelectButton(AM.Usernames.Count)

            Exit Sub
        End If

        ' Regular users get the default image file for their nominal age, applied like any chosen
        ' picture.
        ChangeUserPicture(StartUser.GetDefaultUserImageFile(AM.Userconfigs(Me.SelectedUser).NominalAge))
    End Sub

    Private Sub ChangeUserPicture(ByVal strFilename As String)
        'Load the image
        Dim imgNew As MemoryImage
        Try
            imgNew = New MemoryImage(strFilename)
            ' GetImage forces the file to decode here, so an unreadable image fails before
            ' anything is assigned.
            imgNew.GetImage()
        Catch ex As Exception
            LogSubError(ex)
            MsgBox(ex.Message)
            Exit Sub
        End Try

        'Assign the image
        If m_intSelected >= AM.Usernames.Count Then
            Config.User(1).Picture = imgNew
            AM.SaveUserConfigs(False)
        Else
            AM.Userconfigs(Me.SelectedUser).Picture = imgNew

            'Save if necessary
            If AM.UserIndex = Me.SelectedUser Then
                m_bolChanged = True
            Else
                AM.Userconfigs(Me.SelectedUser).SaveTo(AM.ConfigFolder & "\" & AM.UserConfigFile(AM.Usernames(Me.SelectedUser)))
            End If
        End If

        'Reload the root page (or the user page)
        Dim intUser As Integer = m_intSelected
        If TypeOf m_objRootPage Is StartUserSelection Then
            m_objRootPage = StartUserSelection.GetUserSelection(True)
        End If
        DisplayRootPage()

        'Reselect the user
        SelectButton(intUser)
    End Sub

    Private Sub UserChanged()
        'Reset history
        m_colHistory.Clear()
        m_colDeleted.Clear()

        'Get the new page
        GetPageForCurrentUser()
        DisplayRootPage()

        'Flag changes
        m_bolChanged = False

        AnimateTop()

        SetWindowTitle()
    End Sub

    Private Sub SetWindowTitle()
        Dim s As New StringBuilder
        s.Append(Strings.Item("App"))
        s.Append(" (v").Append(SoftwareVersion.VersionString).Append(")")
        ' Gives "<app> (v<version>) - <name>". The name is left off for the teacher, on the user
        ' selection page and for an empty name.
        If AM.User <> Users.Teacher AndAlso Not TypeOf m_objPage Is StartUserSelection AndAlso AM.Usernames(AM.UserIndex) <> "" Then
            s.Append(" - ").Append(AM.Usernames(AM.UserIndex))
        End If
        Me.Text = s.ToString
    End Sub

    Private Sub btnUserSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserSettings.Click
        If Me.SelectedUser < 0 Then Exit Sub

        ' The user is made current first, since the editor is handed Config.User(0).
        AM.SelectUser(m_intSelected)
        frmEditConfig.EditConfig(Config.Levels.User, Nothing, Config.User(0))
    End Sub

#Region "Software"

    ''' <summary>
    ''' Shell folder ID for the all-users Start Menu, passed to SHGetSpecialFolderPath.
    ''' </summary>
    Private Const CSIDL_COMMON_STARTMENU As Integer = &H16
    Private Declare Auto Function SHGetSpecialFolderPath Lib "shell32.dll" (ByVal hwndOwner As IntPtr, ByVal lpszPath As StringBuilder, ByVal nFolder As Integer, ByVal fCreate As Boolean) As Boolean

    Private Sub PopulateSoftwareList()
        ' The request time is recorded on every call, even when no new search starts.
        m_tmSoftware = Now

        ' The search runs once. The list is created here on the UI thread before the worker
        ' starts, so later calls see it as non-Nothing and do not start another.
        If m_colSoftware Is Nothing Then
            'Start the search
            lstSoftware.UseWaitCursor = True
            lblSoftwareWait.Visible = True
            ' Refresh paints the wait label at once, before the worker starts.
            lblSoftwareWait.Refresh()

            m_colSoftware = New List(Of ExternalSoftware)
            Dim thdSearch As New Threading.Thread(AddressOf DoSoftwareSearch)
            thdSearch.Start()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread: the per-user Start Menu, then the common one through a
    ''' 260-character buffer. It sorts the results and uses Invoke to run SoftwareSearchComplete on
    ''' the UI thread, with True on success or False after a logged error.
    ''' </summary>
    Private Sub DoSoftwareSearch()
        Try
            DoSoftwareSearch(Environment.GetFolderPath(Environment.SpecialFolder.StartMenu))

            Dim strFolder As New StringBuilder(260)
            SHGetSpecialFolderPath(IntPtr.Zero, strFolder, CSIDL_COMMON_STARTMENU, False)
            DoSoftwareSearch(strFolder.ToString)

            m_colSoftware.Sort()
            Me.Invoke(New FNSoftwareSearchComplete(AddressOf SoftwareSearchComplete), True)
        Catch ex As Exception
            LogSubError(ex)
            Me.Invoke(New FNSoftwareSearchComplete(AddressOf SoftwareSearchComplete), False)
        End Try
    End Sub

#End Region

End Class
