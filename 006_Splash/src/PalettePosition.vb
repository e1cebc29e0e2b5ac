''' <summary>
''' Where a palette is shown: docked at an edge, or floating at a place with a size.
''' </summary>
Public Class PalettePosition

    ''' <summary>
    ''' Fields are serialized in a fixed order by Save and read back in the same order by Load: the
    ''' docked flag, the edge as an integer, X, Y, then the size.
    ''' </summary>
    Public Docked As Boolean = True
    Public Edge As DockStyle = DockStyle.Left
    Public Location As Point
    Public Size As Size

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy, but every field is a value type, so the clone shares
    ''' nothing with this object.
    ''' </summary>
    Public Function Clone() As PalettePosition
        Return DirectCast(MemberwiseClone(), PalettePosition)
    End Function

    Public Sub CopyFrom(ByVal objOther As PalettePosition)
        Docked = objOther.Docked
        Edge = objOther.Edge
        Location = objOther.Location
        Size = objOther.Size
    End Sub

    ''' <summary>
    ''' Must stay in step with Save: any field added or reordered there has to be matched here, or
    ''' older data is misread.
    ''' </summary>
    Public Sub Load(ByVal reader As DataReader)
        Docked = reader.ReadBoolean
        Edge = CType(reader.ReadInt32, DockStyle)
        Location = New Point(reader.ReadInt32, reader.ReadInt32)
        Size = reader.ReadSize
    End Sub

    Public Sub Save(ByVal writer As DataWriter)
        writer.Write(Docked)
        writer.Write(CInt(Edge))
        writer.Write(Location.X)
        writer.Write(Location.Y)
        writer.Write(Size)
    End Sub

End Class
