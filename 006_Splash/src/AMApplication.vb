''' <summary>
''' Central application object, created once with the menu form. The constructor runs startup in a
''' fixed order: folders, then logs, then strings, then resource packages, then the system config,
''' then licences, then users and their configs, and finally CurrentConfig (the system config plus
''' the current user's config). After startup it switches between the menu form and a lazily created
''' editor form. It keeps the list of open documents with a current index. Usernames and Userconfigs
''' are parallel lists selected by UserIndex, and the per-user file and folder path helpers read
''' from them.
''' </summary>
Class AMApplication
    ''' <summary>
    ''' Stays Nothing until ShowMainScreen or ShowDocumentSequence first creates it, so members that
    ''' use it without a check (ShowMenu, BringToFront, PerformAction) need the main screen to have
    ''' been shown.
    ''' </summary>
    Private Editor As frmMain
    ''' <summary>
    ''' Assigned in the constructor and never replaced; this form is shown whenever the editor is
    ''' hidden, and RequestDelayedCall goes through it.
    ''' </summary>
    Friend Menu As frmMenu

    Public Protect As Boolean = False
    Public Speech As Speech2
    Public Const AppName As String = "Splash2"
    Public IsDebug As Boolean = False
    ''' <summary>
    ''' These loggers stay NullLogger instances if the constructor cannot create the log files, so
    ''' later WriteLine calls still have an object to call.
    ''' </summary>
    Friend Log As ILogger = New NullLogger
    Friend LogPermanent As ILogger = New NullLogger
    ''' <summary>
    ''' Read only by the NominalAge property, which decides from this value whether to use it
    ''' directly, compute an age from it, or ask the current user's config.
    ''' </summary>
    Friend NominalProduct As LicenceBlock.Products = LicenceBlock.Products.SplashCombined
    Friend Sound As New System.Media.SoundPlayer
	Friend UsersInitialised As Boolean = False

    ''' <summary>
    ''' After the constructor, InternalFolder equals EXEFolder and ConfigFolder equals SharedFolder.
    ''' Every config, user and package path below is built from one of these.
    ''' </summary>
    Public InternalFolder, SharedFolder, ConfigFolder As String
    Public EXEFolder As String

    ''' <summary>
    ''' Used by ShellOpen and OpenURL on Windows only; the operation argument is declared as Integer
    ''' so that a zero can be passed in place of a verb string.
    ''' </summary>
    Private Declare Ansi Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperationNULL As Integer, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' The steps depend on each other: customisations are loaded before SharedFolder is chosen, AM
    ''' is set before anything calls through it, and strings and packages are loaded before any
    ''' config. The system config is loaded before the users, because InitialiseUsers reads
    ''' Current_User from it. Licence startup also comes first, because creating default users
    ''' checks licences.
    ''' </summary>
    Public Sub New(ByVal frm As frmMenu)
        Menu = frm
        ' Index 0 starts as a Nothing placeholder so that the CurrentDocument setter, which writes
        ' into slot m_intDocumentIndex, has a slot to write to before any document is open.
        m_colDocuments.Add(Nothing)

        EXEFolder = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        ' Must come before SharedFolder is set, because a "SharedFolder" customisation can replace
        ' the default path under the common application data folder.
        AppCustomization.LoadCustomisations(EXEFolder)

        InternalFolder = EXEFolder
        SharedFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), AppName)
        SharedFolder = AppCustomization.GetString("SharedFolder", SharedFolder)
        ConfigFolder = SharedFolder

        Dim bolNewlyCreated As Boolean = False
        Try
            ' Permissions and the migration flag are handled only when this run creates the
            ' folder, so later starts never repeat the old-folder copy.
            If Not IO.Directory.Exists(SharedFolder) Then
                Dim objFolder As IO.DirectoryInfo = IO.Directory.CreateDirectory(SharedFolder)
                'Need to alter the access permissions so all local user accounts are allowed to write here
                ' Access rules exist only on Windows; elsewhere the folder keeps the system's permissions.
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                Dim objSecurity As System.Security.AccessControl.DirectorySecurity = IO.Directory.GetAccessControl(SharedFolder)
                ' The rule gives the built-in Users group full control, and the inheritance flags
                ' pass it on to the files and subfolders created later.
                Dim objSecurityID As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)
                Dim objAccessRule As New System.Security.AccessControl.FileSystemAccessRule(objSecurityID,
                    System.Security.AccessControl.FileSystemRights.FullControl,
                    System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
                    System.Security.AccessControl.PropagationFlags.None,
                    System.Security.AccessControl.AccessControlType.Allow)
                objSecurity.AddAccessRule(objAccessRule)
                IO.Directory.SetAccessControl(SharedFolder, objSecurity)
                End If
                ' Set only after the folder and its permissions were created without error. A
                ' failure never gets here, because the Catch below ends the process.
                bolNewlyCreated = True
            End If
        Catch ex As Exception
            ' End stops the whole process, because nothing later can work without the shared
            ' folder.
            MsgBox("Cannot create required folder: " & SharedFolder & vbNewLine &
                   "Error: " & ex.ToString)
            End
        End Try
        'Now create a subfolder for stamps
        If Not IO.Directory.Exists(SharedFolder & IO.Path.DirectorySeparatorChar & "Stamps") Then IO.Directory.CreateDirectory(SharedFolder & IO.Path.DirectorySeparatorChar & "Stamps")

        ' Assigned here, partway through, because the config loading and user setup below call
        ' back through AM (AM.LoadConfig, AM.Log).
        AM = Me
		Try
			Log = New CLogFile(SharedFolder & IO.Path.DirectorySeparatorChar & "log.txt", 0)
			LogPermanent = New CLogFile(SharedFolder & IO.Path.DirectorySeparatorChar & "permanent.txt", 100000)
            ' Only the permanent log gets date stamps; the ordinary log keeps whatever stamp its
            ' logger uses by default.
            LogPermanent.TimeStampEx = ILogger.TimeStamps.Date
		Catch ex As Exception
			MsgBox("Could not create log files: " & ex.Message)
		End Try
		' These lines go to a NullLogger, and so are dropped, when the log files could not be
		' created above.
		Log.WriteLine("Starting, version = " & SoftwareVersion.VersionString)
		Log.WriteLine("EXEFolder = " & Me.EXEFolder)
		Log.WriteLine("SharedFolder = " & Me.SharedFolder)
		Log.WriteLine("InternalFolder = " & Me.InternalFolder)
		Log.WriteLine("OS = " & System.Environment.OSVersion.ToString)
		Log.WriteLine("64-bit = " & System.Environment.Is64BitOperatingSystem.ToString)
		Log.WriteLine("CLR = " & System.Environment.Version.ToString)
		Engine.CheckThemeOnStartup()

        ' Holds licences from the older folder's system config, if any. They are applied only
        ' after the new system config has been loaded, at which point they replace its licence
        ' set.
        Dim objDict As Dictionary(Of Integer, Licence) = Nothing
        If bolNewlyCreated Then
            LogPermanent.WriteLine("Shared folder created")
            ' The old path swaps AppName for "Splash", so for example <CommonAppData>\Splash2
            ' becomes <CommonAppData>\Splash. Replace changes every occurrence in the path, not
            ' just the last folder name.
            Dim strOldSharedFolder As String = SharedFolder.Replace(AppName, "Splash")
            If IO.Directory.Exists(strOldSharedFolder) Then
                LogPermanent.WriteLine("Old Splash 1 folder exists at " & strOldSharedFolder)
                CopyOldSharedFolder(strOldSharedFolder, SharedFolder)
                'Also attempt to copy any old licences stored in the system config
                If IO.File.Exists(IO.Path.Combine(strOldSharedFolder, "system.amvcfg")) Then
                    ' CopyOldSharedFolder skips files named "system", so the old system config is
                    ' only read here for its licences and is not copied.
                    Dim objOldSystem As Config = Config.FromFile(IO.Path.Combine(strOldSharedFolder, "system.amvcfg"), Config.Levels.System)
                    objDict = objOldSystem.Licences
                End If
            End If
        End If

		'Strings initialisation need to be done before anything creates a config (as defaults may have names)
		Strings.Load()

        'Load resource packages now, before any user shapes are created (as images may end up placed in resource folders)
        InitialiseResourcePackages()
		Log.WriteLine("SystemDPI = " & GUIUtilities.SystemDPI.ToString)

		'Load the shared config
		Config.SystemConfig = AM.LoadConfig("system.amvcfg", Config.Levels.System)
        ' Only a first run that found old licences gets here with objDict set, and the copied
        ' licences overwrite the set loaded from the new system.amvcfg.
        If objDict IsNot Nothing Then
            'We found old licences from somewhere - copy those across
            Config.SystemConfig.Licences = objDict
            Config.SystemConfig.Write("Delta_Applied", 200)
        End If

        ' End stops the process when licence startup reports failure, before any users are set up.
        If Not Licence.Startup() Then End

        ' This fills Usernames and sets UserIndex. When no user files exist it also creates
        ' default users, whose configs it saves and then clears, so the loop below reloads every
        ' user from file.
        InitialiseUsers()

        ' Slot 1 of Config.User holds the config from teacher.amvcfg, and SaveUserConfigs writes
        ' that slot back to the same file. Slot 0 is the current user's config.
        Config.User(1) = AM.LoadConfig("teacher.amvcfg", Config.Levels.User)

		' Builds Userconfigs so that index i always matches Usernames(i); SelectUser,
		' DeleteCurrentUser and the save code rely on this pairing.
		For intI = 0 To Usernames.Count - 1
			' A missing user file falls back to the age-specific default in the install folder.
			' For example, user "Ann" reads "User_Ann.amvcfg", otherwise "user_" &
			' NominalAgeString & ".amvcfg".
			Dim objConfig As Config = AM.LoadConfig(AM.UserConfigFile(Usernames(intI)), Config.Levels.User, "user_" & NominalAgeString & ".amvcfg")
			Userconfigs.Add(objConfig)
		Next
		' InitialiseUsers always leaves at least one name, so the loop has produced at least one
		' config. UserIndex is either 0 or the index of the stored Current_User.
		Config.User(0) = Userconfigs(UserIndex)
		' Activities.ActivityConfigFolder is created here if missing.
		If Not IO.Directory.Exists(Activities.ActivityConfigFolder) Then IO.Directory.CreateDirectory(Activities.ActivityConfigFolder)

        ' Unhandled-exception reporting starts only here, so failures earlier in the constructor
        ' are not passed to frmErrorReport.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf frmErrorReport.UnhandledException
        AddHandler Application.ThreadException, AddressOf frmErrorReport.ThreadException

        ' SelectUser builds CurrentConfig in the same two steps whenever the user changes: the
        ' system config at the end, then the user's config added with priority.
        CurrentConfig = New AppliedConfig
        CurrentConfig.AddConfigAtEnd(Config.SystemConfig)
        CurrentConfig.AddConfigWithPriority(Config.User(0))
    End Sub

    ''' <summary>
    ''' Sums the sizes of the files directly inside the Update folder, not in its subfolders. When
    ''' the total passes the limit, it tries to delete every one of those files.
    ''' </summary>
    Friend Sub CleanUpdate()
        If IO.Directory.Exists(SharedFolder & IO.Path.DirectorySeparatorChar & "Update") Then
            'Corner case - clean up if it's too big
            Dim intSize As Long = 0
            For Each strFile As String In IO.Directory.GetFiles(SharedFolder & IO.Path.DirectorySeparatorChar & "Update", "*.*")
                intSize += New IO.FileInfo(strFile).Length
            Next
            ' The limit is 30,000,000 bytes. For example, a total of 31,457,280 bytes passes it
            ' and is logged as 31457280 / 1048576 = "30.0MB".
            If intSize > 30000000 Then
                Splash.Misc.AM.LogPermanent.WriteLine("Update folder size " & (intSize / (1024 * 1024)).ToString("0.0") & "MB.  Cleaning")
                For Each strFile As String In IO.Directory.GetFiles(SharedFolder & IO.Path.DirectorySeparatorChar & "Update", "*.*")
                    ' A file that cannot be deleted, for example because it is in use, is skipped
                    ' silently and the others are still tried.
                    Try
                        IO.File.Delete(strFile)
                    Catch
                    End Try
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies over the contents of the old Splash 1 data folders upon first Splash 2 start.
    ''' Intentionally copies everything except old log files, system content, update files and deltas
    ''' </summary>
    Private Sub CopyOldSharedFolder(ByVal strOld As String, ByVal strNew As String)
        ' Recursive. Files at this level are copied first, then each allowed subfolder is created
        ' if needed and copied the same way.
        LogPermanent.WriteLine("Copying: " & strOld & " to " & strNew)
        ' One Try covers the whole level, so the first failing copy (File.Copy does not overwrite
        ' an existing file) stops the rest of this folder and is written to the permanent log.
        Try
            For Each strFile As String In IO.Directory.GetFiles(strOld)
                Dim strName As String = IO.Path.GetFileNameWithoutExtension(strFile)
                ' Names are compared without case and without extension, so "Log.txt",
                ' "PERMANENT.txt" and "system.amvcfg" are all skipped.
                If String.Compare(strName, "log", True) = 0 Then Continue For
                If String.Compare(strName, "permanent", True) = 0 Then Continue For
                If String.Compare(strName, "system", True) = 0 Then Continue For
                IO.File.Copy(strFile, IO.Path.Combine(strNew, IO.Path.GetFileName(strFile)))
            Next
            ' Update and Deltas are skipped whatever their case; the Activities comparison uses
            ' the default case-sensitive compare.
            For Each strSubFolder As String In IO.Directory.GetDirectories(strOld)
                Dim strSub As String = IO.Path.GetFileName(strSubFolder)
                If String.Compare(strSub, "Update", True) = 0 Then Continue For
                If String.Compare(strSub, "Deltas", True) = 0 Then Continue For
                If String.Compare(strSub, "Activities") = 0 Then Continue For
                Dim strNewSub As String = IO.Path.Combine(strNew, strSub)
                If Not IO.Directory.Exists(strNewSub) Then IO.Directory.CreateDirectory(strNewSub)
                CopyOldSharedFolder(strSubFolder, strNewSub)
            Next
        Catch ex As Exception
            LogPermanent.WriteLine("Failed to copy old folder: " & strOld & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' "manual" under the install folder.
    ''' </summary>
    Public ReadOnly Property ManualFolder As String
        Get
            Return InternalFolder & IO.Path.DirectorySeparatorChar & "manual"
        End Get
    End Property

    ''' <summary>
    ''' "res" under the install folder.
    ''' </summary>
    Public ReadOnly Property ResFolder As String
        Get
            Return IO.Path.Combine(InternalFolder, "res")
        End Get
    End Property

    ''' <summary>
    ''' Shows a single document in the editor, creating the editor on first use. The current slot is
    ''' reset to index 0 and m_objCurrentDocument is cleared before the setter runs, so the setter's
    ''' CloseDocument gets Nothing and the previous document is not closed. The new document is
    ''' written into slot 0, and any other entries in the list stay as they are.
    ''' </summary>
    Public Sub ShowMainScreen(ByVal objDocument As Document, Optional ByVal bolForceRefocus As Boolean = False)
        StoreEvent("ShowMainScreen bolForceRefocus=" & bolForceRefocus.ToString)

        If Editor Is Nothing Then
            Editor = New frmMain
            SetEditor(Editor)
        End If
        ' If the menu started hidden there is no menu window to copy, so the editor is maximised;
        ' otherwise it takes the menu's position and size.
        If Not Menu.StartedHidden Then
            MatchScreenSizes(Menu, Editor)
        Else
            Editor.WindowState = FormWindowState.Maximized
        End If

        m_intDocumentIndex = 0
        m_objCurrentDocument = Nothing
        ' If objDocument is Nothing, the setter sees no change and does nothing, because the field
        ' was just cleared.
        CurrentDocument = objDocument
        Editor.Display()

        Menu.Hide()

        ' When asked, a timer reactivates the editor after 500 ms; Refocus disposes it on its
        ' first tick, so it fires once.
        If bolForceRefocus Then
            m_tmrRefocus = New Timer
            m_tmrRefocus.Interval = 500
            m_tmrRefocus.Enabled = True
            AddHandler m_tmrRefocus.Tick, AddressOf Refocus
        End If
    End Sub

    ''' <summary>
    ''' Replaces the whole document list with the sequence. colDocuments must contain at least one
    ''' document, since item 0 becomes current.
    ''' </summary>
    Public Sub ShowDocumentSequence(colDocuments As List(Of Document), objStartPage As StartPage)
        StoreEvent("ShowDocumentSequence")
        If Editor Is Nothing Then
            Editor = New frmMain
            SetEditor(Editor)
        End If
        ' The window is sized the same way as in ShowMainScreen.
        If Not Menu.StartedHidden Then
            MatchScreenSizes(Menu, Editor)
        Else
            Editor.WindowState = FormWindowState.Maximized
        End If

        ' The index is reset before the list is replaced, so the setter below writes into slot 0
        ' of the new list.
        m_intDocumentIndex = 0
        m_colDocuments.Clear()
        m_colDocuments.AddRange(colDocuments)
        ' m_objCurrentDocument still holds the previous document here, so the setter closes it,
        ' unless it is the same object as the first document of the sequence.
        CurrentDocument = colDocuments(0)

        ' Unlike ShowMainScreen, the editor is told which start page the sequence came from.
        Editor.DisplaySequence(objStartPage)
        Menu.Hide()
    End Sub

    ''' <summary>
    ''' Set only while a ShowMainScreen refocus is pending; Refocus clears it.
    ''' </summary>
    Private m_tmrRefocus As Timer
    ''' <summary>
    ''' Tick handler: disposes the timer first so it cannot fire again. Activation errors are
    ''' ignored, for example when the editor has been closed in the meantime.
    ''' </summary>
    Private Sub Refocus(sender As Object, e As EventArgs)
        m_tmrRefocus.Dispose()
        m_tmrRefocus = Nothing
        Try
            Editor.Activate()
            Editor.Focus()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Closes down the current main screen of the program, and opens up a new one, for 64-bit requirements
    ''' </summary>
    <ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub ReopenMainScreen(ByVal objDocument As Document)
        ' Disposes the current editor and tells SetEditor it is gone, so that ShowMainScreen
        ' builds a fresh one.
        If Editor IsNot Nothing Then
            Editor.Dispose()
            Editor = Nothing
            SetEditor(Nothing)
        End If
        ShowMainScreen(objDocument)
    End Sub

    ''' <summary>
    ''' Needs the editor to exist. A teacher session is switched back to the User role before the
    ''' menu is shown.
    ''' </summary>
    Public Sub ShowMenu()
        StoreEvent("ShowMenu")
        ' Called before the role change and before hiding; CloseApplication makes the same call
        ' before exiting.
        Editor.LeavingScreen()
        ' This goes through the User property setter, so OnSettingsChanged and the button style
        ' reset run when the role actually changes.
        If User = Users.Teacher Then User = Users.User
        Editor.Hide()
        Menu.Redisplay()
        Menu.BringToFront()
    End Sub

    ''' <summary>
    ''' Sets the window position and size of a form to match that of another
    ''' </summary>
    Public Sub MatchScreenSizes(ByVal frmOld As Form, ByVal frmNew As Form)
        ' Copies the window state first; a minimised source gives a maximised target, so the new
        ' form never opens minimised.
        frmNew.WindowState = frmOld.WindowState
        If frmNew.WindowState = FormWindowState.Minimized Then frmNew.WindowState = FormWindowState.Maximized
        ' Position and size are copied only for the Normal state. A maximised form ignores its
        ' bounds, and Manual start position is needed for Bounds to take effect.
        If frmNew.WindowState <> FormWindowState.Maximized Then
            frmNew.StartPosition = FormStartPosition.Manual
            frmNew.Bounds = frmOld.Bounds
        End If
    End Sub

    ''' <summary>
    ''' The application exits only when the update dialog returns OK; any other result leaves it
    ''' running.
    ''' </summary>
    Public Sub StartUpgrade()
        Dim frmOrderID As New frmUpdate
        If frmOrderID.ShowDialog = DialogResult.OK Then Application.Exit()
    End Sub

    ''' <summary>
    ''' Set by CloseApplication before the editor is told it is leaving and before Application.Exit.
    ''' </summary>
    Public Closing As Boolean = False
    Public Sub CloseApplication()
        Closing = True
        'Remember if the teacher was active
        If Editor IsNot Nothing Then Editor.LeavingScreen()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' The editor counts as the main screen only while it exists and is visible; otherwise the menu
    ''' does. ShellOpen uses this as its default owner window.
    ''' </summary>
    Public Function CurrentMainScreen() As Form
        If Editor IsNot Nothing AndAlso Editor.Visible Then
            Return Editor
        Else
            Return Menu
        End If
    End Function

    ''' <summary>
    ''' Rebuilt by the constructor and by SelectUser from the system config and the current user's
    ''' config.
    ''' </summary>
    Public CurrentConfig As AppliedConfig

    Friend Function LoadConfig(ByVal strFile As String, ByVal eLevel As Config.Levels, Optional strDefaultFile As String = "") As Config
        ' The two combined levels cannot be loaded from a single file, so asking for them throws.
        If eLevel = Config.Levels.DocumentBoth Or eLevel = Config.Levels.ActivityBoth Then
            Throw New ArgumentException("LoadConfig (eLevel)")
        End If
        ' With no default name given, the fallback looks for the same file name in the install
        ' folder.
        If strDefaultFile = "" Then strDefaultFile = strFile
        'Firstly, try to load from the main config folder
        Dim strPath As String = ConfigFolder & IO.Path.DirectorySeparatorChar & If(eLevel = Config.Levels.ActivityUser, "Activities" & IO.Path.DirectorySeparatorChar, "")
        strPath &= strFile
        ' A file that exists but fails to load is logged, and the code goes on to the
        ' install-folder fallback instead of throwing.
        If IO.File.Exists(strPath) Then
            Try
                Dim objConfig As Config = Config.FromFile(strPath, eLevel)
                ' Only user-level configs get EnsureUserResources, both here and in the later
                ' branches.
                If eLevel = Config.Levels.User Then objConfig.EnsureUserResources()
                Return objConfig
            Catch ex As Exception
                Misc.AM.LogPermanent.WriteLine("Failed to load configuration: " & strFile & ": " & ex.Message)
                Misc.LogSubError(ex, False, False, False)
            End Try
        End If
        Try

            'couldn't load it - fallback to trying to load from the EXE folder 
            strPath = InternalFolder & IO.Path.DirectorySeparatorChar & If(eLevel = Config.Levels.ActivityUser, "Activities" & IO.Path.DirectorySeparatorChar, "") & strDefaultFile
            ' A config loaded from this fallback is not marked AutoCreated, so the save methods
            ' will later write it to the user's own path.
            If IO.File.Exists(strPath) Then
                AM.Log.WriteLine("Loading config from default at: " & strPath)
                Dim objConfig As Config = Config.FromFile(strPath, eLevel)
                ' A user config taken from a shared default is cloned so that it gets new IDs.
                ' Without this, every user made from the same default would share one document ID.
                If eLevel = Config.Levels.User Then
                    'Make a copy of the document with a new ID, so we don't end up with every user saying it's the same
                    Dim objMapping As New Mapping
                    ' The Mapping records old-to-new IDs during the clone; the
                    ' UpdateReferencesIDsChanged call below uses it.
                    Dim objNewDocument As Document = CType(objConfig.Document.Clone(objMapping), Document)
                    ' The returned config is the clone's UserSettings, not the config that was
                    ' read from the file.
                    objConfig = objNewDocument.UserSettings
                    If eLevel = Config.Levels.User Then objConfig.EnsureUserResources()
                    ' Re-points references inside the cloned document from the old IDs to the new
                    ' ones, using the mapping filled by Clone.
                    objNewDocument.UpdateReferencesIDsChanged(objMapping, objNewDocument)
                End If
                Return objConfig
            End If
        Catch ex As Exception
            Misc.AM.LogPermanent.WriteLine("Failed to load DEFAULT configuration: " & strFile & ": " & ex.Message)
            Misc.LogSubError(ex, False, False, False)
        End Try

        'Couldn't load either time - create a blank one
        Dim objNew As New Config
        objNew.Document = New Document(True)
        objNew.Document.UserSettings = objNew

        ' Logged as a sub-error.
        Misc.LogSubError("Config not found (" & strFile & ").  Creating a blank one", True, False)
        If eLevel = Config.Levels.System Then objNew.InitialiseAsDefaultSystem()
        If eLevel = Config.Levels.User Then objNew.EnsureUserResources()
        ' AutoCreated marks the config as never loaded from a file; SaveUserConfigs does not write
        ' the teacher config, or any user config in an all-users save, while this is set.
        objNew.AutoCreated = True
        Return objNew
    End Function

    ''' <summary>
    ''' Returns the config stored for one level. Activity levels come from the current activity's
    ''' settings document, document levels from objDocument, and the user level from Config.User.
    ''' Nothing is returned when the needed activity or document is missing, or when the level is
    ''' not handled.
    ''' </summary>
    Public Function GetCurrentConfig(ByVal eLevel As Config.Levels, ByVal objDocument As Document, Optional ByVal eUser As Users = -1) As Config
        'This function can return Nothing (which can be OK)
        Select Case eLevel
            Case Config.Levels.System
                Return Config.SystemConfig
            Case Config.Levels.ActivityUser
                Dim objDocument2 As Document = Splash.Activities.GetActivitySettings
                If objDocument2 Is Nothing Then
                    Return Nothing 'Will need to use the document's user settings instead
                End If
                Return objDocument2.UserSettings
            Case Config.Levels.ActivityBoth
                Dim objDocument2 As Document = Splash.Activities.GetActivitySettings
                If objDocument2 Is Nothing Then Return Nothing 'Will need to use the document's settings instead
                Return objDocument2.BothSettings
            Case Config.Levels.DocumentUser
                If objDocument Is Nothing Then Return Nothing
                Return objDocument.UserSettings
            Case Config.Levels.DocumentBoth
                If objDocument Is Nothing Then Return Nothing
                Return objDocument.BothSettings
            Case Config.Levels.User
                ' An eUser of -1 means the user role that is currently active.
                If eUser < 0 Then eUser = User
                Return Config.User(eUser)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Builds an AppliedConfig by walking the levels in enum order from DocumentUser to User,
    ''' adding each one at the end.
    ''' </summary>
    Public Function GenerateAppliedConfig(ByVal eUser As Users, ByVal objDocument As Document) As AppliedConfig
        Dim objConfig As New AppliedConfig
        ' The loop runs over the numeric range of Config.Levels, so it also includes any levels
        ' whose values lie between these two.
        For eLevel As Config.Levels = Config.Levels.DocumentUser To Config.Levels.User
            'Teacher doesn't control the user level - it's irrelevant.  Only playback does
            If eLevel <> Config.Levels.DocumentUser And eLevel <> Config.Levels.ActivityUser OrElse eUser = Users.User Then
                ' Because And binds tighter than OrElse, a teacher gets every level except
                ' DocumentUser and ActivityUser, while Users.User gets every level. A Nothing from
                ' GetCurrentConfig is still passed to AddConfigAtEnd.
                objConfig.AddConfigAtEnd(GetCurrentConfig(eLevel, objDocument, eUser))
            End If
        Next

        Return objConfig
    End Function

    ''' <summary>
    ''' Writes to the same ConfigFolder path that the constructor loads system.amvcfg from.
    ''' </summary>
    Public Sub SaveSystemConfig()
        Config.SystemConfig.SaveTo(ConfigFolder & IO.Path.DirectorySeparatorChar & "system.amvcfg")
    End Sub

    ''' <summary>
    ''' The teacher config is saved unless it was auto-created. With bolAllUsers, every
    ''' non-auto-created user config is saved under its User_&lt;name&gt;.amvcfg name. Otherwise
    ''' only the current user's config is saved, whether or not it was auto-created.
    ''' </summary>
    Public Sub SaveUserConfigs(Optional ByVal bolAllUsers As Boolean = False)
        Try
            ' When running from a folder whose path contains "installer files", the current user's
            ' recent-file list is emptied before saving.
            If InternalFolder.ToLower.Contains("installer files") Then Config.User(0).RecentFiles.Clear() 'Don't store these in the shared folder, as that is not user-specific.  But actually clear it so it can't crash if it does get saved

            If Config.User(1) IsNot Nothing AndAlso Not Config.User(1).AutoCreated Then Config.User(1).SaveTo(ConfigFolder & IO.Path.DirectorySeparatorChar & "teacher.amvcfg")
            ' One Try covers all the saves, so the first failure is logged and the remaining
            ' configs are not saved.
            If bolAllUsers Then
                For intI As Integer = 0 To Userconfigs.Count - 1
                    Dim objConfig As Config = Userconfigs(intI)
                    If Not objConfig.AutoCreated Then
                        objConfig.SaveTo(ConfigFolder & IO.Path.DirectorySeparatorChar & UserConfigFile(Usernames(intI)))
                    End If
                Next
            Else
                ' Uses the same index in both lists, relying on Usernames and Userconfigs being
                ' parallel.
                Userconfigs(UserIndex).SaveTo(ConfigFolder & IO.Path.DirectorySeparatorChar & UserConfigFile(Usernames(UserIndex)))
            End If
        Catch ex As Exception
            Misc.LogSubError(ex, False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current activity's user settings to Activities\&lt;guid&gt;.amvcfg under
    ''' ConfigFolder. It returns without saving when there is no activity (empty Guid), when that
    ''' activity's config is not loaded, or when the activity is an automatically created empty one.
    ''' </summary>
    Public Sub SaveActivityConfig()
        Dim idActivity As Guid = Activities.ActivityID
        If idActivity.Equals(Guid.Empty) Then Exit Sub
        If Config.ActivityConfig(idActivity) Is Nothing Then
            Misc.LogSubError("Trying to save activity config (" & idActivity.ToString & "), but it is not loaded?!", False, False)
            Exit Sub
        End If
        ' The second argument is passed as True here; the error message calls the skipped case an
        ' empty, automatically created activity config.
        If Not Config.ActivityExists(idActivity, True) Then
            Misc.LogSubError("Cannot save activity config (" & idActivity.ToString & "), because it is an empty one which was automatically created", False, False)
            Exit Sub
        End If
        Config.ActivityConfig(idActivity).UserSettings.SaveTo(ConfigFolder & IO.Path.DirectorySeparatorChar & "Activities" & IO.Path.DirectorySeparatorChar & idActivity.ToString & ".amvcfg")
    End Sub

    ''' <summary>
    ''' Writes every loaded activity config to its &lt;ID&gt;.amvcfg file, without the checks that
    ''' SaveActivityConfig makes.
    ''' </summary>
    Public Sub SaveAllActivityConfigs()
        For Each objConfig As Document In Config.ActivityConfigs
            objConfig.UserSettings.SaveTo(ConfigFolder & IO.Path.DirectorySeparatorChar & "Activities" & IO.Path.DirectorySeparatorChar & objConfig.ID.ToString & ".amvcfg")
        Next
    End Sub

    ''' <summary>
    ''' Registers the activity and saves its settings straight away, so a file exists under its ID
    ''' from the start.
    ''' </summary>
    Public Sub AddNewActivity(ByVal objNew As Document)
        Config.AddActivity(objNew)
        objNew.UserSettings.SaveTo(ConfigFolder & IO.Path.DirectorySeparatorChar & "Activities" & IO.Path.DirectorySeparatorChar & objNew.ID.ToString & ".amvcfg")
    End Sub

    ''' <summary>
    ''' Nothing until SelectUser fills it from CurrentConfig, so the two lookups below need a user
    ''' to have been selected through SelectUser first.
    ''' </summary>
    Public ShapeFolders As List(Of Config.ShapeFolder)

    ''' <summary>
    ''' Linear search that returns the index of the first folder with this ID, or -1 when none
    ''' matches.
    ''' </summary>
    Public Function ShapeFolderIndex(ByVal ID As Guid) As Integer
        For intI As Integer = 0 To ShapeFolders.Count - 1
            If ShapeFolders(intI).ID.Equals(ID) Then Return intI
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same search as ShapeFolderIndex, but returns the folder itself, or Config.ShapeFolder.Null
    ''' when there is no match.
    ''' </summary>
    Public Function GetShapeFolder(ByVal ID As Guid) As Config.ShapeFolder
        For intI As Integer = 0 To ShapeFolders.Count - 1
            If ShapeFolders(intI).ID.Equals(ID) Then Return ShapeFolders(intI)
        Next
        Return Config.ShapeFolder.Null
    End Function

    ''' <summary>
    ''' Page index in the current document. It is loaded from the document's CurrentPage when a
    ''' document is selected, and AddNewDocument writes it back before switching away.
    ''' </summary>
    Public CurrentPageIndex As Integer

    ''' <summary>
    ''' Index into m_colDocuments of the current document; every path that selects or removes a
    ''' document keeps it in step.
    ''' </summary>
    Private m_intDocumentIndex As Integer = 0
    ''' <summary>
    ''' Open documents. It holds a single Nothing at index 0 whenever no document is open, both at
    ''' construction and after ClearDocuments.
    ''' </summary>
    Private ReadOnly m_colDocuments As New List(Of Document)
    Private m_objCurrentDocument As Document

    ''' <summary>
    ''' Raised after each change of current document, once CurrentPageIndex and settings have been
    ''' updated.
    ''' </summary>
    Public Event CurrentDocumentChanged()

    Default Public ReadOnly Property Documents(ByVal intIndex As Integer) As Document
        Get
            Return m_colDocuments(intIndex)
        End Get
    End Property

    Public ReadOnly Property DocumentsCount As Integer
        Get
            Return m_colDocuments.Count
        End Get
    End Property

    Public ReadOnly Property DocumentIndex As Integer
        Get
            Return m_intDocumentIndex
        End Get
    End Property

    ''' <summary>
    ''' The setter replaces the document in the current slot rather than adding a new one. For
    ''' example, with list [A,B] and index 1, setting C closes B and the list becomes [A,C].
    ''' </summary>
    Public Property CurrentDocument As Document
        Get
            Return m_objCurrentDocument
        End Get
        Set(value As Document)
            ' Assigning the same object again does nothing, so it is not closed and no event is
            ' raised.
            If value IsNot m_objCurrentDocument Then
                'Close down the current document, should it be the last one using it
                CloseDocument(m_objCurrentDocument)
                m_objCurrentDocument = value
                ' This writes into an existing slot, so m_intDocumentIndex must be a valid index
                ' when the setter runs.
                m_colDocuments(m_intDocumentIndex) = value

                If m_objCurrentDocument Is Nothing Then
                    CurrentPageIndex = 0
                Else
                    ' A new current document starts on the page it last recorded; Nothing resets
                    ' the page index to 0.
                    CurrentPageIndex = m_objCurrentDocument.CurrentPage
                End If

                OnSettingsChanged()
                RaiseEvent CurrentDocumentChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' When the menu is showing, the file is loaded and opened in a new main screen. Otherwise
    ''' loading is handed to the editor, which is assumed to exist whenever the menu is hidden.
    ''' </summary>
    Public Sub LoadDocumentFromExternal(ByVal strFile As String)
        'Called when appholder is trying to load a file via window message passing from an existing instance
        Try
            If Menu.Visible Then
                Dim objDocument As Document = Document.FromFile(strFile, True)
                ShowMainScreen(objDocument)
            Else
                Editor.RequestLoadDocument(strFile)
            End If
        Catch ex As UserException
            Throw
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a document as a new entry and makes it current, without closing the previous one.
    ''' The outgoing document's page index is saved first so that it reopens on the same page.
    ''' </summary>
    Public Sub AddNewDocument(ByVal objDocument As Document)
        'Note the current page index for the current document
        If m_objCurrentDocument IsNot Nothing Then m_objCurrentDocument.CurrentPage = CurrentPageIndex
        m_colDocuments.Add(objDocument)
        m_objCurrentDocument = objDocument
        ' The new document is always last, so the index is Count - 1.
        m_intDocumentIndex = AM.m_colDocuments.Count - 1

        CurrentPageIndex = objDocument.CurrentPage
        OnSettingsChanged()
        RaiseEvent CurrentDocumentChanged()
    End Sub

    ''' <summary>
    ''' Switches to an already-open document by index. An index outside 0 to Count - 1 is logged and
    ''' ignored. The page index is taken from the incoming document.
    ''' </summary>
    Public Sub SelectDocument(ByVal intIndex As Integer)
        If intIndex < 0 Or intIndex >= m_colDocuments.Count Then
            LogSubError("AM.SelectDocument - index out of bounds", False, False)
            Exit Sub
        End If
        m_objCurrentDocument = m_colDocuments(intIndex)
        m_intDocumentIndex = intIndex
        CurrentPageIndex = m_objCurrentDocument.CurrentPage

        OnSettingsChanged()
        RaiseEvent CurrentDocumentChanged()
    End Sub

    ''' <summary>
    ''' An open document is switched to. A new one is added alongside the others when
    ''' "Multiple_Documents" is on and the current document is non-empty or a palette is involved;
    ''' otherwise it replaces the current one.
    ''' </summary>
    Public Sub SelectDocument(ByVal objDocument As Document)
        If m_colDocuments.IndexOf(objDocument) >= 0 Then
            SelectDocument(m_colDocuments.IndexOf(objDocument))
        Else
            Dim bolAddNew As Boolean = False
            ' Adding requires a current document. With none, or with the setting off, the new
            ' document always takes the replace path.
            If AM.CurrentConfig.ReadBoolean("Multiple_Documents", False) AndAlso m_objCurrentDocument IsNot Nothing Then
                If Not m_objCurrentDocument.IsEmpty OrElse m_objCurrentDocument.IsPaletteWithin OrElse objDocument.IsPaletteWithin Then
                    bolAddNew = True
                End If
            End If

            ' Replacing asks the editor whether the current document may be discarded; if there is
            ' no editor yet it replaces without asking, and a refusal leaves everything unchanged.
            If bolAddNew OrElse Editor Is Nothing OrElse Editor.CheckDiscardCurrent(False) Then
                ' Palette documents are put into palette-editing mode before they become current,
                ' in both the add and the replace case.
                If objDocument.IsPaletteWithin Then objDocument.StartEditingPalette()
                If bolAddNew Then
                    AddNewDocument(objDocument)
                Else
                    CurrentDocument = objDocument
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears collected sub-errors and ends any operation in progress in the editor's view before
    ''' loading, then passes the loaded document to SelectDocument, which decides whether to add or
    ''' replace.
    ''' </summary>
    Public Sub OpenFile(ByVal strFile As String, Optional ByVal bolRemember As Boolean = True)
        frmErrorReport.SubErrors.Clear()
        If Editor IsNot Nothing Then Editor.pnlView.ConcludeOngoing(False)
        Try
            Dim objDocument As Document = Document.FromFile(strFile, bolRemember)
            SelectDocument(objDocument)
        Catch ex As Exception When Not AM.IsDebug
            Log.WriteLine("Failed to load file: " & strFile)
            LogSubError(ex, False, False, False)
            ' "%0" in the localised message is replaced by the exception text.
            MsgBox(Strings.Item("File_Cannot_Load", False).Replace("%0", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Closes every open document, then returns the list to its initial state of a single Nothing
    ''' placeholder with index 0.
    ''' </summary>
    Public Sub ClearDocuments()
        StoreEvent("ClearDocuments")
        ' Loops over a copy, because CloseDocument can call RemoveDocument for palettes and so
        ' change the list during the loop.
        For Each objDocument As Document In m_colDocuments.ToArray
            CloseDocument(objDocument)
        Next
        m_colDocuments.Clear()
        m_colDocuments.Add(Nothing)
        m_objCurrentDocument = Nothing
        AM.m_intDocumentIndex = 0
        RaiseEvent CurrentDocumentChanged()
    End Sub

    ''' <summary>
    ''' Closes the document, chooses a new current one if needed, then removes the entry and shifts
    ''' the index. For example, with [A,B,C] and current 1, removing 1 selects C at index 2, leaves
    ''' [A,C] and drops the index to 1. Removing 0 while 2 is current also moves the index to 1,
    ''' which still points at C.
    ''' </summary>
    Public Sub RemoveDocument(ByVal intIndex As Integer)
        StoreEvent("Remove document " & intIndex.ToString & ", current = " & m_intDocumentIndex.ToString)

        ' Closing comes first, which may recursively remove palette documents that this document
        ' references.
        CloseDocument(m_colDocuments(intIndex))
        If intIndex = m_intDocumentIndex Then
            ' When this is the only entry and the editor is visible, the menu is shown instead of
            ' selecting another document.
            If m_colDocuments.Count = 1 Then
                'now has no documents
                If Editor IsNot Nothing AndAlso Editor.Visible Then
                    'We're closing the last document - go back to the menu
                    ShowMenu()
                End If
            ElseIf intIndex < AM.DocumentsCount - 1 Then
                ' The next document is preferred, chosen by its index before the removal.
                SelectDocument(intIndex + 1)
            Else
                ' When removing the last entry, the one before it becomes current.
                AM.SelectDocument(AM.DocumentsCount - 2)
            End If
        End If

        ' Removal happens after the new selection, so the indexes used by SelectDocument were
        ' still the ones before removal.
        m_colDocuments.RemoveAt(intIndex)
        ' Any removal at or before the current index shifts it down by one, which keeps it
        ' pointing at the same document.
        If m_intDocumentIndex >= intIndex Then m_intDocumentIndex -= 1
    End Sub

    ''' <summary>
    ''' Frees an outgoing document and any custom palettes it refers to. A document that is itself a
    ''' palette is left untouched, neither disposed nor deregistered. Nothing is ignored.
    ''' </summary>
    Private Sub CloseDocument(ByVal objDocument As Document)
        If objDocument IsNot Nothing Then
            If objDocument.IsPaletteWithin Then
                Return
            End If

            'Close any palettes it references which are currently open in here
            Dim colPalettes As New List(Of Datum)
            ' Palettes come from both the user settings and the "both" settings, where those
            ' exist.
            If objDocument.UserSettings IsNot Nothing Then colPalettes.AddRange(objDocument.UserSettings.CustomPalettes.Values)
            If objDocument.BothSettings IsNot Nothing Then colPalettes.AddRange(objDocument.BothSettings.CustomPalettes.Values)
            ' Each referenced palette that is also open as a document is removed from the list,
            ' which closes it in turn.
            For Each objDatum In colPalettes
                Dim objPalette As Document = CType(objDatum, Document)
                Dim intLoc As Integer = m_colDocuments.IndexOf(objPalette)
                If intLoc >= 0 Then RemoveDocument(intLoc)
            Next

            ' Deregistering happens for every referenced palette, whether or not it was open here.
            For Each objPalette In colPalettes
                'Remove it from the palette register
                Palette.Deregister(CType(objPalette, Document).ID.ToString)
            Next

            'Close any shape list we might be using
            objDocument.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Compares by reference through List.Contains, unless Document defines its own equality.
    ''' </summary>
    Public Function DocumentIsOpen(ByVal objDocument As Document) As Boolean
        Return m_colDocuments.Contains(objDocument)
    End Function

    ''' <summary>
    ''' Nothing when no document is current; otherwise the current document's page at
    ''' CurrentPageIndex, through the document's default indexer.
    ''' </summary>
    Public ReadOnly Property CurrentPage As Page
        Get
            If m_objCurrentDocument Is Nothing Then
                Return Nothing
            Else
                Return m_objCurrentDocument(CurrentPageIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' All loaded packages merged into one list, rebuilt by InitialiseResourcePackages.
    ''' </summary>
    Public CombinedResources As WorksheetList
    ''' <summary>
    ''' Loaded packages keyed by package ID.
    ''' </summary>
    Public ResourcePackages As New Dictionary(Of Guid, WorksheetList)
    ''' <summary>
    ''' Syncs the packages folder in SharedFolder from the install folder, loads the packages, then
    ''' merges them into CombinedResources. Sync errors are logged and loading still goes ahead.
    ''' </summary>
    Friend Sub InitialiseResourcePackages()
        'Copy any packages from the install folder - but not overwrite any which already exist
        Try
            ' The shared packages folder is created if missing before anything is copied into it.
            If Not IO.Directory.Exists(SharedFolder & IO.Path.DirectorySeparatorChar & "packages") Then IO.Directory.CreateDirectory(SharedFolder & IO.Path.DirectorySeparatorChar & "packages")
            ' A missing package is copied; an existing one is overwritten only when the install
            ' copy has a later UTC write time, so a newer package in SharedFolder is kept.
            For Each strInstall As String In IO.Directory.GetFiles(InternalFolder & IO.Path.DirectorySeparatorChar & "packages")
                Dim strAppData As String = SharedFolder & IO.Path.DirectorySeparatorChar & "packages" & IO.Path.DirectorySeparatorChar & IO.Path.GetFileName(strInstall)
                If Not IO.File.Exists(strAppData) Then
                    IO.File.Copy(strInstall, strAppData)
                ElseIf Date.Compare(New IO.FileInfo(strInstall).LastWriteTimeUtc, New IO.FileInfo(strAppData).LastWriteTimeUtc) > 0 Then
                    'Our install file is newer - update
                    IO.File.SetAttributes(strAppData, IO.FileAttributes.Normal) 'Otherwise we get an access denied
                    ' Attributes are reset first because a read-only target would make the
                    ' overwrite fail.
                    IO.File.Copy(strInstall, strAppData, True)
                End If
            Next
            'Also remove any free_*.* files which are still knocking around
            For Each strFile As String In IO.Directory.GetFiles(SharedFolder & IO.Path.DirectorySeparatorChar & "packages", "free_*.*")
                ' "free_*" packages are deleted, except any whose path contains "_senior" (checked
                ' with case).
                If Not strFile.Contains("_senior") Then SafeKill(strFile)
            Next
        Catch ex As Exception
            LogSubError(ex, False, False, False)
        End Try

        ' First loads only packages in the current language; when none match, all languages are
        ' loaded, so the merge below has something to work with.
        LoadResourcePackages(False)
        If ResourcePackages.Count = 0 Then LoadResourcePackages(True)

        ' Rebuilt on each call and merged from every package in ResourcePackages.
        CombinedResources = New WorksheetList
        For Each objPackage As WorksheetList In ResourcePackages.Values
            CombinedResources.Merge(objPackage)
        Next
    End Sub
    ''' <summary>
    ''' Loads each ".splix" index file in the shared packages folder, keeping only worksheet
    ''' packages, and only those matching Server.Language2 unless bolIgnoreLanguage is set.
    ''' </summary>
    Private Sub LoadResourcePackages(ByVal bolIgnoreLanguage As Boolean)
        Try
            If bolIgnoreLanguage Then Log.WriteLine("Loading resources for all languages")
            ' In debug builds neither When filter matches, so load errors go up to the caller.
            For Each strFile As String In IO.Directory.GetFiles(SharedFolder & IO.Path.DirectorySeparatorChar & "packages", "*.splix")
                Try
                    Dim objPackage As WorksheetList = WorksheetList.FromIndexFile(strFile)
                    ' Other resource types are read and then dropped.
                    If objPackage.ResourceType = WorksheetList.ResourceTypes.Worksheet Then
                        'Only load the language which we need
                        If objPackage.Language = Server.Language2 OrElse bolIgnoreLanguage Then ResourcePackages.Add(objPackage.ID, objPackage)
                    End If
                Catch ex As Exception When Not IsDebug
                    ' A file that fails to load is logged and skipped. This includes a second
                    ' package with an ID already in the dictionary, because Dictionary.Add throws
                    ' on a duplicate key.
                    LogSubError("Load resource package [" & strFile & "] failed: " & ex.ToString, False, False)
                End Try
            Next
        Catch ex As Exception When Not IsDebug
            LogSubError(ex, False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds Usernames from the User*.amvcfg files in ConfigFolder. With none, it creates default
    ''' users for the licensed ages. It then selects the user stored under Current_User in the
    ''' system config, if that name exists.
    ''' </summary>
    Private Sub InitialiseUsers()
		UsersInitialised = True
        ' The file list is taken once at the start, so a file renamed inside the loop is not found
        ' a second time.
        For Each strFile As String In IO.Directory.GetFiles(ConfigFolder, "User*.amvcfg")
			Dim strName As String = IO.Path.GetFileNameWithoutExtension(strFile)
			' Names of five characters or fewer, such as "User", are renamed to
			' User_Default.amvcfg and treated as "Default".
			If strName.Length <= 5 Then
				IO.File.Move(strFile, IO.Path.Combine(ConfigFolder, "User_Default.amvcfg"))
				strName = "Default"
			Else
				' Drops the "User_" prefix: "User_Ann" gives "Ann".
				strName = strName.Substring(5)
			End If
			AM.Log.WriteLine("User found: " & strName & ", already exists: " & Usernames.Contains(strName).ToString)
            ' The Contains check stops "Default" being added twice when both User.amvcfg and
            ' User_Default.amvcfg exist.
            If Not Usernames.Contains(strName) Then Usernames.Add(strName)
        Next
        AM.Log.WriteLine(Usernames.Count.ToString & " users found")
        If Usernames.Count = 0 Then
            'no users
            AM.LogPermanent.WriteLine("No users - creating defaults")
            Dim colProducts As New List(Of LicenceBlock.Products)
            ' Checks each age product in the enum range from SplashInfant to SplashSenior and
            ' keeps those with a licence.
            For eAge = LicenceBlock.Products.SplashInfant To LicenceBlock.Products.SplashSenior
                If Licence.HasLicence(eAge, LicenceBlock.FeatureFlags.None) Then
                    colProducts.Add(eAge)
                End If
            Next
            For Each eAge In colProducts
                ' AutoCreated is cleared so that the all-users save below writes each new default
                ' user to its file.
                CreateDefaultUser(eAge).AutoCreated = False
            Next
            ' Saves every new user config to its file.
            SaveUserConfigs(True)
            ' The configs are then dropped, keeping only the names, so that the constructor
            ' reloads each user from its saved file.
            Userconfigs.Clear()

            ' If no age is licensed, a single "Default" user is used.
            If Usernames.Count = 0 Then Usernames.Add("Default") 'That's the default
        End If
        ' If Current_User is missing or names a user that no longer exists, UserIndex keeps its
        ' starting value of 0.
        Dim strDefaultUsername As String = Config.SystemConfig.ReadString("Current_User")
        If strDefaultUsername IsNot Nothing AndAlso Usernames.Contains(strDefaultUsername) Then
            UserIndex = Usernames.IndexOf(strDefaultUsername)
        End If
    End Sub

    ''' <summary>
    ''' Creates a user named by the localised string "Age_&lt;number&gt;" for the age. It returns
    ''' Nothing when that name is already taken; otherwise it adds the name and config to the
    ''' parallel lists.
    ''' </summary>
    Public Function CreateDefaultUser(ByVal eAge As LicenceBlock.Products) As Config
        ' Relies on Strings.Load having run, which the constructor does before InitialiseUsers.
        Dim strName As String = Strings.Item("Age_" & CInt(eAge).ToString, False)
        If Usernames.Contains(strName) Then
            'Already have a user with this name
            LogSubError("Trying to create default user, but the user already exists: " & strName, True, False)
            Return Nothing
        Else
            ' The age-specific default file in the install folder is the fallback when the user's
            ' own file is not found.
            Dim strDefaultFile As String = "user_" & LicenceBlock.AgeString(eAge) & ".amvcfg"
            ' Returns a file-loaded, cloned-default or blank config, as LoadConfig decides, and
            ' never Nothing.
            Dim objUser As Config = AM.LoadConfig("user_" & strName, Config.Levels.User, strDefaultFile)
            objUser.NominalAge = eAge
            ' The picture is chosen from NominalAge, which was set on the line before.
            objUser.Picture = New MemoryImage(StartUser.GetDefaultUserImage(objUser.NominalAge))
            Usernames.Add(strName)
            Userconfigs.Add(objUser)
            AM.LogPermanent.WriteLine("Added: " & strName)
            Return objUser
        End If
    End Function

    ''' <summary>
    ''' For licences whose product value is 4 or less, makes sure each age covered by the licence
    ''' has at least one user, then saves all users.
    ''' </summary>
    Public Sub CreateDefaultUsersForLicence(ByVal objLicence As Licence)
        'Make sure we have at least one user for each of the levels in this licence, so they aren't left stranded
        'only if it's an Splash 2 licence (could be new or old now)
        If objLicence.Data.Product <= 4 Then
            For i As LicenceBlock.Products = LicenceBlock.Products.SplashInfant To LicenceBlock.Products.SplashSenior
                ' An age counts when the licence product contains it or equals it.
                If LicenceBlock.AgeContains(objLicence.Data.Product, i) OrElse objLicence.Data.Product = i Then
                    'Does the new licence contain this age, but the user doesn't have one?
                    'create a user
                    If Not AM.HaveUserAge(i) Then AM.CreateDefaultUser(i)
                End If
            Next
            ' Saves all users even when no new user was created.
            SaveUserConfigs(True)
        End If
    End Sub

	''' <summary>
	''' True when any user config has this NominalAge; the answer is the same as HaveUserOfAge's.
	''' </summary>
	Public Function HaveUserAge(ByVal eAge As LicenceBlock.Products) As Boolean
		Return Userconfigs.Any(Function(objConfig) objConfig.NominalAge = eAge)
	End Function

    Public Function UserConfigFile(ByVal strName As String) As String
        ' An empty name maps to "User.amvcfg", and any other name maps to "User_<name>.amvcfg".
        If strName = "" Then
            Return "User.amvcfg"
        Else
            Return "User_" & strName & ".amvcfg"
        End If
    End Function

    ''' <summary>
    ''' A user with an empty name is shown as the generic "user" string when it is the only user,
    ''' and as "unnamed" otherwise.
    ''' </summary>
    Public Function UserDisplayName(ByVal intIndex As Integer) As String
        If Usernames(intIndex) = "" Then
            If Usernames.Count = 1 Then
                Return Strings.Item("User_User", False)
            Else
                Return Strings.Item("User_Unnamed", False)
            End If
        Else
            Return Usernames(intIndex)
        End If
    End Function

    ''' <summary>
    ''' Display name of the user at UserIndex.
    ''' </summary>
    Public ReadOnly Property CurrentUserDisplayname As String
        Get
            Return UserDisplayName(UserIndex)
        End Get
    End Property

    ''' <summary>
    ''' Does nothing unless there are at least two users, so one user always remains. It deletes the
    ''' user's config file and folder, removes the user from both lists, and selects a neighbouring
    ''' user.
    ''' </summary>
    Public Sub DeleteCurrentUser()
        If Usernames.Count >= 2 Then
			Try
                ' If the file delete fails, the folder delete is skipped; the failure is logged
                ' and the user is still removed from the lists.
                IO.File.Delete(ConfigFolder & IO.Path.DirectorySeparatorChar & UserConfigFile(Usernames(UserIndex)))
                IO.Directory.Delete(UserPath(Usernames(UserIndex)), True)
			Catch
                LogSubError("Delete user config or folder", False, False)
            End Try

            ' Both parallel lists are shortened at the same index.
            Usernames.RemoveAt(AM.UserIndex)
            Userconfigs.RemoveAt(AM.UserIndex)
            ' Deleting the last entry moves the index back one. For example, with [A,B,C] and
            ' index 2, the list becomes [A,B] and the index becomes 1.
            If UserIndex >= Usernames.Count Then UserIndex -= 1

            ' SelectUser does nothing for the index already selected, so that is cleared first.
            Dim intNext As Integer = UserIndex : UserIndex = -1
            SelectUser(intNext)
        End If
    End Sub

    ''' <summary>
    ''' Switches the current user. It returns early for the index already selected, limits the index
    ''' to at most the last user, and rebuilds CurrentConfig, ShapeFolders and the button style
    ''' defaults from that user.
    ''' </summary>
    Public Sub SelectUser(ByVal intIndex As Integer)
		'Now almost everything which is cacheable is a file, just cache user things here
		If UserIndex = intIndex Then Return

        UserIndex = Math.Min(intIndex, Usernames.Count - 1)
        ' Slot 0 of Config.User always refers to the selected user's config.
        Config.User(0) = Userconfigs(UserIndex)
		CurrentConfig = New AppliedConfig
		CurrentConfig.AddConfigAtEnd(Config.SystemConfig)
		CurrentConfig.AddConfigWithPriority(Config.User(0))
        ' ShapeFolders is filled from the new CurrentConfig, so the ShapeFolder lookups reflect
        ' the selected user.
        AM.ShapeFolders = AM.CurrentConfig.GetAllShapesInFolders(True)
        ButtonStyle.SetDefaultOnUserChange()
    End Sub

    ''' <summary>
    ''' Same test as HaveUserAge.
    ''' </summary>
    Public Function HaveUserOfAge(ByVal eAge As LicenceBlock.Products) As Boolean
        Return Userconfigs.Any(Function(objConfig) objConfig.NominalAge = eAge)
    End Function

    Public Function UserPath(Optional ByVal strName As String = Nothing) As String
        If strName Is Nothing Then strName = Usernames(UserIndex)
        ' Lower-casing makes names that differ only in case share one folder.
        Return ConfigFolder & IO.Path.DirectorySeparatorChar & "user_" & strName.ToLower
    End Function

    ''' <summary>
    ''' Shadow worksheet file for the current user, named &lt;guid&gt;.splash in that user's
    ''' SavedWorksheets folder. The folder is created if it does not exist.
    ''' </summary>
    Public Function CurrentUserShadowWorksheetFile(ByVal idWorksheet As Guid) As String
        Dim strFolder As String = IO.Path.Combine(UserPath(Usernames(UserIndex)), "SavedWorksheets")
        If Not IO.Directory.Exists(strFolder) Then IO.Directory.CreateDirectory(strFolder)
        Return IO.Path.Combine(strFolder, idWorksheet.ToString & ".splash")
    End Function

    ''' <summary>
    ''' Returns the SavedWorksheets path of the current user without creating it.
    ''' </summary>
    Public Function CurrentUserShadowWorksheetPath() As String
        Return IO.Path.Combine(UserPath(Usernames(UserIndex)), "SavedWorksheets")
        'We cannot make this directory because the sync process deletes it entirely before copying saved worksheets over
    End Function

    ''' <summary>
    ''' Usernames and Userconfigs are parallel: index i in each is the same user, and UserIndex
    ''' points into both.
    ''' </summary>
    Public Usernames As New List(Of String)
    Public Userconfigs As New List(Of Config)
    ''' <summary>
    ''' Index of the selected user in both lists. DeleteCurrentUser sets it to -1 for a moment so
    ''' that SelectUser does not return early.
    ''' </summary>
    Public UserIndex As Integer = 0
    Friend Const MenuFiles As String = "MenuFiles"
    ''' <summary>
    ''' Folder for a start page under &lt;UserPath&gt;\MenuFiles, with characters invalid in paths
    ''' in the page's Path replaced by '-'. For example, Path "Maths" gives
    ''' &lt;UserPath&gt;\MenuFiles\Maths, and an empty Path gives &lt;UserPath&gt;\MenuFiles itself.
    ''' </summary>
    Public Function StartPageFolder(ByVal objPage As StartPage, ByVal bolCreate As Boolean, Optional ByVal strUser As String = Nothing) As String
        Dim strSub As String = Misc.ReplaceCharacters(objPage.Path, IO.Path.GetInvalidPathChars, "-"c)
        ' A separator is added at the front when missing, because the result is joined by plain
        ' string concatenation, not Path.Combine.
        If strSub.Length > 0 AndAlso Not strSub.StartsWith(IO.Path.DirectorySeparatorChar) Then strSub = IO.Path.DirectorySeparatorChar & strSub
        ' strUser of Nothing means the current user, as UserPath handles it.
        strSub = IO.Path.Combine(UserPath(strUser), MenuFiles) & strSub
        If bolCreate Then
            If Not IO.Directory.Exists(strSub) Then IO.Directory.CreateDirectory(strSub)
        End If
        Return strSub
    End Function

    ''' <summary>
    ''' A page maps to its folder. Any other item maps to "&lt;Text&gt;.splash" in its parent page's
    ''' folder, with characters invalid in file names replaced by '-', so a Text of "A/B" gives
    ''' "A-B.splash".
    ''' </summary>
    Public Function StartItemPath(ByVal objItem As StartItem, Optional ByVal strUser As String = Nothing) As String
        If TypeOf objItem Is StartPage Then
            Return StartPageFolder(objItem, False, strUser)
        Else
            Return StartPageFolder(objItem.Parent, False, strUser) & IO.Path.DirectorySeparatorChar & Misc.ReplaceCharacters(objItem.Text, IO.Path.GetInvalidFileNameChars, "-"c) & ".splash"
        End If
    End Function

	''' <summary>
	''' The three age products are returned as they are. Values of 8192 or more give (value - 8192)
	''' \ 256, so 8192 + 2 * 256 = 8704 yields 2. Any other value reads "Nominal_Age_Product" from
	''' the current user's config (default 1), or gives SplashInfant when UserIndex has no config.
	''' </summary>
	Public ReadOnly Property NominalAge As LicenceBlock.Products
		Get
			Select Case NominalProduct
				Case LicenceBlock.Products.SplashInfant, LicenceBlock.Products.SplashJunior, LicenceBlock.Products.SplashSenior
					Return NominalProduct
				Case Else
				If NominalProduct >= 8192 Then
					'Teacher version - calculate from this
					Return (NominalProduct - 8192) \ 256
				Else
					' The bounds check covers startup, when Userconfigs is still being filled, and
					' the moment during DeleteCurrentUser when UserIndex is -1.
					If UserIndex >= 0 AndAlso UserIndex < Userconfigs.Count Then
						'Get it from the current user
						Return CType(Userconfigs(UserIndex).ReadInteger("Nominal_Age_Product", 1), LicenceBlock.Products)
					Else
						Return LicenceBlock.Products.SplashInfant
					End If
				End If
			End Select
		End Get
	End Property

    ''' <summary>
    ''' The age string for NominalAge; the constructor uses it to name each user's default config
    ''' file.
    ''' </summary>
    Public ReadOnly Property NominalAgeString As String
        Get
            Return LicenceBlock.AgeString(NominalAge)
        End Get
    End Property

	''' <summary>
	''' Passes the action on to the menu form, which is always present.
	''' </summary>
	Public Sub RequestDelayedCall(ByVal fn As Action)
		Menu.RequestDelayedCall(fn)
	End Sub

    ''' <summary>
    ''' Brings forward whichever main form is visible; when the menu is hidden the editor must
    ''' exist.
    ''' </summary>
    Public Sub BringToFront()
		If Menu.Visible Then
			Menu.BringToFront()
			Menu.Activate()
		Else
			Editor.BringToFront()
			Editor.Activate()
		End If
	End Sub

    ''' <summary>
    ''' Do not assign to this directly: use PerformAction instead!
    ''' </summary>
    Public Property User As Users
        Get
            Return m_eUser
        End Get
        Set(value As Users)
            ' Only a real change logs the event, refreshes settings and resets the default button
            ' style.
            If value <> m_eUser Then
                StoreEvent("Set User=" & value.ToString)
                m_eUser = value
                OnSettingsChanged()
                ButtonStyle.SetDefaultOnUserChange()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Users.User is the starting role.
    ''' </summary>
    Private m_eUser As Users = Users.User

    ''' <summary>
    ''' An eUser of -1 means the current role. The teacher gets the localised teacher label; anyone
    ''' else gets the current user's display name.
    ''' </summary>
    Public Function GetUserText(Optional ByVal eUser As Users = -1) As String
        If eUser < 0 Then eUser = User
        If eUser = Users.Teacher Then
            Return Strings.Item("User_Teacher", False)
        Else
            Return CurrentUserDisplayname
        End If
    End Function
    ''' <summary>
    ''' With the default of -1, eUser is not the teacher, so the current user's picture is returned;
    ''' intSize only affects the teacher image.
    ''' </summary>
    Public Function GetUserIcon(ByVal intSize As Integer, Optional ByVal eUser As Users = -1) As Image
        If eUser = Users.Teacher Then
            Return StartTeacher.GetCurrentTeacherImage(intSize)
        Else
            Return Misc.AM.Userconfigs(UserIndex).GetPicture(True)
        End If
    End Function

    ''' <summary>
    ''' Dropped when no editor exists yet.
    ''' </summary>
    Public Sub StoreNewTransaction(ByVal objTransaction As Transaction, Optional ByVal bolAutoRefresh As Boolean = False)
        If Editor IsNot Nothing Then Editor.StoreNewTransaction(objTransaction, bolAutoRefresh)
    End Sub

    ''' <summary>
    ''' Forwards to the editor, which must already exist. The attribute makes the debugger step over
    ''' this wrapper.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub PerformAction(ByVal objAction As Config.Action, Optional ByVal eSource As EditableView.ClickPosition.Sources = EditableView.ClickPosition.Sources.Irrelevant)
        Editor.PerformAction(objAction, eSource)
    End Sub

    ''' <summary>
    ''' Opens a folder or file with its default handler. The owner window defaults to the current
    ''' main screen and is passed to ShellExecute as a 32-bit handle.
    ''' </summary>
    Friend Sub ShellOpen(ByVal strFolder As String, Optional ByVal frmSource As Form = Nothing)
        If frmSource Is Nothing Then frmSource = CurrentMainScreen()
        Dim h As Integer = frmSource.Handle.ToInt32
        Dim s As Integer = 0
        Dim v As String = ""
        Dim d As String = ""
        ' The zero operation is passed as a null verb, so the default action is used. Show command
        ' 1 opens the window normally. Without shell32 (other systems) xdg-open opens it.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Process.Start("xdg-open", """" & strFolder & """") : Return
        ShellExecute(h, s, strFolder, v, d, 1)
    End Sub

    Friend Sub OpenURL(ByVal strURL As String, ByVal frmSource As Form)
        If strURL.ToLower.StartsWith("http://") Or strURL.StartsWith("https://") Then
            Dim h As Integer = frmSource.Handle.ToInt32
            Dim s As Integer = 0
            Dim v As String = ""
            Dim d As String = ""
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Process.Start("xdg-open", """" & strURL & """") : Return
            ShellExecute(h, s, strURL, v, d, 0)
        End If
    End Sub

End Class
