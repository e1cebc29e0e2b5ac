Imports System.Reflection
Imports System.Runtime.Serialization

''' <summary>
''' The application as it stands once the licence check at start has been passed. Tests begin behind
''' that check: the object is made without its constructor (which runs the check) and is given a
''' shared folder of its own, users and settings, as the constructor would have.
''' </summary>
Friend Module TestApplication

    Friend Function Create(ParamArray astrUsers() As String) As AMApplication
        Dim strShared As String = Path.Combine(Path.GetTempPath, "SplashTest" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strShared)
        Dim objApp As AMApplication = DirectCast(FormatterServices.GetUninitializedObject(GetType(AMApplication)), AMApplication)
        ' Field initialisers do not run without the constructor.
        objApp.Log = New NullLogger
        objApp.LogPermanent = New NullLogger
        objApp.EXEFolder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        ' The install folder, with the activities, stamps, resource folders and teacher's default settings that the program's own has
        objApp.InternalFolder = Path.Combine(strShared, "install")
        Directory.CreateDirectory(Path.Combine(objApp.InternalFolder, "Activities"))
        Directory.CreateDirectory(Path.Combine(objApp.InternalFolder, "Stamps"))
        AppCustomization.CopyDirectory(Path.Combine(objApp.EXEFolder, "res"), Path.Combine(objApp.InternalFolder, "res"))
        File.Copy(Path.Combine(objApp.EXEFolder, "teacher.amvcfg"), Path.Combine(objApp.InternalFolder, "teacher.amvcfg"))
        objApp.SharedFolder = strShared
        objApp.ConfigFolder = strShared
        objApp.Usernames = New List(Of String)
        objApp.Userconfigs = New List(Of Config)
        objApp.ResourcePackages = New Dictionary(Of Guid, WorksheetList)
        objApp.CombinedResources = New WorksheetList
        GetType(AMApplication).GetField("m_colDocuments", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(objApp, New List(Of Document) From {Nothing})
        Misc.AM = objApp
        Directory.CreateDirectory(Activities.ActivityConfigFolder)

        Config.SystemConfig = New Config
        Config.User(1) = New Config
        For Each strUser As String In astrUsers
            objApp.Usernames.Add(strUser)
            objApp.Userconfigs.Add(New Config)
        Next
        Config.User(0) = If(objApp.Userconfigs.FirstOrDefault, New Config)
        objApp.CurrentConfig = New AppliedConfig
        objApp.CurrentConfig.AddConfigAtEnd(Config.SystemConfig)
        objApp.CurrentConfig.AddConfigWithPriority(Config.User(0))
        Licence.CurrentApplication = Licence.CreateNull(LicenceBlock.Products.SplashCombined)
        Return objApp
    End Function

    ''' <summary>
    ''' The start menu window as its constructor leaves it once the check has been passed. That
    ''' constructor makes the application, which runs the check, so the window is made without it:
    ''' the form's base construction and field values, then the constructor's steps after the check.
    ''' </summary>
    Friend Function CreateMenu() As frmMenu
        Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim frm As frmMenu = DirectCast(FormatterServices.GetUninitializedObject(GetType(frmMenu)), frmMenu)
        GetType(FloatingHint.ContainerForm).GetConstructor(Type.EmptyTypes).Invoke(frm, Nothing)
        Dim fnSet = Sub(strField As String, objValue As Object) GetType(frmMenu).GetField(strField, FLAGS).SetValue(frm, objValue)
        fnSet("m_strInitialFile", "")
        fnSet("m_colDelayedCalls", New List(Of Action))
        fnSet("m_colHistory", New List(Of StartPage))
        fnSet("m_colBackgroundColours", New Color() {Color.FromArgb(225, 240, 255), Color.FromArgb(225, 255, 225), Color.FromArgb(245, 255, 225), Color.FromArgb(255, 245, 225), Color.FromArgb(255, 225, 225), Color.FromArgb(255, 225, 255), Color.White})
        fnSet("m_intSelected", -1)
        fnSet("m_colDeleted", New List(Of StartItem))
        Misc.AM.Menu = frm
        fnSet("m_bolFilling", True)
        For Each strStep As String In {"InitializeComponent", "CreateNavigate"}
            GetType(frmMenu).GetMethod(strStep, FLAGS).Invoke(frm, Nothing)
        Next
        fnSet("m_objRootPage", StartUserSelection.GetUserSelection(True))
        frm.DisplayPage(FormsDriver.Field(Of StartPage)(frm, "m_objRootPage"))
        For Each strStep As String In {"InitialiseTopEdit", "InitialiseEditInserts"}
            GetType(frmMenu).GetMethod(strStep, FLAGS).Invoke(frm, Nothing)
        Next
        FormsDriver.Field(Of Control)(frm, "pnlStart").Dock = DockStyle.Fill
        FormsDriver.Field(Of Control)(frm, "pnlUsers").Dock = DockStyle.Fill
        FormsDriver.Field(Of Control)(frm, "pnlChooseStart").Dock = DockStyle.Fill
        fnSet("m_bolFilling", False)
        Return frm
    End Function

End Module
