Imports System.IO

#Region " class Activities "
''' <summary> This class contains the listing of all the Activities. </summary>
Friend Class Activities

    '=======================================================================================================
    'Tools for finding Activity Configuration files
    'Each activity gets an XML configuration file (with an extension of .amvcfg) that defines,
    'among other things, the activity name, description, icon and builtin
    'commands.

    Public Shared AllActivitiesLoaded As Boolean = False

    ''' <summary>
    ''' These IDs must match the configuration file names, which are parsed as GUIDs when all
    ''' activities are loaded.
    ''' </summary>
    Friend Shared InfantJuniorDrawingShapesID As Guid = New Guid("3443165a-a385-4ad0-b55c-484eb8185058")
    Friend Shared InfantNumbersID As Guid = New Guid("01dd0617-7f6d-42f9-85c7-0183b47dac08")
    Friend Shared InfantDrawingID As Guid = New Guid("9f524644-cf62-4369-8e16-e8d5634dcd3e")
    Friend Shared InfantPixelPaintingID As Guid = New Guid("48c71f60-2ed1-4292-aef3-feb9517311d3")
    'Full colour as opposed to infant drawing which is monocolour.

    Friend Shared JuniorGeometricID As Guid = New Guid("af77b54d-9f19-4f02-b348-aa54c8a68188")
    Friend Shared JuniorGraphingID As Guid = New Guid("cdba8173-18a3-4c93-9995-e03bb34d495d")
    Friend Shared JuniorNumbersID As Guid = New Guid("047c202e-0abf-4217-a6d1-5b948763d4d5")

    Friend Shared SeniorGeometricID As Guid = New Guid("b180241a-7f11-41b3-97e8-8f36e1fce397")
    Friend Shared SeniorGraphingID As Guid = New Guid("aa83da00-8488-4cef-9176-b05e0ddb9313")
    Friend Shared ChemistryID As Guid = New Guid("9d1ef0ce-aaea-49a0-86ec-dc78c1f76058")
    Friend Shared ElectricalID As Guid = New Guid("61eb7932-7df0-478e-9a88-c70bf92b86a6")
    Friend Shared SeniorNumbersID As Guid = New Guid("5a976fff-dd10-4b9e-8a38-b10e4951efcf")

    Friend Shared StandardEquationsID As Guid = New Guid("01d7e780-d3ed-428f-9a1a-e669d40dbba7")
    Friend Shared SimpleEquationsID As Guid = New Guid("1fcb442f-5bda-45aa-9ed6-67a7c132cab5")

    'These are all deprecated
    Friend Shared Old_MathsSymbolsID As Guid = New Guid("1c46f7fa-64ec-444d-91a1-969ca118fc6e")
    Friend Shared Old_InfantShapesID As Guid = New Guid("3a6d14a5-0071-430e-860d-ef607b2426a7")
    Friend Shared Old_ShapesID As Guid = New Guid("cb4191e7-ffb1-4379-b61b-05c2c41a4148")
    Friend Shared Old_NumbersID As Guid = New Guid("2746971b-a411-4f49-aca0-064847d1afe5")

    ''' <summary>
    ''' Activities in this list are left out of GetAllUserActivities.
    ''' </summary>
    Friend Shared DeprecatedActivities() As Guid = _
     {Old_InfantShapesID, Old_ShapesID, Old_MathsSymbolsID, Old_NumbersID}

    'The IDs of each of these activities (they are not currently used anywhere)
    Friend Shared PaletteID As Guid = New Guid("0ca6dcd6-4418-4f0a-bdc4-2a2c0f4ff4ba")
    Friend Shared JigsawID As Guid = New Guid("a639277b-91d9-4a9b-9a3a-2a916e939353")

    Private Sub New()
    End Sub
    ''' <summary> Create the activity symbol to go on the icons. Get from resources file as need to add to the top 
    ''' left corner of the icon in the tree and the activity button. </summary>
    'You can also set the activity icon directly from the configuration file,
    'in which case this will use that icon instead.
    'Otherwise, this function is used by the GUI, and it creates icons for
    'built-in activities based on the name of the icon.
    Public Shared Function GetActivityIcon(intSize As Integer) As Bitmap
        ' With no current document the ID is Guid.Empty, which gives the logo below.
        Return GetActivityIcon(intSize, ActivityID)
    End Function
    Public Shared Function GetActivityIcon(intSize As Integer, ID As Guid) As Bitmap
        Dim strName As String = ""

        ' An icon from the configuration file takes precedence over the built-in resources.
        Dim objDoc As Document = GetActivitySettings(ID)
        If (objDoc IsNot Nothing) AndAlso (objDoc.ActivityIcon IsNot Nothing) Then
            'If the configuration file specifies an icon, use that
            Return DirectCast(objDoc.ActivityIcon.GetImage, Bitmap)
        End If

        ' Only these two IDs have built-in resources, named e.g. "Activity_Painting_48" at size 48
        ' and "Activity_Painting" at any other size.
        If ID.Equals(InfantJuniorDrawingShapesID) Then strName = "Painting"
        If ID.Equals(Old_NumbersID) Then strName = "Numbers"

        If strName <> "" Then
            Select Case intSize
                Case 48
                    Return DirectCast(Splash.GUIUtilities.RM.GetObject("Activity_" & strName & "_48"), Bitmap)
                Case Else
                    Return DirectCast(Splash.GUIUtilities.RM.GetObject("Activity_" & strName), Bitmap)
            End Select
        End If

        If ID.Equals(System.Guid.Empty) Then
            Return My.Resources.AM.logo200
        End If

        ' Any other ID without a configured icon gets Nothing, so callers must handle a missing
        ' icon.
        Return Nothing
    End Function
    ''' <summary> Get the text of the current Activity. </summary>
    Public Shared Function GetActivityText(bolDisplay As Boolean) As String
        ' Always translated.
        Return GetActivityText(ActivityID, True, bolDisplay)
    End Function
    Public Shared Function GetActivityText(idActivity As Guid, bolTranslate As Boolean, bolDisplay As Boolean) As String
        If idActivity.Equals(Guid.Empty) Then Return Strings.Item("Activity_Default", False)
        Dim objDoc As Document = GetActivitySettings(idActivity)
        If objDoc IsNot Nothing Then
            Dim strText As String = If(bolDisplay, objDoc.DisplayName, objDoc.Name)
            If bolTranslate Then strText = Strings.Translate(strText)
            Return strText
        End If

        ' With no configuration, the current document's own name is used, but only if it belongs
        ' to this activity and the name is not empty.
        If AM.CurrentDocument IsNot Nothing Then
            If AM.CurrentDocument.ActivityID.Equals(idActivity) Then
                Dim strText As String = If(bolDisplay, AM.CurrentDocument.DisplayName, AM.CurrentDocument.Name)
                If strText <> "" Then
                    If bolTranslate Then Return Strings.Translate(strText)
                    Return strText
                End If
            End If
        End If

        LogSubError("GetActivityText: cannot locate name for " & idActivity.ToString & "'", False, False)
        ' "?" is shown when no name could be found anywhere; the failure is logged first.
        Return "?"
    End Function
    ''' <summary> Get the Activity Settings. </summary>
    Public Shared Function GetActivitySettings() As Document
        If AM.CurrentDocument Is Nothing Then Return Nothing
        Return GetActivitySettings(AM.CurrentDocument.ActivityID)
    End Function
    ''' <summary> Checks if Activity exists and loads the configuration file. </summary>
    Public Shared Function GetActivitySettings(ID As Guid) As Document
        ' Guid.Empty never loads a file.
        If ID.Equals(Guid.Empty) Then Return Nothing
        If Config.ActivityExists(ID, False) Then
            Return Config.ActivityConfig(ID)
        End If

        ' Once every file has been scanned, an ID that is not cached has no file, so the disk is
        ' not searched again.
        If AllActivitiesLoaded Then Return Nothing

        ' The file is named after the ID, e.g. "01dd0617-7f6d-42f9-85c7-0183b47dac08.amvcfg".
        Dim objConfig As Config = AM.LoadConfig(ID.ToString & ".amvcfg", Config.Levels.ActivityUser, "")
        If objConfig.Document Is Nothing Then
            MsgBox("No document")
        End If

        If objConfig.AutoCreated Then
            'This config file wasn't found, so create a default
            LogSubError("Auto created activity config: " & ID.ToString, False, False)
            objConfig.Document.GetCreateBothSettings(New Transaction)
            'set, even if already present, because we want to change
            objConfig.Document.ID = ID
        ElseIf objConfig.Document.ID.Equals(ID) = False Then
            LogSubError("Activity config loaded from file " & ID.ToString & " had ID " & objConfig.Document.ID.ToString & " - changing to match the requested ID", False, False)
            objConfig.Document.ID = ID
        End If
        ' After this, BothSettings is never Nothing for a returned document.
        If objConfig.Document.BothSettings Is Nothing Then
            objConfig.Document.BothSettings = New Config
        End If

        ' Caching the document here means later calls return at the ActivityExists check.
        Config.AddActivity(objConfig.Document)
        Return objConfig.Document
    End Function

    Friend Shared ReadOnly Property ActivityConfigFolder() As String
        Get
            Return AM.ConfigFolder & Path.DirectorySeparatorChar & "Activities"
        End Get
    End Property

    Public Shared ReadOnly Property ActivityID() As Guid
        Get
            If AM.CurrentDocument Is Nothing Then Return Guid.Empty
            Return AM.CurrentDocument.ActivityID
        End Get
    End Property

    Public Shared Sub EnsureAllActivitiesLoaded()
        If AllActivitiesLoaded Then Return
        ' The user folder is scanned before the internal one; an ID found in both is loaded only
        ' once, because already loaded IDs are skipped.
        Dim lstFolders() As String = {ActivityConfigFolder, AM.InternalFolder & Path.DirectorySeparatorChar & "Activities"}
        For Each strFolder As String In lstFolders
            Dim lstFiles() As String = Directory.GetFiles(strFolder, "*.amvcfg")
            For Each strFile As String In lstFiles
                Try
                    strFile = Path.GetFileNameWithoutExtension(strFile)
                    ' A file name that is not a GUID throws here; it is logged and skipped, and
                    ' the scan goes on.
                    Dim objID As New Guid(strFile)
                    If Not Config.ActivityExists(objID, False) Then
                        Activities.GetActivitySettings(objID)
                    End If
                Catch ex As Exception
                    LogSubError("Failed EnsureAllActivitiesLoaded on file " & strFile & ": " & ex.Message, False, False)
                End Try
            Next
        Next
        ' Set even when some files failed, so those files are not retried.
        AllActivitiesLoaded = True
    End Sub

    ''' <summary> Get all available configuration Activity files from the following folders - 
    ''' Move the deprecated activities to the end, without names. </summary>
    Public Shared Function GetAllUserActivities() As IEnumerable(Of Document)

        EnsureAllActivitiesLoaded()
        Dim objList As IEnumerable(Of Document) = Config.ActivityConfigs()

        ' Hidden: names starting with "(" after translation, and deprecated IDs. A MaximumAge of 0
        ' means no age limit; otherwise the age range must be licensed.
        Return objList.Where(Function(X) If(Strings.Translate(X.Name).StartsWith("("), False,
       If(System.Linq.Enumerable.Contains(Activities.DeprecatedActivities, X.ID), False,
        If(X.Info.MaximumAge = 0, True, Licence.HasLicence(X.Info.MinimumAge, X.Info.MaximumAge, LicenceBlock.FeatureFlags.None)))))
    End Function
    ''' <summary> Get all activities of a specific age. </summary>
    Public Shared Function GetAgeActivities(eAge As LicenceBlock.Products) As List(Of Guid)
        Dim lstData As New List(Of Guid)
        ' Includes every activity whose age range overlaps the nominal age range; there is no
        ' licence or deprecated filtering here.
        Dim intLower As Integer = LicenceBlock.AgeLower(AM.NominalAge)
        Dim intUpper As Integer = LicenceBlock.AgeUpper(AM.NominalAge)

        EnsureAllActivitiesLoaded()

        For Each X In Config.ActivityConfigs
            If X.Info.AgeOverlaps(intLower, intUpper) Then
                lstData.Add(X.ID)
            End If
        Next

        Return lstData
    End Function

    ''' <summary> Look at the activity ID, and see if the required level is licensed. </summary>
    Public Shared Function ActivityLicensed(ID As Guid) As Boolean

        Select Case ID

            Case InfantNumbersID
                Return Licence.HasLicence(LicenceBlock.Products.InfantNumber, LicenceBlock.FeatureFlags.None)
            ' Deprecated IDs are checked against the same product as the activity that replaced
            ' them.
            Case InfantDrawingID, Old_InfantShapesID
                Return Licence.HasLicence(LicenceBlock.Products.InfantDrawing, LicenceBlock.FeatureFlags.None)
            Case JuniorGeometricID, Old_ShapesID
                Return Licence.HasLicence(LicenceBlock.Products.JuniorShapeMeasure, LicenceBlock.FeatureFlags.None)
            Case JuniorGraphingID
                Return Licence.HasLicence(LicenceBlock.Products.JuniorMisc, LicenceBlock.FeatureFlags.None)
            Case JuniorNumbersID
                ' Either Junior number product is enough.
                Return Licence.HasLicence(LicenceBlock.Products.JuniorNumber1, LicenceBlock.FeatureFlags.None) OrElse Licence.HasLicence(LicenceBlock.Products.JuniorNumber2, LicenceBlock.FeatureFlags.None)
            Case InfantJuniorDrawingShapesID
                Return Licence.HasLicence(LicenceBlock.Products.SplashJunior, LicenceBlock.FeatureFlags.None) OrElse Licence.HasLicence(LicenceBlock.Products.SplashSenior, LicenceBlock.FeatureFlags.None)

            Case SeniorGeometricID, SeniorGraphingID, SeniorNumbersID, ChemistryID, ElectricalID, Old_MathsSymbolsID
                Return Licence.HasLicence(LicenceBlock.Products.SplashSenior, LicenceBlock.FeatureFlags.None)

            Case Else
                ' Any ID not listed here, including unknown ones, counts as licensed.
                Return True
        End Select

    End Function

End Class
#End Region
