''' <summary>
''' Several configs read as one: a value is taken from the first config, in priority order, which
''' holds it. The palette shapes and folders of all of them are combined, and cached until
''' DecachePaletteShapes or DiscardCache.
''' </summary>
Public Class AppliedConfig

    ''' <summary>
    ''' Highest priority first.
    ''' </summary>
    Private ReadOnly m_colConfigs As New List(Of Config)
    Private m_colPaletteShapes As List(Of Config.PaletteShape)

    ''' <summary>
    ''' Passed with a value read from the applied settings, to say that the value comes from the
    ''' levels above the one being changed (rather than being set by the user at that level).
    ''' </summary>
    Public Const READABOVE As Boolean = True

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The configs in priority order, highest first; Nothing entries are skipped.
    ''' </summary>
    Public Sub New(ByVal colConfigs As IEnumerable(Of Config))
        For Each objConfig As Config In colConfigs
            AddConfigAtEnd(objConfig)
        Next
    End Sub

    ''' <summary>
    ''' Adds a config with lower priority than those already added. Nothing is ignored.
    ''' </summary>
    Public Sub AddConfigAtEnd(ByVal objConfig As Config)
        If objConfig Is Nothing Then Return
        m_colConfigs.Add(objConfig)
        DiscardCache()
    End Sub

    ''' <summary>
    ''' Adds a config with priority over those already added. Nothing is ignored.
    ''' </summary>
    Public Sub AddConfigWithPriority(ByVal objConfig As Config)
        If objConfig Is Nothing Then Return
        m_colConfigs.Insert(0, objConfig)
        DiscardCache()
    End Sub

    Public Sub DiscardCache()
        DecachePaletteShapes()
    End Sub

    Public Sub DecachePaletteShapes()
        m_colPaletteShapes = Nothing
    End Sub

#Region " Values "
    ''' <summary>
    ''' The first config holding the key, or Nothing.
    ''' </summary>
    Friend Function Source(ByVal strKey As String) As Config
        Return m_colConfigs.FirstOrDefault(Function(X) X.HasValue(strKey))
    End Function

    Public Function HasValue(ByVal strKey As String) As Boolean
        Return Source(strKey) IsNot Nothing
    End Function

    Public Function ReadString(ByVal strKey As String) As String
        Dim objConfig As Config = Source(strKey)
        If objConfig Is Nothing Then Return Nothing
        Return objConfig.ReadString(strKey)
    End Function

    Public Function ReadBoolean(ByVal strKey As String, Optional ByVal bolDefault As Boolean = False) As Boolean
        Dim objConfig As Config = Source(strKey)
        If objConfig Is Nothing Then Return bolDefault
        Return objConfig.ReadBooleanEx(strKey)
    End Function

    ''' <summary>
    ''' Nothing when no config holds the key.
    ''' </summary>
    Public Function ReadBooleanAsNullable(ByVal strKey As String) As Boolean?
        Dim objConfig As Config = Source(strKey)
        If objConfig Is Nothing Then Return Nothing
        Return objConfig.ReadBooleanEx(strKey)
    End Function

    Public Function ReadInteger(ByVal strKey As String, Optional ByVal intDefault As Integer = 0) As Integer
        Dim objConfig As Config = Source(strKey)
        If objConfig Is Nothing Then Return intDefault
        Return objConfig.ReadInteger(strKey, intDefault)
    End Function

    Public Function ReadSingle(ByVal strKey As String, Optional ByVal sngDefault As Single = 0) As Single
        Dim objConfig As Config = Source(strKey)
        If objConfig Is Nothing Then Return sngDefault
        Return objConfig.ReadSingle(strKey)
    End Function

    Public Function ReadGuid(ByVal strKey As String) As Guid
        Dim objConfig As Config = Source(strKey)
        If objConfig Is Nothing Then Return Guid.Empty
        Return objConfig.ReadGuid(strKey)
    End Function

    Public Function ReadSize(ByVal strKey As String, Optional ByVal szDefault As SizeF = Nothing) As SizeF
        Dim objConfig As Config = Source(strKey)
        If objConfig Is Nothing Then Return szDefault
        Return objConfig.ReadSize(strKey)
    End Function
#End Region

#Region " Access method "
    Public ReadOnly Property AccessMethod As Config.AccessMethods
        Get
            Return CType(ReadInteger(Config.Access_Method, Config.AccessMethods.Both), Config.AccessMethods)
        End Get
    End Property

    Public ReadOnly Property Keyboard_User As Boolean
        Get
            Return AccessMethod = Config.AccessMethods.Keyboard
        End Get
    End Property

    ''' <summary>
    ''' Pointer only, which includes eye gaze.
    ''' </summary>
    Public ReadOnly Property Pointer_User As Boolean
        Get
            Return AccessMethod = Config.AccessMethods.Pointer OrElse AccessMethod = Config.AccessMethods.Eyegaze
        End Get
    End Property

    Public ReadOnly Property Low_Graphics As Boolean
        Get
            Return ReadBoolean(Config.Low_Graphics, False)
        End Get
    End Property

    ''' <summary>
    ''' The key to which the action is assigned, or Keys.None.
    ''' </summary>
    Public Function GetFirstKeyForAction(ByVal objAction As Config.Action) As Keys
        For Each objConfig As Config In m_colConfigs
            For Each strKey As String In objConfig.Values.Keys
                If strKey.StartsWith("Key_") AndAlso New Config.Action(objConfig.Values(strKey)).Equals(objAction) Then Return Config.DecodeKeyKey(strKey)
            Next
        Next
        Return Keys.None
    End Function
#End Region

#Region " Shapes and folders "
    ''' <summary>
    ''' The palette shapes of all the configs, in priority order; a palette shape is numbered as a
    ''' tool by 1024 plus its index here.
    ''' </summary>
    Public ReadOnly Property PaletteShapes As List(Of Config.PaletteShape)
        Get
            If m_colPaletteShapes Is Nothing Then
                m_colPaletteShapes = New List(Of Config.PaletteShape)
                For Each objConfig As Config In m_colConfigs
                    For Each objShape As Config.PaletteShape In objConfig.PaletteShapes
                        If Not m_colPaletteShapes.Any(Function(X) X.ID.Equals(objShape.ID)) Then m_colPaletteShapes.Add(objShape)
                    Next
                Next
            End If
            Return m_colPaletteShapes
        End Get
    End Property

    Public Function GetPaletteShape(ByVal eShape As Shape.Shapes) As Config.PaletteShape
        Dim intIndex As Integer = eShape - 1024
        If intIndex < 0 OrElse intIndex >= PaletteShapes.Count Then Return Nothing
        Return PaletteShapes(intIndex)
    End Function

    Public Function PaletteShapeIndex(ByVal ID As Guid) As Integer
        Return PaletteShapes.FindIndex(Function(X) X.ID.Equals(ID))
    End Function

    Public Function FindPaletteShape(ByVal ID As Guid) As Config.PaletteShape
        Return PaletteShapes.FirstOrDefault(Function(X) X.ID.Equals(ID))
    End Function

    Public Function PaletteShapeFolderID(ByVal objShape As Config.PaletteShape) As Guid
        Return ReadGuid(Config.PaletteShapeFolderKey(objShape))
    End Function

    ''' <summary>
    ''' Shapes are on unless switched off, or off unless switched on where Shapes_DefaultOff is set.
    ''' </summary>
    Public Function ShapeEnabled(ByVal eShape As Shape.Shapes) As Boolean
        Dim bolDefault As Boolean = Not ReadBoolean(Config.Shapes_DefaultOff, False)
        If eShape >= 1024 Then
            Dim objShape As Config.PaletteShape = GetPaletteShape(eShape)
            If objShape Is Nothing Then Return False
            Return ReadBoolean(Config.PaletteShapeEnableKey(objShape), bolDefault)
        End If
        Return ReadBoolean(Config.ShapeEnableKey(eShape), bolDefault)
    End Function

    Public Function FolderDisplayed(ByVal objFolder As Config.ShapeFolder) As Boolean
        Return ReadBoolean(Config.FolderDisplayedKey(objFolder), True)
    End Function

    ''' <summary>
    ''' Every folder, the general one first, each listing its shapes and palette shapes (as 1024
    ''' plus index); with bolEnabledOnly only the shapes which are enabled.
    ''' </summary>
    Public Function GetAllShapesInFolders(ByVal bolEnabledOnly As Boolean) As List(Of Config.ShapeFolder)
        Dim colFolders As New List(Of Config.ShapeFolder)
        Config.ShapeFolder.Null.Shapes.Clear()
        colFolders.Add(Config.ShapeFolder.Null)
        For Each objConfig As Config In m_colConfigs
            For Each objFolder As Config.ShapeFolder In objConfig.ShapeFolders
                If Not colFolders.Any(Function(X) X.ID.Equals(objFolder.ID)) Then
                    objFolder.Shapes.Clear()
                    colFolders.Add(objFolder)
                End If
            Next
        Next
        Dim colShapes As New List(Of Shape.Shapes)
        For Each eShape As Shape.Shapes In [Enum].GetValues(GetType(Shape.Shapes))
            ' Only tools have a tool image; other kinds (number arcs, jigsaw pieces) are made by the tools.
            If eShape > 0 AndAlso eShape < 1024 AndAlso GUIUtilities.ShapeImageResourceID(eShape, 48) IsNot Nothing AndAlso Not colShapes.Contains(eShape) Then colShapes.Add(eShape)
        Next
        For intC As Integer = 0 To PaletteShapes.Count - 1
            colShapes.Add(CType(1024 + intC, Shape.Shapes))
        Next
        For Each eShape As Shape.Shapes In colShapes
            If bolEnabledOnly AndAlso Not ShapeEnabled(eShape) Then Continue For
            Dim idFolder As Guid = If(eShape >= 1024, PaletteShapeFolderID(GetPaletteShape(eShape)), ReadGuid(Config.ShapeFolderKey(eShape)))
            Dim objFolder As Config.ShapeFolder = If(colFolders.FirstOrDefault(Function(X) X.ID.Equals(idFolder)), Config.ShapeFolder.Null)
            objFolder.Shapes.Add(eShape)
        Next
        Return colFolders
    End Function
#End Region

#Region " Palettes "
    Public Function ShowPalette(ByVal objPalette As Palette) As Boolean
        Dim strKey As String = Config.ShowPaletteKey(objPalette)
        If strKey = "ignore" Then Return True
        Return ReadBoolean(strKey, Not ReadBoolean(Config.Show_DefaultOff, False))
    End Function

    ''' <summary>
    ''' The custom palettes of all the configs, the first of any ID in priority order.
    ''' </summary>
    Public Function CustomPalettes() As DatumList
        Dim colPalettes As New DatumList
        For Each objConfig As Config In m_colConfigs
            For Each objPalette As Datum In objConfig.CustomPalettes.Values
                If Not colPalettes.ContainsKey(objPalette.ID) Then colPalettes.Add(objPalette)
            Next
        Next
        Return colPalettes
    End Function

    ''' <summary>
    ''' The registered palettes which serve the purpose.
    ''' </summary>
    Public Function AvailablePalettesForPurpose(ByVal objPurpose As Palette.Purpose) As List(Of Palette)
        Dim strFragment As String = Config.PaletteKeyFragment(objPurpose)
        Return Palette.List.Values.Where(Function(X) Config.PaletteKeyFragment(X.PalettePurpose) = strFragment).ToList
    End Function
#End Region

End Class
