Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The program starts, and the licence check at start stays in force.
''' </summary>
Public Class StartTests

    Private Shared Function NewTempFolder(ByVal strName As String) As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath, strName & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    ''' <summary>
    ''' Splash.exe, started with its shared folder named in customize.xml, makes that folder with its
    ''' logs, loads its settings and strings, and then rests at the licence check, which refuses.
    ''' </summary>
    <Fact>
    Public Sub Start_SetsUpSharedFolder_AndRestsAtLicenceCheck()
        Dim strTemp As String = NewTempFolder("SplashStart")
        Dim strProgram As String = Path.Combine(strTemp, "program")
        Dim strShared As String = Path.Combine(strTemp, "Splash2")
        Directory.CreateDirectory(strProgram)
        ' The test folder itself, not the shadow copy that holds only the assemblies loaded so far
        Dim strBin As String = AppDomain.CurrentDomain.BaseDirectory
        For Each strFile As String In Directory.GetFiles(strBin)
            If {".exe", ".dll", ".config"}.Contains(Path.GetExtension(strFile).ToLower) Then File.Copy(strFile, Path.Combine(strProgram, Path.GetFileName(strFile)))
        Next
        File.WriteAllText(Path.Combine(strProgram, "customize.xml"), "<Customize><Values><SharedFolder>" & strShared & "</SharedFolder></Values></Customize>")

        Dim strPermanent As String = Path.Combine(strShared, "permanent.txt")
        Dim objStart As New ProcessStartInfo("mono", """" & Path.Combine(strProgram, "Splash.exe") & """") With {.UseShellExecute = False}
        Using objProcess As Process = Process.Start(objStart)
            Try
                Dim dtEnd As Date = Now.AddSeconds(90)
                Do Until Now > dtEnd OrElse objProcess.HasExited OrElse (File.Exists(strPermanent) AndAlso File.ReadAllText(strPermanent).Contains("No licence available"))
                    Threading.Thread.Sleep(250)
                Loop
                Assert.False(objProcess.HasExited, "Splash ended before the licence check")
                Assert.Contains("No licence available", File.ReadAllText(strPermanent))
            Finally
                If Not objProcess.HasExited Then objProcess.Kill()
            End Try
        End Using
        Assert.True(Directory.Exists(Path.Combine(strShared, "Stamps")))
        Dim strLog As String = File.ReadAllText(Path.Combine(strShared, "log.txt"))
        Assert.Contains("Starting, version = " & SoftwareVersion.VersionString, strLog)
        Assert.Contains("SharedFolder = " & strShared, strLog)
        Directory.Delete(strTemp, True)
    End Sub

    ''' <summary>
    ''' A config written to a file reads back with its values, folders and recent files.
    ''' </summary>
    <Fact>
    Public Sub Config_WrittenAndReadBack()
        Dim strFile As String = Path.Combine(NewTempFolder("SplashConfig"), "user.amvcfg")
        Dim objConfig As New Config
        objConfig.Write(Config.Current_User, "Ann")
        objConfig.Write(Config.Radius_Step, 2.5F)
        objConfig.Write(Config.Page_Size, New SizeF(210, 297))
        objConfig.Write(Config.Access_Method, Config.AccessMethods.Keyboard)
        objConfig.ShapeFolders.Add(New Config.ShapeFolder("Mine"))
        objConfig.RememberFile("a.splash")
        objConfig.SaveTo(strFile)

        Dim objRead As Config = Config.FromFile(strFile, Config.Levels.User)
        Assert.Equal("Ann", objRead.ReadString(Config.Current_User))
        Assert.Equal(2.5F, objRead.ReadSingle(Config.Radius_Step))
        Assert.Equal(New SizeF(210, 297), objRead.ReadSize(Config.Page_Size))
        Assert.Equal(Config.AccessMethods.Keyboard, CType(objRead.ReadInteger(Config.Access_Method), Config.AccessMethods))
        Assert.Equal(objConfig.ShapeFolders(0).ID, objRead.ShapeFolders.Single.ID)
        Assert.Equal("Mine", objRead.ShapeFolders.Single.Name)
        Assert.Equal({"a.splash"}, objRead.RecentFiles.ToArray)
        Assert.True(objRead.IdenticalTo(objConfig))
        Assert.NotNull(objRead.Document)
    End Sub

    ''' <summary>
    ''' A learner made and the teacher's settings changed are saved as the program saves them, and
    ''' the next start lists the learner, with its settings, and reads the teacher's settings.
    ''' </summary>
    <Fact>
    Public Sub UserAndTeacher_Saved_FoundAtNextStart()
        Dim objApp As AMApplication = TestApplication.Create()
        objApp.CreateDefaultUser(LicenceBlock.Products.SplashJunior).Write(Config.Speech_Volume, 40)
        Config.User(1).Write(Config.Speech_Volume, 60)
        objApp.SaveUserConfigs(False)

        Dim strName As String = objApp.Usernames.Single
        RestartUsers(objApp)
        Assert.Equal({strName}, objApp.Usernames.ToArray)
        Assert.Equal(40, objApp.LoadConfig(objApp.UserConfigFile(strName), Config.Levels.User).ReadInteger(Config.Speech_Volume))
        Assert.Equal(60, objApp.LoadConfig("teacher.amvcfg", Config.Levels.User).ReadInteger(Config.Speech_Volume))
    End Sub

    ''' <summary>
    ''' The users listed again as the next start lists them from the shared folder
    ''' </summary>
    Private Shared Sub RestartUsers(ByVal objApp As AMApplication)
        objApp.Usernames.Clear()
        objApp.Userconfigs.Clear()
        GetType(AMApplication).GetMethod("InitialiseUsers", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(objApp, Nothing)
    End Sub

    ''' <summary>
    ''' On a new shared folder the teacher's settings, read as the start reads them (from
    ''' the install folder's default), changed and saved as the settings dialog's OK saves them, are
    ''' read at the next start.
    ''' </summary>
    <Fact>
    Public Sub TeacherSettings_NewSharedFolder_FoundAtNextStart()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Config.User(1) = objApp.LoadConfig("teacher.amvcfg", Config.Levels.User)
        Config.User(1).Write(Config.Speech_Volume, 60)
        objApp.SaveUserConfigs(False)
        Assert.Equal(60, objApp.LoadConfig("teacher.amvcfg", Config.Levels.User).ReadInteger(Config.Speech_Volume))
    End Sub

    ''' <summary>
    ''' A learner added from the menu with a picture, then another learner chosen, is
    ''' listed at the next start with its picture.
    ''' </summary>
    <Fact>
    Public Sub NewUserWithPicture_OtherChosen_FoundAtNextStart()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Using frm As frmMenu = TestApplication.CreateMenu()
            FormsDriver.WhileShown(Of frmWizard)(
                Function() FormsDriver.WhileShown(Of frmNewUser)(
                    Function()
                        FormsDriver.Click(FormsDriver.Field(Of Control)(frm, "btnUserAdd"))
                        Return DialogResult.OK
                    End Function,
                    Sub(dlg)
                        FormsDriver.Field(Of TextBox)(dlg, "txtName").Text = "Zoe"
                        ' The file the picture dialog returns
                        GetType(frmNewUser).GetField("m_strPicture", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(dlg, Path.Combine(objApp.ResFolder, "Avatars", "face13.png"))
                        FormsDriver.Click(FormsDriver.Field(Of Button)(dlg, "btnOK"))
                    End Sub),
                Sub(dlg) dlg.DialogResult = DialogResult.Cancel)
        End Using
        objApp.SelectUser(0)
        RestartUsers(objApp)
        Assert.Contains("Zoe", objApp.Usernames)
        Assert.NotNull(objApp.LoadConfig(objApp.UserConfigFile("Zoe"), Config.Levels.User).Picture)
    End Sub

    ''' <summary>
    ''' The applied settings take each value from the config with priority, and fall back to the
    ''' default only when no config holds it.
    ''' </summary>
    <Fact>
    Public Sub AppliedConfig_PriorityAndDefaults()
        Dim objSystem As New Config, objUser As New Config
        objSystem.Write(Config.Multiple_Documents, True)
        objSystem.Write(Config.Access_Method, Config.AccessMethods.Pointer)
        objUser.Write(Config.Multiple_Documents, False)
        Dim objApplied As New AppliedConfig
        objApplied.AddConfigAtEnd(objSystem)
        objApplied.AddConfigWithPriority(objUser)
        Assert.False(objApplied.ReadBoolean(Config.Multiple_Documents, True))
        Assert.True(objApplied.Pointer_User)
        Assert.False(objApplied.Keyboard_User)
        Assert.Equal(7, objApplied.ReadInteger("Absent", 7))
        Assert.Null(objApplied.ReadBooleanAsNullable("Absent"))
    End Sub

End Class
