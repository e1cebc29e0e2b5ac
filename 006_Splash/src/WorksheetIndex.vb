Imports System.IO

#Region " class WorksheetIndex "

Public Class WorksheetIndex
    Implements IComparable(Of WorksheetIndex)

    '========================================================================================
    'The fields copied directly out of the package file
    Public ID As Guid
    Public Info As Document.WorksheetInfo
    Public FileVersion As Integer
    Public Preview As Bitmap = Nothing
    Public Offset As Integer = -1
    Public Length As Integer = -1
    '========================================================================================
    'Extra fields
    'While creating the index from scratch:  we hold on to the temporary document
    Public TemporaryDocument As Document
    'This is the package file that this index was created from
    Public FromList As WorksheetList

    '========================================================================================
    'Private constructor - use either CreateForWorksheet or the DataReader constructor

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Loads the whole worksheet file once to copy its header fields; the document is kept in
    ''' TemporaryDocument until ReleaseDocument or ChangeDocumentID disposes it.
    ''' </summary>
    Public Shared Function CreateForWorksheet(strFile As String, objList As WorksheetList, strRelativePath As String) As WorksheetIndex
        Dim objIndex As New WorksheetIndex
        Dim objReader As New DataReader(strFile, FileMarkers.E5_WorksheetFile)
        Try
            objIndex.m_strRelativePath = strRelativePath
            objIndex.m_strLeafName = Path.GetFileName(strRelativePath)
            objIndex.TemporaryDocument = DirectCast(objReader.ReadData(FileMarkers.Document), Document)
            ' References must be resolved against this same reader, so this has to run before the
            ' reader is closed below.
            objIndex.TemporaryDocument.UpdateReferencesObjectsCreated(objIndex.TemporaryDocument, objReader)
            objIndex.TemporaryDocument.Filename = strFile
            objIndex.ID = objIndex.TemporaryDocument.ID
            objIndex.Info = objIndex.TemporaryDocument.Info
            objIndex.FileVersion = objReader.Version
            ' The bitmap now belongs to the index; the reader's reference is cleared before the reader
            ' is closed.
            objIndex.Preview = DirectCast(objReader.Thumbnail, Bitmap) : objReader.Thumbnail = Nothing
        Finally
            objReader.Close()
        End Try

        objIndex.FromList = objList
        Return objIndex
    End Function

    ''' <summary>
    ''' A stamp has a fresh ID but no document, preview or package position, so Offset stays -1 and
    ''' Available reports False.
    ''' </summary>
    Public Shared Function CreateForStamp(strFile As String, objList As WorksheetList, strRelativePath As String) As WorksheetIndex
        Dim objIndex As New WorksheetIndex
        objIndex.m_strRelativePath = strRelativePath
        objIndex.m_strLeafName = Path.GetFileName(strRelativePath)
        objIndex.ID = Guid.NewGuid
        objIndex.FromList = objList

        Return objIndex
    End Function
    'This is called when a shadow file has failed to match, in which case a new ID
    'needs to be created.  This forces a save, so a stamp will be saved in the command
    'list and on file close this will be updated as before.  The file will also be
    'watched and asked for save if it is modified, or imported into the collection.
    Public Sub ChangeDocumentID(strOriginalFile As String)
        ' Needs TemporaryDocument to be set. The file is rewritten with the new ID and the same
        ' preview, then the document is disposed, so this can run only once per load.
        TemporaryDocument.ID = Guid.NewGuid
        ID = TemporaryDocument.ID
        Using objWriter As New DataWriter(strOriginalFile, FileMarkers.E5_WorksheetFile, -1, Preview)
            objWriter.Write(TemporaryDocument)
        End Using
        TemporaryDocument.Dispose()
        TemporaryDocument = Nothing
    End Sub

    ''' <summary>
    ''' A second call does nothing, because TemporaryDocument is already Nothing.
    ''' </summary>
    Public Sub ReleaseDocument()
        'assume temporary document is used by a live version of the document, so don't
        'delete the command list - we might be able to save some space by deleting it
        'but this would need to be discussed first.
        If TemporaryDocument IsNot Nothing Then
            TemporaryDocument.Dispose()
        End If
        TemporaryDocument = Nothing
    End Sub

    Public Delegate Sub ShadowFileChangedEventHandler()

    Public Event ShadowFileChanged As ShadowFileChangedEventHandler
    Public Sub OnShadowFileChanged()
        RaiseEvent ShadowFileChanged()
    End Sub


    Private m_strRelativePath As String
    Public ReadOnly Property RelativeFilename() As String
        Get
            Return m_strRelativePath
        End Get
    End Property

    Private m_strLeafName As String
    Public ReadOnly Property Leafname() As String
        Get
            Return m_strLeafName
        End Get
    End Property

    '========================================================================================
    'This constructor is used when we already have a package file

    Public Sub New(reader As DataReader, objList As WorksheetList)
        ' Fields are read in exactly the order Save writes them; adding or reordering a field
        ' means changing both methods and breaks existing package files.
        ID = reader.ReadGuid
        Info.Load(reader)
        FileVersion = reader.ReadInt32
        m_strRelativePath = reader.ReadString
        ' The leaf name is the part after the last separator, e.g. "Year3\Fractions.sws" gives
        ' "Fractions.sws"; a name with no separator is used whole.
        If m_strRelativePath.Contains(Path.DirectorySeparatorChar) Then
            m_strLeafName = Path.GetFileName(m_strRelativePath)
        Else
            m_strLeafName = m_strRelativePath
        End If


        Preview = reader.ReadOptionalPNG
        Offset = reader.ReadInt32
        Length = reader.ReadInt32
        FromList = objList
    End Sub


    Public Sub Save(writer As DataWriter)
        writer.Write(ID)
        Info.Save(writer)
        writer.Write(FileVersion)
        writer.Write(RelativeFilename)
        writer.WriteOptionalPNG(Preview, Nothing)
        writer.Write(Offset)
        writer.Write(Length)
    End Sub

#Region " IComparable "

    ''' <summary>
    ''' Sorts by leaf name alone, using the current culture's string comparison; both indexes need a
    ''' leaf name set.
    ''' </summary>
    Public Function CompareTo(other As WorksheetIndex) As Integer Implements IComparable(Of WorksheetIndex).CompareTo
        Return m_strLeafName.CompareTo(other.m_strLeafName)
    End Function

#End Region

    'Get a stream to read this document
    Public ReadOnly Property Available As Boolean
        Get
            ' An index not linked to a list, or never placed in a package (Offset -1), cannot be
            ' read.
            If (FromList Is Nothing) Or (Offset < 0) Then
                AM.Log.WriteLine("Worksheet not available: index not linked")
                Return False
            End If

            Return FromList.Available
        End Get
    End Property

    ''' <summary>
    ''' The caller owns the returned stream and must dispose it; it only exposes this worksheet's
    ''' bytes.
    ''' </summary>
    Public Function GetFileStream() As FileStream
        Return New PackageStream(Me)
    End Function

    Public Function GetMemoryStream() As Stream
        ' Copies the whole worksheet into memory so the package file is closed before this
        ' returns.
        Dim bytBuffer() As Byte = New Byte(Length - 1) {}
        Using objStream As FileStream = GetFileStream()
            objStream.Read(bytBuffer, 0, Length)
        End Using
        Return New MemoryStream(bytBuffer)
    End Function

End Class
#End Region
