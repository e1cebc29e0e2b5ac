''' <summary>
''' The root of a tree of items to be displayed on the initial start page.
''' </summary>
Public Class StartRoot
  Inherits StartPage

  ''' <summary>
  ''' Which user does this start item refer to.
  ''' In user mode it is User.User, in teacher mode User.Teacher
  ''' </summary>
  Public User As Users = Users.User

  ''' <summary>
  ''' Creates a parentless root in user mode, passing 0 as the representation; the text comes from
  ''' the "App" string instead of the "?" default in StartPage.
  ''' </summary>
  Public Sub New()
    MyBase.New(0, Nothing)
    m_strText = Strings.Item("App")
  End Sub

  ''' <summary>
  ''' Shows the picture configured for whichever user this root belongs to, so a teacher root and a
  ''' user root look different.
  ''' </summary>
  Public Overrides Function GetOpenImage() As Image
    Return Config.User(User).GetPicture(True)
  End Function

  ''' <summary>
  ''' Auto is always False and assignments are discarded, so StartPage.Save always writes the root's
  ''' Items and the reading constructor always reads them back.
  ''' </summary>
  Public Overrides Property Auto() As Boolean
    Get
      Return False
    End Get
    Set(ByVal value As Boolean)
    End Set
  End Property

  ''' <summary>
  ''' The teacher root holds the four fixed teacher buttons in this order, followed by the
  ''' worksheets folder. Outside Swedish, that folder gets one sub-folder for each age band that has
  ''' at least one matching file.
  ''' </summary>
  Public Shared Function GetTeacherRoot() As StartRoot
    Dim objRoot As New StartRoot With {.User = Users.Teacher}
    objRoot.Items.Add(New StartTeacherButton(StartTeacherButton.Buttons.StandardWorksheet, objRoot))
    objRoot.Items.Add(New StartTeacherButton(StartTeacherButton.Buttons.WorksheetWizard, objRoot))
    objRoot.Items.Add(New StartTeacherButton(StartTeacherButton.Buttons.UseFileBackground, objRoot))
    objRoot.Items.Add(New StartTeacherButton(StartTeacherButton.Buttons.LoadFile, objRoot))

    ' An empty path in teacher mode labels this folder with "Intro_Worksheets_Teacher". Its
    ' constructor already sets Auto to True, so the later assignment in the Swedish branch changes
    ' nothing, and the folder fills itself from the combined resources on its first Start.
    Dim objOurResources As New StartResourceFolder("", objRoot, True)
    objRoot.Items.Add(objOurResources)
    If Server.Language2 <> "sv" Then
      ' Turning Auto off first means EnsurePopulated will not add folder contents, and the
      ' age-band folders added below are kept as a fixed list and are saved with the page.
      objOurResources.Auto = False
      Dim intLow As Integer = 3
      ' FilterA is a single object that is changed on every pass. colFilters holds that same
      ' object, so HasFileWithin always sees the current bounds. Each new StartResourceFolder
      ' builds its own AgeFilter, so later changes do not reach folders already created.
      Dim FilterA As New WorksheetList.AgeFilter(0, 5)
      Dim colFilters As New List(Of WorksheetList.Filter) From {FilterA}
      ' Each upper bound becomes the next lower bound, giving the bands 3-5, 5-6, 6-7, 7-9, 9-11
      ' and 11-16. A band with no file at all produces no folder.
      For Each intHigh In {5, 6, 7, 9, 11, 16}
        FilterA.Minimum = intLow
        FilterA.Maximum = intHigh
        If AM.CombinedResources.HasFileWithin("", colFilters) Then
          objOurResources.Items.Add(New StartResourceFolder(intLow, intHigh, objOurResources))
        End If
        intLow = intHigh
      Next
    Else
      objOurResources.Auto = True
    End If
    Return objRoot
  End Function

  ''' <summary>
  ''' Return a PageList (for SplashJunior or Senior or Complete products) appropriate for this age
  ''' </summary>
  ''' <param name="intUserIndex">Nominal Age group</param>
  ''' <returns>A new StartPage</returns>
  Public Shared Function GetDefaultUserPage(ByVal intUserIndex As Integer) As StartPage
    ' Builds a fresh root for the user at intUserIndex in AM.Userconfigs. Its activities are added
    ' first, so they come before the optional hundred-grid button and the worksheets folder.
    Dim objRoot As New StartRoot

    AM.Log.WriteLine("Creating user default page for " & AM.UserDisplayName(intUserIndex) & ", age = " & AM.Userconfigs(intUserIndex).NominalAge.ToString)
    Dim eNominalAge As LicenceBlock.Products = AM.Userconfigs(intUserIndex).NominalAge
    ' The root is still empty here, so this adds every activity for the age, in the order listed
    ' in EnsureNewActivities.
    EnsureNewActivities(eNominalAge, objRoot)

    'We need to remove any buttons that are not allowed by the licence
    Select Case eNominalAge
      Case LicenceBlock.Products.SplashInfant
        ' The hundred-grid starter file is offered only with the InfantNumber licence. The With
        ' block sets the button look and the localised shape name after the item is constructed.
        If Licence.HasLicence(LicenceBlock.Products.InfantNumber) Then
          objRoot.Items.Add(New StartUserFile(AM.InternalFolder & IO.Path.DirectorySeparatorChar & "res\100 square grid.splat" _
            , objRoot, Nothing) With {.Representation = StartItem.Representations.Button_New,
            .Text = Strings.Item("Shape_" & w.Shapes.HundredGrid.ToString)})
        End If
        ' Passing the product as the age limit gives the folder an AgeFilter from AgeLower and
        ' AgeUpper, so only worksheets in that band appear. The empty path labels it
        ' "Intro_Worksheets_User".
        objRoot.Items.Add(New StartResourceFolder("", objRoot, False, LicenceBlock.Products.SplashInfant))
      Case LicenceBlock.Products.SplashJunior
        objRoot.Items.Add(New StartResourceFolder("", objRoot, False, LicenceBlock.Products.SplashJunior))
      Case LicenceBlock.Products.SplashSenior
        objRoot.Items.Add(New StartResourceFolder("", objRoot, False, LicenceBlock.Products.SplashSenior))
      ' An unknown age is logged, but a folder limited to that value is still added, so the page
      ' is never left without worksheets.
      Case Else
        LogSubError("StartRoot.GetDefaultUserPage not implemented for age: " & eNominalAge.ToString, True)
        objRoot.Items.Add(New StartResourceFolder("", objRoot, False, eNominalAge))
    End Select
    Return objRoot
  End Function

  ''' <summary>
  ''' Ensures the specified start page has the required entries for this age.
  ''' This is important to ensure that updates of the program (new activities, etc) are made available to the current user
  ''' This variation for classroom file
  ''' </summary>
  ''' <param name="eAge">Nominal Age group</param>
  ''' <param name="objRoot">The page to be checked and modified if required</param>
  Friend Shared Sub EnsureNewActivities(ByVal eAge As LicenceBlock.Products, ByVal objRoot As StartRoot)
    ' Each entry is added only when it is missing, so calling this repeatedly on the same saved
    ' page is harmless. Missing activities are appended at the end of the existing Items.
    Select Case eAge
      Case LicenceBlock.Products.SplashInfant
        EnsureActivity(Activities.InfantPixelPaintingID, objRoot)
        EnsureActivity(Activities.InfantDrawingID, objRoot)
        EnsureActivity(Activities.InfantNumbersID, objRoot)
      Case LicenceBlock.Products.SplashJunior
        EnsureActivity(Activities.InfantJuniorDrawingShapesID, objRoot)
        EnsureActivity(Activities.JuniorNumbersID, objRoot)
        EnsureActivity(Activities.JuniorGraphingID, objRoot)
        EnsureActivity(Activities.JuniorGeometricID, objRoot)
        EnsureActivity(Activities.SimpleEquationsID, objRoot)
      Case LicenceBlock.Products.SplashSenior
        EnsureActivity(Activities.InfantJuniorDrawingShapesID, objRoot)
        EnsureActivity(Activities.SeniorGraphingID, objRoot)
        EnsureActivity(Activities.SeniorGeometricID, objRoot)
        EnsureActivity(Activities.ChemistryID, objRoot)
        EnsureActivity(Activities.ElectricalID, objRoot)
        EnsureActivity(Activities.SimpleEquationsID, objRoot)
        EnsureActivity(Activities.StandardEquationsID, objRoot)
        EnsureActivity(Activities.SeniorNumbersID, objRoot)
      ' An unrecognised age is logged, and a generic drawing activity plus the older numbers
      ' activity are ensured instead.
      Case Else
        LogSubError("StartRoot.GetDefaultUserPage not implemented for age: " & eAge.ToString, True)
        EnsureActivity(Activities.InfantJuniorDrawingShapesID, objRoot)
        EnsureActivity(Activities.Old_NumbersID, objRoot)
    End Select
  End Sub

  Private Shared Sub EnsureActivity(ByVal idActivity As Guid, ByVal objRoot As StartRoot)
    ' Only direct StartActivity children are checked, by comparing their Guid. An activity the
    ' user has moved into a sub-page does not count, so it would be added again at the top level.
    If Not objRoot.Items.Any(Function(X) TypeOf X Is StartActivity AndAlso DirectCast(X, StartActivity).ActivityID.Equals(idActivity)) Then
      objRoot.Items.Add(New StartActivity(idActivity, objRoot))
    End If
  End Sub

  ''' <summary>
  ''' Teacher roots show the teacher text. Otherwise "%0" in the template is replaced by the current
  ''' user's display name from AM, not by anything stored on this root.
  ''' </summary>
  Public Overrides ReadOnly Property OpenText() As String
    Get
      If User = Users.Teacher Then
        Return AM.GetUserText(Users.Teacher)
      Else
        Return Strings.Item("Intro_Location_Root").Replace("%0", AM.CurrentUserDisplayname)
      End If
    End Get
  End Property

  Public Overrides ReadOnly Property Type() As Types
    Get
      Return Types.Root
    End Get
  End Property

  ''' <summary>
  ''' No root-specific fields are written. User is not saved, so a loaded root starts again with its
  ''' default of Users.User.
  ''' </summary>
  Public Overrides Sub Save(ByVal writer As DataWriter)
    MyBase.Save(writer)
  End Sub

  ''' <summary>
  ''' StartPage does not read any text, so without this line a loaded root would show "?".
  ''' </summary>
  Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
    MyBase.New(reader, objParent)
    m_strText = Strings.Item("App")
  End Sub
End Class

''' <summary>
''' A page whose children are the contents of the combined resources folder at m_strResourcePath,
''' narrowed by m_colFilters. When Auto is on, the contents are fetched lazily on the first Start.
''' When Auto is off, the Items it holds are kept and saved.
''' </summary>
Public Class StartResourceFolder
  Inherits StartPage
  Implements StartItem.IAutomatic

  Private m_strResourcePath As String
  Private m_bolAuto As Boolean
  ''' <summary>
  ''' Filters passed to GetFolderContents. EnsurePopulated may add an age filter to this list for
  ''' good.
  ''' </summary>
  Private m_colFilters As New List(Of WorksheetList.Filter)

  ''' <summary>
  ''' The text is the last path segment, or a worksheets label for the root path. With the default
  ''' eLimitAge of -1, no age filter is added.
  ''' </summary>
  Friend Sub New(ByVal strResourcePath As String, ByVal objParent As StartPage, Optional ByVal bolTeacherMode As Boolean = False, Optional ByVal eLimitAge As LicenceBlock.Products = CType(-1, LicenceBlock.Products))
    MyBase.New(0, objParent)
    m_strText = IO.Path.GetFileName(strResourcePath)
    If strResourcePath = "" Then
      If bolTeacherMode Then
        m_strText = Strings.Item("Intro_Worksheets_Teacher")
      Else
        m_strText = Strings.Item("Intro_Worksheets_User")
      End If
    End If
    m_strResourcePath = strResourcePath
    m_bolAuto = True
    If eLimitAge > -1 Then
      m_colFilters.Add(New WorksheetList.AgeFilter(LicenceBlock.AgeLower(eLimitAge), LicenceBlock.AgeUpper(eLimitAge)))
    End If

    ' A path with any backslash, such as "Maths\Shapes", is treated as a sub-folder and drawn as a
    ' blue notepad. A top-level name such as "Maths" keeps representation 0.
    If m_strResourcePath.Count(Function(x) x = "\"c) >= 1 Then
      m_eRepresentation = StartItem.Representations.NotePadBlue
    End If

    Prepare()
  End Sub

  Friend Sub New(ByVal strResourcePath As String, ByVal objParent As StartPage, ByVal colFilters As List(Of WorksheetList.Filter))
    MyBase.New(0, objParent)
    m_strText = IO.Path.GetFileName(strResourcePath)
    m_strResourcePath = strResourcePath
    m_bolAuto = True
    ' The caller's list object itself is stored, not a copy, so filters that EnsurePopulated adds
    ' later also appear in the caller's list.
    m_colFilters = colFilters

    If m_strResourcePath.Count(Function(x) x = "\"c) >= 1 Then
      m_eRepresentation = StartItem.Representations.NotePadBlue
    End If

    Prepare()
  End Sub

  Private Sub Prepare()
    ' Looks for "<path>\icon.png" in the combined resources; when it exists, it becomes this
    ' folder's custom image.
    Dim objFileImage As WorksheetIndex = AM.CombinedResources.GetFile(m_strResourcePath & "\icon.png", True)
    If objFileImage IsNot Nothing Then
      m_imgCustom = New MemoryImage(objFileImage.GetMemoryStream)
    End If
  End Sub

  ''' <summary>
  ''' Builds an age-band folder over the whole resource root, with no icon lookup. For example, 3
  ''' and 5 fill "%0" and "%1" with 3 and 5, while a maximum of Integer.MaxValue leaves "%1" blank
  ''' for an open-ended band.
  ''' </summary>
  Public Sub New(ByVal intMinimumAge As Integer, ByVal intMaximumAge As Integer, ByVal objParent As StartPage)
    MyBase.New(0, objParent)
    m_strResourcePath = ""
    m_strText = Strings.Item("Intro_Age_Range")
    m_strText = m_strText.Replace("%0", intMinimumAge)
    m_strText = m_strText.Replace("%1", If(intMaximumAge < Integer.MaxValue, intMaximumAge.ToString, ""))
    m_bolAuto = True
    m_colFilters.Add(New WorksheetList.AgeFilter(intMinimumAge, intMaximumAge))
  End Sub

  ''' <summary>
  ''' The folder is filled before the base Start runs, so the single-child shortcut sees the real
  ''' contents.
  ''' </summary>
  Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean
    EnsurePopulated()
    Return MyBase.Start(objDocument, frm)
  End Function

  Public Sub EnsurePopulated() Implements StartItem.IAutomatic.EnsurePopulated
    ' Runs only while the folder is empty and Auto is on, so a filled folder is not refreshed
    ' unless Auto is switched off and on again.
    If Items.Count = 0 And m_bolAuto Then
      ' In user mode, a folder without its own age band is limited to the current user's nominal
      ' age. The filter stays in m_colFilters afterwards.
      If Not HasAgeFilter AndAlso AM.User = Users.User Then
        m_colFilters.Add(New WorksheetList.AgeFilter(LicenceBlock.AgeLower(AM.NominalAge), LicenceBlock.AgeUpper(AM.NominalAge)))
      End If
      For Each StartItem In AM.CombinedResources.GetFolderContents(m_strResourcePath, m_colFilters)
        Items.Add(StartItem)
        ' Items from GetFolderContents are re-parented to this folder after being added.
        StartItem.Parent = Me
      Next
    End If
  End Sub

  Public ReadOnly Property HasAgeFilter() As Boolean
    Get
      Return m_colFilters.OfType(Of WorksheetList.AgeFilter).Any
    End Get
  End Property

  Public Overrides Property Auto() As Boolean
    Get
      Return m_bolAuto
    End Get
    Set(ByVal value As Boolean)
      ' Switching Auto on discards the current Items and refills them from the resources.
      ' Switching it off keeps whatever Items exist, and they are then saved. Setting the same
      ' value does nothing.
      If m_bolAuto <> value Then
        m_bolAuto = value
        If value And m_strResourcePath IsNot Nothing Then
          Items.Clear()
          EnsurePopulated()
        End If
      End If
    End Set
  End Property

  Public ReadOnly Property ResourceResourcePath() As String
    Get
      Return m_strResourcePath
    End Get
  End Property

  Public Overrides ReadOnly Property Type() As Types
    Get
      Return Types.ResourceFolder
    End Get
  End Property

  ''' <summary>
  ''' StartPage.Save has already written Auto and, when Auto is off, the children. The path, flag
  ''' and text follow in exactly the order the reading constructor expects.
  ''' </summary>
  Public Overrides Sub Save(ByVal writer As DataWriter)
    MyBase.Save(writer)
    writer.Write(m_strResourcePath)
    writer.Write(m_bolAuto)
    writer.Write(m_strText)
  End Sub

  ''' <summary>
  ''' While the base constructor assigns Auto, the path has not been read yet, so nothing is
  ''' populated during loading. A stored text of "?" is replaced by the file name of the path.
  ''' </summary>
  Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
    MyBase.New(reader, objParent)
    m_strResourcePath = reader.ReadString
    m_bolAuto = reader.ReadBoolean
    m_strText = reader.ReadString
    If m_strText = "?" Then
      m_strText = IO.Path.GetFileName(m_strResourcePath)
    End If
  End Sub

End Class

''' <summary>
''' A user-made page drawn with representation 1. Its children are always saved because Auto is
''' always False. The text starts empty and is written after the base data.
''' </summary>
Public Class StartCustomFolder
  Inherits StartPage

  Public Sub New(ByVal objParent As StartPage)
    MyBase.New(1, objParent)
    m_strText = ""
  End Sub

  Public Sub New(ByVal reader As DataReader, ByVal objParent As StartPage)
    MyBase.New(reader, objParent)
    m_strText = reader.ReadString
  End Sub

  Public Overrides Sub Save(ByVal writer As DataWriter)
    MyBase.Save(writer)
    writer.Write(m_strText)
  End Sub

  Public Overrides Property Auto() As Boolean
    Get
      Return False
    End Get
    Set(ByVal value As Boolean)
    End Set
  End Property

  Public Overrides ReadOnly Property Type() As Types
    Get
      Return Types.CustomFolder
    End Get
  End Property
End Class

''' <summary>
''' Initial page presented when using a user default page, giving selection of all the available users
''' </summary>
''' <remarks>Presently presents a teacher button, but maybe this should be implemented differently?</remarks>
Public Class StartUserSelection
  Inherits StartRoot

  Public Overrides Function GetOpenImage() As Image
    Return DirectCast(GUIUtilities.RM.GetObject("logo200"), Image)
  End Function

  ''' <summary>
  ''' Adds one StartUser for each entry in AM.Usernames, by index. A user that fails to build is
  ''' logged and skipped, so the rest still appear. The teacher entry is added only when requested
  ''' and when the licence allows editing.
  ''' </summary>
  Public Shared Function GetUserSelection(Optional ByVal bolIncludeTeacher As Boolean = True) As StartUserSelection
    Dim objRoot As New StartUserSelection
    For i As Integer = 0 To AM.Usernames.Count - 1
      Dim strUser As String = AM.Usernames(i)
      Try
        objRoot.Items.Add(New StartUser(i, objRoot))
      Catch ex As Exception
        AM.LogPermanent.WriteLine("Failed to create StartUserPage: " & strUser & ": " & ex.Message)
      End Try
    Next
    If bolIncludeTeacher AndAlso Licence.CurrentApplication.AllowsEdit Then
      objRoot.Items.Add(New StartTeacher(objRoot))
    End If
    Return objRoot
  End Function

  Public Overrides ReadOnly Property OpenText() As String
    Get
      Return Strings.Item("Intro_Root_Title")
    End Get
  End Property
End Class

Public Class StartUser
  Inherits StartItem
  Private m_strUser As String = ""
  Private m_strUserDisplay As String
  Private m_bmpPicture As Image

  ''' <summary>
  ''' Stores the user name rather than the index. Start looks up the index again with IndexOf. If
  ''' loading the picture fails, the error is logged and the picture stays Nothing.
  ''' </summary>
  Public Sub New(ByVal intIndex As Integer, ByVal objParent As StartPage)
    MyBase.New(5, objParent)
    m_strUser = AM.Usernames(intIndex)
    m_strUserDisplay = AM.UserDisplayName(intIndex)
    Try
      If intIndex >= 0 Then
        m_bmpPicture = AM.Userconfigs(intIndex).GetPicture(False)
      End If
    Catch ex As Exception
      LogSubError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' If the avatar file cannot be loaded, the error is logged and the embedded User_User_128 image
  ''' is returned instead.
  ''' </summary>
  Friend Shared Function GetDefaultUserImage(ByVal eAge As LicenceBlock.Products) As Image
    Try
      Return Image.FromFile(GetDefaultUserImageFile(eAge))
    Catch ex As Exception
      LogSubError(ex)
      Return My.Resources.AM.User_User_128
    End Try
  End Function

  Friend Shared Function GetDefaultUserImageFile(ByVal eAge As LicenceBlock.Products) As String
    ' Junior maps to face13 and Senior to face16. Every other value, Infant included, maps to
    ' face11.
    Select Case eAge
      Case LicenceBlock.Products.SplashJunior
        Return IO.Path.Combine(AM.ResFolder, "Avatars", "face13.png")
      Case LicenceBlock.Products.SplashSenior 'Complete
        Return IO.Path.Combine(AM.ResFolder, "Avatars", "face16.png")
      Case Else 'SplashInfant
        Return IO.Path.Combine(AM.ResFolder, "Avatars", "face11.png")
    End Select
  End Function

  ''' <summary>
  ''' Switches the current user, then lets the form react. It never returns True.
  ''' </summary>
  Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean
    Misc.AM.SelectUser(Misc.AM.Usernames.IndexOf(m_strUser))
    frm.UserSelected()
    Return False
  End Function

  Public Overrides Property Text() As String
    Get
      Return m_strUserDisplay
    End Get
    Set(ByVal value As String)
      'We could return an error here, but nothing is actually relying on setting to error
    End Set
  End Property

  Public Overrides Function GetContentDefaultImage(ByVal intSize As Integer) As Image
    Return m_bmpPicture
  End Function

  Public Overrides ReadOnly Property Type() As Types
    Get
      Return Types.Dummy
    End Get
  End Property

  ''' <summary>
  ''' User-choice buttons exist only on the selection page built at runtime, so saving any page that
  ''' contains one throws.
  ''' </summary>
  Public Overrides Sub Save(ByVal writer As DataWriter)
    Throw New InvalidOperationException("Buttons selecting between users cannot be saved as part of a user start page")
  End Sub
End Class

Friend Class StartTeacher
  Inherits StartItem
  Private m_bmpImage As Image

  Public Sub New(ByVal objParent As StartPage)
    MyBase.New(5, objParent)
  End Sub

  Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean
    frm.TeacherSelected()
    Return False
  End Function

  Public Overrides Property Text() As String
    Get
      Return Strings.Item("User_Teacher")
    End Get
    Set(ByVal value As String)
      'We could return an error here, but nothing is actually relying on setting to error
    End Set
  End Property

  Public Overrides Function GetContentDefaultImage(ByVal intSize As Integer) As Image
    ' The first image fetched is cached, so a later call with a different intSize still receives
    ' the image made for the first size.
    If m_bmpImage Is Nothing Then
      m_bmpImage = GetCurrentTeacherImage(intSize)
    End If
    Return m_bmpImage
  End Function

  Public Shared Function GetCurrentTeacherImage(ByVal intSize As Integer) As Image
    ' Uses the picture configured for user 1. If that picture is missing or fails to load, the
    ' default teacher avatar is returned.
    Dim objImage As MemoryImage = Config.User(1).Picture
    Try
      If objImage IsNot Nothing Then
        Return objImage.GetImage
      End If
    Catch ex As Exception
      LogSubError(ex)
    End Try
    Return GetDefaultTeacherImage(intSize)
  End Function
  ''' <summary>
  ''' Get the default image for the teacher resizing it if necessary
  ''' </summary>
  ''' <param name="intSize">Requested size; below 128 the image is resized to it</param>
  ''' <returns></returns>
  Public Shared Function GetDefaultTeacherImage(Optional ByVal intSize As Integer = 128) As Image
    Dim objImage As Image
    ' A Senior licence without a Junior licence selects Male1; every other licence combination
    ' selects Female1.
    If Licence.HasLicence(LicenceBlock.Products.SplashSenior) AndAlso Not Licence.HasLicence(LicenceBlock.Products.SplashJunior) Then
      objImage = Image.FromFile(IO.Path.Combine(AM.ResFolder, "Avatars_Teacher", "Male1.png"))
    Else
      objImage = Image.FromFile(IO.Path.Combine(AM.ResFolder, "Avatars_Teacher", "Female1.png"))
    End If
    ' Sizes of 128 or more return the file image as loaded. Smaller sizes draw it into a square
    ' bitmap; for example, 64 gives a 64x64 bitmap filled to Misc.Bounds.
    If intSize >= 128 Then
      Return objImage
    Else
      Dim objBitmap As New Bitmap(intSize, intSize)
      Using g As Graphics = Graphics.FromImage(objBitmap)
        g.DrawImage(objImage, Misc.Bounds(objBitmap))
      End Using
      Return objBitmap
    End If
  End Function

  Public Overrides ReadOnly Property Type() As Types
    Get
      Return Types.Dummy
    End Get
  End Property

  Public Overrides Sub Save(ByVal writer As DataWriter)
    Throw New InvalidOperationException
  End Sub
End Class

''' <summary>
''' A fixed teacher action button. Which selects its text and image, and is passed to the form,
''' whose result becomes Start's return value.
''' </summary>
Friend Class StartTeacherButton
  Inherits StartItem
  Enum Buttons
    StandardWorksheet
    WorksheetWizard
    UseFileBackground
    LoadFile
  End Enum
  Public Which As Buttons

  Public Sub New(ByVal eWhich As Buttons, ByVal objParent As StartPage)
    MyBase.New(5, objParent)
    Me.Which = eWhich
  End Sub

  Public Overrides Function Start(ByRef objDocument As Document, ByVal frm As frmMenu) As Boolean
    Return frm.TeacherButtonSelected(objDocument, Which)
  End Function

  Public Overrides Property Text() As String
    Get
      Select Case Which
        Case Buttons.StandardWorksheet
          Return Strings.Item("Intro_Create_Standard")
        Case Buttons.WorksheetWizard
          Return Strings.Item("Intro_Create_Custom")
        Case Buttons.LoadFile
          Return Strings.Item("Intro_Load_File")
        Case Buttons.UseFileBackground
          Return Strings.Item("Intro_Create_UseFileBackground")
        ' A Which value outside the enum is logged, and "?" is shown as the text.
        Case Else
          LogSubError("StartTeacherButton: bad index: " & Which.ToString)
          Return "?"
      End Select
    End Get
    Set(ByVal value As String)
      'We could return an error here, but nothing is actually relying on setting to error
    End Set
  End Property

  Public Overrides Function GetContentDefaultImage(ByVal intSize As Integer) As Image
    Select Case Which
      Case Buttons.StandardWorksheet
        Return My.Resources.AM.Start_Create_Standard
      Case Buttons.WorksheetWizard
        Return My.Resources.AM.Start_Create_Custom
      Case Buttons.LoadFile
        Return My.Resources.AM.FolderOpen_256
      Case Buttons.UseFileBackground
        Return My.Resources.AM.Start_Create_FromFile
      Case Else
        Return Nothing
    End Select
  End Function

  Public Overrides ReadOnly Property Type() As Types
    Get
      Return Types.Dummy
    End Get
  End Property

  ''' <summary>
  ''' Teacher buttons are built at runtime by GetTeacherRoot, so trying to save one throws.
  ''' </summary>
  Public Overrides Sub Save(ByVal writer As DataWriter)
    Throw New InvalidOperationException
  End Sub
End Class
