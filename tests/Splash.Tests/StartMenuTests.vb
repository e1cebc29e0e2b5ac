''' <summary>
''' Issue 11, job 1: the start menu's pages of buttons, as each user's settings hold them.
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

End Class
