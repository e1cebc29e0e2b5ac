Imports System.IO

''' <summary>
''' Writes the program's binary files. A file starts with a header: the Splash marker, the file
''' type (a FileMarkers value), the format version, the lowest software version that can read it
''' and an optional PNG preview. Items (Datum) are written as their type byte, the length of their
''' data and the data, or the Omitted marker for Nothing; lists as a count and their entries.
''' </summary>
Public Class DataWriter
    Inherits BinaryWriter

    Private ReadOnly m_intVersion As Integer

    Public Sub New(ByVal strFile As String, ByVal eType As FileMarkers, Optional ByVal intVersion As Integer = -1, Optional ByVal imgPreview As Image = Nothing)
        Me.New(New FileStream(strFile, FileMode.Create, FileAccess.ReadWrite), eType, intVersion, imgPreview)
    End Sub

    ''' <summary>
    ''' A version of -1 writes the current FILEVERSION. The stream is closed with the writer.
    ''' </summary>
    Public Sub New(ByVal objStream As Stream, ByVal eType As FileMarkers, Optional ByVal intVersion As Integer = -1, Optional ByVal imgPreview As Image = Nothing)
        MyBase.New(objStream, System.Text.Encoding.UTF8)
        m_intVersion = If(intVersion < 0, FILEVERSION, intVersion)
        MyBase.Write(CByte(FileMarkers.Splash))
        MyBase.Write(CByte(eType))
        MyBase.Write(m_intVersion)
        MyBase.Write(MINIMUMCOMPATIBLEVERSION)
        WriteOptionalPNG(imgPreview)
    End Sub

    ''' <summary>
    ''' The format version being written; Save methods write fields according to it.
    ''' </summary>
    Public ReadOnly Property Version As Integer
        Get
            Return m_intVersion
        End Get
    End Property

    Public Sub WriteByte(ByVal bytValue As Byte)
        MyBase.Write(bytValue)
    End Sub

#Region " Values "
    Public Overloads Sub Write(ByVal objGuid As Guid)
        MyBase.Write(objGuid.ToByteArray)
    End Sub

    Public Overloads Sub Write(ByVal col As Color)
        MyBase.Write(col.ToArgb)
    End Sub

    Public Overloads Sub Write(ByVal pt As PointF)
        MyBase.Write(pt.X)
        MyBase.Write(pt.Y)
    End Sub

    Public Overloads Sub Write(ByVal rct As RectangleF)
        MyBase.Write(rct.X)
        MyBase.Write(rct.Y)
        MyBase.Write(rct.Width)
        MyBase.Write(rct.Height)
    End Sub

    Public Overloads Sub Write(ByVal rct As Rectangle)
        MyBase.Write(rct.X)
        MyBase.Write(rct.Y)
        MyBase.Write(rct.Width)
        MyBase.Write(rct.Height)
    End Sub

    Public Overloads Sub Write(ByVal sz As Size)
        MyBase.Write(sz.Width)
        MyBase.Write(sz.Height)
    End Sub

    ''' <summary>
    ''' Any text, as its count of UTF-16 units and the units, so that no character is lost in an
    ''' encoding; Nothing is written as a count of -1.
    ''' </summary>
    Public Sub WriteBufferedString(ByVal strText As String)
        If strText Is Nothing Then
            MyBase.Write(-1)
            Return
        End If
        MyBase.Write(strText.Length)
        For Each ch As Char In strText
            MyBase.Write(CUShort(AscW(ch) And &HFFFF))
        Next
    End Sub
#End Region

#Region " Lists "
    Public Overloads Sub Write(ByVal colStrings As IEnumerable(Of String))
        MyBase.Write(colStrings.Count)
        For Each strItem As String In colStrings
            MyBase.Write(strItem)
        Next
    End Sub

    Public Overloads Sub Write(ByVal colIntegers As IEnumerable(Of Integer))
        MyBase.Write(colIntegers.Count)
        For Each intItem As Integer In colIntegers
            MyBase.Write(intItem)
        Next
    End Sub

    Public Overloads Sub Write(ByVal colPoints As IEnumerable(Of PointF))
        MyBase.Write(colPoints.Count)
        For Each pt As PointF In colPoints
            Write(pt)
        Next
    End Sub

    Public Overloads Sub Write(ByVal colData As IEnumerable(Of Datum))
        MyBase.Write(colData.Count)
        For Each objDatum As Datum In colData
            Write(objDatum)
        Next
    End Sub
#End Region

#Region " Items and images "
    ''' <summary>
    ''' The type byte, the length of the item's data (so a reader can step over it) and the data.
    ''' </summary>
    Public Overloads Sub Write(ByVal objDatum As Datum)
        If objDatum Is Nothing Then
            MyBase.Write(CByte(FileMarkers.Omitted))
            Return
        End If
        MyBase.Write(objDatum.TypeByte)
        Flush()
        Dim lngLengthPosition As Long = BaseStream.Position
        MyBase.Write(0)
        objDatum.Save(Me)
        Flush()
        Dim lngEnd As Long = BaseStream.Position
        BaseStream.Position = lngLengthPosition
        MyBase.Write(CInt(lngEnd - lngLengthPosition - 4))
        Flush()
        BaseStream.Position = lngEnd
    End Sub

    Public Sub WriteOptionalMemoryImage(ByVal objImage As MemoryImage)
        MyBase.Write(objImage IsNot Nothing)
        If objImage IsNot Nothing Then objImage.Save(Me)
    End Sub

    ''' <summary>
    ''' An image as PNG, or imgDefault if it is Nothing; a flag says whether either was there.
    ''' </summary>
    Public Sub WriteOptionalPNG(ByVal img As Image, Optional ByVal imgDefault As Image = Nothing)
        If img Is Nothing Then img = imgDefault
        MyBase.Write(img IsNot Nothing)
        If img Is Nothing Then Return
        Using objStream As New MemoryStream
            img.Save(objStream, Imaging.ImageFormat.Png)
            MyBase.Write(CInt(objStream.Length))
            MyBase.Write(objStream.ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' The whole content of a file, as its length and bytes. With bolAllowMissing a file which is
    ''' not there is written as empty; otherwise it throws.
    ''' </summary>
    Public Sub EmbedFile(ByVal strFile As String, ByVal bolAllowMissing As Boolean)
        Dim aData() As Byte
        If bolAllowMissing AndAlso Not File.Exists(strFile) Then
            aData = New Byte() {}
        Else
            aData = File.ReadAllBytes(strFile)
        End If
        MyBase.Write(aData.Length)
        MyBase.Write(aData)
    End Sub
#End Region

End Class
