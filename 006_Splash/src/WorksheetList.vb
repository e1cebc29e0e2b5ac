Public Class WorksheetList : Inherits Datum


#Region "Variables"
    Friend Shared InclusiveID As Guid = New Guid("767d4040-8bb9-4568-bab2-69095f5f692c")

    ''' <summary>
    ''' Worksheets is left out of the XML form; the entries travel only in the binary index.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Worksheets As Dictionary(Of Guid, WorksheetIndex) = New Dictionary(Of Guid, WorksheetIndex)
    ' name is vital, random Guid is used to check the worksheet is the one to act upon
    <Xml.Serialization.XmlAttribute()> Public Name As String = "?"
    ' Fixed for now, change the attribute held in the datum when we decide we need to
    <Xml.Serialization.XmlAttribute()> Public Language As String = "en"
    ' The licence object does not sit in the presentation layer, so convert to our own locallically stored copy
    Friend LicenceProduct As LicenceBlock.Products = LicenceBlock.Products.NotRequired
    Friend LicenceFlags As LicenceBlock.FeatureFlags = 0
    ' Shared across two files that need to match
    <Xml.Serialization.XmlAttribute()> Public Random As Guid
    <Xml.Serialization.XmlAttribute()> Public Version As Single = 100
    <Xml.Serialization.XmlAttribute()> Public MinimumSoftwareVersion As Single = 100

    ' Header fields:
    <Xml.Serialization.XmlAttribute()> Public IndexSize As Integer
    <Xml.Serialization.XmlAttribute()> Public PackageSize As Integer
    ' For later versions
    <Xml.Serialization.XmlAttribute()> Public ResourceType As ResourceTypes = ResourceTypes.Worksheet

    ' The package could be moved, without a restart this can change so don't store
    Private m_bolPackagePresent As Boolean = False

    ' Used to locate the package if required
    Private m_strFile As String = Nothing

    ' Avoid multiple reports
    Public Shared ExternalIDClash As Boolean = False

    Private Shared m_regexAge As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex( _
        Strings.Item("Age_Folder_Pattern", False), _
        Text.RegularExpressions.RegexOptions.IgnoreCase Or _
        Text.RegularExpressions.RegexOptions.ExplicitCapture Or _
        Text.RegularExpressions.RegexOptions.Compiled)

#End Region ' Variables


#Region "Types"

    Public Enum ResourceTypes
        Worksheet   ' Resource file format
        Stamps      ' Resource stamps format
    End Enum

#End Region ' Types


