Imports System.IO

''' <summary>
''' Reads the files which DataWriter writes. The header is read on opening; the file type must be
''' the one expected unless that is Undetermined, and the file must not need a later version of
''' the software.
''' </summary>
Public Class DataReader
    Inherits BinaryReader

    Private ReadOnly m_eFileType As FileMarkers
    Private ReadOnly m_intVersion As Integer
    Private ReadOnly m_sngMinimumSoftwareVersion As Single
    ''' <summary>
    ''' The preview stored in the header, if any. It is disposed on Close unless cleared first.
    ''' </summary>
    Public Thumbnail As Image

    Public Sub New(ByVal strFile As String, ByVal eExpected As FileMarkers)
        Me.New(New FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.Read), eExpected)
    End Sub

    Public Sub New(ByVal objStream As Stream, ByVal eExpected As FileMarkers)
        MyBase.New(objStream, System.Text.Encoding.UTF8)
        Try
            If objStream.Length - objStream.Position < 10 OrElse ReadByte() <> FileMarkers.Splash Then
                Throw New InvalidDataException(Strings.Item("File_Not_Splash", False))
            End If
            m_eFileType = CType(ReadByte(), FileMarkers)
            If eExpected <> FileMarkers.Undetermined AndAlso m_eFileType <> eExpected Then
                Throw New InvalidDataException(Strings.Item("File_Wrong_Type", False).Replace("%0", eExpected.ToString).Replace("%1", m_eFileType.ToString))
            End If
            m_intVersion = ReadInt32()
            m_sngMinimumSoftwareVersion = ReadSingle()
            If m_intVersion < MINIMUMSUPPORTEDVERSION Then Throw New UserException(Strings.Item("File_Too_Old", False), False)
            If m_sngMinimumSoftwareVersion > SoftwareVersion.Version Then
                Throw New UserException(Strings.Item("File_Needs_Later_Version", False).Replace("%0", SoftwareVersion.VersionStringFromNumber(m_sngMinimumSoftwareVersion)), False)
            End If
            Thumbnail = ReadOptionalPNG()
        Catch
            MyBase.Close()
            Throw
        End Try
    End Sub

    Public ReadOnly Property FileType As FileMarkers
        Get
            Return m_eFileType
        End Get
    End Property

    ''' <summary>
    ''' The format version of the file; Load methods read fields according to it.
    ''' </summary>
    Public ReadOnly Property Version As Integer
        Get
            Return m_intVersion
        End Get
    End Property

    Public ReadOnly Property MinimumSoftwareVersion As Single
        Get
            Return m_sngMinimumSoftwareVersion
        End Get
    End Property

    Public Overrides Sub Close()
        If Thumbnail IsNot Nothing Then Thumbnail.Dispose()
        Thumbnail = Nothing
        MyBase.Close()
    End Sub

#Region " Values "
    Public Function ReadGuid() As Guid
        Return New Guid(ReadBytes(16))
    End Function

    Public Function ReadColour() As Color
        Return Color.FromArgb(ReadInt32())
    End Function

    Public Function ReadPointF() As PointF
        Return New PointF(ReadSingle(), ReadSingle())
    End Function

    Public Function ReadRectangleF() As RectangleF
        Return New RectangleF(ReadSingle(), ReadSingle(), ReadSingle(), ReadSingle())
    End Function

    Public Function ReadRectangle() As Rectangle
        Return New Rectangle(ReadInt32(), ReadInt32(), ReadInt32(), ReadInt32())
    End Function

    Public Function ReadSize() As Size
        Return New Size(ReadInt32(), ReadInt32())
    End Function

    Public Function ReadBufferedString() As String
        Dim intLength As Integer = ReadInt32()
        If intLength < 0 Then Return Nothing
        Dim ach(intLength - 1) As Char
        For intC As Integer = 0 To intLength - 1
            ach(intC) = ChrW(ReadUInt16())
        Next
        Return New String(ach)
    End Function
#End Region

#Region " Lists "
    Public Function ReadListString() As List(Of String)
        Dim colList As New List(Of String)
        For intC As Integer = ReadInt32() To 1 Step -1
            colList.Add(ReadString())
        Next
        Return colList
    End Function

    Public Function ReadListInteger() As List(Of Integer)
        Dim colList As New List(Of Integer)
        For intC As Integer = ReadInt32() To 1 Step -1
            colList.Add(ReadInt32())
        Next
        Return colList
    End Function

    Public Function ReadListPoints() As List(Of PointF)
        Dim colList As New List(Of PointF)
        For intC As Integer = ReadInt32() To 1 Step -1
            colList.Add(ReadPointF())
        Next
        Return colList
    End Function

    Public Function ReadDataList(ByVal eExpected As FileMarkers) As List(Of Datum)
        Dim colList As New List(Of Datum)
        For intC As Integer = ReadInt32() To 1 Step -1
            colList.Add(ReadData(eExpected))
        Next
        Return colList
    End Function

    Public Function ReadShapeList() As List(Of Shape)
        Return ReadDataList(FileMarkers.Undetermined).Cast(Of Shape).ToList
    End Function
#End Region

#Region " Items and images "
    ''' <summary>
    ''' One item as DataWriter.Write(Datum) wrote it, or Nothing for Omitted. Unless eExpected is
    ''' Undetermined, an item of another type is an error. Data which the item's Load leaves unread
    ''' (written by a later version) is stepped over; reading past its end is an error.
    ''' </summary>
    Public Function ReadData(ByVal eExpected As FileMarkers) As Datum
        Dim bytType As Byte = ReadByte()
        If bytType = FileMarkers.Omitted Then Return Nothing
        If eExpected <> FileMarkers.Undetermined AndAlso bytType <> eExpected Then
            Throw New InvalidDataException("Expected " & eExpected.ToString & " but found data of type " & bytType.ToString)
        End If
        Dim intLength As Integer = ReadInt32()
        Dim lngEnd As Long = BaseStream.Position + intLength
        Dim objDatum As Datum = Datum.Create(bytType)
        objDatum.Load(Me)
        If BaseStream.Position > lngEnd Then
            Throw New InvalidDataException("Data of type " & bytType.ToString & " read past its length of " & intLength.ToString)
        End If
        BaseStream.Position = lngEnd
        Return objDatum
    End Function

    Public Function ReadOptionalMemoryImage() As MemoryImage
        If Not ReadBoolean() Then Return Nothing
        Return New MemoryImage(Me)
    End Function

    Public Function ReadOptionalPNG() As Bitmap
        If Not ReadBoolean() Then Return Nothing
        Dim aData() As Byte = ReadBytes(ReadInt32())
        ' The stream must stay open for the bitmap's lifetime, so a copy is made.
        Using objStream As New MemoryStream(aData)
            Return New Bitmap(Image.FromStream(objStream))
        End Using
    End Function

    ''' <summary>
    ''' Writes the next file embedded by DataWriter.EmbedFile to strFile.
    ''' </summary>
    Public Sub ExtractEmbeddedFile(ByVal strFile As String)
        Dim aData() As Byte = ReadBytes(ReadInt32())
        File.WriteAllBytes(strFile, aData)
    End Sub
#End Region

End Class
