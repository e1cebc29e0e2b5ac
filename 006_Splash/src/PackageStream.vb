Imports System.IO

#Region " class PackageStream "
''' <summary> This class limits the accessible part of the FileStream within the U5 packager that
''' contains the worksheet data, starting from 4 characters after the offset of the worksheet you 
''' select and running for the length of that worksheet. </summary>
Public Class PackageStream
    Inherits FileStream

    Private ReadOnly FileLength As Integer
    Private ReadOnly EndPosition As Integer

    ''' <summary>Read the stream from part of a package file, the name of the worksheet and
    ''' its length and starting point.</summary>
    Public Sub New(
     ByVal objIndex As WorksheetIndex)
        MyBase.New(objIndex.FromList.PackageFile, FileMode.Open, FileAccess.Read, FileShare.Read)
        ' EndPosition is taken from Position after the seek, so it already includes the 4-byte
        ' skip.
        MyBase.Position = objIndex.Offset + 4
        Me.FileLength = objIndex.Length
        ' e.g. Offset 1000 and Length 250 give readable bytes 1004 to 1253 and EndPosition 1254.
        Me.EndPosition = CInt(MyBase.Position + objIndex.Length)
    End Sub

    ''' <summary>Returns the length of this stream, not the length of the underlying file</summary>
    Public Overrides ReadOnly Property Length() As Long
        Get
            Return FileLength
        End Get
    End Property

    ''' <summary>Read a character and give an exception is you are reading past the end
    ''' of the package file</summary>
    Public Overrides Function ReadByte() As Integer
        ' Unlike the usual -1 at end of stream, reading past the worksheet throws.
        If MyBase.Position >= EndPosition Then
            Throw New EndOfStreamException()
        End If
        Return MyBase.ReadByte
    End Function

    Public Overrides Function Read(array() As Byte, offset As Integer, count As Integer) As Integer
        ' Returning 0 is how callers of Read see the end of this worksheet.
        If MyBase.Position >= EndPosition Then
            Return 0
        End If
        ' Clips the request so a read never runs into the next worksheet, e.g. 10 bytes left and
        ' 4096 asked gives 10.
        count = CInt(Math.Min(count, EndPosition - MyBase.Position))
        Return MyBase.Read(array, offset, count)
    End Function

End Class
#End Region