#Region "Methods"
    '' Scan a folder for worksheets, breaking them down to components we can store and handling images (which we can't store but also handle copies)
    Public Sub ScanFolder(ByVal strFolder As String, ByVal strResourcesFile As String, ByVal bolChangeIDOnExternalClash As Boolean, ByVal bolIncludeNameAsTopLevelFolder As Boolean, Optional ByVal strAgeRange As String = "")

        ' The extension check ignores case; anything other than .splix is refused before any file
        ' is written.
        If IO.Path.GetExtension(strResourcesFile).ToLower <> ".splix" Then
            Throw New InvalidOperationException("File name specified for the resources must end .splix")
        End If

        ' File version info - this needs to be shared somehow
        Random = Guid.NewGuid

        ' Resources path hard coded as we pick up one file to find the rest.  It contains the actual info
        m_strFile = strResourcesFile

        ' Create the resources folder - chnages extension so strResourcesFile will now refer to the folder
        strResourcesFile = IO.Path.ChangeExtension(strResourcesFile, ".splpack")


        ' Use a Datawriter directory
        Using op As New DataWriter(strResourcesFile, FileMarkers.ResourcesPackage, 104, Nothing)
            ' It doesn't make sense to reverse the pointers here.  But we will if we change the servers.  At the moment
            ' these streams are only used locally
            op.Write(ID)
            ' FromIndexFile reads exactly these two GUIDs, ID then Random, from the start of the
            ' package to accept it, so they must stay first and in this order.
            op.Write(Random)


            ' Scan and store files, in the top directory and immediate subdirectories, adding into the appropriate types
            ExternalIDClash = False
            ' The top-level call passes bolTop True, so a splash file directly in strFolder
            ' throws. Name becomes the leading path segment only when requested.
            ScanFolder(strFolder, If(bolIncludeNameAsTopLevelFolder, Name, ""), op, True, strAgeRange, bolChangeIDOnExternalClash)

            ' PackageSize is an Integer, so a package longer than Integer.MaxValue bytes cannot be
            ' recorded here. Valid compares the file length on disk with this value.
            PackageSize = op.BaseStream.Length

        End Using

        ' End the database copy.  This will give us an index that covers the other file
        Using op As New DataWriter(m_strFile, FileMarkers.WorksheetList, -1, Nothing)
            ' The index is written after the package, so Random and PackageSize already hold this
            ' scan's values when they are saved.
            op.Write(Me)
        End Using

        ' The package file is in the upper directory
        m_bolPackagePresent = True

    End Sub

    ' Scan a folder
    ' - Store worksheets in the main branch (error on this) or all levels (process recursively)
    ' - Store images just as images, storing a copy of the file for every instance (this means we can later restore them - if we felt so inclined - in more than one location)
    Private Sub ScanFolder(ByVal strFolder As String, ByVal strRelativePath As String, ByVal output As DataWriter, ByVal bolTop As Boolean, ByVal strAgeRange As String, ByVal bolChangeIDOnExternalClash As Boolean)

        ' Files
        For Each strFile As String In IO.Directory.GetFiles(strFolder)

            Select Case IO.Path.GetExtension(strFile).ToLower
                Case ".splash", ".splat"
                    ' Create an index and embed the file
                    If bolTop Then Throw New UserException("The top-level folder cannot directly contain files when creating a package.  All files must be organised into subfolders", False)
                    If Me.ResourceType = ResourceTypes.Stamps Then Throw New UserException("A stamps package cannot contain splash files", False)
                    Dim objIndex As WorksheetIndex = WorksheetIndex.CreateForWorksheet(strFile, Me, IO.Path.Combine(strRelativePath, IO.Path.GetFileName(strFile)))

                    ' Skip if corrupt
                    If objIndex.Info.UserFlag And Document.UserFlags.Incomplete Then Continue For

                    ' It's likely we will spot the age range - if not force it in.
                    If objIndex.Info.AgeRange = "" AndAlso strAgeRange <> "" Then
                        objIndex.TemporaryDocument.Info.AgeRange = strAgeRange
                        objIndex.Info.AgeRange = strAgeRange
                    End If

                    ' ID clash!
                    Dim _bolChangeID As Boolean = False
                    ' This counts as a clash only when the existing entry belongs to a different
                    ' list; rescanning this same list does not set ExternalIDClash.
                    If Misc.AM.CombinedResources.Worksheets.ContainsKey(objIndex.ID) AndAlso _
                        Not Misc.AM.CombinedResources.Worksheets(objIndex.ID).FromList.ID.Equals(Me.ID) Then

                        ' Local clash - need to merge - matches on SHA1 or as if we suddenly have something different in different places I
                        ' do not want to continue until I have worked out why.  That will save much heartache later

                        ExternalIDClash = True
                        If bolChangeIDOnExternalClash Then _bolChangeID = True

                    End If

                    ' Unless we are operating on a clash, ID clashes are meaningless
                    If _bolChangeID OrElse Worksheets.ContainsKey(objIndex.ID) Then
                        objIndex.ChangeDocumentID(strFile)

                    Else

                        ' Unload the document to keep down memory loads
                        objIndex.ReleaseDocument()

                    End If

                    ' Duplicate IDs were resolved above, so this Add succeeds for worksheets.
                    Worksheets.Add(objIndex.ID, objIndex)

                    ' The index can't copy the exact file as we don't have sync, so let the method handle it
                    output.Flush()
                    ' The flush comes first so that Position counts every buffered byte; Offset is
                    ' where EmbedFile starts writing this file. For example, if 120 bytes are
                    ' already written, Offset becomes 120.
                    objIndex.Offset = output.BaseStream.Position
                    objIndex.Length = New IO.FileInfo(strFile).Length
                    output.EmbedFile(strFile, False)

                Case ".gif", ".jpg", ".jpeg", ".bmp", ".png", ".wmf", ".csv"

                    ' Clean directory names for the top level
                    Select Case Me.ResourceType
                        Case ResourceTypes.Worksheet
                            ' The top level file must be the index, nothing else is permitted at this level
                            If IO.Path.GetFileName(strFile).ToLower <> "icon.png" Then Throw New UserException("A worksheets package cannot contain image files (" + strFile + ")", False)
                            ' The leaf name is lowercased so the stored name is exactly
                            ' "icon.png", which the listing methods compare case-sensitively in
                            ' order to hide it.
                            strFile = IO.Path.Combine(IO.Path.GetDirectoryName(strFile), IO.Path.GetFileName(strFile).ToLower)
                        Case ResourceTypes.Stamps
                            ' Any files allowed
                        Case Else
                            ' An unknown resource type is refused.
                            Throw New InvalidOperationException()
                    End Select

                    ' Just an image, add folders entries but let it handle the file saving
                    Dim objIndex As WorksheetIndex = WorksheetIndex.CreateForStamp(strFile, Me, IO.Path.Combine(strRelativePath, IO.Path.GetFileName(strFile)))
                    output.Flush()
                    Worksheets.Add(objIndex.ID, objIndex)
                    objIndex.Offset = output.BaseStream.Position
                    objIndex.Length = New IO.FileInfo(strFile).Length
                    output.EmbedFile(strFile, False)

            End Select
        Next

        ' And their subfolders.
        For Each strSubfolder As String In IO.Directory.GetDirectories(strFolder)

            ' Recurse down subdirectories but include their names in the list - exclude the leafname (ie the age range) which should never be a fixed directory
            Dim objMatch As System.Text.RegularExpressions.Match = m_regexAge.Match(IO.Path.GetFileName(strSubfolder))
            ' An age folder sets the age range for everything below it but adds nothing to the
            ' relative path, so its contents appear under the parent folder.
            If objMatch.Success Then
                ScanFolder(strSubfolder, strRelativePath, output, False, objMatch.Groups("age").Captures(0).Value, bolChangeIDOnExternalClash)

            Else
                ' An ordinary subfolder adds its own name to the relative path.
                ScanFolder(strSubfolder, IO.Path.Combine(strRelativePath, IO.Path.GetFileName(strSubfolder)), output, False, strAgeRange, bolChangeIDOnExternalClash)

            End If

        Next

    End Sub

#Region "Resources file - not used if we are using local resources!"
    ''' <summary>
    ''' This lists the files directly in strFolder and one entry for each immediate subfolder that
    ''' holds an item passing colFilters.
    ''' </summary>
    Friend Function GetFolderContents(ByVal strFolder As String, ByVal colFilters As List(Of Filter)) As List(Of StartItem)

        ' Dictionary for the folders
        Dim colFolder As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim colFiles As List(Of StartItem) = New List(Of StartItem)
        strFolder = strFolder.TrimStart(IO.Path.DirectorySeparatorChar)

        ' Ensure that if we have a root we end in a \
        If strFolder <> "" AndAlso Not strFolder.EndsWith(IO.Path.DirectorySeparatorChar) Then strFolder += IO.Path.DirectorySeparatorChar

        ' We are in a folder, pick up the folder contents
        For Each objInfo As WorksheetIndex In Worksheets.Values

            ' I keep forgetting this:
            If Me.ResourceType = ResourceTypes.Worksheet AndAlso objInfo.Leafname = "icon.png" Then Continue For

            ' We're always within the start dir
            If strFolder = "" OrElse objInfo.RelativeFilename.StartsWith(strFolder) Then

                ' Various options
                Dim strLocal As String = objInfo.RelativeFilename.Substring(strFolder.Length)
                strLocal = strLocal.TrimStart(IO.Path.DirectorySeparatorChar)

                ' Filters run before the folder test, so a folder is listed only if an item inside
                ' it passes the filters.
                If WorksheetList.Filter.MatchesFilters(objInfo, colFilters) Then

                    ' If we now have a DirectorySeparator, we're listing a directory
                    If strLocal.Contains(IO.Path.DirectorySeparatorChar) Then

                        ' Spot this folder
                        strLocal = strLocal.Substring(0, strLocal.IndexOf(IO.Path.DirectorySeparatorChar))
                        If Not colFolder.ContainsKey(strLocal) Then
                            ' Add a folder if we don't already have one
                            colFolder.Add(strLocal, strLocal)

                            ' Only add if this folder actually contains content within the scope defined
                            If colFilters.Count = 0 OrElse HasFileWithin(strFolder + strLocal, colFilters) Then

                                ' This folder will contain something in terms of the scope!
                                Dim objFolder As StartResourceFolder = New StartResourceFolder(strFolder + strLocal, Nothing, colFilters)
                                colFiles.Add(objFolder)

                            End If
                        End If

                    Else
                        ' Just add the file as a resource
                        colFiles.Add(New StartResource(objInfo, Nothing))
                    End If

                End If

            End If

        Next

        ' Sort all the output
        colFiles.Sort()
        Return colFiles

    End Function

    ' The root folders
    Friend Function GetRootFolders() As IEnumerable(Of String)

        ' Dictionary for the folders
        Dim colFolder As Dictionary(Of String, String) = New Dictionary(Of String, String)

        ' We are in a folder, pick up the folder contents
        For Each objInfo As WorksheetIndex In Worksheets.Values
            Dim strFolder As String = objInfo.RelativeFilename

            strFolder = strFolder.TrimStart(IO.Path.DirectorySeparatorChar)

            ' If we now have a DirectorySeparator, we're listing a directory
            If strFolder.Contains(IO.Path.DirectorySeparatorChar) Then

                ' Spot this folder
                strFolder = strFolder.Substring(0, strFolder.IndexOf(IO.Path.DirectorySeparatorChar))
                If Not colFolder.ContainsKey(strFolder) Then
                    ' Add a folder if we don't already have one
                    colFolder.Add(strFolder, strFolder)

                End If

            End If

        Next

        ' Sort all the output
        Return colFolder.Keys

    End Function

    ''' <summary>
    ''' strFolder is matched as a plain prefix with no trailing separator added, so it matches
    ''' entries at every depth and also sibling names that begin with the same characters.
    ''' </summary>
    Friend Function GetFilesWithin(ByVal strFolder As String, ByVal colFilters As List(Of Filter)) As List(Of WorksheetIndex)

        Dim colOutput As List(Of WorksheetIndex) = New List(Of WorksheetIndex)

        ' We are in a folder, pick up the folder contents
        strFolder = strFolder.TrimStart(IO.Path.DirectorySeparatorChar)
        For Each objInfo As WorksheetIndex In Worksheets.Values

            ' I keep forgetting this:
            If Me.ResourceType = ResourceTypes.Worksheet AndAlso objInfo.Leafname = "icon.png" Then Continue For

            ' We're always within the start dir
            If strFolder = "" OrElse objInfo.RelativeFilename.StartsWith(strFolder) Then

                If WorksheetList.Filter.MatchesFilters(objInfo, colFilters) Then
                    colOutput.Add(objInfo)

                End If

            End If

        Next

        Return colOutput

    End Function

    ''' <summary>
    ''' Returns the first entry whose relative name matches, ignoring case, or Nothing. A miss is
    ''' logged unless bolNoAssertMissing is set.
    ''' </summary>
    Friend Function GetFile(ByVal strFile As String, Optional ByVal bolNoAssertMissing As Boolean = False) As WorksheetIndex

        strFile = strFile.TrimStart(IO.Path.DirectorySeparatorChar)
        Dim item As WorksheetIndex
        For Each item In From i As WorksheetIndex In Worksheets.Values Where String.Compare(i.RelativeFilename, strFile, True) = 0
            Return item

        Next

        If Not bolNoAssertMissing Then Misc.LogSubError("File '" + strFile + "' not found within package" + Name, False, False)
        Return Nothing

    End Function

    ''' <summary>
    ''' Unlike the two listing methods, this one does not skip icon.png.
    ''' </summary>
    Friend Function HasFileWithin(ByVal strFolder As String, ByVal colFilters As List(Of Filter)) As Boolean

        ' We are in a folder, pick up the folder contents
        strFolder = strFolder.TrimStart(IO.Path.DirectorySeparatorChar)
        For Each objInfo As WorksheetIndex In Worksheets.Values

            ' We're always within the start dir
            If strFolder = "" OrElse objInfo.RelativeFilename.StartsWith(strFolder) Then

                If WorksheetList.Filter.MatchesFilters(objInfo, colFilters) Then
                    Return True

                End If

            End If

        Next

        Return False

    End Function

    ' OK multi purpose filter coming up.  I'll split this class if this is crap
#End Region ' Resources package access code

#Region "Filter class"
    Friend MustInherit Class Filter

        Protected Sub New()
        End Sub

        Public MustOverride Function Accept(ByVal objInfo As WorksheetIndex) As Boolean

        ''' <summary>
        ''' A Nothing or empty list accepts everything. Otherwise every filter must accept, and
        ''' checking stops at the first refusal.
        ''' </summary>
        Friend Shared Function MatchesFilters(ByVal objItem As WorksheetIndex, ByVal colFilters As List(Of Filter)) As Boolean

            If colFilters Is Nothing Then Return True

            For Each objFilter As Filter In colFilters
                If Not objFilter.Accept(objItem) Then Return False

            Next

            Return True

        End Function

    End Class

    Friend Class AllFilter : Inherits Filter
        Public Overrides Function Accept(ByVal objInfo As WorksheetIndex) As Boolean
            Return True

        End Function

    End Class

    Friend Class AgeFilter : Inherits Filter

        Public Minimum As Integer = 0
        Public Maximum As Integer = 18

        Public Sub New(ByVal intMinimum As Integer, ByVal intMaximum As Integer)
            Minimum = intMinimum
            Maximum = intMaximum
        End Sub

        Public Overrides Function Accept(ByVal objIndex As WorksheetIndex) As Boolean
            Return objIndex.Info.AgeOverlaps(Minimum, Maximum)

        End Function

    End Class

    Friend Class NoFlagFilter : Inherits Filter

        Private m_eFlags As Document.UserFlags = 0

        Public Sub New(ByVal eFlags As Document.UserFlags)
            m_eFlags = eFlags
        End Sub

        Public Overrides Function Accept(ByVal objIndex As WorksheetIndex) As Boolean
            ' Rejects an item if any of the given flag bits is set; with zero flags every item
            ' passes.
            Return (objIndex.Info.UserFlag And m_eFlags) = 0

        End Function

    End Class

    Friend Class SubjectFilter : Inherits Filter

        Private m_eSubject As Document.Subjects

        Public Sub New(ByVal eSubject As Document.Subjects)
            m_eSubject = eSubject
        End Sub

        Public Overrides Function Accept(ByVal objIndex As WorksheetIndex) As Boolean
            Return objIndex.Info.Subject = m_eSubject

        End Function

    End Class

    ' This is not an ideal usage, limited to single string searches and the string always replicated upstream.  Though
    ' it is sufficient to meet our needs right now.
    Friend Class TextFilter : Inherits Filter

        Private m_strText As String

        Public Sub New(ByVal strText As String)
            ' The text is lowercased once so the match ignores case. An empty string matches every
            ' item, and Nothing throws here.
            m_strText = strText.ToLower
        End Sub

        Public Overrides Function Accept(ByVal objIndex As WorksheetIndex) As Boolean
            Return objIndex.Info.Topic.ToLower.Contains(m_strText) OrElse objIndex.Leafname.ToLower.Contains(m_strText)

        End Function

    End Class

    ' Passes only items that are available
    Friend Class AvailableFilter : Inherits Filter

        Public Overrides Function Accept(ByVal objInfo As WorksheetIndex) As Boolean
            Return objInfo.Available

        End Function

    End Class

#End Region ' Filter class

#End Region ' Methods


#Region "Datum"

    Public Overloads Overrides ReadOnly Property TypeByte() As Byte
        Get
            Return FileMarkers.WorksheetList
        End Get
    End Property

    Public Overloads Overrides Sub UpdateReferencesObjectsCreated(ByVal objDocument As Document, ByVal reader As DataReader)
        ' Nothing to do here either.
    End Sub

    Public Overrides Sub Load(ByVal reader As DataReader)

        ' Version 66+ splits the header from the content so that we can load just the header quickly
        If reader.Version >= 66 Then LoadHeader(reader) Else MyBase.Load(reader) : MinimumSoftwareVersion = reader.MinimumSoftwareVersion

        ' Index file contents only - additional bytes will be points to the next file in the resource bundle.  Worksheet infos
        Dim intCount As Integer = reader.ReadInt32
        For intIndex As Integer = 0 To intCount - 1
            Dim objIndex As WorksheetIndex = New WorksheetIndex(reader, Me)
            ' A repeated ID in the file makes this Add throw.
            Worksheets.Add(objIndex.ID, objIndex)

        Next

        ' This data remains in the index file
        If reader.Version < 66 Then

            ' Now finally - load in the content!
            Name = reader.ReadString
            Language = reader.ReadString
            Random = reader.ReadGuid

            ' Files older than version 64 keep the defaults: Worksheet type, NotRequired and no
            ' flags.
            If reader.Version >= 64 Then
                ' New stamp-holding data
                ResourceType = reader.ReadInt32
                LicenceProduct = reader.ReadInt32
                ' A negative product value is read as NotRequired.
                If LicenceProduct < 0 Then LicenceProduct = LicenceBlock.Products.NotRequired
                LicenceFlags = reader.ReadInt32
            End If

        End If

    End Sub

    Public Sub LoadHeader(ByVal reader As DataReader)

        ' Load and LoadHeader call each other only on opposite sides of version 66, so they cannot
        ' recurse forever.
        If reader.Version < 66 Then
            Load(reader)
            Return
        End If

        ' These reads must match the order of the writes in Save, from MyBase.Save through
        ' Version.
        MyBase.Load(reader)

        ' Now finally - load in the content!
        Name = reader.ReadString
        Language = reader.ReadString
        Random = reader.ReadGuid

        ResourceType = reader.ReadInt32
        LicenceProduct = reader.ReadInt32
        If LicenceProduct < 0 Then LicenceProduct = LicenceBlock.Products.NotRequired
        LicenceFlags = reader.ReadInt32
        Version = reader.ReadSingle

        ' IndexSize and Package size only loaded at version 67 and after
        If reader.Version >= 67 Then
            IndexSize = reader.ReadInt32
            PackageSize = reader.ReadInt32
        End If

        ' This overrides and prevents the value held in the version record
        MinimumSoftwareVersion = reader.MinimumSoftwareVersion

    End Sub

    Public Shared Function LoadHeader(ByVal strFile As String) As WorksheetList
        Dim op As DataReader = New DataReader(strFile, FileMarkers.WorksheetList)
        Try
            ' Only the marker, the length and the header are read; Worksheets stays empty.
            If op.ReadByte <> FileMarkers.WorksheetList Then Throw New Exception("First object in file is not WorksheetList")
            op.ReadInt32()  ' Length

            Dim objList As WorksheetList = New WorksheetList
            objList.LoadHeader(op)
            ' Only the file name is set here; m_bolPackagePresent stays False, so PackageFile
            ' returns Nothing and Available returns False for a list loaded this way.
            objList.m_strFile = strFile

            Return objList


        Finally
            ' The reader is closed even when the marker check throws.
            op.Close()
        End Try
    End Function

    Public Overrides Sub Save(ByVal Writer As DataWriter)

        ' Save writes only the version 67 layout; the older layouts can only be read.
        If Writer.Version < 67 Then
            Throw New InvalidOperationException("WorksheetList cannot write versions below 67")
        End If

        MyBase.Save(Writer)
        Writer.Write(Name)
        Writer.Write(Language)
        Writer.Write(Random)
        Writer.Write(CInt(ResourceType))
        Writer.Write(CInt(LicenceProduct))
        Writer.Write(CInt(LicenceFlags))
        Writer.Write(Version)

        ' From version 67, this enables us to read the header information first, then load the index as we actually access the refined data
        '  embedded further down the file.
        Writer.Write(IndexSize)
        Writer.Write(PackageSize)

        ' VB.Net writes 32-bit lengths by default
        Writer.Write(Worksheets.Count)

        For Each objIndex As WorksheetIndex In Worksheets.Values
            objIndex.Save(Writer)

        Next

    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As Datum.CopyDepth, ByVal mapID As Mapping)
        Throw New InvalidOperationException("WorksheetList.CopyFrom not implemented - this should not be part of transactions")
    End Sub

#End Region ' Datum


#Region "Sort of a static method.  Can't do with just shared because the is a datum. You sort of need to be shared to guarantee what you make already exists.  Purists will hate me."
    ''' <summary>
    ''' This reads the whole index and then checks that the package beside it carries the same ID
    ''' and Random. Any error is logged and swallowed, and the list is returned with the package
    ''' treated as absent.
    ''' </summary>
    Public Shared Function FromIndexFile(ByVal strFile As String) As WorksheetList

        Dim op As DataReader = _
            New DataReader(strFile, FileMarkers.WorksheetList)

        Dim objIndex As WorksheetList
        Try
            objIndex = op.ReadData(FileMarkers.WorksheetList)
            objIndex.m_strFile = strFile
        Finally
            op.Close()
        End Try

        ' This should be fast - and does not need read permission on the main file.
        Dim strPackage As String = System.IO.Path.ChangeExtension(strFile, ".splpack")
        ' Only the first 32 bytes of the package are read, as two GUIDs; the package contents are
        ' never checked here.
        Try

            ' Probe for the package
            If IO.File.Exists(strPackage) Then

                Dim ip As DataReader = New DataReader(strPackage, FileMarkers.ResourcesPackage)
                Try
                    If ip.ReadGuid.Equals(objIndex.ID) Then

                        If ip.ReadGuid.Equals(objIndex.Random) Then
                            objIndex.m_bolPackagePresent = True  ' We have a legit package file that matches
                        End If

                    End If

                Finally
                    ip.Close()
                End Try

            End If

        Catch ex As Exception
            Misc.LogSubError(ex, False, False, False)

            ' It's not here.  None of this is critical, just return the info saying we can see it.

        End Try

        Return objIndex


    End Function

#End Region

#Region "Future implementation of merge - incomplete - untested!"

    ' Do this on package load
    Public Sub Merge(ByVal objList As WorksheetList)

        ' When an ID is already present, the existing entry is kept and the other list's entry is
        ' ignored.
        For Each guidWorksheet As Guid In objList.Worksheets.Keys

            ' May not be valid if this is new and is therefore a release or a new feature
            ' - used to try and restore, but now we won't obviously show something discarded
            '   as this will cause disaster.

            If Not Worksheets.ContainsKey(guidWorksheet) Then Worksheets.Add(guidWorksheet, objList.Worksheets.Item(guidWorksheet))

        Next

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The package must be present first. A NotRequired product with no flags skips the licence
    ''' check. Each False result is logged.
    ''' </summary>
    Public ReadOnly Property Available() As Boolean
        Get
            ' If there is no license in place we can't load the index.

            If Not m_bolPackagePresent Then
                Misc.AM.Log.WriteLine("Main package file not present for " & Name)
                Return False
            End If


            If LicenceProduct = LicenceBlock.Products.NotRequired And LicenceFlags = 0 Then

                Return True
            End If

            If Not Licence.HasLicence(LicenceProduct, LicenceFlags) Then
                Misc.AM.Log.WriteLine("Package not licensed for " & Name)
                Return False
            End If

            Return True

        End Get
    End Property

    ' Just checks the files are consistent
    Public ReadOnly Property Valid() As Boolean
        Get

            If Not m_bolPackagePresent Then
                Return False
            End If

            ' PackageFile is not Nothing here because presence was checked above. Only the length
            ' is compared, not the contents.
            If FileLen(PackageFile) <> PackageSize Then
                Return False

            End If

            Return True

        End Get
    End Property

    Public ReadOnly Property PackageFile() As String
        Get

            If Not m_bolPackagePresent Then
                Return Nothing
            End If

            ' The package path comes from the index path by swapping the extension, so
            ' "maths.splix" becomes "maths.splpack".
            Return IO.Path.ChangeExtension(m_strFile, ".splpack")

        End Get
    End Property

    ' Overloads deliberate
    <Xml.Serialization.XmlAttribute("LicenseProduct"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Never)> _
    Public Property LicenseProductInteger() As Integer
        Get
            ' The enum values are exposed as integers so the XML attributes hold plain numbers.
            Return LicenceProduct
        End Get
        Set(ByVal value As Integer)
            LicenceProduct = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute("LicenseFlags"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Never)> _
    Public Property LicenseFlagsInteger() As Integer
        Get
            Return LicenceFlags
        End Get
        Set(ByVal value As Integer)
            LicenceFlags = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute(""), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Never)> _
   Public Property Filename() As String
        Get
            Return m_strFile
        End Get
        Set(ByVal value As String)
            m_strFile = value
        End Set
    End Property

#End Region

End Class
