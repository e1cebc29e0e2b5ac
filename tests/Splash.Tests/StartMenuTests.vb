''' <summary>
''' The start menu's pages of buttons, as each user's settings hold them.
''' </summary>
Public Class StartMenuTests

    <Fact>
    Public Sub UserSelection_ListsUsers_ThenTeacher()
        TestApplication.Create("Ann", "Ben")
        Dim objRoot As StartUserSelection = StartUserSelection.GetUserSelection(True)
        Assert.Equal({"Ann", "Ben"}, objRoot.Items.OfType(Of StartUser).Select(Function(X) X.Text).ToArray)
        Assert.IsType(Of StartTeacher)(objRoot.Items.Last)
        Assert.Equal(2, StartUserSelection.GetUserSelection(False).Items.Count)
    End Sub

    ''' <summary>
    ''' A user's menu, with a page inside it holding a file, is saved in the user's settings and
    ''' read back the same; the files of its pages have their places in the user's folder.
    ''' </summary>
    <Fact>
    Public Sub UserMenu_SavedAndReadBack()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim objRoot As New StartRoot
        Dim objFolder As New StartCustomFolder(objRoot) With {.Text = "Maths"}
        objRoot.Items.Add(objFolder)
        objFolder.Items.Add(New StartUserFile("/tmp/shapes.splash", objFolder) With {.Text = "Shapes"})
        Config.User(0).Start = objRoot
        Dim strFile As String = Path.Combine(objApp.ConfigFolder, objApp.UserConfigFile("Ann"))
        Config.User(0).SaveTo(strFile)

        Dim objRead As StartRoot = DirectCast(Config.FromFile(strFile, Config.Levels.User).Start, StartRoot)
        Dim objReadFolder As StartCustomFolder = DirectCast(objRead.Items.Single, StartCustomFolder)
        Assert.Equal("Maths", objReadFolder.Text)
        Dim objReadFile As StartUserFile = DirectCast(objReadFolder.Items.Single, StartUserFile)
        Assert.Equal("Shapes", objReadFile.Text)
        Assert.Equal("/tmp/shapes.splash", objReadFile.File)
        Assert.Same(objReadFolder, objReadFile.Parent)
        Assert.Equal(Path.Combine(objApp.UserPath("Ann"), AMApplication.MenuFiles, "Maths", "Shapes.splash"), objApp.StartItemPath(objReadFile, "Ann"))
    End Sub

    <Fact>
    Public Sub Users_AddedAndDeleted()
        Dim objApp As AMApplication = TestApplication.Create("Ann", "Ben")
        objApp.SelectUser(1)
        Assert.Same(objApp.Userconfigs(1), Config.User(0))
        objApp.DeleteCurrentUser()
        Assert.Equal({"Ann"}, objApp.Usernames.ToArray)
        Assert.Same(objApp.Userconfigs(0), Config.User(0))
        ' The last user is never deleted
        objApp.DeleteCurrentUser()
        Assert.Single(objApp.Usernames)
    End Sub

    ''' <summary>
    ''' A learner's file imported into the selected learner puts its menu files in that learner's folder.
    ''' </summary>
    <Fact>
    Public Sub Import_IntoSelectedLearner_MenuFilesInItsFolder()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim strMenuFile As String = Path.Combine(objApp.SharedFolder, "Sums.splash")
        File.WriteAllText(strMenuFile, "sums")
        Dim objDocument As New Document(True)
        objDocument.UserSettings = New Config
        Dim strImport As String = Path.Combine(objApp.SharedFolder, "Ann.spluser")
        Using objData As New DataWriter(strImport, FileMarkers.Document)
            objData.Write(objDocument)
            objData.Write(0)
            objData.Write(1)
            objData.Write("Sums")
            objData.EmbedFile(strMenuFile, True)
        End Using
        Using frm As frmMenu = TestApplication.CreateMenu()
            GetType(frmMenu).GetMethod("SelectButton", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {0})
            GetType(frmMenu).GetMethod("DoImport", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {strImport, ""})
        End Using
        Assert.Equal("sums", File.ReadAllText(Path.Combine(objApp.UserPath("Ann"), AMApplication.MenuFiles, "Sums.splash")))
    End Sub

    ''' <summary>
    ''' The menu window: choosing a user shows the user's menu, a folder's button opens its page,
    ''' up and home go back, and up from the user's menu returns to the choice of users.
    ''' </summary>
    <Fact>
    Public Sub Menu_BrowsesUserFolderAndBack()
        Dim objFolder As StartCustomFolder = UserMenu()
        Using frm As frmMenu = TestApplication.CreateMenu()
            Assert.Equal({"Ann", Strings.Item("User_Teacher")}, Buttons(frm).Select(Function(X) X.Item.Text).ToArray)
            Choose(frm, frm(0))
            Assert.Same(objFolder, frm(0).Item)
            Choose(frm, frm(0))
            Assert.Equal("Shapes", frm(0).Item.Text)
            FormsDriver.Click(FormsDriver.Field(Of Control)(frm, "btnUp"))
            Assert.Same(objFolder, frm(0).Item)
            Choose(frm, frm(0))
            FormsDriver.Click(FormsDriver.Field(Of Control)(frm, "btnHome"))
            Assert.Same(objFolder, frm(0).Item)
            FormsDriver.Click(FormsDriver.Field(Of Control)(frm, "btnUp"))
            Assert.Equal("Ann", frm(0).Item.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Back at the menu from three open worksheets, the first with a custom palette of its settings
    ''' open beside it for editing: all of them are closed.
    ''' </summary>
    <Fact>
    Public Sub Menu_Redisplayed_ClosesDocumentsAndTheirOpenPalette()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Config.User(0).Write(Config.Multiple_Documents, True)
        Dim objWorksheet As New Document(False) With {.UserSettings = New Config}
        Dim objPalette As New Document(False) With {.PaletteWithin = objWorksheet.UserSettings}
        objWorksheet.UserSettings.CustomPalettes.Add(objPalette)
        Using frm As frmMenu = TestApplication.CreateMenu()
            For Each objDocument As Document In {objWorksheet, objPalette, New Document(False)}
                objApp.SelectDocument(objDocument)
            Next
            Assert.Equal(3, objApp.DocumentsCount)
            frm.Redisplay()
            Assert.Equal(1, objApp.DocumentsCount)
            Assert.Null(objApp.CurrentDocument)
        End Using
    End Sub

    ''' <summary>
    ''' In edit mode a page added through the appearance dialog joins the user's menu; a button
    ''' selected and deleted leaves it, and undelete puts it back.
    ''' </summary>
    <Fact>
    Public Sub Menu_EditMode_AddDeleteUndelete()
        Dim objFolder As StartCustomFolder = UserMenu()
        Using frm As frmMenu = TestApplication.CreateMenu()
            Choose(frm, frm(0))
            FormsDriver.Field(Of ToolStripMenuItem)(frm, "mnuEditMode").PerformClick()
            FormsDriver.WhileShown(Of frmStartPageAppearance)(
                Function()
                    FormsDriver.Click(FormsDriver.Field(Of Control)(frm, "btnAddPage"))
                    Return DialogResult.OK
                End Function,
                Sub(dlg)
                    FormsDriver.Field(Of TextBox)(dlg, "txtText").Text = "Sums"
                    FormsDriver.Click(FormsDriver.Field(Of Button)(dlg, "btnOK"))
                End Sub)
            Dim objRoot As StartPage = objFolder.Parent
            Assert.Equal({"Maths", "Sums"}, objRoot.Items.Select(Function(X) X.Text).ToArray)
            Assert.Equal(2, Buttons(frm).Count)

            ' An empty page goes without a question
            frm(1).TriggerClick()
            FormsDriver.Click(FormsDriver.Field(Of Control)(frm, "btnDelete"))
            Assert.Equal({"Maths"}, objRoot.Items.Select(Function(X) X.Text).ToArray)
            Assert.Single(Buttons(frm))
            FormsDriver.Click(FormsDriver.Field(Of Control)(frm, "btnUndelete"))
            Assert.Equal({"Maths", "Sums"}, objRoot.Items.Select(Function(X) X.Text).ToArray)
            Assert.Equal("Sums", frm(1).Item.Text)
        End Using
    End Sub

    ''' <summary>
    ''' A worksheet of a resource package chosen by the teacher: the dialog offers it to a
    ''' learner, and the menu then shows that learner's menu for placing it.
    ''' </summary>
    <Fact>
    Public Sub TeacherWorksheet_OfferedToLearner()
        Dim objFolder As StartCustomFolder = UserMenu()
        Dim strSource As String = Path.Combine(Misc.AM.SharedFolder, "source")
        PackageTests.SaveWorksheet(Path.Combine(strSource, "Shapes", "Triangles.splash"))
        Dim objList As New WorksheetList With {.Name = "Maths", .ResourceType = WorksheetList.ResourceTypes.Worksheet}
        objList.ScanFolder(strSource, Path.Combine(Misc.AM.SharedFolder, "maths.splix"), False, False)
        Dim objItem As New StartResource(WorksheetList.FromIndexFile(Path.Combine(Misc.AM.SharedFolder, "maths.splix")).Worksheets.Values.Single, Nothing)
        Using frm As frmMenu = TestApplication.CreateMenu()
            Misc.AM.User = Users.Teacher
            FormsDriver.WhileShown(Of frmTeacherWorksheet)(
                Function() If(objItem.Start(Nothing, frm), DialogResult.OK, DialogResult.Cancel),
                Sub(dlg)
                    FormsDriver.Click(FormsDriver.Field(Of RadioButton)(dlg, "rdoAddUser"))
                    FormsDriver.Field(Of ListBox)(dlg, "lstUsers").SelectedIndex = 0
                    FormsDriver.Click(FormsDriver.Field(Of Button)(dlg, "btnGo"))
                End Sub)
            Assert.Same(objItem, FormsDriver.Field(Of StartItem)(frm, "m_objPlacing"))
            Assert.Equal(Users.User, Misc.AM.User)
            Assert.Same(objFolder, frm(0).Item)
        End Using
    End Sub

    ''' <summary>
    ''' A button clicked while its hover animation still runs completes its selection
    ''' once.
    ''' </summary>
    <Fact>
    Public Sub Button_ClickedWhileHoverAnimates_SelectionCompletesOnce()
        UserMenu()
        Using frm As frmMenu = TestApplication.CreateMenu()
            Dim btn As StartButton = frm(0), intCompleted As Integer = 0
            AddHandler btn.SelectionComplete, Sub() intCompleted += 1
            GetType(Control).GetMethod("OnMouseEnter", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(btn, {EventArgs.Empty})
            Assert.True(AnimationController.HasAnimation(btn))
            FormsDriver.Click(btn)
            FormsDriver.WaitFor(Function() Not AnimationController.HasAnimation(btn))
            Assert.Equal(1, intCompleted)
            ' The start it queued is dropped: the menu's timer outlives the test's menu.
            FormsDriver.Field(Of List(Of Action))(frm, "m_colDelayedCalls").Clear()
        End Using
    End Sub

    ''' <summary>
    ''' Ann's menu: a folder "Maths" holding one file
    ''' </summary>
    Private Shared Function UserMenu() As StartCustomFolder
        TestApplication.Create("Ann")
        Dim objRoot As New StartRoot
        Dim objFolder As New StartCustomFolder(objRoot) With {.Text = "Maths"}
        objRoot.Items.Add(objFolder)
        objFolder.Items.Add(New StartUserFile("/tmp/shapes.splash", objFolder) With {.Text = "Shapes"})
        Config.User(0).Start = objRoot
        Return objFolder
    End Function

    Private Shared Function Buttons(ByVal frm As frmMenu) As IEnumerable(Of StartButton)
        Return FormsDriver.Field(Of Control)(frm, "pnlStartButtons").Controls.OfType(Of StartButton)
    End Function

    ''' <summary>
    ''' A click on the button, its animation run to the end, and the start that the menu then
    ''' defers to its timer
    ''' </summary>
    Private Shared Sub Choose(ByVal frm As frmMenu, ByVal btn As StartButton)
        btn.TriggerClick()
        AnimationController.EnsureNoAnimation(btn, True)
        btn.Complete()
        GetType(frmMenu).GetMethod("tmrTick_Tick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {Nothing, EventArgs.Empty})
    End Sub

End Class
