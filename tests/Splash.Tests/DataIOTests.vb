''' <summary>
''' The binary file format which every settings, worksheet and package file is written in.
''' </summary>
Public Class DataIOTests

    ''' <summary>
    ''' Writes a complete file into memory through fnWrite, with the given file type and optional
    ''' preview image. Flush pushes buffered bytes into the stream before it is copied. The copy is
    ''' a fresh stream positioned at 0, so a DataReader can read it from the start without
    ''' rewinding.
    ''' </summary>
    Private Shared Function Write(ByVal eType As FileMarkers, ByVal fnWrite As Action(Of DataWriter), Optional ByVal imgPreview As Image = Nothing) As MemoryStream
        Dim objStream As New MemoryStream
        Dim writer As New DataWriter(objStream, eType, -1, imgPreview)
        fnWrite(writer)
        writer.Flush()
        Return New MemoryStream(objStream.ToArray)
    End Function

    <Fact>
    Public Sub ValuesListsAndItems_RoundTrip()
        Dim objFolder As New Config.ShapeFolder("Folder A")
        Dim idValue As Guid = Guid.NewGuid
        Dim objImage As New MemoryImage(New Bitmap(3, 2))
        Dim objStream As MemoryStream = Write(FileMarkers.Config, Sub(w)
                                                                        w.Write(42)
                                                                        w.Write("text")
                                                                        w.Write(idValue)
                                                                        w.Write(Color.FromArgb(10, 20, 30, 40))
                                                                        w.Write(New PointF(1.5F, -2))
                                                                        w.Write(New RectangleF(1, 2, 3, 4))
                                                                        w.Write(New Size(5, 6))
                                                                        ' The lone surrogate checks that a buffered string
                                                                        ' keeps a character that is not valid UTF-16 on its
                                                                        ' own. The following Nothing checks that a missing
                                                                        ' string comes back as Nothing, not as text.
                                                                        w.WriteBufferedString("a" & ChrW(&HD800) & "b")
                                                                        w.WriteBufferedString(Nothing)
                                                                        w.Write(New List(Of String) From {"x", "y"})
                                                                        w.Write(New Integer() {3, 1, 2})
                                                                        w.Write(New List(Of PointF) From {New PointF(1, 2)})
                                                                        w.Write(New List(Of Config.ShapeFolder) From {objFolder})
                                                                        w.Write(CType(Nothing, Datum))
                                                                        w.WriteOptionalMemoryImage(objImage)
                                                                        w.WriteOptionalMemoryImage(Nothing)
                                                                    End Sub, New Bitmap(4, 4))
        Using reader As New DataReader(objStream, FileMarkers.Config)
            Assert.Equal(FILEVERSION, reader.Version)
            Assert.Equal(New Size(4, 4), reader.Thumbnail.Size)
            Assert.Equal(42, reader.ReadInt32)
            Assert.Equal("text", reader.ReadString)
            Assert.Equal(idValue, reader.ReadGuid)
            ' Colours are compared by ToArgb, because Color equality also compares how a colour
            ' was created, not only its four channels.
            Assert.Equal(Color.FromArgb(10, 20, 30, 40).ToArgb, reader.ReadColour.ToArgb)
            Assert.Equal(New PointF(1.5F, -2), reader.ReadPointF)
            Assert.Equal(New RectangleF(1, 2, 3, 4), reader.ReadRectangleF)
            Assert.Equal(New Size(5, 6), reader.ReadSize)
            Assert.Equal("a" & ChrW(&HD800) & "b", reader.ReadBufferedString)
            Assert.Null(reader.ReadBufferedString)
            Assert.Equal({"x", "y"}, reader.ReadListString.ToArray)
            Assert.Equal({3, 1, 2}, reader.ReadListInteger.ToArray)
            Assert.Equal(New PointF(1, 2), reader.ReadListPoints.Single)
            ' The folder read back is a new object, so its ID and name are compared rather than
            ' the object itself.
            Dim objRead As Config.ShapeFolder = DirectCast(reader.ReadDataList(FileMarkers.ShapeFolder).Single, Config.ShapeFolder)
            Assert.Equal(objFolder.ID, objRead.ID)
            Assert.Equal("Folder A", objRead.Name)
            ' A Nothing item written with Write(Datum) reads back as Nothing.
            Assert.Null(reader.ReadData(FileMarkers.Undetermined))
            Assert.Equal(New Size(3, 2), reader.ReadOptionalMemoryImage.Size)
            Assert.Null(reader.ReadOptionalMemoryImage)
        End Using
    End Sub

    ''' <summary>
    ''' An item that a later version wrote with more data is read, and the extra data stepped over.
    ''' </summary>
    <Fact>
    Public Sub ItemWithMoreData_IsSteppedOver()
        ' The item is built by hand as a later version might write it: the marker, a length, then
        ' the content.
        Dim objFolder As New Config.ShapeFolder("B")
        Dim objStream As MemoryStream = Write(FileMarkers.Undetermined, Sub(w)
                                                                             w.WriteByte(FileMarkers.ShapeFolder)
                                                                             ' The length, 16 + 2 + 4 = 22, covers the ID, the
                                                                             ' name and the extra Integer 12345 that the current
                                                                             ' ShapeFolder does not read. The reader must skip
                                                                             ' those remaining bytes by the length so the next
                                                                             ' ReadString gets "after".
                                                                             w.Write(16 + 2 + 4)
                                                                             w.Write(objFolder.ID)
                                                                             w.Write("B")
                                                                             w.Write(12345)
                                                                             w.Write("after")
                                                                         End Sub)
        Using reader As New DataReader(objStream, FileMarkers.Undetermined)
            Assert.Equal("B", DirectCast(reader.ReadData(FileMarkers.ShapeFolder), Config.ShapeFolder).Name)
            Assert.Equal("after", reader.ReadString)
        End Using
    End Sub

    <Fact>
    Public Sub Refusals()
        ' Not a Splash file at all
        Assert.Throws(Of InvalidDataException)(Function() New DataReader(New MemoryStream(New Byte(40) {}), FileMarkers.Undetermined))
        ' Another type of file than expected
        Assert.Throws(Of InvalidDataException)(Function() New DataReader(Write(FileMarkers.Config, Sub(w) w.Write(1)), FileMarkers.WorksheetList))
        ' Another type of item than expected
        Using reader As New DataReader(Write(FileMarkers.Config, Sub(w) w.Write(New Config.ShapeFolder)), FileMarkers.Config)
            ' The file holds a ShapeFolder, so asking for a PaletteShape item is refused rather
            ' than misread.
            Assert.Throws(Of InvalidDataException)(Function() reader.ReadData(FileMarkers.PaletteShape))
        End Using
        ' A file which needs a later version of the software
        Dim aData() As Byte = Write(FileMarkers.Config, Sub(w) w.Write(1)).ToArray
        ' The header bytes from offset 6 are overwritten with one more than the current version,
        ' which makes the reader refuse with a UserException rather than an InvalidDataException.
        BitConverter.GetBytes(SoftwareVersion.Version + 1).CopyTo(aData, 6)
        Assert.Throws(Of UserException)(Function() New DataReader(New MemoryStream(aData), FileMarkers.Config))
    End Sub

    ''' <summary>
    ''' "2.13.1" reads as 2 × 100 + 13 + 0.1 = 213.1, and "1.00.0" as 100.0, while the two-part
    ''' "204.1" is taken as 204.1 directly.
    ''' </summary>
    <Theory>
    <InlineData("2.13.1", 213.1F)>
    <InlineData("1.00.0", 100.0F)>
    <InlineData("204.1", 204.1F)>
    Public Sub VersionText_ReadAndWritten(ByVal strText As String, ByVal sngVersion As Single)
        ' The comparison is to 3 decimal places because a Single cannot hold values such as 213.1
        ' exactly.
        Assert.Equal(sngVersion, SoftwareVersion.VersionNumberFromString(strText), 3)
        ' Only the number is compared after the round trip, so the text VersionStringFromNumber
        ' produces may be in either form.
        Assert.Equal(sngVersion, SoftwareVersion.VersionNumberFromString(SoftwareVersion.VersionStringFromNumber(sngVersion)), 3)
    End Sub

End Class
