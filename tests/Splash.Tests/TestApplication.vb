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
        ' The install folder, with the activities and resource folders that the program's own has
        objApp.InternalFolder = Path.Combine(strShared, "install")
        Directory.CreateDirectory(Path.Combine(objApp.InternalFolder, "Activities"))
        AppCustomization.CopyDirectory(Path.Combine(objApp.EXEFolder, "res"), Path.Combine(objApp.InternalFolder, "res"))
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

End Module
