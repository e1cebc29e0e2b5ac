' Reads a legacy binary drawing file into a Document. ReadFile requires a header record first,
' then calls ReadPage repeatedly; each page pulls records through ReadRecord until an end-of-page
' record or the end of the stream. ReadRecord reads a 16-bit type and a 16-bit length, hands shape
' bodies to the shape objects' LegacyLoad, and then checks how many bytes were used so the next
' record starts aligned. The version read from the header selects later field layouts and point
' scaling. Recoverable problems are collected in Errors, structural ones throw
' InvalidDataException, and centre-flag votes set one document-wide option at the end.
Imports System.IO

''' <summary>
''' Inherits BinaryReader so shape loaders can read little-endian primitives straight from this
''' object, while sharing its version fields and error list.
''' </summary>
Public Class LegacyReader
    Inherits BinaryReader


    ''' <summary>
    ''' Defaults of 5.2 apply only until ReadHeader overwrites them. With these defaults, ReadBase
    ''' would read the two lock fields.
    ''' </summary>
    Public SoftwareMajor As Integer = 5
    Public SoftwareMinor As Integer = 2
    ''' <summary>
    ''' Filled through AddError, so each distinct message appears once. ErrorReport joins the
    ''' messages.
    ''' </summary>
    Public Errors As New List(Of String)


    ''' <summary>
    ''' Votes gathered by CountCentreFlag across the whole file and compared once in ReadFile.
    ''' </summary>
    Private CentresNo As Integer = 0
    Private CentresYes As Integer = 0


    ''' <summary>
    ''' Opens the file for reading only (FileMode.Open throws if it is absent). The reader owns the
    ''' stream and closes it when disposed. The ASCII encoding affects only the inherited character
    ''' reads; the string helpers below build text byte by byte.
    ''' </summary>
    Public Sub New(ByVal strFile As String)
        MyBase.New(New FileStream(strFile, FileMode.Open, FileAccess.Read), System.Text.Encoding.ASCII)
    End Sub


    Public Function ReadFile() As Document
        ' Requiring FILEHEAD makes any other first record throw. It also sets SoftwareMajor and
        ' SoftwareMinor before any page is read.
        ReadRecord(RecordTypes.FILEHEAD)
        Dim objPages As New List(Of Page)

        ' A final page with no END record still finishes, because ReadPage also stops at the end
        ' of the stream.
        Do While BaseStream.Position < BaseStream.Length
            Dim objPage As Page = ReadPage()
            If objPage IsNot Nothing Then
                objPages.Add(objPage)
            End If
        Loop
        ReadFile = New Document(objPages)

        'Apply general display option
        ReadFile.UserSettings = New Config()
        ' For example, 3 votes on and 2 off writes Display_Centres as True. A 2–2 tie or a
        ' majority off writes nothing, so the new Config keeps whatever it already holds.
        If CentresNo > 0 = True Or CentresYes > 0 Then
            If CentresYes > CentresNo Then
                ReadFile.UserSettings.Write("Display_Centres", True)
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the marker strings "HEADER", "DIMS" or "END", a Paper, a Group, a shape object, or
    ''' Nothing. The default of 999 means no particular type is required. intLength is compared with
    ''' the bytes used since intStart, so it counts the 4-byte type-and-length prefix as well as the
    ''' body.
    ''' </summary>
    Protected Function ReadRecord(Optional ByVal eRequireType As RecordTypes = 999) As Object
        Dim intStart As Long = BaseStream.Position
        Dim eType As RecordTypes = CType(ReadInt16(), RecordTypes)
        Dim intLength As Integer = CType(ReadInt16(), RecordTypes)

        If eRequireType < 999 And eType <> eRequireType Then
            Throw New InvalidDataException("Expected MTH_" & eRequireType.ToString & " record next")
        End If


        '###########################################
        ' Read next item...
        '###########################################
        Select Case eType
            Case RecordTypes.FILEHEAD
                If intLength <> 144 Then Throw New InvalidDataException("Invalid file header")

                ReadHeader()
                ReadRecord = "HEADER"

                ' The header consumes 4 prefix bytes plus 142 body bytes, 146 in all, but stores
                ' 144. Adding 2 keeps the over-read check below from throwing.
                intLength += 2  'fudge

            Case RecordTypes.DIMS
                ReadDimensionsInfo()
                ReadRecord = "DIMS"

            Case RecordTypes.ENDPAGE
                ReadRecord = "END"

            Case RecordTypes.PAPER
                ReadRecord = ReadPaper()

            Case RecordTypes.LINE, RecordTypes.AXIS, RecordTypes.ARROW, RecordTypes.SQUARE, RecordTypes.RECT, RecordTypes.PARM, RecordTypes.SCALT, _
                 RecordTypes.ISOT, RecordTypes.EQUIT, RecordTypes.REGPOL, RecordTypes.IRRPOL, RecordTypes.COMPASS, RecordTypes.CIRCLE, _
                 RecordTypes.ELLIPSE, RecordTypes.SEMIC, RecordTypes.TEXT, RecordTypes.BITMAP, RecordTypes.PIE, RecordTypes.POINT, RecordTypes.JOINLINE
                ' The record type value is cast to the shape-kind enum, so the numbers in both
                ' enums must match for each listed kind.
                Dim objShape As w = w.CreateShape(CType(eType, w.Shapes))
                ' Kinds which have no shape class now are skipped like unknown records.
                If objShape Is Nothing Then
                    AddError("Could not load record type: " & eType.ToString)
                Else
                    ' LegacyLoad reads the record body from this reader. The length check below
                    ' then catches a body that was read short or long.
                    objShape.LegacyLoad(Me)
                End If
                ' Nothing is returned for an unsupported kind. ReadPage and ReadGroup's caller
                ' skip Nothing entries, but ReadGroup still stores them in its list.
                ReadRecord = objShape

            Case RecordTypes.GROUPING_OBJECT
                ReadRecord = ReadGroup()

            Case Else
                ' Only the 4-byte prefix has been read here, so the length check below skips the
                ' whole body. For example, a ROOT record of length 20 logs one error and seeks 16
                ' bytes forward.
                AddError("Could not load record type: " & eType.ToString)
                ReadRecord = Nothing

        End Select


        '###########################################
        ' Check length and skip if necessary
        '###########################################
        Dim intActualBytes As Integer = CInt(BaseStream.Position - intStart)
        ' A short read is logged and the rest of the record is skipped, so the next ReadInt16
        ' lands on the next record's prefix.
        If intActualBytes < intLength Then
            AddError("Used insufficient bytes loading record type: " & eType.ToString)
            BaseStream.Seek(intLength - intActualBytes, SeekOrigin.Current)

        ElseIf intActualBytes > intLength And eType <> RecordTypes.BITMAP Then
            ' Reading too far is fatal, because the start of the next record can no longer be
            ' found. Bitmap records are exempt, so reading continues from wherever their loader
            ' stopped.
            Throw New InvalidDataException("Reading record of type MTH_" & eType.ToString & " has consumed " & CStr(intActualBytes - intLength) & " too many bytes")
        End If
    End Function


    Protected Function ReadPage() As Page
        Dim blnFinished As Boolean = False

        ' A fresh Page is always returned, even if the stream holds no further records.
        ReadPage = New Page
        ReadPage.SetSize(Page.AccessMaths4, 0)

        Do
            Dim objRecord As Object = ReadRecord()
            ' Of the marker strings, only "END" has an effect; "DIMS" and "HEADER" markers are
            ' dropped.
            If TypeOf objRecord Is String Then
                If CType(objRecord, String) = "END" Then blnFinished = True

            ElseIf TypeOf objRecord Is Paper Then
                ReadPage.Paper = CType(objRecord, Paper)

            ElseIf TypeOf objRecord Is Group Then
                ' Groups are flattened: each non-null member becomes a separate shape on the page.
                For Each objShape As w In CType(objRecord, Group).Shapes
                    If objShape IsNot Nothing Then ReadPage.AddNew(objShape, Nothing)
                Next

            ElseIf objRecord IsNot Nothing Then
                ' Any other object is cast; CType throws InvalidCastException if the object is not
                ' of the shape type.
                ReadPage.AddNew(CType(objRecord, w), Nothing)
            End If

        Loop Until blnFinished Or BaseStream.Position >= BaseStream.Length
    End Function


    ''' <summary>
    ''' Collects every non-marker record, including Nothing for unsupported ones, until "END" or the
    ''' end of the stream.
    ''' </summary>
    Protected Function ReadShapeList() As List(Of Object)
        Dim blnFinished As Boolean = False

        ReadShapeList = New List(Of Object)

        Do
            Dim objRecord As Object = ReadRecord()

            If TypeOf objRecord Is String Then
                If CType(objRecord, String) = "END" Then
                    blnFinished = True
                End If
            Else
                ReadShapeList.Add(objRecord)
            End If

        Loop Until blnFinished Or BaseStream.Position >= BaseStream.Length
    End Function


    ''' <summary>
    ''' Header body layout: name (20 bytes), extension (5), date (20), time (10), time spent (2),
    ''' path (81), major (2), minor (2), giving 142 bytes. ReadFixedString stops at the first NUL,
    ''' so the comparisons see the text without padding.
    ''' </summary>
    Private Sub ReadHeader()
        Dim strName As String = ReadFixedString(20)
        If strName <> "ACCMATH" And strName <> "MATTEPRO" Then
            Throw New InvalidDataException("Invalid file header: " & strName)
        End If

        strName = ReadFixedString(5)
        If strName <> ".MTH" Then
            Throw New InvalidDataException("Invalid file header: " & strName)
        End If

        ReadFixedString(20)     'ignore date saved (actual)
        ReadFixedString(10)     'ignore time saved (actual)
        ReadInt16()             'ignore time spent...           
        ReadFixedString(81)     'file name (with path info)
        SoftwareMajor = ReadInt16()

        ' The check runs before SoftwareMinor is read, so a rejected file keeps the default minor
        ' value.
        If SoftwareMajor < 5 Then
            Throw New InvalidDataException("Cannot read files from versions earlier than AccessMaths 4.0")
        End If

        SoftwareMinor = ReadInt16()
    End Sub


    ''' <summary>
    ''' All 6 body bytes are discarded. The caller's length check covers any extra bytes.
    ''' </summary>
    Private Sub ReadDimensionsInfo()
        ReadInt16()     'unit type (ignore)
        ReadByte()      'always 0 ?
        ReadByte()      'always 0 ?
        ReadByte()      'always 0 ?
        ReadByte()      'always 0 ?
    End Sub


    ''' <summary>
    ''' Body of 10 bytes: type, width, height, and two ignored words. Sizes are stored in tenths.
    ''' CInt rounds halves to even, so 125 becomes 12 and 135 becomes 14.
    ''' </summary>
    Private Function ReadPaper() As Paper
        Dim eType As PaperTypes = CType(ReadInt16, PaperTypes)
        Dim intWidth As Integer = CInt(ReadInt16() / 10)
        Dim intHeight As Integer = CInt(ReadInt16() / 10)
        ReadInt16()
        ReadInt16()

        Select Case eType
            Case PaperTypes.PLAIN
                ReadPaper = Paper.CreateNew(Paper.Papers.Plain, Nothing)
            Case PaperTypes.RULED
                ReadPaper = Paper.CreateNew(Paper.Papers.Ruled, Nothing)
            Case PaperTypes.SQUARED
                ReadPaper = Paper.CreateNew(Paper.Papers.Square, Nothing)
            Case PaperTypes.DOTTED
                ' Dotted paper is square paper with the Dotted flag set.
                ReadPaper = Paper.CreateNew(Paper.Papers.Square, Nothing)
                ReadPaper.Dotted = True
            Case PaperTypes.ISOMETRIC
                ReadPaper = Paper.CreateNew(Paper.Papers.Isometric, Nothing)

            Case PaperTypes.GRAPH
                ReadPaper = Paper.CreateNew(Paper.Papers.Graph, Nothing)

                ' For example, width 100 and height 30 give Floor(3.33) = 3, so the intervals are
                ' (30, 30, 3). Width 40 and height 30 give 1, which is raised to 2.
                Dim intSpacing As Integer = CInt(Math.Floor(intWidth / intHeight))
                If intSpacing < 2 Then intSpacing = 2

                ReadPaper.SetIntervals(intHeight, intHeight, intSpacing)

            Case Else
                Throw New InvalidDataException("Unknown paper type: " & eType.ToString)
        End Select

        'Sizes for graph paper are ignored in AccessMaths as it is automatically sized based on X and Y intervals
        If eType <> PaperTypes.GRAPH Then
            ' Non-graph paper passes the stored width and height as intervals, with -1 as the
            ' third argument.
            ReadPaper.SetIntervals(intWidth, intHeight, -1)
        End If

        'AccessMaths 4 introduced a highlighting colour for gridlines
        ReadPaper.GridColour = Color.LightGreen
    End Function


    Private Function ReadGroup() As Group
        ' The group's own base fields are read only to advance the stream; the returned
        ' ShapeStructure is discarded.
        ShapeStructure.LoadGroupHeader(Me)

        ' A 32-bit member count follows. A count of 0 gives an empty group. Each member is a full
        ' record with its own prefix and length check; a marker string as a member makes the CType
        ' cast throw.
        Dim intRecords As Integer = ReadInt32()
        Dim objShapes As New List(Of w)

        For intLoop As Integer = 0 To intRecords - 1
            objShapes.Add(CType(ReadRecord(), w))
        Next

        Return New Group(objShapes)
    End Function


    ''' <summary>
    ''' Always consumes exactly intLength bytes. It reads until a NUL or until the text is intLength
    ''' characters long, then seeks past the rest. For example, "ACCMATH" in 20 bytes reads 8 bytes
    ''' (7 characters plus the NUL) and seeks 12. Chr maps bytes above 127 through the system's ANSI
    ''' code page.
    ''' </summary>
    Friend Function ReadFixedString(ByVal intLength As Integer) As String
        Dim intStart As Long = BaseStream.Position
        Dim strTmp As New System.Text.StringBuilder
        Dim bytNext As Byte

        Do While strTmp.Length < intLength
            bytNext = ReadByte()
            If bytNext = 0 Then Exit Do
            strTmp.Append(Chr(bytNext))
        Loop

        ' Remove junk filler
        BaseStream.Seek(intLength - (BaseStream.Position - intStart), SeekOrigin.Current)

        Return strTmp.ToString
    End Function


    ''' <summary>
    ''' Gives the same result as ReadFixedString, but reads every byte instead of seeking.
    ''' Characters after the first NUL are discarded.
    ''' </summary>
    Protected Function ReadPaddedString(ByVal intLength As Integer) As String
        Dim blnFinished As Boolean = False
        Dim strTmp As New System.Text.StringBuilder
        Dim bytNext As Byte

        For intLoop As Integer = 0 To intLength - 1
            bytNext = ReadByte()
            If bytNext = 0 Then blnFinished = True

            If Not blnFinished Then
                strTmp.Append(Chr(bytNext))
            End If
        Next

        Return strTmp.ToString
    End Function


    ''' <summary>
    ''' Four bytes in red, green, blue, pad order. Alpha is forced to 255, so every colour read is
    ''' opaque.
    ''' </summary>
    Public Function ReadColour() As Color
        Dim bytRed As Byte = ReadByte()
        Dim bytGreen As Byte = ReadByte()
        Dim bytBlue As Byte = ReadByte()
        ReadByte() ' Ignore the 4th (usually zero)...

        Return Color.FromArgb(255, bytRed, bytGreen, bytBlue)
    End Function


    ''' <summary>
    ''' Repeated messages collapse into one, so many unknown records of the same type produce a
    ''' single entry.
    ''' </summary>
    Public Sub AddError(ByVal strError As String)
        If Not Errors.Contains(strError) Then Errors.Add(strError)
    End Sub


    ''' <summary>
    ''' Entries are separated by CRLF; an empty list gives an empty string.
    ''' </summary>
    Public Function ErrorReport() As String
        Return Join(Errors.ToArray, vbCrLf)
    End Function


    ''' <summary>
    ''' Each call adds one vote; ReadFile compares the two totals after all pages are loaded.
    ''' </summary>
    Public Sub CountCentreFlag(ByVal bolOn As Boolean)
        If bolOn Then
            CentresYes += 1
        Else
            CentresNo += 1
        End If
    End Sub


    '#########################################################################################################
    ' Record Types
    '#########################################################################################################

    Protected Enum RecordTypes As Short 'WORD
        ''' <summary>
        ''' Values match the 16-bit type word in each record prefix. Types not named in ReadRecord's
        ''' cases are logged and skipped.
        ''' </summary>
        MAX_TYPE = 53
        FILEHEAD = 1
        SELECTOR = 2
        ENCLOSER = 3
        LINE = 4
        AXIS = 5
        ARROW = 6
        SQUARE = 7
        RECT = 8
        PARM = 9
        SCALT = 10
        ISOT = 11
        EQUIT = 12
        REGPOL = 13
        IRRPOL = 14
        COMPASS = 15
        CIRCLE = 16
        ELLIPSE = 17
        SEMIC = 18
        TEXT = 19
        ROOT = 20
        DIV = 21
        PROT = 22
        RULER = 23
        SETSQ = 24
        CLOCK = 25
        ABACUS = 26
        NOLINE = 27
        CALC = 28
        MORE = 29
        BACK = 30
        MOVE = 31
        MOVEV = 32
        MOVEH = 33
        SCALE = 34
        ROTATE = 35
        EDITTEXT = 36
        BITMAP = 37
        PIE = 38
        POINT = 39
        REFLECT = 40
        ENDPAGE = 41
        PAPER = 42
        DIMS = 43
        ORIGIN = 44
        JOINLINE = 45
        CURVE = 46
        ADVRULER = 47
        SELECTFILL = 48
        TRANSFORM = 49
        SELECTMOVE = 50
        GROUPING_OBJECT = 51
        PIE_CHART = 52
    End Enum

    ''' <summary>
    ''' The type is read as Int16 and converted; every value here fits in 16 bits.
    ''' </summary>
    Private Enum PaperTypes As Integer
        PLAIN = 5410
        RULED = 5420
        SQUARED = 5430
        DOTTED = 5435
        ISOMETRIC = 5440
        GRAPH = 5450
    End Enum

    ''' <summary>
    ''' A flat holder for every legacy field set. Each Load function fills only the fields of its
    ''' layout, and the rest keep their default values. The private constructor makes callers use
    ''' those functions.
    ''' </summary>
    Public Class ShapeStructure

        ''' <summary>
        ''' Raw bounds as stored in the file; InterpretBounds converts them to page units.
        ''' </summary>
        Public nBndRctLeft As Int16
        Public nBndRctTop As Int16
        Public nBndRctRgt As Int16
        Public nBndRctBtm As Int16

        Public cSelected As Byte
        Public bLocked As Boolean
        Public bWorksheetLocked As Boolean

        ''' <summary>
        ''' Stored as a byte; any non-zero value reads as True.
        ''' </summary>
        Public cMarkers As Boolean
        Public wPoints As UInt16

        Public lopnStyle As UInt16
        Public lopnWidth As UInt16
        Public lopnWidthY As UInt16
        Public lopnColor As Color
        Public dwBkColor As Color
        Public wBkMode As UInt16

        Public lbStyle As UInt16
        Public lbColor As Color
        Public lbHatch As UInt16

        Public cPolyFillMode As Byte

        ''' <summary>
        ''' Only read for version 5.1 or later; otherwise both stay 0.
        ''' </summary>
        Public nParity As Int16
        Public wArcStyle As UInt16

        ' arrays
        Public Points As New List(Of PointF)

        'Point only
        Public SinglePoint As PointF
        ''' <summary>
        ''' Filled only by ReadPoint.
        ''' </summary>
        Public wStyle As UInt16
        Public wSize As UInt16
        Public dwColour As Color
        '   dwBkColor	as for shape
        '   wBkMode		as for shape

        'Ellipse etc only
        Public Centre As PointF
        ''' <summary>
        ''' Read through ReadPointData, so the axes are scaled and Y-flipped in the same way as
        ''' positions.
        ''' </summary>
        Public MajorAxis As PointF
        Public MinorAxis As PointF

        ' css_str
        Public wFormat As DT_FontFormat ' text-format flags (DrawText)

        ' css_FONT
        Public lfHeight As Int16 ' font logical height
        Public lfWidth As Int16 ' font logical average width
        Public lfEscapement As Int16 ' angle (in 0.1 degrees)
        Public lfOrientation As Int16 ' angle (in 0.1 degrees)
        Public lfWeight As Int16 ' font weight (400 = normal)
        Public lfItalic As Byte
        Public lfUnderline As Byte
        Public lfStrikeOut As Byte
        Public lfCharSet As Byte
        Public lfOutPrecision As Byte
        Public lfClipPrecision As Byte
        Public lfQuality As Byte
        Public lfPitchAndFamily As Byte
        ''' <summary>
        ''' Taken from a fixed 32-byte field, cut at the first NUL.
        ''' </summary>
        Public lfFaceName As String

        ' string itself (written before above structure)
        Public wChars As Int16
        ''' <summary>
        ''' ReadText reads a 16-bit length and then the characters after the face name.
        ''' </summary>
        Public text As String

        'Windows bitmap structure - following stuff pertains to bitmap objects only.
        Public cDuplicate As Byte

        ''' <summary>
        ''' Filled field by field from 24 bytes: four Int32 values, two UInt16 values and one
        ''' UInt32.
        ''' </summary>
        Public Structure BITMAPSTRUCTURE
            'Following extracted from uuencoded form of bitmap - will make it easier to rebuild party bitmap.
            Public bmType As Integer      ' type
            Public bmWidth As Integer    ' Width in pixels
            Public bmHeight As Integer    ' Height in pixels (probably for each colour-plane)
            Public bmWidthBytes As Integer    ' Number of bytes in each raster
            Public bmPlanes As Short    ' Number of colour-planes
            Public bmBitsPixel As Short    ' Number of bits required to specify colour (per colour-plane)
            Public bmBits As UInt32      ' Seems to be address of bit data
        End Structure
        Public Bm As BITMAPSTRUCTURE

        ''' <summary>
        ''' Read last, after the 24-byte structure.
        ''' </summary>
        Public wBitmapIndex As UInt16       ' index of bitmap within section of file



        #Region " Reading - New Format "

        Private Sub New()
            'Not creatable - use LoadXXXX instead...
        End Sub

        ''' <summary>
        ''' Each Load function allocates an instance and runs one layout reader; the caller picks
        ''' the function that matches the record kind.
        ''' </summary>
        Public Shared Function LoadShape(ByVal objFile As LegacyReader) As ShapeStructure
            Dim objReturn As New ShapeStructure
            objReturn.ReadShape(objFile)
            Return objReturn
        End Function

        Public Shared Function LoadPoint(ByVal objFile As LegacyReader) As ShapeStructure
            Dim objReturn As New ShapeStructure
            objReturn.ReadPoint(objFile)
            Return objReturn
        End Function

        Public Shared Function LoadEllipse(ByVal objFile As LegacyReader) As ShapeStructure
            Dim objReturn As New ShapeStructure
            objReturn.ReadEllipse(objFile)
            Return objReturn
        End Function

        Public Shared Function LoadText(ByVal objFile As LegacyReader) As ShapeStructure
            Dim objReturn As New ShapeStructure
            objReturn.ReadText(objFile)
            Return objReturn
        End Function

        Public Shared Function LoadBitmap(ByVal objFile As LegacyReader) As ShapeStructure
            Dim objReturn As New ShapeStructure
            objReturn.ReadBitmap(objFile)
            Return objReturn
        End Function

        ''' <summary>
        ''' Reads only the base block that starts every layout.
        ''' </summary>
        Public Shared Function LoadGroupHeader(ByVal objFile As LegacyReader) As ShapeStructure
            Dim objReturn As New ShapeStructure
            objReturn.ReadBase(objFile)
            Return objReturn
        End Function

        '--------------------------------------------

        Private Sub ReadBase(ByVal objFile As LegacyReader, Optional ByVal bolNeverLocked As Boolean = False)
            ' Base block: four 16-bit bounds and a selection byte (9 bytes), plus two 32-bit lock
            ' flags (8 bytes) for version 5.2 or later. A 5.1 file reads 9 bytes here; a 5.2 file
            ' reads 17.
            nBndRctLeft = objFile.ReadInt16()
            nBndRctTop = objFile.ReadInt16()
            nBndRctRgt = objFile.ReadInt16()
            nBndRctBtm = objFile.ReadInt16()

            cSelected = objFile.ReadByte()

            ' Bitmaps pass bolNeverLocked as True, so the lock fields are never read for them.
            If (objFile.SoftwareMajor > 5 Or (objFile.SoftwareMajor = 5 And objFile.SoftwareMinor >= 2)) And bolNeverLocked = False Then
                bLocked = objFile.ReadInt32() <> 0
                bWorksheetLocked = objFile.ReadInt32() <> 0
            End If
        End Sub

        ''' <summary>
        ''' Coordinates are stored in tenths with Y pointing up. Version 5: (123, 45) becomes (12.3,
        ''' -4.5). Version 4 scales first: (100, 40) becomes (250, 100), then (25, -10). CInt rounds
        ''' halves to even, so 5 × 2.5 gives 12.
        ''' </summary>
        Private Function ReadPointData(ByVal objFile As LegacyReader) As PointF
            Dim intX As Integer = objFile.ReadInt16()
            Dim intY As Integer = objFile.ReadInt16()

            If objFile.SoftwareMajor < 4 Then
                intY -= 200
            ElseIf objFile.SoftwareMajor = 4 Then
                intX = CInt(intX * 2.5)
                intY = CInt(intY * 2.5)
            End If

            Return New PointF(CSng(intX / 10), CSng(-(intY / 10)))
        End Function

        ''' <summary>
        ''' Pen block of 10 bytes: three words and a 4-byte colour.
        ''' </summary>
        Private Sub ReadLOGPEN(ByVal objFile As LegacyReader)
            lopnStyle = objFile.ReadUInt16()  ' line-style
            lopnWidth = objFile.ReadUInt16()  ' (pick average of both values)
            lopnWidthY = objFile.ReadUInt16() ' ditto (ignored since Version 5.0B)
            lopnColor = objFile.ReadColour()  ' line-colour (3 RGB bytes followed by byte of zero
        End Sub

        ''' <summary>
        ''' Brush block of 9 bytes: style, colour, hatch, and a fill-mode byte.
        ''' </summary>
        Private Sub ReadLOGBRUSH(ByVal objFile As LegacyReader)
            lbStyle = objFile.ReadUInt16()           ' brush style (solid, hollow, etc)
            lbColor = objFile.ReadColour()           ' brush colour
            lbHatch = objFile.ReadUInt16()           ' brush hatch style (horiz, diag, solid, etc)

            cPolyFillMode = objFile.ReadByte()
        End Sub

        Private Sub ReadShape(ByVal objFile As LegacyReader)
            ReadBase(objFile)
            cMarkers = objFile.ReadByte() <> 0

            ' A negative stored count makes CUShort throw OverflowException.
            wPoints = CUShort(objFile.ReadInt16())

            ReadLOGPEN(objFile)
            dwBkColor = objFile.ReadColour()
            wBkMode = CUShort(objFile.ReadInt16())
            ReadLOGBRUSH(objFile)

            ' Files older than 5.1 omit these two words, so the point data follows the brush
            ' directly.
            If objFile.SoftwareMajor > 5 Or (objFile.SoftwareMajor = 5 And objFile.SoftwareMinor >= 1) Then
                nParity = objFile.ReadInt16()   ' For ellipse etc, if parity is set flip the minor axis
                wArcStyle = objFile.ReadUInt16()
            End If

            ' wPoints of 0 leaves Points empty.
            For intLoop As Integer = 0 To wPoints - 1
                Points.Add(ReadPointData(objFile))
            Next
        End Sub

        ''' <summary>
        ''' Unlike ReadShape, there is no markers byte before the point.
        ''' </summary>
        Private Sub ReadPoint(ByVal objFile As LegacyReader)
            ReadBase(objFile)

            SinglePoint = ReadPointData(objFile)

            wStyle = objFile.ReadUInt16()
            wSize = objFile.ReadUInt16()
            dwColour = objFile.ReadColour()
            dwBkColor = objFile.ReadColour()
            wBkMode = objFile.ReadUInt16()
        End Sub

        ''' <summary>
        ''' Same prefix as ReadShape but without the parity and arc-style words; then centre, major
        ''' axis and minor axis.
        ''' </summary>
        Private Sub ReadEllipse(ByVal objFile As LegacyReader)
            ReadBase(objFile)
            cMarkers = objFile.ReadByte() <> 0

            wPoints = CUShort(objFile.ReadInt16())

            ReadLOGPEN(objFile)
            dwBkColor = objFile.ReadColour()
            wBkMode = CUShort(objFile.ReadInt16())
            ReadLOGBRUSH(objFile)

            Centre = ReadPointData(objFile)
            MajorAxis = ReadPointData(objFile)
            MinorAxis = ReadPointData(objFile)
        End Sub

        Private Sub ReadText(ByVal objFile As LegacyReader)
            ReadBase(objFile)
            cMarkers = objFile.ReadByte() <> 0

            dwColour = objFile.ReadColour()

            ' The stored word is widened into the flag enum; combined flags keep their bits.
            wFormat = CType(objFile.ReadInt16(), DT_FontFormat)

            dwBkColor = objFile.ReadColour()
            wBkMode = CUShort(objFile.ReadInt16())

            lfHeight = objFile.ReadInt16()
            lfWidth = objFile.ReadInt16()
            lfEscapement = objFile.ReadInt16()
            lfOrientation = objFile.ReadInt16()
            lfWeight = objFile.ReadInt16()

            lfItalic = objFile.ReadByte()
            lfUnderline = objFile.ReadByte()
            lfStrikeOut = objFile.ReadByte()
            lfCharSet = objFile.ReadByte()
            lfOutPrecision = objFile.ReadByte()
            lfClipPrecision = objFile.ReadByte()
            lfQuality = objFile.ReadByte()
            lfPitchAndFamily = objFile.ReadByte()

            lfFaceName = objFile.ReadPaddedString(32)

            ' A length of 0 gives empty text and consumes nothing further.
            Dim intLength As Integer = objFile.ReadInt16()
            text = objFile.ReadFixedString(intLength)
        End Sub
        
        ''' <summary>
        ''' Reads the header fields only; the record's pixel data is not read here, and ReadRecord
        ''' accepts a bitmap that uses more than its declared length.
        ''' </summary>
        Private Sub ReadBitmap(ByVal objFile As LegacyReader)
            ReadBase(objFile, True)

            cDuplicate = objFile.ReadByte()

            Bm.bmType = objFile.ReadInt32()
            Bm.bmWidth = objFile.ReadInt32()
            Bm.bmHeight = objFile.ReadInt32()
            Bm.bmWidthBytes = objFile.ReadInt32()
            Bm.bmPlanes = CShort(objFile.ReadUInt16())
            Bm.bmBitsPixel = CShort(objFile.ReadUInt16())
            Bm.bmBits = objFile.ReadUInt32()

            wBitmapIndex = objFile.ReadUInt16()
        End Sub

        ''' <summary>
        ''' Width is right minus left and height is top minus bottom, because Y points up in the
        ''' file. Version 5 example: left 100, top 300, right 400, bottom 100 gives (10, -30, 30,
        ''' 20), with Y negated as in ReadPointData.
        ''' </summary>
        Public Function InterpretBounds(ByVal objFile As LegacyReader) As RectangleF
            InterpretBounds = New RectangleF(nBndRctLeft, nBndRctTop, nBndRctRgt - nBndRctLeft, nBndRctTop - nBndRctBtm)

            If objFile.SoftwareMajor < 4 Then
                InterpretBounds.Y -= 200

            ElseIf objFile.SoftwareMajor = 4 Then
                InterpretBounds = New RectangleF(CSng(InterpretBounds.X * 2.5), CSng(InterpretBounds.Y * 2.5), CSng(InterpretBounds.Width * 2.5), CSng(InterpretBounds.Height * 2.5))
            End If

            Return New RectangleF(InterpretBounds.X / 10, -(InterpretBounds.Y / 10), InterpretBounds.Width / 10, InterpretBounds.Height / 10)
        End Function

        #End Region

        #Region "Misc flags"

        ''' <summary>
        ''' Bit flags that are combined with Or. DT_TOP and DT_LEFT are zero, so they apply when
        ''' neither opposite bit is set.
        ''' </summary>
        Enum DT_FontFormat As Integer
            DT_TOP = &H0
            DT_LEFT = &H0
            DT_CENTER = &H1
            DT_RIGHT = &H2
            DT_VCENTER = &H4
            DT_BOTTOM = &H8
            DT_WORDBREAK = &H10
            DT_SINGLELINE = &H20
            DT_EXPANDTABS = &H40
            DT_TABSTOP = &H80
            DT_NOCLIP = &H100
            DT_EXTERNALLEADING = &H200
            DT_CALCRECT = &H400
            DT_NOPREFIX = &H800
            DT_INTERNAL = &H1000
            DT_EDITCONTROL = &H2000
            DT_PATH_ELLIPSIS = &H4000
            DT_END_ELLIPSIS = &H8000
            DT_MODIFYSTRING = &H10000
            DT_RTLREADING = &H20000
            DT_WORD_ELLIPSIS = &H40000
            DT_NOFULLWIDTHCHARBREAK = &H80000
        End Enum
        #End Region

    End Class

End Class


''' <summary>
''' Thrown for structural problems that stop loading, such as a bad header, a wrong required record,
''' an unknown paper type or an over-read; it carries only a message.
''' </summary>
Public Class InvalidDataException
    Inherits Exception
    Sub New(strMessage As String)
        MyBase.New(strMessage)
    End Sub
End Class
