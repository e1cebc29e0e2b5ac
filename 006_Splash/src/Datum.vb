''' <summary>
''' The base of every item which is saved in the program's files and takes part in undo: it has an
''' ID, a type byte identifying its class in files (a FileMarkers value, or below MaximumShape a
''' shape type), and can save, load, copy and compare itself.
''' </summary>
Public MustInherit Class Datum

    Public ID As Guid = Guid.NewGuid

    ''' <summary>
    ''' While True, IdenticalTo compares palettes as for a configuration delta.
    ''' </summary>
    Public Shared IdenticalForPaletteDelta As Boolean = False

    ''' <summary>
    ''' How much CopyFrom copies, from least to most: Custom only the custom values, Transform the
    ''' geometry, Minimal and Values the settings, UndoRedo and Undo the whole state for undo (the
    ''' ID kept), Copy and Duplicate a new item, Descendants with all the items within it cloned.
    ''' </summary>
    Public Enum CopyDepth
        Custom
        Transform
        Minimal
        Values
        UndoRedo
        Undo
        Copy
        Duplicate
        Descendants
    End Enum

    <Flags()> Public Enum AllowedActions
        None = 0
        Edit = 1
        Fill = 2
        Width = 4
        DoubleWidth = 8
        LineArrows = 16
        Arrowheads = 32
        Typing = 64
        Group = 128
        Merge = 256
        Tidy = 512
        Rotate = 1024
        Scale = 2048
        Mirror = 4096
        Rubber = 8192
        CornerCurve = 16384
        AddNode = 32768
        AddVertext = 65536
        ResetBounds = 131072
        TransformMove = 262144
        TransformRotate = 524288
        TransformScale = 1048576
        TransformLinearStretch = 2097152
    End Enum

    Public Delegate Sub DatumFunction(ByVal objDatum As Datum)

    Public MustOverride ReadOnly Property TypeByte As Byte

#Region " Copying "
    ''' <summary>
    ''' Without a mapping the ID is copied too (as undo needs); with Mapping.Ignore the copy takes
    ''' a new ID; with any other mapping the new ID is recorded against the old one.
    ''' </summary>
    Public Overridable Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        If mapID Is Nothing Then
            ID = objOther.ID
        ElseIf mapID Is Mapping.Ignore Then
            ID = Guid.NewGuid
        Else
            ID = mapID.NewID(objOther.ID)
        End If
    End Sub

    ''' <summary>
    ''' A new item of the same type, with everything within it cloned.
    ''' </summary>
    Public Function Clone(ByVal mapID As Mapping) As Datum
        Dim objNew As Datum = Create(TypeByte)
        objNew.CopyFrom(Me, CopyDepth.Descendants, mapID)
        Return objNew
    End Function

    ''' <summary>
    ''' An empty item of the class that a type byte stands for. Shapes come from Shape.CreateShape;
    ''' other classes are named as their file marker (SharedBitmap is SharedImage) and are made with
    ''' their constructor without parameters.
    ''' </summary>
    Public Shared Function Create(ByVal bytType As Byte) As Datum
        Select Case bytType
            Case Is <= FileMarkers.MaximumShape
                Return Shape.CreateShape(CType(bytType, Shape.Shapes))
            Case FileMarkers.Config : Return New Config
            Case FileMarkers.ShapeFolder : Return New Config.ShapeFolder
            Case FileMarkers.PaletteShape : Return New Config.PaletteShape
            Case FileMarkers.WorksheetList : Return New WorksheetList
            Case FileMarkers.SharedBitmap : Return New SharedImage
        End Select
        ' E5_WorksheetFile shares Document's value, so that name is given here.
        Dim strName As String = If(bytType = FileMarkers.Document, "Document", CType(bytType, FileMarkers).ToString)
        Dim objType As Type = GetType(Datum).Assembly.GetType("Splash." & strName)
        If objType Is Nothing OrElse Not GetType(Datum).IsAssignableFrom(objType) Then
            Throw New InvalidDataException("Unknown data type: " & bytType.ToString)
        End If
        Return DirectCast(Activator.CreateInstance(objType, True), Datum)
    End Function
#End Region

#Region " Loading and saving "
    Public Overridable Sub Load(ByVal reader As DataReader)
        ID = reader.ReadGuid
    End Sub

    Public Overridable Sub Save(ByVal writer As DataWriter)
        writer.Write(ID)
    End Sub

    ''' <summary>
    ''' Called once a whole file is read, so that references by ID can be turned into objects.
    ''' </summary>
    Public Overridable Sub UpdateReferencesObjectsCreated(ByVal objDocument As Document, ByVal reader As DataReader)
    End Sub
#End Region

    ''' <summary>
    ''' Calls fn for this item and every item within it.
    ''' </summary>
    Public Overridable Sub Iterate(ByVal fn As DatumFunction)
        fn(Me)
    End Sub

    Public Overridable Function IdenticalTo(ByVal objOther As Datum) As Boolean
        Return objOther IsNot Nothing AndAlso objOther.TypeByte = TypeByte
    End Function

End Class
