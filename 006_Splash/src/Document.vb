Imports System.IO

''' <summary>
''' A worksheet: its pages, the images its shapes share, the settings which travel with it (for
''' the user, UserSettings, and for both user and teacher, BothSettings), information for the
''' resource lists (Info), protection and, for a custom palette, the palette it describes. Saved as
''' a FileMarkers.Document file (extension .splash) with a preview of its first page.
''' </summary>
Public Class Document
    Inherits Datum
    Implements IDisposable

#Region " Enumerations and nested types "
    Public Enum ProtectionModes
        ''' <summary>Anything may be changed.</summary>
        None
        ''' <summary>The worksheet's own shapes are protected, new ones may be added and changed.</summary>
        AllowAll
        ''' <summary>Everything in the worksheet is protected.</summary>
        All
        ''' <summary>As All, and nothing may be put on protected areas.</summary>
        Full
    End Enum

    <Flags()> Public Enum UserFlags
        None = 0
        Incomplete = 1
        RequiresKeyboard = 2
        RequiresMouse = 4
    End Enum

    Public Enum Subjects
        Maths
        English
        Science
        Other
        Sensory
    End Enum

    ''' <summary>
    ''' What the resource lists show of a worksheet: ages, subject, topic and flags (a value, copied
    ''' into the package indexes).
    ''' </summary>
    Public Structure WorksheetInfo
        ''' <summary>
        ''' The ages, e.g. "5-7" (or "" for any).
        ''' </summary>
        Public AgeRange As String
        Public Subject As Subjects
        Public Topic As String
        Public UserFlag As UserFlags

        Public ReadOnly Property MinimumAge As Integer
            Get
                Dim intMin, intMax As Integer
                ParseAges(intMin, intMax)
                Return intMin
            End Get
        End Property

        Public ReadOnly Property MaximumAge As Integer
            Get
                Dim intMin, intMax As Integer
                ParseAges(intMin, intMax)
                Return intMax
            End Get
        End Property

        ''' <summary>
        ''' Reads "a-b" (or a single age) from AgeRange; 0 for both when there is none.
        ''' </summary>
        Private Sub ParseAges(ByRef intMin As Integer, ByRef intMax As Integer)
            intMin = 0 : intMax = 0
            If String.IsNullOrWhiteSpace(AgeRange) Then Return
            Dim aParts() As String = AgeRange.Split("-"c)
            Integer.TryParse(aParts(0).Trim, intMin)
            If aParts.Length > 1 Then Integer.TryParse(aParts(1).Trim, intMax) Else intMax = intMin
            If intMax < intMin Then Misc.Swap(intMin, intMax)
        End Sub

        ''' <summary>
        ''' Whether the worksheet's ages meet the range; a worksheet with no ages meets any.
        ''' </summary>
        Public Function AgeOverlaps(ByVal intLower As Integer, ByVal intUpper As Integer) As Boolean
            If MaximumAge = 0 Then Return True
            Return MinimumAge <= intUpper AndAlso MaximumAge >= intLower
        End Function

        Public Sub Load(ByVal reader As DataReader)
            AgeRange = reader.ReadString
            Subject = CType(reader.ReadInt32, Subjects)
            Topic = reader.ReadString
            UserFlag = CType(reader.ReadInt32, UserFlags)
        End Sub

        Public Sub Save(ByVal writer As DataWriter)
            writer.Write(If(AgeRange, ""))
            writer.Write(CInt(Subject))
            writer.Write(If(Topic, ""))
            writer.Write(CInt(UserFlag))
        End Sub

        Public ReadOnly Property SubjectName As String
            Get
                Return Strings.Item("Subject_" & Subject.ToString, False)
            End Get
        End Property

    End Structure
#End Region

#Region " Fields "
    Public Const EXTENSION As String = ".splash"
    ''' <summary>
    ''' Files of the older format (read by LegacyReader), whose header names this extension.
    ''' </summary>
    Public Const LEGACYEXTENSION As String = ".mth"

    Private ReadOnly m_colPages As New List(Of Page)
    Private ReadOnly m_colSharedImages As New List(Of SharedImage)
    Public UserSettings As Config
    Public BothSettings As Config
    Public Info As New WorksheetInfo
    Public ActivityID As Guid = Guid.Empty
    Public ActivityIcon As MemoryImage
    Public ProtectionMode As ProtectionModes = ProtectionModes.None
    Public Password As String = ""
    Public ShowWorksheetPrompt As Boolean = False
    Public SnapMode As Shape.SnapModes = Shape.SnapModes.Off
    Public InitialFillStyle As New Shape.FillStyleC
    ''' <summary>
    ''' The page shown (when the document is reopened).
    ''' </summary>
    Public CurrentPage As Integer = 0
    ''' <summary>
    ''' Where the document was loaded from or saved to ("" until saved).
    ''' </summary>
    Public Filename As String = ""
    ''' <summary>
    ''' Changed since loaded or saved.
    ''' </summary>
    Public Changed As Boolean = False
    ''' <summary>
    ''' For a custom palette: the config holding it, its purpose and description.
    ''' </summary>
    Public PaletteWithin As Config
    Public PalettePurpose As Palette.Purpose
    Public PaletteDescription As String = ""
    ''' <summary>
    ''' Made only to hold settings (of an activity or a config file).
    ''' </summary>
    Private ReadOnly m_bolSettingsOnly As Boolean

    ''' <summary>
    ''' The number used in the title of the next new document.
    ''' </summary>
    Public Shared NextUntitledIndex As Integer = 1
    ''' <summary>
    ''' The config level being loaded (set by Config.FromFile before the document is read).
    ''' </summary>
    Public Shared ConfigLevelHint As Config.Levels = Config.Levels.DocumentUser
#End Region

#Region " Construction and loading "
    Private Sub New()
        Me.New(False)
    End Sub

    ''' <summary>
    ''' A new document with one empty A4 page; bolSettingsOnly: made only to hold settings.
    ''' </summary>
    Public Sub New(ByVal bolSettingsOnly As Boolean)
        m_bolSettingsOnly = bolSettingsOnly
        m_colPages.Add(New Page)
    End Sub

    ''' <summary>
    ''' A document of the given pages (from the old file format).
    ''' </summary>
    Public Sub New(ByVal colPages As IEnumerable(Of Page))
        m_colPages.AddRange(colPages)
        If m_colPages.Count = 0 Then m_colPages.Add(New Page)
    End Sub

    Public Shared Function IsSplashExtension(ByVal strExtension As String) As Boolean
        If String.IsNullOrEmpty(strExtension) Then Return False
        If Not strExtension.StartsWith(".") Then strExtension = "." & strExtension
        Return String.Equals(strExtension, EXTENSION, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The filter for the open and save dialogs.
    ''' </summary>
    Public Shared ReadOnly Property LoadFilter As String
        Get
            Return Strings.Item("File_Filter_Splash", False) & " (*" & EXTENSION & ")|*" & EXTENSION
        End Get
    End Property

    ''' <summary>
    ''' Reads a document file; bolRemember: add it to the recent files.
    ''' </summary>
    Public Shared Function FromFile(ByVal strFile As String, ByVal bolRemember As Boolean) As Document
        Dim objDocument As Document
        If String.Equals(Path.GetExtension(strFile), LEGACYEXTENSION, StringComparison.OrdinalIgnoreCase) Then
            ' An old file is read into a new worksheet, which is saved (when asked) in the current format.
            Using objLegacy As New LegacyReader(strFile)
                objDocument = objLegacy.ReadFile
                If objLegacy.Errors.Count > 0 Then Misc.LogSubError(strFile & ": " & objLegacy.ErrorReport, False, False)
            End Using
            objDocument.Name = Path.GetFileNameWithoutExtension(strFile)
            objDocument.Changed = False
            Return objDocument
        End If
        Using reader As New DataReader(strFile, FileMarkers.Document)
            objDocument = FromReader(reader)
        End Using
        objDocument.Filename = strFile
        objDocument.Changed = False
        If bolRemember AndAlso Config.User(0) IsNot Nothing Then Config.User(0).RememberFile(strFile)
        Return objDocument
    End Function

    ''' <summary>
    ''' Reads a document (written by DataWriter.Write) from within a file.
    ''' </summary>
    Public Shared Function FromReader(ByVal reader As DataReader) As Document
        Dim objDocument As Document = DirectCast(reader.ReadData(FileMarkers.Document), Document)
        objDocument.UpdateReferencesObjectsCreated(objDocument, reader)
        Return objDocument
    End Function

    ''' <summary>
    ''' Reads a worksheet from a resource package (its index gives where it is).
    ''' </summary>
    Public Shared Function FromWorksheetIndex(ByVal objIndex As WorksheetIndex) As Document
        Dim objDocument As Document
        Using objStream As Stream = objIndex.GetMemoryStream
            Using reader As New DataReader(objStream, FileMarkers.Document)
                objDocument = FromReader(reader)
            End Using
        End Using
        objDocument.Changed = False
        Return objDocument
    End Function

    ''' <summary>
    ''' The preview image stored in a document file, or Nothing.
    ''' </summary>
    Public Shared Function GetFilePreview(ByVal strFile As String) As Image
        Try
            Using reader As New DataReader(strFile, FileMarkers.Undetermined)
                Dim img As Image = reader.Thumbnail
                reader.Thumbnail = Nothing
                Return img
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the document to its file (with a preview of the first page).
    ''' </summary>
    Public Sub SaveToFile(ByVal strFile As String)
        Using objStream As New MemoryStream
            Using writer As New DataWriter(objStream, FileMarkers.Document, -1, Me(0).GenerateThumbnail(Page.FILEDOCUMENTTHUMBNAILSIZE, 96))
                writer.Write(Me)
            End Using
            File.WriteAllBytes(strFile, objStream.ToArray)
        End Using
        Filename = strFile
        Changed = False
    End Sub

    ''' <summary>
    ''' Whether the activity is no longer offered.
    ''' </summary>
    Public Shared Function ActivityDeprecated(ByVal idActivity As Guid) As Boolean
        Return False
    End Function
#End Region

#Region " Pages "
    Public ReadOnly Property Pages As List(Of Page)
        Get
            Return m_colPages
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return m_colPages.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As Page
        Get
            Return m_colPages(intIndex)
        End Get
    End Property

    ''' <summary>
    ''' Adds a page after objAfter (at the end if Nothing) with the same size and paper.
    ''' </summary>
    Public Function AddPage(ByVal objAfter As Page, ByVal objTransaction As Transaction) As Page
        Dim objNew As New Page
        If objAfter IsNot Nothing Then
            objNew.SetSize(objAfter.Size, objAfter.Margin)
            objNew.Paper = DirectCast(objAfter.Paper.Clone(Mapping.Ignore), Paper)
        End If
        Dim intIndex As Integer = If(objAfter Is Nothing, m_colPages.Count, m_colPages.IndexOf(objAfter) + 1)
        If objTransaction IsNot Nothing Then objTransaction.Edit(Me)
        m_colPages.Insert(Math.Max(0, Math.Min(intIndex, m_colPages.Count)), objNew)
        Changed = True
        Return objNew
    End Function

    Public Sub DeletePage(ByVal objPage As Page, ByVal objTransaction As Transaction)
        If m_colPages.Count <= 1 OrElse Not m_colPages.Contains(objPage) Then Return
        If objTransaction IsNot Nothing Then objTransaction.Edit(Me)
        m_colPages.Remove(objPage)
        CurrentPage = Math.Min(CurrentPage, m_colPages.Count - 1)
        Changed = True
    End Sub

    ''' <summary>
    ''' True when nothing has been drawn on any page.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return m_colPages.All(Function(X) X.Count = 0 AndAlso Not X.HasPixels)
        End Get
    End Property
#End Region

#Region " Names and settings "
    Public ReadOnly Property FileTitle As String
        Get
            If String.IsNullOrEmpty(Filename) Then Return ""
            Return Path.GetFileNameWithoutExtension(Filename)
        End Get
    End Property

    Private m_strUntitled As String
    ''' <summary>
    ''' A name given to the document itself (e.g. an activity's), "" for none.
    ''' </summary>
    Private m_strName As String = ""

    ''' <summary>
    ''' The name: the name given, the palette's description, the file's title, or "Untitled n".
    ''' </summary>
    Public Property Name As String
        Set(ByVal value As String)
            m_strName = If(value, "")
        End Set
        Get
            If m_strName <> "" Then Return m_strName
            If IsPaletteWithin Then Return PaletteDescription
            If FileTitle <> "" Then Return FileTitle
            If m_strUntitled Is Nothing Then m_strUntitled = Strings.Item("Document_Untitled", False) & " " & NextUntitledIndex.ToString
            Return m_strUntitled
        End Get
    End Property

    ''' <summary>
    ''' The name as shown to the user (with a mark when changed).
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            If Not String.IsNullOrEmpty(Info.Topic) AndAlso FileTitle = "" Then Return Info.Topic
            Return Name & If(Changed, " *", "")
        End Get
    End Property

    Public Function GetCreateUserSettings(ByVal objTransaction As Transaction) As Config
        If UserSettings Is Nothing Then
            If objTransaction IsNot Nothing Then objTransaction.Edit(Me)
            UserSettings = New Config With {.Document = Me}
        End If
        Return UserSettings
    End Function

    Public Function GetCreateBothSettings(ByVal objTransaction As Transaction) As Config
        If BothSettings Is Nothing Then
            If objTransaction IsNot Nothing Then objTransaction.Edit(Me)
            BothSettings = New Config With {.Document = Me}
        End If
        Return BothSettings
    End Function

    ''' <summary>
    ''' Protection is on (for the user) when the mode is not None.
    ''' </summary>
    Public ReadOnly Property EnableProtection As Boolean
        Get
            Return ProtectionMode <> ProtectionModes.None
        End Get
    End Property

    Public ReadOnly Property RequiresKeyboard As Boolean
        Get
            Return (Info.UserFlag And UserFlags.RequiresKeyboard) <> 0
        End Get
    End Property

    Public ReadOnly Property RequiresMouse As Boolean
        Get
            Return (Info.UserFlag And UserFlags.RequiresMouse) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Takes the grid, snapping and page size set for the document's activity.
    ''' </summary>
    Public Sub SetDefaultGridAndSnapFromActivity()
        Dim objActivity As Document = Config.ActivityConfig(ActivityID)
        If objActivity Is Nothing OrElse objActivity Is Me Then Return
        Dim objPage As Page = objActivity(0)
        For Each objMine As Page In m_colPages
            objMine.Paper = DirectCast(objPage.Paper.Clone(Mapping.Ignore), Paper)
            If objMine.Count = 0 Then objMine.SetSize(objPage.Size, objPage.Margin)
        Next
        SnapMode = objActivity.SnapMode
    End Sub
#End Region

#Region " Palettes "
    Public ReadOnly Property IsPaletteWithin As Boolean
        Get
            Return PaletteWithin IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The palette's description with its purpose, for lists.
    ''' </summary>
    Public ReadOnly Property PaletteEditingFullDescription As String
        Get
            If PalettePurpose Is Nothing Then Return PaletteDescription
            Return PaletteDescription & " (" & PalettePurpose.Name & ")"
        End Get
    End Property

    ''' <summary>
    ''' Prepares a custom palette's document for editing: its page shows the palette's buttons.
    ''' </summary>
    Public Sub StartEditingPalette()
        If m_colPages.Count = 0 Then m_colPages.Add(New Page)
        Changed = False
    End Sub
#End Region

#Region " Shared images "
    Public ReadOnly Property SharedImages As List(Of SharedImage)
        Get
            Return m_colSharedImages
        End Get
    End Property

    Public Function FindSharedImage(ByVal idImage As Guid) As SharedImage
        Return m_colSharedImages.FirstOrDefault(Function(X) X.ID.Equals(idImage))
    End Function

    ''' <summary>
    ''' Adds an image (from a file) for shapes or pages to share; the same image is added once.
    ''' </summary>
    Public Function AddSharedBitmapFromFile(ByVal strFile As String, ByVal objTransaction As Transaction) As SharedImage
        Return AddSharedBitmapFromMemoryImage(New MemoryImage(strFile), objTransaction)
    End Function

    Public Function AddSharedBitmapFromMemoryImage(ByVal objImage As MemoryImage, ByVal objTransaction As Transaction) As SharedImage
        Dim objShared As New SharedImage(objImage, 0)
        objShared.AddUse()
        If objTransaction IsNot Nothing Then objTransaction.Edit(Me)
        m_colSharedImages.Add(objShared)
        Return objShared
    End Function
#End Region

#Region " Undo "
    ''' <summary>
    ''' Applies undo (or redo) of a transaction to the document: edits swap back through Change,
    ''' and shapes created or deleted are taken off or put back on their pages.
    ''' </summary>
    Public Sub ApplyUndo(ByVal objTransaction As Transaction, ByVal bolRedo As Boolean)
        If bolRedo Then objTransaction.Redo() Else objTransaction.Undo()
        Dim colChanges As IEnumerable(Of Change) = If(bolRedo, objTransaction.Changes.AsEnumerable, Enumerable.Reverse(objTransaction.Changes))
        For Each objChange As Change In colChanges
            Dim objShape As Shape = TryCast(objChange.Key, Shape)
            If objShape Is Nothing OrElse Not (objChange.IsCreate OrElse objChange.IsDelete) Then Continue For
            Dim objPage As Page = TryCast(objShape.Parent, Page)
            If objPage Is Nothing Then objPage = m_colPages.FirstOrDefault(Function(X) X.Shapes.Contains(objShape))
            If objPage Is Nothing Then Continue For
            Dim bolRemove As Boolean = objChange.IsCreate Xor bolRedo
            If bolRemove Then
                objPage.Delete(objShape, Nothing)
            Else
                objPage.Restore(objShape, -1)
            End If
        Next
        For Each objPage As Page In m_colPages
            objPage.NotifyIndirectChange(Nothing, IShapeParent.ChangeAffects.RepaintNeeded, RectangleF.Empty)
        Next
        Changed = True
    End Sub
#End Region

#Region " Datum "
    Public Overrides ReadOnly Property TypeByte As Byte
        Get
            Return FileMarkers.Document
        End Get
    End Property

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        Info = New WorksheetInfo
        Info.Load(reader)
        ActivityID = reader.ReadGuid
        ActivityIcon = reader.ReadOptionalMemoryImage
        ProtectionMode = CType(reader.ReadInt32, ProtectionModes)
        Password = reader.ReadString
        ShowWorksheetPrompt = reader.ReadBoolean
        SnapMode = CType(reader.ReadInt32, Shape.SnapModes)
        PaletteDescription = reader.ReadString
        m_strName = reader.ReadString
        Dim intPurpose As Integer = reader.ReadInt32
        PalettePurpose = If(intPurpose = Integer.MinValue, Nothing, New Palette.Purpose(intPurpose))
        UserSettings = DirectCast(reader.ReadData(FileMarkers.Config), Config)
        BothSettings = DirectCast(reader.ReadData(FileMarkers.Config), Config)
        If UserSettings IsNot Nothing Then UserSettings.Document = Me
        If BothSettings IsNot Nothing Then BothSettings.Document = Me
        m_colSharedImages.Clear()
        m_colSharedImages.AddRange(reader.ReadDataList(FileMarkers.SharedBitmap).Cast(Of SharedImage))
        m_colPages.Clear()
        m_colPages.AddRange(reader.ReadDataList(FileMarkers.Page).Cast(Of Page))
        If m_colPages.Count = 0 Then m_colPages.Add(New Page)
        CurrentPage = Math.Max(0, Math.Min(reader.ReadInt32, m_colPages.Count - 1))
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        Info.Save(writer)
        writer.Write(ActivityID)
        writer.WriteOptionalMemoryImage(ActivityIcon)
        writer.Write(CInt(ProtectionMode))
        writer.Write(If(Password, ""))
        writer.Write(ShowWorksheetPrompt)
        writer.Write(CInt(SnapMode))
        writer.Write(If(PaletteDescription, ""))
        writer.Write(If(m_strName, ""))
        writer.Write(If(PalettePurpose Is Nothing, Integer.MinValue, PalettePurpose.Value))
        writer.Write(UserSettings)
        writer.Write(BothSettings)
        writer.Write(m_colSharedImages.Cast(Of Datum).ToList)
        writer.Write(m_colPages.Cast(Of Datum).ToList)
        writer.Write(CurrentPage)
    End Sub

    Public Overrides Sub UpdateReferencesObjectsCreated(ByVal objDocument As Document, ByVal reader As DataReader)
        If UserSettings IsNot Nothing Then UserSettings.UpdateReferencesObjectsCreated(Me, reader)
        If BothSettings IsNot Nothing Then BothSettings.UpdateReferencesObjectsCreated(Me, reader)
        For Each objPage As Page In m_colPages
            objPage.UpdateReferencesObjectsCreated(Me, reader)
        Next
    End Sub

    ''' <summary>
    ''' After copying with new IDs, points references at the new IDs.
    ''' </summary>
    Public Sub UpdateReferencesIDsChanged(ByVal mapID As Mapping, ByVal objDocument As Document)
        For Each objPage As Page In m_colPages
            For Each objShape As Shape In objPage.Shapes
                objShape.UpdateReferencesIDsChanged(mapID, objDocument)
            Next
        Next
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Dim objDocument As Document = DirectCast(objOther, Document)
        Info = objDocument.Info
        ActivityID = objDocument.ActivityID
        ActivityIcon = objDocument.ActivityIcon
        ProtectionMode = objDocument.ProtectionMode
        Password = objDocument.Password
        ShowWorksheetPrompt = objDocument.ShowWorksheetPrompt
        SnapMode = objDocument.SnapMode
        PaletteDescription = objDocument.PaletteDescription
        m_strName = objDocument.m_strName
        PalettePurpose = objDocument.PalettePurpose
        Filename = objDocument.Filename
        CurrentPage = objDocument.CurrentPage
        m_colSharedImages.Clear()
        m_colSharedImages.AddRange(objDocument.m_colSharedImages)
        If eDepth = CopyDepth.Undo OrElse eDepth = CopyDepth.UndoRedo Then
            UserSettings = objDocument.UserSettings
            BothSettings = objDocument.BothSettings
            m_colPages.Clear()
            m_colPages.AddRange(objDocument.m_colPages)
            Return
        End If
        UserSettings = If(objDocument.UserSettings Is Nothing, Nothing, DirectCast(objDocument.UserSettings.Clone(mapID), Config))
        BothSettings = If(objDocument.BothSettings Is Nothing, Nothing, DirectCast(objDocument.BothSettings.Clone(mapID), Config))
        If UserSettings IsNot Nothing Then UserSettings.Document = Me
        If BothSettings IsNot Nothing Then BothSettings.Document = Me
        m_colPages.Clear()
        For Each objPage As Page In objDocument.m_colPages
            m_colPages.Add(DirectCast(objPage.Clone(mapID), Page))
        Next
    End Sub

    Public Overrides Sub Iterate(ByVal fn As DatumFunction)
        MyBase.Iterate(fn)
        If UserSettings IsNot Nothing Then UserSettings.Iterate(fn)
        If BothSettings IsNot Nothing Then BothSettings.Iterate(fn)
        For Each objPage As Page In m_colPages
            objPage.Iterate(fn)
        Next
    End Sub

    Public Overrides Function IdenticalTo(ByVal objOther As Datum) As Boolean
        If Not MyBase.IdenticalTo(objOther) Then Return False
        Dim objDocument As Document = DirectCast(objOther, Document)
        If m_colPages.Count <> objDocument.m_colPages.Count Then Return False
        For intIndex As Integer = 0 To m_colPages.Count - 1
            If Not m_colPages(intIndex).IdenticalTo(objDocument.m_colPages(intIndex)) Then Return False
        Next
        Return ProtectionMode = objDocument.ProtectionMode AndAlso Info.AgeRange = objDocument.Info.AgeRange AndAlso Info.Topic = objDocument.Info.Topic
    End Function
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each objPage As Page In m_colPages
            objPage.Dispose()
        Next
    End Sub

End Class
