' Holds one settings store as a flat dictionary of string keys to string values, read and written
' through typed helpers that convert to and from invariant text, together with shape folders,
' palette shapes, custom palettes, licences, palette positions, button styles and a start menu.
' Shared members keep the system config, two user slots and a table of activity documents keyed by
' ID, and Standard maps a textual ID onto one of them. Load and Save stream every section in one
' fixed order, with later sections gated on the file's format version, while FromFile and SaveTo
' wrap a config in a Document for disk. CalculateDelta and the Delta structure compute and replay
' key-level differences between configs, and the Action structure encodes a single user action as
' a parameter number plus a text value.
Imports System.Windows.Forms
Imports System.IO

Public Class Config
    Inherits Datum

    ''' <summary>
    ''' Flags a config made automatically; ActivityExists can be asked to treat activity documents
    ''' whose settings carry this flag as absent.
    ''' </summary>
    Public AutoCreated As Boolean = False
    ''' <summary>
    ''' Every setting lives here as text, keyed by one of the constants below or by a key built by
    ''' the shared *Key helpers; the Read* functions parse on demand, so a malformed value only
    ''' fails when it is read. The empty key is never stored, because Save ends the key list with an
    ''' empty string.
    ''' </summary>
    Friend Values As New Dictionary(Of String, String)
    ''' <summary>
    ''' The document that owns these settings; FromFile and SaveTo create a new Document around a
    ''' bare config when this is Nothing.
    ''' </summary>
    Public Document As Document = Nothing

    Public PaletteShapes As New List(Of PaletteShape)
    Public ShapeFolders As New List(Of ShapeFolder)
    Public Start As StartRoot = Nothing

    ''' <summary>
    ''' The stored text of each key, not the constant's name, is what goes into saved files and
    ''' deltas, so these strings must not change; note that Key_Shortcuts stores "KeyShortcuts" and
    ''' Toolbar_ButtonSize stores "Toolbar_Button_Size".
    ''' </summary>
    Friend Const Display_Centres As String = "Display_Centres"
    Friend Const Ellipse_Foci As String = "Ellipse_Foci"
    Friend Const Keyboard_User As String = "Keyboard_User"
    Friend Const Pointer_User As String = "Pointer_User"
    Friend Const Units As String = "Units"
    Friend Const NumberLine_Tail As String = "NumberLine_Tail"
    Friend Const Display_Jumps As String = "Display_Jumps"
    Friend Const Measure_Large_Text As String = "Measure_Large_Text"
    Friend Const HundredGrid_Zero As String = "HundredGrid_Zero"
    Friend Const NumberGrid_Single As String = "NumberGrid_Single"
    Friend Const NumberGrid_MouseMove As String = "NumberGrid_MouseMove"
    Friend Const Low_Graphics As String = "Low_Graphics"
    Friend Const Show_PageList As String = "Show_PageList"
    Friend Const Show_InfoMeasurement As String = "Show_InfoMeasurement"
    Friend Const Show_Prompts As String = "Show_Prompts"
    Friend Const Show_Tools As String = "Show_Tools"
    Friend Const Show_Toolbar As String = "Show_Toolbar"
    Friend Const Show_ToolbarUser As String = "Show_ToolbarUser"
    Friend Const Show_ToolbarSnap As String = "Show_ToolbarSnap"
    Friend Const Show_ToolbarVerbs As String = "Show_ToolbarVerbs"
    Friend Const Show_TransformCopy As String = "Show_TransformCopy"
    Friend Const Show_EditSettings As String = "Show_EditSettings"
    Friend Const Show_PointerButtons As String = "Show_PointerButtons"
    Friend Const Show_MouseStepButton As String = "Show_MouseStepButton"
    Friend Const Show_ToggleSelectButton As String = "Show_ToggleSelectButton"
    Friend Const Hide_Menu As String = "Hide_Menu"
    Friend Const SelectorAfterCreate As String = "SelectorAfterCreate"
    Friend Const Separate_Cursors As String = "Separate_Cursors"
    Friend Const Tooltips As String = "Tooltips"
    Friend Const Radius_Step As String = "Radius_Step"
    Friend Const Moving_Shadow As String = "Moving_Shadow"
    Friend Const Advanced_Colours As String = "Advanced_Colours"
    Friend Const Key_Shortcuts As String = "KeyShortcuts"
    Friend Const Shapes_Menu As String = "Shapes_Menu"
    Friend Const Decimal_Between As String = "Decimal_Between"
    Friend Const Use_Speech As String = "Use_Speech"
    Friend Const Speech_Voice As String = "Speech_Voice"
    Friend Const Speech_Volume As String = "Speech_Volume"
    Friend Const Speech_Speed As String = "Speech_Speed"
    Friend Const Speech_Pitch As String = "Speech_Pitch"
    Friend Const Default_Zoom As String = "Default_Zoom"
    Friend Const Multiple_Documents As String = "Multiple_Documents"
    Friend Const Splatter_ShapeOnly As String = "Splatter_ShapeOnly"
    Friend Const Delta_Applied As String = "Delta_Applied"
    Friend Const Toolbar_OnlyExplicit As String = "Toolbar_OnlyExplicit"
    Friend Const Toolbar_ButtonSize As String = "Toolbar_Button_Size"
    Friend Const Show_DefaultOff As String = "Show_DefaultOff"
    Friend Const Shapes_DefaultOff As String = "Shapes_DefaultOff"
    Friend Const Transform_Copy As String = "Transform_Copy"
    Friend Const MouseStep_Small As String = "MouseStep_Small"
    Friend Const MouseStep_Medium As String = "MouseStep_Medium"
    Friend Const MouseStep_Large As String = "MouseStep_Large"
    Friend Const Intro_Edit_Hidden As String = "Intro_Edit_Hidden"
    Friend Const Current_User As String = "Current_User"
    Friend Const Smaller_Tools As String = "Smaller_Tools"
    Friend Const Allow_Drag_Placement As String = "Allow_Drag_Placement"
    Friend Const Page_Size As String = "Page_Size"
    Friend Const Selection_Bounds As String = "Selection_Bounds"
    Friend Const Display_Origin As String = "Display_Origin"
    Friend Const Shape_Resize As String = "Shape_Resize"
    Friend Const Nominal_Age_Product As String = "Nominal_Age_Product"
    Friend Const Numeric_Keyboard As String = "Numeric_Keyboard"
    Friend Const Start_Type As String = "Start_Type"
    Friend Const Start_User As String = "Start_User"
    Friend Const Start_Document As String = "Start_Document"
    Friend Const VI_ReplaceBackground As String = "VI_ReplaceBackground"
    Friend Const VI_Background As String = "VI_Background"
    Friend Const Save_ShadowWorksheet As String = "Save_ShadowWorksheet"
    Friend Const Save_To As String = "Save_To"
    Friend Const Save_Discard As String = "Save_Discard"
    Friend Const Angle_45 As String = "Angle_45"
    Friend Const Describe_Right_Click As String = "Describe_Right_Click"
    Friend Const Speak_Selected As String = "Speak_Selected"
    Friend Const Speak_Instructions As String = "Speak_Instructions"
    Friend Const No_Display_Instructions As String = "No_Display_Instructions"
    Friend Const NumberLine_Sound As String = "NumberLine_Sound"
    Friend Const VI_ChangeText As String = "VI_ChangeText"
    Friend Const VI_TextColour As String = "VI_TextColour"
    Friend Const Advanced_Graphics As String = "Advanced_Graphics"
    Friend Const Context_Menus As String = "Context_Menus"
    Friend Const Ruler_Ticks As String = "Ruler_Ticks"
    Friend Const Windows_Colours As String = "Windows_Colours"
    Friend Const Access_Method As String = "Access_Method"
    Friend Const Always_Pixels As String = "Always_Pixels"
    Friend Const Pinch_Zoom As String = "Pinch_Zoom"
    Friend Const Tally_AlwaysGrid As String = "Tally_AlwaysGrid"
    Friend Const Measure_Indicator_Colour As String = "Measure_Indicator_Colour"
    Friend Const Length_Multiplier As String = "Length_Multiplier"

    ''' <summary>
    ''' The config that Standard returns for "System" and on which ApplyDeltas reads and updates
    ''' Delta_Applied.
    ''' </summary>
    Public Shared SystemConfig As Config

    ''' <summary>
    ''' Integer defaults for the matching settings, for callers to use when those keys are absent.
    ''' </summary>
    Friend Const VI_Background_Default As Integer = -3690
    Friend Const VI_Text_Default As Integer = -16777080
    ''' <summary>
    ''' The four sizes offered for the Toolbar_ButtonSize setting, ascending from 40 to 80.
    ''' </summary>
    Friend Const Toolbar_ButtonSize_Default As Integer = 40
    Friend Const Toolbar_ButtonSize_Larger As Integer = 48
    Friend Const Toolbar_ButtonSize_Large As Integer = 60
    Friend Const Toolbar_ButtonSize_Huge As Integer = 80
    Friend Const Measure_Indicator_Default As Integer = -65536

    ''' <summary>
    ''' Two slots: Standard maps "User" to index 0 and "Teacher" to index 1, and GetPicture gives
    ''' the teacher default image only to the object held in index 1.
    ''' </summary>
    Public Shared User(1) As Config
    ''' <summary>
    ''' Activity documents keyed by their document ID; their UserSettings are the per-activity
    ''' configs that Standard returns for a GUID string.
    ''' </summary>
    Private Shared ReadOnly ActivityNew As New Dictionary(Of Guid, Document)
    ''' <summary>
    ''' The fixed IDs that delta files and Standard understand by name; any other ID is treated as
    ''' an activity GUID.
    ''' </summary>
    Public Shared StandardIDs() As String = {"System", "User", "Teacher", "User_Infant", "User_Junior", "User_Senior"}

    ''' <summary>
    ''' Returns Nothing when no activity document is registered under ID.
    ''' </summary>
    Public Shared Function ActivityConfig(ID As Guid) As Document
        If Not ActivityNew.ContainsKey(ID) Then Return Nothing
        Return ActivityNew(ID)
    End Function
    ''' <summary>
    ''' With bolRejectAutoCreated set, an activity whose settings have AutoCreated true is reported
    ''' as missing, so callers can count only configs not flagged as automatically created.
    ''' </summary>
    Public Shared Function ActivityExists(ID As Guid, Optional bolRejectAutoCreated As Boolean = False) As Boolean
        If Not ActivityNew.ContainsKey(ID) Then Return False
        If bolRejectAutoCreated AndAlso ActivityNew(ID).UserSettings.AutoCreated Then Return False
        Return True
    End Function
    Public Shared Function ActivityConfigs() As IEnumerable(Of Document)
        Return ActivityNew.Values
    End Function
    ''' <summary>
    ''' Dictionary.Add throws if a document with the same ID is already registered; call
    ''' ActivityReset first to replace one.
    ''' </summary>
    Public Shared Sub AddActivity(objDocument As Document)
        ActivityNew.Add(objDocument.ID, objDocument)
    End Sub
    ''' <summary>
    ''' Removing an unknown ID does nothing.
    ''' </summary>
    Public Shared Sub ActivityReset(ID As Guid)
        If ActivityNew.ContainsKey(ID) Then ActivityNew.Remove(ID)
    End Sub
    Public Shared ReadOnly Property Standard(strID As String) As Config
        Get
            ' "Teacher" returns User(1). The three age IDs are logged as errors and give Nothing,
            ' since ApplyDeltaFile routes those IDs to matching user configs itself and never asks
            ' here; the four names in the next case also give Nothing.
            Select Case strID
                Case "System" : Return SystemConfig
                Case "User" : Return User(0)
                Case "Teacher" : Return User(1)
                Case "User_Infant", "User_Junior", "User_Senior" : Misc.LogSubError("Should not be retrieving Config.Standard('" & strID & "')", False, False) : Return Nothing
                Case "Painting", "Shapes", "Numbers", "Worksheet" : Return Nothing
                Case Else
                    ' Any other ID must be a GUID string, and New Guid throws FormatException
                    ' otherwise; the lookup is refused until every activity is loaded so that a
                    ' missing entry really means there is no such activity.
                    If Not Activities.AllActivitiesLoaded Then Throw New InvalidOperationException("Cannot use Deltas when not all activities loaded")
                    Dim objID As Guid = New Guid(strID)
                    If Not ActivityNew.ContainsKey(objID) Then Return Nothing
                    Return ActivityNew(objID).UserSettings
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Values run DocumentUser 0 through System 5, so _Last is 5 and _Count follows it as 6,
    ''' letting callers size arrays and loop from _First to _Last.
    ''' </summary>
    Public Enum Levels
        _First = 0
        DocumentUser = _First
        DocumentBoth
        ActivityUser
        ActivityBoth
        User
        System
        _Last = System
        _Count
        ' Names the configuration pages use: the activity levels and below belong to the application,
        ' and the defaults-off options are kept at the document level where their boxes show.
        Application = ActivityBoth
        ''' <summary>
        ''' These aliases share numbers with the levels above (Default, Administrator and Parent are
        ''' all 0), so a Select Case on Levels cannot tell them apart from DocumentUser.
        ''' </summary>
        [Default] = DocumentUser
        Administrator = DocumentUser
        Parent = DocumentUser
    End Enum
    ''' <summary>
    ''' The value stored under Access_Method; Load converts the separate Pointer_User and
    ''' Keyboard_User booleans into it.
    ''' </summary>
    Public Enum AccessMethods
        Both = 0
        Keyboard = 1
        Pointer = 2
        Eyegaze = 3
    End Enum
    Public Enum MouseStepDefaults
        Small = 1
        Medium = 4
        Large = 25
    End Enum
    ''' <summary>
    ''' Only the two *User levels count; the *Both levels, User and System all return False.
    ''' </summary>
    Public Shared Function LevelIsUserOnly(eLevel As Levels) As Boolean
        If eLevel = Levels.ActivityUser Or eLevel = Levels.DocumentUser Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Stored as the integer of the product value; while the key is absent the application's
    ''' current NominalAge is returned, so a new config follows the running product until a value is
    ''' written.
    ''' </summary>
    Friend Property NominalAge As LicenceBlock.Products
        Get
            Return ReadInteger(Nominal_Age_Product, Misc.AM.NominalAge)
        End Get
        Set(value As LicenceBlock.Products)
            Write(Nominal_Age_Product, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for an absent key, which SaveOption and SaveAutoPath rely on to tell "not
    ''' set" from an empty value.
    ''' </summary>
    Public Function ReadString(strKey As String) As String
        If Not Values.ContainsKey(strKey) Then Return Nothing
        Return Values(strKey)
    End Function
    ''' <summary>
    ''' Three-way read: absent gives UseDefault, otherwise CBool parses the "True" or "False" text
    ''' that Write(Boolean) stores; WriteBooleanAsTriState is its inverse.
    ''' </summary>
    Public Function ReadBoolean(strKey As String) As TriState
        If Not Values.ContainsKey(strKey) Then Return TriState.UseDefault
        Return If(CBool(Values(strKey)), TriState.True, TriState.False)
    End Function
    ''' <summary>
    ''' Two-way read in which an absent key counts as False.
    ''' </summary>
    Public Function ReadBooleanEx(strKey As String) As Boolean
        If Not Values.ContainsKey(strKey) Then Return False
        Return CBool(Values(strKey))
    End Function
    ''' <summary>
    ''' CInt on the stored text; intDefault applies only when the key is absent, not when the text
    ''' cannot be parsed.
    ''' </summary>
    Public Function ReadInteger(strKey As String, Optional intDefault As Integer = 0) As Integer
        If Not Values.ContainsKey(strKey) Then Return intDefault
        Return CInt(Values(strKey))
    End Function
    ''' <summary>
    ''' Parses with the invariant culture to match Write(Single). An absent key returns Nothing,
    ''' which for Single is 0, so LengthMultiplier checks HasValue first to get 1 instead.
    ''' </summary>
    Public Function ReadSingle(strKey As String) As Single
        If Not Values.ContainsKey(strKey) Then Return Nothing
        Return Convert.ToSingle(Values(strKey), System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Guid.Empty signals an absent key.
    ''' </summary>
    Public Function ReadGuid(strKey As String) As Guid
        If Not Values.ContainsKey(strKey) Then Return Guid.Empty
        Return New Guid(Values(strKey))
    End Function
    ''' <summary>
    ''' Sizes are stored as "width|height" in invariant culture: "210.5|297" reads back as
    ''' SizeF(210.5, 297), while text without exactly one separator is logged and gives SizeF.Empty,
    ''' the same as an absent key.
    ''' </summary>
    Public Function ReadSize(strKey As String) As SizeF
        If Not Values.ContainsKey(strKey) Then Return SizeF.Empty
        Dim strParts() As String = Split(Values(strKey), "|")
        If strParts.Length <> 2 Then
            Misc.LogSubError("Config.ReadSize(" & strKey & ") - value is not correctly formatted", False, False)
            Return SizeF.Empty
        End If
        Dim sngWidth As Single = Convert.ToSingle(strParts(0), System.Globalization.CultureInfo.InvariantCulture)
        Dim sngHeight As Single = Convert.ToSingle(strParts(1), System.Globalization.CultureInfo.InvariantCulture)
        Return New SizeF(sngWidth, sngHeight)
    End Function
    ''' <summary>
    ''' Every Write overload ignores an empty key, since Save uses the empty string as its
    ''' end-of-keys marker; writing Nothing through this overload deletes the key instead of storing
    ''' it.
    ''' </summary>
    Public Sub Write(strKey As String, strValue As String)
        If strKey = "" Then Exit Sub
        If strValue Is Nothing Then
            RemoveValue(strKey)
            Exit Sub
        End If
        Values(strKey) = strValue
    End Sub
    Public Sub Write(strKey As String, intValue As Integer)
        If strKey = "" Then Exit Sub
        Values(strKey) = intValue.ToString
    End Sub
    ''' <summary>
    ''' The invariant culture keeps the decimal point fixed, so ReadSingle parses the value whatever
    ''' the machine's locale.
    ''' </summary>
    Public Sub Write(strKey As String, sngValue As Single)
        If strKey = "" Then Exit Sub
        Values(strKey) = Convert.ToString(sngValue, System.Globalization.CultureInfo.InvariantCulture)
    End Sub
    ''' <summary>
    ''' Boolean.ToString gives "True" or "False", which CBool in ReadBoolean and ReadBooleanEx
    ''' parses back.
    ''' </summary>
    Public Sub Write(strKey As String, bolValue As Boolean)
        If strKey = "" Then Exit Sub
        Values(strKey) = bolValue.ToString
    End Sub
    Public Sub Write(strKey As String, objGuid As Guid)
        If strKey = "" Then Exit Sub
        Values(strKey) = objGuid.ToString
    End Sub
    ''' <summary>
    ''' Mirrors ReadSize: each part in invariant culture, joined by "|".
    ''' </summary>
    Public Sub Write(strKey As String, sz As SizeF)
        If strKey = "" Then Exit Sub
        Values(strKey) = Convert.ToString(sz.Width, System.Globalization.CultureInfo.InvariantCulture) & "|" & Convert.ToString(sz.Height, System.Globalization.CultureInfo.InvariantCulture)
    End Sub
    ''' <summary>
    ''' UseDefault removes the key rather than storing a third value, so the next ReadBoolean
    ''' returns UseDefault again.
    ''' </summary>
    Public Sub WriteBooleanAsTriState(strKey As String, eState As TriState)
        If strKey = "" Then Exit Sub
        If eState = TriState.UseDefault Then
            RemoveValue(strKey)
        Else
            Write(strKey, eState = TriState.True)
        End If
    End Sub

    'Some special-case properties specific to the activity
    Public Picture As MemoryImage = Nothing
    ''' <summary>
    ''' Without a stored picture this returns Nothing unless bolReturnDefaultIfNull is set; then the
    ''' teacher slot User(1) gets a 128-size default teacher image and any other config gets the
    ''' default user image for its NominalAge.
    ''' </summary>
    Public Function GetPicture(Optional bolReturnDefaultIfNull As Boolean = False) As Image
        If Picture Is Nothing Then
            If bolReturnDefaultIfNull Then
                If Me Is User(1) Then
                    Return StartTeacher.GetDefaultTeacherImage(128)
                Else
                    Return StartUser.GetDefaultUserImage(NominalAge)
                End If
            Else
                Return Nothing
            End If
        Else
            Return Picture.GetImage
        End If
    End Function

    ''' <summary>
    ''' The factor by which lengths on the document's pages are scaled; 1 unless set.
    ''' </summary>
    Public ReadOnly Property LengthMultiplier As Single
        Get
            ' Absent means 1, so lengths stay unscaled; a stored value goes through ReadSingle.
            If Not HasValue(Length_Multiplier) Then Return 1
            Return ReadSingle(Length_Multiplier)
        End Get
    End Property

    Public Function HasValue(strKey As String) As Boolean
        Return Values.ContainsKey(strKey)
    End Function
    Public Sub RemoveValue(strKey As String)
        If Values.ContainsKey(strKey) Then Values.Remove(strKey)
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return Values.Count
        End Get
    End Property
    ''' <summary>
    ''' Matching keys are copied into a list first because removing from a dictionary while
    ''' enumerating its keys throws; every key whose value equals strValue is removed.
    ''' </summary>
    Public Sub RemoveByValue(strValue As String)
        For Each strKey As String In (From Z As String In Values.Keys Where Values(Z) = strValue Select Z).ToList
            Values.Remove(strKey)
        Next
    End Sub

    ''' <summary>
    ''' Two button styles; EnsureUserResources fills index 0 with a Windows image type and index 1
    ''' with a round-button type when they are missing.
    ''' </summary>
    Public ButtonStyle(1) As ButtonStyle

    ''' <summary>
    ''' Key under which the ID of the folder holding a built-in shape is stored, such as
    ''' "Shape_Folder_TransformMove", as InitialiseAsDefaultSystem writes.
    ''' </summary>
    Public Shared Function ShapeFolderKey(eShape As w.Shapes) As String
        Return "Shape_Folder_" & eShape.ToString
    End Function
    ''' <summary>
    ''' Palette shapes are keyed by their Datum ID rather than by an enum name.
    ''' </summary>
    Public Shared Function PaletteShapeFolderKey(objShape As PaletteShape) As String
        Return "PaletteShape_Folder_" & objShape.ID.ToString
    End Function
    ''' <summary>
    ''' Keys for whether a built-in or palette shape is enabled; the folder variants use a longer
    ''' prefix, so the two kinds of key never collide.
    ''' </summary>
    Public Shared Function ShapeEnableKey(eShape As w.Shapes) As String
        Return "Shape_" & eShape.ToString
    End Function
    Public Shared Function PaletteShapeEnableKey(objShape As PaletteShape) As String
        Return "PaletteShape_" & objShape.ID.ToString
    End Function
    Public Shared Function FolderDisplayedKey(objFolder As ShapeFolder) As String
        Return "Folder_" & objFolder.ID.ToString
    End Function
    ''' <summary>
    ''' Keys are stored as the hexadecimal of the Keys value: Keys.A, which is 65, becomes "Key_41",
    ''' and DecodeKeyKey("Key_41") turns it back into 65.
    ''' </summary>
    Public Shared Function KeyKey(eKey As Keys) As String
        Return "Key_" & CInt(eKey).ToString("x")
    End Function
    ''' <summary>
    ''' Text without the "Key_" prefix gives Keys.None; a prefix followed by non-hex text throws
    ''' from Convert.ToInt32.
    ''' </summary>
    Public Shared Function DecodeKeyKey(strKey As String) As Keys
        If Not strKey.StartsWith("Key_") Then Return Keys.None
        Return CType(Convert.ToInt32(strKey.Substring("Key_".Length), 16), Keys)
    End Function

    Private Shared Removed() As String = {"NumberPad_Position_X", "NumberPad_Position_Y", "Advanced_Underneath", "Display_Menu", "Advanced_Arrowheads"}

    ''' <summary>
    ''' Maps a palette purpose to the fragment shared by its Show_ and Select_ keys. The four
    ''' arrowhead parameters all give "ArrowheadEndType", so they share one setting, FontSize gives
    ''' "Font", any other parameter is logged and yields "ignore", and non-parameter purposes use
    ''' their Special name.
    ''' </summary>
    Public Shared Function PaletteKeyFragment(objPurpose As Palette.Purpose) As String
        If objPurpose.IsParameter Then
            Select Case objPurpose.Parameter
                Case Parameters.FirstStyle, Parameters.FillPattern, Parameters.LineColour, Parameters.LinePattern, Parameters.MarkerType, Parameters.TextFillPattern, Parameters.TextLineColour, Parameters.TextLinePattern
                    Return objPurpose.Parameter.ToString
                Case Parameters.FontSize
                    Return "Font"
                Case Parameters.ArrowheadEndType, Parameters.ArrowheadStartType, Parameters.ArrowheadEndSize, Parameters.ArrowheadStartSize
                    Return "ArrowheadEndType"
                Case Else
                    Misc.LogSubError("Invalid PaletteKeyFragment: " & objPurpose.Parameter.ToString, False, False)
                    Return "ignore"
            End Select
        Else
            Return objPurpose.Special.ToString
        End If
    End Function
    ''' <summary>
    ''' Custom palettes are keyed by their own palette ID, so each custom palette has its own show
    ''' setting; an "ignore" fragment is passed back unprefixed so callers can skip it.
    ''' </summary>
    Public Shared Function ShowPaletteKey(objPalette As Palette) As String
        Dim eFragment As String
        If objPalette.PalettePurpose.Special = Palette.Purpose.Specials.Custom Then
            eFragment = objPalette.ID
        Else
            eFragment = PaletteKeyFragment(objPalette.PalettePurpose)
        End If
        If eFragment = "ignore" Then Return "ignore"
        Return "Show_Palette_" & eFragment
    End Function
    Public Shared Function ShowPaletteKey(ePalette As Parameters) As String
        Dim strFragment As String = PaletteKeyFragment(New Palette.Purpose(ePalette))
        Return "Show_Palette_" & strFragment
    End Function

    ''' <summary>
    ''' Custom purposes have no select key and throw; unsupported parameters return "Ignore" with a
    ''' capital letter, unlike ShowPaletteKey.
    ''' </summary>
    Public Shared Function SelectPaletteKey(objPurpose As Palette.Purpose) As String
        If objPurpose.IsCustom Then Throw New ArgumentException("Config.SelectPaletteKey not applicable to custom purpose")
        Dim strFragment As String = PaletteKeyFragment(objPurpose)
        If strFragment = "ignore" Then Return "Ignore"
        Return "Select_Palette_" & strFragment
    End Function

    ''' <summary>
    ''' One flag per verb, such as "TBShow_Undo"; InitialiseAsDefaultSystem sets these for the
    ''' default toolbar verbs.
    ''' </summary>
    Public Shared Function ToolbarIncludeKey(eVerb As frmMain.Verbs) As String
        Return "TBShow_" & eVerb.ToString
    End Function

    ''' <summary>
    ''' A named group of built-in shapes. Only Name is copied, saved and loaded here beyond the base
    ''' Datum data; which folder a shape belongs to is recorded in the owning config's values under
    ''' ShapeFolderKey, as InitialiseAsDefaultSystem shows.
    ''' </summary>
    Public Class ShapeFolder
        Inherits Datum

        Public Name As String = "?"
        Public Shapes As New List(Of w.Shapes)

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(strName As String)
            MyBase.New()
            Name = strName
        End Sub
        ''' <summary>
        ''' The shared general folder, which IsNull identifies by reference rather than by ID, so
        ''' another folder given the same ID does not count as null.
        ''' </summary>
        Public Shared Null As New ShapeFolder("[Folder_General]") With {.ID = Guid.Empty}
        Public Overrides ReadOnly Property TypeByte As Byte
            Get
                Return FileMarkers.ShapeFolder
            End Get
        End Property
        Public Overrides Sub UpdateReferencesObjectsCreated(objDocument As Document, reader As DataReader)
        End Sub
        Public Overrides Sub CopyFrom(objOther As Datum, eDepth As Datum.CopyDepth, mapID As Mapping)
            MyBase.CopyFrom(objOther, eDepth, mapID)
            Dim objOtherFolder As ShapeFolder = DirectCast(objOther, ShapeFolder)
            Name = objOtherFolder.Name
        End Sub
        Public Overrides Sub Load(reader As DataReader)
            MyBase.Load(reader)
            Name = reader.ReadString
        End Sub
        Public Overrides Sub Save(writer As DataWriter)
            MyBase.Save(writer)
            writer.Write(Name)
        End Sub
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Me Is Config.ShapeFolder.Null
            End Get
        End Property
        ''' <summary>
        ''' Draws up to four enabled shapes of the folder in a 2x2 grid filling four fifths of the
        ''' square image. For intSize 32 each cell is CInt(12.8) = 13, the margin is CInt(6 / 2) =
        ''' 3, and each shape image is requested at Ceiling(13 / 16) * 16 = 16 and scaled into its
        ''' 13-pixel cell.
        ''' </summary>
        Public Function CreateImage(intSize As Integer) As Bitmap
            Dim objImage As New Bitmap(intSize, intSize, Imaging.PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(objImage)
                g.Clear(Color.Transparent)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Dim intShapeSize As Integer
                intShapeSize = CInt(intSize * 4 / 5 / 2)
                Dim intLeft As Integer = CInt((intSize - intShapeSize * 2) / 2)
                Dim intTop As Integer = intLeft
                Dim intDrawn As Integer = 0
                Dim intShape As Integer = 0
                ' intDrawn counts only shapes the current config enables, so disabled shapes are
                ' skipped without leaving gaps; the loop stops after the fourth drawn shape or at
                ' the end of the list.
                While intDrawn <= 3 AndAlso intShape < Shapes.Count
                    If Misc.AM.CurrentConfig.ShapeEnabled(Shapes(intShape)) Then
                        ' Drawn shapes 0 to 3 fill top-left, top-right, bottom-left, bottom-right:
                        ' Mod 2 picks the column and integer division by 2 the row.
                        Dim intX As Integer = intLeft + (intDrawn Mod 2) * intShapeSize
                        Dim intY As Integer = intTop + (intDrawn \ 2) * intShapeSize
                        Dim r As New Rectangle(intX, intY, intShapeSize, intShapeSize)
                        Dim imgShape As Bitmap = GUIUtilities.ShapeImage(Shapes(intShape), CInt(Math.Ceiling(intShapeSize / 16) * 16))
                        g.DrawImage(imgShape, r)
                        intDrawn += 1
                    End If
                    intShape += 1
                End While
            End Using
            Return objImage
        End Function
    End Class

    ''' <summary>
    ''' A user-defined shape offered on a palette, with prebuilt thumbnails at three sizes that
    ''' Action.CreateSampleImage and GetPrompt choose from.
    ''' </summary>
    Public Class PaletteShape
        Inherits Datum

        Public Shape As w
        Public Thumbnail32 As MemoryImage
        Public Thumbnail48 As MemoryImage
        Public Thumbnail64 As MemoryImage
        Public Name As String
        Public ApplyStyles As Boolean = True
        Public OnlyStyles As Boolean = False
        Public ResetToolAfterCreation As Boolean = False

        Public Overrides ReadOnly Property TypeByte As Byte
            Get
                Return FileMarkers.PaletteShape
            End Get
        End Property
        ''' <summary>
        ''' The wrapped shape resolves its own references here and is visited in Iterate, so its
        ''' descendants are reached through this palette shape.
        ''' </summary>
        Public Overrides Sub UpdateReferencesObjectsCreated(objDocument As Document, reader As DataReader)
            Shape.UpdateReferencesObjectsCreated(objDocument, reader)
        End Sub
        Public Overrides Sub Iterate(fn As Datum.DatumFunction)
            MyBase.Iterate(fn)
            Shape.Iterate(fn)
        End Sub
        ''' <summary>
        ''' The shape is cloned through mapID so its IDs are remapped, while the thumbnails are
        ''' assigned from the other object rather than rebuilt.
        ''' </summary>
        Public Overrides Sub CopyFrom(objOther As Datum, eDepth As Datum.CopyDepth, mapID As Mapping)
            MyBase.CopyFrom(objOther, eDepth, mapID)
            Dim objOtherShape As Config.PaletteShape = DirectCast(objOther, Config.PaletteShape)
            Shape = objOtherShape.Shape.Clone(mapID)
            Thumbnail32 = objOtherShape.Thumbnail32
            Thumbnail48 = objOtherShape.Thumbnail48
            Thumbnail64 = objOtherShape.Thumbnail64
            Name = objOtherShape.Name
            ApplyStyles = objOtherShape.ApplyStyles
            OnlyStyles = objOtherShape.OnlyStyles
            ResetToolAfterCreation = objOtherShape.ResetToolAfterCreation
            objOtherShape = Nothing
        End Sub
        ''' <summary>
        ''' The field order must match Load exactly: shape, name, the 32, 48 and 64 thumbnails, then
        ''' the three flags.
        ''' </summary>
        Public Overrides Sub Save(writer As DataWriter)
            MyBase.Save(writer)
            writer.Write(Shape)
            writer.Write(Name)
            Thumbnail32.Save(writer)
            Thumbnail48.Save(writer)
            Thumbnail64.Save(writer)
            writer.Write(ApplyStyles)
            writer.Write(OnlyStyles)
            writer.Write(ResetToolAfterCreation)
        End Sub
        Public Overrides Sub Load(reader As DataReader)
            MyBase.Load(reader)
            Shape = reader.ReadData(FileMarkers.Undetermined)
            Name = reader.ReadString
            Thumbnail32 = New MemoryImage(reader)
            Thumbnail48 = New MemoryImage(reader)
            Thumbnail64 = New MemoryImage(reader)
            ApplyStyles = reader.ReadBoolean
            OnlyStyles = reader.ReadBoolean
            ResetToolAfterCreation = reader.ReadBoolean
            ' Keeps the rule that OnlyStyles excludes ApplyStyles, whatever the file holds.
            If OnlyStyles Then ApplyStyles = False
        End Sub
        ''' <summary>
        ''' Thumbnails are not compared, so palette shapes differing only in their images count as
        ''' identical.
        ''' </summary>
        Public Overrides Function IdenticalTo(objOther As Datum) As Boolean
            Dim objOtherShape As Config.PaletteShape = DirectCast(objOther, Config.PaletteShape)
            If Not Shape.IdenticalTo(objOtherShape.Shape) Then Return False
            If Name <> objOtherShape.Name Then Return False
            If ApplyStyles <> objOtherShape.ApplyStyles Then Return False
            If OnlyStyles <> objOtherShape.OnlyStyles Then Return False
            If ResetToolAfterCreation <> objOtherShape.ResetToolAfterCreation Then Return False
            objOtherShape = Nothing
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The most recently remembered file is last; RememberFile keeps at most MAXIMUMRECENTFILES
    ''' entries.
    ''' </summary>
    Public RecentFiles As New List(Of String)
    Private Const MAXIMUMRECENTFILES As Integer = 10
    ''' <summary>
    ''' Key under which licence text sits in the values of files below format version 63;
    ''' LoadLicenses moves it into Licences slot 0.
    ''' </summary>
    Private Const Licence_Old As String = "License"
    ''' <summary>
    ''' Licences keyed by product number; SaveLicenses replaces this dictionary when it drops
    ''' invalid entries.
    ''' </summary>
    Friend Licences As New Dictionary(Of Integer, Licence)
    ''' <summary>
    ''' Nothing until positions are stored or loaded; Save writes a count of 0 in that case.
    ''' </summary>
    Public PalettePositions As Dictionary(Of String, PalettePosition)
    ''' <summary>
    ''' Palette documents keyed by ID; Load and a deep CopyFrom set each one's PaletteWithin to this
    ''' config.
    ''' </summary>
    Public CustomPalettes As New DatumList
    Public Enum DiscardOptions
        Ask
        Save
        Discard
    End Enum

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Creates the transformations folder and assigns the five transform tools to it by folder ID,
    ''' and lists the verbs the toolbar shows.
    ''' </summary>
    Friend Sub InitialiseAsDefaultSystem()
        Dim objFolder As ShapeFolder = New ShapeFolder("[Folder_Transformations]")
        ShapeFolders.Add(objFolder)
        Write(Config.ShapeFolderKey(w.Shapes.TransformMove), objFolder.ID)
        Write(Config.ShapeFolderKey(w.Shapes.TransformMoveVH), objFolder.ID)
        Write(Config.ShapeFolderKey(w.Shapes.TransformRotate), objFolder.ID)
        Write(Config.ShapeFolderKey(w.Shapes.TransformScale), objFolder.ID)
        Write(Config.ShapeFolderKey(w.Shapes.TransformMirror), objFolder.ID)
        For Each eVerb As frmMain.Verbs In {frmMain.Verbs.Undo, frmMain.Verbs.Redo, frmMain.Verbs.Delete, frmMain.Verbs.PagePrevious, frmMain.Verbs.PageNext, frmMain.Verbs.PageInsertAfter,
            frmMain.Verbs.ZoomIn, frmMain.Verbs.ZoomOut, frmMain.Verbs.ZoomPage, frmMain.Verbs.Open, frmMain.Verbs.Save, frmMain.Verbs.ExportPDF}
            Write(ToolbarIncludeKey(eVerb), True)
        Next
    End Sub

    ''' <summary>
    ''' Fills in members that may be Nothing after loading, so callers can use them without null
    ''' checks.
    ''' </summary>
    Friend Sub EnsureUserResources()
        If RecentFiles Is Nothing Then RecentFiles = New List(Of String)
        If ButtonStyle(0) Is Nothing Then ButtonStyle(0) = New ButtonStyle With {.ImageType = Splash.ButtonStyle.ImageTypes.Windows}
        If ButtonStyle(1) Is Nothing Then ButtonStyle(1) = New ButtonStyle With {.ImageType = Splash.ButtonStyle.ImageTypes.RoundButton}
    End Sub

#Region " Loading and saving "

    Public Overrides ReadOnly Property TypeByte As Byte
        Get
            Return FileMarkers.Config
        End Get
    End Property

    ''' <summary>
    ''' Reads sections in the order Save writes them: base data, key/value pairs until an empty key,
    ''' shape folders, palette shapes, recent files, start menu, picture and licences, then the
    ''' sections gated on reader.Version.
    ''' </summary>
    Public Overrides Sub Load(reader As DataReader)
        MyBase.Load(reader)
        Dim strKey As String = reader.ReadString
        Do Until strKey = ""
            Dim strValue As String = reader.ReadString
            ' Dictionary.Add throws on a repeated key, so a file with duplicate keys fails to
            ' load.
            Values.Add(strKey, strValue)
            strKey = reader.ReadString
        Loop

        ShapeFolders.Clear()
        For Each objShapeFolder As ShapeFolder In reader.ReadDataList(FileMarkers.ShapeFolder)
            ShapeFolders.Add(objShapeFolder)
        Next
        PaletteShapes.Clear()
        For Each Shape As Config.PaletteShape In reader.ReadDataList(FileMarkers.PaletteShape)
            PaletteShapes.Add(Shape)
        Next
        RecentFiles = reader.ReadListString
        Start = StartItem.ReadFrom(reader, Nothing)
        Picture = reader.ReadOptionalMemoryImage()
        ' LoadLicenses must run after the values are read, because for files below version 63 it
        ' takes the licence from Values.
        LoadLicenses(reader)
        If reader.Version >= 70 Then
            Dim intPalettePosition As Integer = reader.ReadInt32
            ' A count of 0 leaves PalettePositions as it was.
            If intPalettePosition > 0 Then
                PalettePositions = New Dictionary(Of String, PalettePosition)
                For intC As Integer = 0 To intPalettePosition - 1
                    strKey = reader.ReadString
                    Dim objPosition As New PalettePosition
                    objPosition.Load(reader)
                    PalettePositions.Add(strKey, objPosition)
                Next
            End If
        End If
        If reader.Version >= 72 Then
            CustomPalettes.Clear()
            ' The descending counter only counts; palettes are still added in file order.
            For intC As Integer = reader.ReadInt32 To 1 Step -1
                Dim objPalette As Document = Splash.Document.FromReader(reader)
                ' Each palette document is attached to this config and takes its description as
                ' its filename; a second palette with the same ID is logged and dropped.
                objPalette.PaletteWithin = Me
                objPalette.Filename = objPalette.PaletteDescription
                If Not CustomPalettes.ContainsKey(objPalette.ID) Then
                    CustomPalettes.Add(objPalette)
                Else
                    Misc.LogSubError("Config " & ID.ToString & " contains duplicate palette: " & objPalette.ID.ToString, False, False)
                End If
            Next
        End If
        ' From version 82 a flag says whether button styles follow; the second style is only
        ' present from version 84, and after loading its ID is set to the selection default ID.
        ' Files below 82 get the user default styles instead.
        If reader.Version >= 82 Then
            If reader.ReadBoolean() Then
                ButtonStyle(0) = reader.ReadData(FileMarkers.ButtonStyle)
                If reader.Version >= 84 Then
                    ButtonStyle(1) = reader.ReadData(FileMarkers.ButtonStyle)
                End If
                ButtonStyle(1).ID = Splash.ButtonStyle.idSelectionDefault
            End If
        Else
            Splash.ButtonStyle.EnsureConfigUserDefaultsSet(Me)
        End If
        If reader.Version >= 91 Then
            If reader.ReadBoolean Then
                ' The flag distinguishes an absent sequence, Nothing, from an empty one.
                ShapeSequence = reader.ReadListString.ToArray
            Else
                ShapeSequence = Nothing
            End If
        End If
        ' Converts the two boolean flags into Access_Method; Keyboard_User is checked second, so
        ' it wins when both are set. The old keys are then removed so they are not saved again.
        If reader.Version < 100 Then
            If ReadBooleanEx(Pointer_User) Then Write(Access_Method, AccessMethods.Pointer)
            If ReadBooleanEx(Keyboard_User) Then Write(Access_Method, AccessMethods.Keyboard)
            RemoveValue(Pointer_User)
            RemoveValue(Keyboard_User)
        End If
        ' For files below version 72, start items for deprecated activities are removed and
        ' StartRoot.EnsureNewActivities then adds items for the config's NominalAge.
        If reader.Version < 72 AndAlso Start IsNot Nothing Then Start.Items.RemoveAll(Function(X As StartItem) TypeOf X Is StartActivity AndAlso Activities.DeprecatedActivities.Contains(DirectCast(X, StartActivity).ActivityID))
        If reader.Version < 72 AndAlso Start IsNot Nothing Then StartRoot.EnsureNewActivities(NominalAge, Start)
    End Sub
    ''' <summary>
    ''' Field order must mirror Load; any new section has to be gated on writer.Version in both
    ''' methods.
    ''' </summary>
    Public Overrides Sub Save(writer As DataWriter)
        MyBase.Save(writer)
        For Each strKey As String In Values.Keys
            writer.Write(strKey)
            writer.Write(Values(strKey))
        Next
        ' Terminates the key list, which is why every Write overload ignores empty keys.
        writer.Write("")
        writer.Write(ShapeFolders)
        writer.Write(PaletteShapes)
        writer.Write(RecentFiles)
        ' A single zero byte stands for no start menu.
        If Start Is Nothing Then
            writer.WriteByte(0)
        Else
            Start.Save(writer)
        End If
        writer.WriteOptionalMemoryImage(Picture)
        SaveLicenses(writer)
        If writer.Version >= 70 Then
            If PalettePositions Is Nothing Then
                writer.Write(0)
            Else
                writer.Write(PalettePositions.Count)
                For Each strKey As String In PalettePositions.Keys
                    writer.Write(strKey)
                    PalettePositions(strKey).Save(writer)
                Next
            End If
        End If
        If writer.Version >= 72 Then
            writer.Write(CustomPalettes.Count)
            For Each objDocument As Document In CustomPalettes.Values
                writer.Write(objDocument)
            Next
        End If
        If writer.Version >= 82 Then
            ' When the first style exists the second slot is always written too, falling back to
            ' the first style, so Load finds two styles in files from version 84.
            writer.Write(ButtonStyle(0) IsNot Nothing)
            If ButtonStyle(0) IsNot Nothing Then
                writer.Write(ButtonStyle(0))
                writer.Write(If(ButtonStyle(1), ButtonStyle(0)))
            End If
        End If
        If writer.Version >= 91 Then
            writer.Write(ShapeSequence IsNot Nothing)
            If ShapeSequence IsNot Nothing Then writer.Write(ShapeSequence)
        End If
    End Sub
    ''' <summary>
    ''' Below CopyDepth.Values only the base Datum data is copied. Values and PalettePositions get
    ''' fresh entries, while the shape folder, palette shape and licence objects are shared with
    ''' objOther; RecentFiles and Start are left as they were.
    ''' </summary>
    Public Overrides Sub CopyFrom(objOther As Datum, eDepth As Datum.CopyDepth, mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        If eDepth < CopyDepth.Values Then Exit Sub
        Values.Clear()
        Dim objOtherConfig As Config = DirectCast(objOther, Config)
        For Each strKey As String In objOtherConfig.Values.Keys
            Values.Add(strKey, objOtherConfig.Values(strKey))
        Next
        ShapeFolders.Clear()
        ShapeFolders.AddRange(objOtherConfig.ShapeFolders)
        PaletteShapes.Clear()
        PaletteShapes.AddRange(objOtherConfig.PaletteShapes)
        Picture = objOtherConfig.Picture
        Licences.Clear()
        For Each intLicence As Integer In objOtherConfig.Licences.Keys
            Licences.Add(intLicence, objOtherConfig.Licences(intLicence))
        Next
        If objOtherConfig.PalettePositions Is Nothing Then
            PalettePositions = Nothing
        Else
            PalettePositions = New Dictionary(Of String, PalettePosition)
            For Each strKey As String In objOtherConfig.PalettePositions.Keys
                PalettePositions.Add(strKey, objOtherConfig.PalettePositions(strKey).Clone)
            Next
        End If
        ' At Descendants depth each custom palette is cloned through mapID and re-attached to this
        ' config; at a shallower depth the same documents are shared with objOther.
        If eDepth >= CopyDepth.Descendants Then
            CustomPalettes.Clear()
            For Each objDocument As Document In objOtherConfig.CustomPalettes.Values
                Dim objCopy As Document = objDocument.Clone(mapID)
                CustomPalettes.Add(objCopy)
                objCopy.PaletteWithin = Me
            Next
        Else
            CustomPalettes.Clear()
            CustomPalettes.Add(objOtherConfig.CustomPalettes.Values)
        End If
        ' Non-default styles are copied into this config's own instance, created when missing;
        ' default or missing styles are taken by reference, possibly Nothing.
        For intC As Integer = 0 To 1
            If objOtherConfig.ButtonStyle(intC) IsNot Nothing AndAlso Not objOtherConfig.ButtonStyle(intC).IsUserDefault Then
                If ButtonStyle(intC) Is Nothing Then ButtonStyle(intC) = New ButtonStyle
                ButtonStyle(intC).CopyFrom(objOtherConfig.ButtonStyle(intC), eDepth, mapID)
            Else
                ButtonStyle(intC) = objOtherConfig.ButtonStyle(intC)
            End If
        Next intC
        ' The array is cloned, so later edits to one config's sequence do not reach the other.
        ShapeSequence = If(objOtherConfig.ShapeSequence Is Nothing, Nothing, DirectCast(objOtherConfig.ShapeSequence.Clone, String()))
        objOtherConfig = Nothing
    End Sub
    Public Overrides Sub UpdateReferencesObjectsCreated(objDocument As Document, reader As DataReader)
        For Each objItem As PaletteShape In PaletteShapes
            objItem.UpdateReferencesObjectsCreated(objDocument, reader)
        Next
    End Sub
    Public Overrides Sub Iterate(fn As Datum.DatumFunction)
        'Get all descendants
        MyBase.Iterate(fn)
        For Each objDatum As PaletteShape In PaletteShapes
            objDatum.Iterate(fn)
        Next
    End Sub


    ''' <summary>
    ''' Both-levels hints are reduced to the matching User level first. The hint is stored in the
    ''' shared Document.ConfigLevelHint before any data is read, and the reader is closed even when
    ''' reading throws.
    ''' </summary>
    Public Shared Function FromFile(strFile As String, eLevelHint As Config.Levels) As Config
        If eLevelHint = Levels.ActivityBoth Then eLevelHint = Levels.ActivityUser
        If eLevelHint = Levels.DocumentBoth Then eLevelHint = Levels.DocumentUser
        Dim reader As New DataReader(strFile, FileMarkers.Undetermined)
        Try
            Splash.Document.ConfigLevelHint = eLevelHint
            Select Case reader.FileType
                Case FileMarkers.ConfigDocumentFile
                    Dim objDocument As Document = reader.ReadData(FileMarkers.Document)                   'Must be a Config derived from a Document, because otherwise PaletteProcess would not have been called, and the user activity config would not contain shapes etc
                    ' References are resolved against the document itself once it has been read in
                    ' full.
                    objDocument.UpdateReferencesObjectsCreated(objDocument, reader)
                    Return objDocument.UserSettings
                ' A bare config has no document, so one is created and linked back, giving the
                ' result the same shape as in the document case.
                Case FileMarkers.Config
                    Dim objConfig As Config = reader.ReadData(FileMarkers.Config)
                    objConfig.Document = New Document(True)
                    objConfig.Document.UserSettings = objConfig
                    Return objConfig
                Case Else
                    Throw New IOException("Invalid file: file type must be Config or ConfigDocumentFile")
            End Select
        Finally
            reader.Close()
        End Try
    End Function
    Private Shared SaveFailureReported As Boolean = False
    ''' <summary>
    ''' Serialises into memory first and writes the file in one call, so an exception during
    ''' serialisation leaves any existing file untouched. Outside debug builds errors are caught,
    ''' and the message box appears only for the first failure across all configs because
    ''' SaveFailureReported is shared.
    ''' </summary>
    Public Sub SaveTo(strFile As String)
        Try
            If Document Is Nothing Then Document = New Document(True) With {.UserSettings = Me}
            Using objStream As New MemoryStream(10000)
                Using objWriter As New DataWriter(objStream, FileMarkers.ConfigDocumentFile, -1, Nothing)
                    objWriter.Write(Document)
                End Using
                IO.File.WriteAllBytes(strFile, objStream.ToArray)
            End Using
        Catch ex As Exception When Not Misc.AM.IsDebug
            If Not SaveFailureReported Then MsgBox(Strings.Item("Config_Save_Failed", False) & "  " & ex.Message)
            SaveFailureReported = True
        End Try
    End Sub

    ''' <summary>
    ''' One-directional: every key held here must exist in objOther with the same text, but keys
    ''' present only in objOther are not checked. Palette shapes must match in count and in order.
    ''' </summary>
    Public Overrides Function IdenticalTo(objOther As Datum) As Boolean
        Dim objOtherConfig As Config = DirectCast(objOther, Config)
        'Check every value in the standard, and see if it is the same in the other
        For Each strKey As String In Values.Keys
            If Not objOtherConfig.Values.ContainsKey(strKey) Then Return False
            If Values(strKey) <> objOtherConfig.Values(strKey) Then Return False
        Next
        If PaletteShapes.Count <> objOtherConfig.PaletteShapes.Count Then Return False
        For intC As Integer = 0 To PaletteShapes.Count - 1
            If Not PaletteShapes(intC).IdenticalTo(objOtherConfig.PaletteShapes(intC)) Then Return False
        Next
        objOtherConfig = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Moves an existing entry to the end instead of duplicating it, then trims the oldest entries
    ''' from the front; with ten files stored, adding an eleventh removes index 0.
    ''' </summary>
    Public Sub RememberFile(strFile As String)
        If strFile = "" Then Exit Sub
        If RecentFiles.Contains(strFile) Then RecentFiles.RemoveAt(RecentFiles.IndexOf(strFile))
        RecentFiles.Add(strFile)
        While RecentFiles.Count > MAXIMUMRECENTFILES
            RecentFiles.RemoveAt(0)
        End While
    End Sub
#End Region

#Region " Delta configuration "
    ''' <summary>
    ''' Builds a config holding only what must change to turn objFrom into this config. Changed or
    ''' new keys carry their new value, except Access_Method, Delta_Applied and keys starting
    ''' "Open_Folder"; keys present only in objFrom carry the empty string, which ApplySingleDelta
    ''' reads as removal.
    ''' </summary>
    Public Function CalculateDelta(objFrom As Config) As Config
        Dim objDelta As New Config
        For Each strKey As String In Values.Keys
            If Not objFrom.Values.ContainsKey(strKey) OrElse objFrom.Values(strKey) <> Values(strKey) Then
                If strKey = Access_Method Then Continue For 'This should be in UserMain, and shouldn't change anyway
                If strKey = Delta_Applied Then Continue For
                If strKey.StartsWith("Open_Folder") Then Continue For 'These are for the current machine only
                objDelta.Values.Add(strKey, Values(strKey))
            End If
        Next strKey
        For Each strKey As String In objFrom.Values.Keys
            ' Because of this marker, an empty string in a delta always means delete, never a
            ' stored empty value.
            If Not Values.ContainsKey(strKey) And strKey <> Delta_Applied Then objDelta.Values.Add(strKey, "")
        Next
        Try
            ' The shared flag is set only for the comparisons in this loop, and Finally resets it
            ' even when one of them throws.
            Datum.IdenticalForPaletteDelta = True
            For Each pr As KeyValuePair(Of Guid, Datum) In CustomPalettes
                If Not objFrom.CustomPalettes.ContainsKey(pr.Key) OrElse Not pr.Value.IdenticalTo(objFrom.CustomPalettes(pr.Key)) Then
                    objDelta.CustomPalettes.Add(pr.Key, pr.Value)
                End If
            Next
        Finally
            Datum.IdenticalForPaletteDelta = False
        End Try
        Return objDelta
    End Function

    ''' <summary>
    ''' Groups a before and after config with their computed changes; IsEmpty is true when Changes
    ''' holds no values and no custom palettes.
    ''' </summary>
    Friend Structure Delta
        Public Before As Config
        Public After As Config
        Public Changes As Config
        Public ID As String
        Public Name As String

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Changes.Values.Count = 0 AndAlso Changes.CustomPalettes.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' A delta file is a sequence of ID, name and config records ended by an empty ID; the name
        ''' is read only to move the reader on. A repeated ID makes Dictionary.Add throw.
        ''' </summary>
        Friend Shared Function LoadDeltas(strFile As String) As Dictionary(Of String, Config)
            Dim reader As New DataReader(strFile, FileMarkers.DeltaFile)
            Dim objDeltas As New Dictionary(Of String, Config)
            Dim strID As String = reader.ReadString
            Do Until strID = ""
                Dim strName As String = reader.ReadString
                Dim objDelta As Config = reader.ReadData(FileMarkers.Config)
                objDeltas.Add(strID, objDelta)
                strID = reader.ReadString
            Loop
            reader.Close()
            Return objDeltas
        End Function

        ''' <summary>
        ''' Pairs a delta file with its version so the list can be sorted by version.
        ''' </summary>
        Private Structure Update
            Implements IComparable(Of Update)
            Public Version As Single
            Public File As String
            Public Sub New(sngVersion As Single, strFile As String)
                Version = sngVersion
                File = strFile
            End Sub
            Public Function CompareTo(other As Update) As Integer Implements IComparable(Of Update).CompareTo
                Return Version.CompareTo(other.Version)
            End Function
        End Structure

        ''' <summary>
        ''' All activities are loaded first because Config.Standard throws for activity GUIDs
        ''' otherwise. File names are versions, optionally prefixed by a two-letter language code
        ''' and "-"; prefixed files for another language are skipped, and unparsable names are
        ''' logged and skipped.
        ''' </summary>
        Friend Shared Sub ApplyDeltas(strFolder As String)
            Activities.EnsureAllActivitiesLoaded()
            Dim arlFiles As New List(Of Update)
            For Each strFile As String In IO.Directory.GetFiles(strFolder)
                Dim strPiece As String = IO.Path.GetFileNameWithoutExtension(strFile)
                If strPiece.Length > 3 AndAlso strPiece(2) = "-" Then
                    If strPiece.Substring(0, 2) <> Server.Language2 Then Continue For
                    strPiece = strPiece.Substring(3)
                End If
                Try
                    Dim sngVersion As Single = SoftwareVersion.VersionNumberFromString(strPiece)
                    arlFiles.Add(New Update(sngVersion, strFile))
                Catch ex As Exception
                    Misc.LogSubError("Could not parse delta file: " & strPiece, False, False)
                End Try
            Next
            ' CompareTo orders by version, so files apply oldest first.
            arlFiles.Sort()
            ' Delta_Applied reads as 0 when absent, so every file applies. With Delta_Applied at
            ' 204 and files 202.7, 204 and 212.1, only 212.1 is applied, since 204 is not greater
            ' than 204.
            Dim sngVer As Single = Config.SystemConfig.ReadSingle(Delta_Applied)
            For Each objUpdate As Update In arlFiles
                If objUpdate.Version > sngVer Then
                    ApplyDeltaFile(objUpdate.File, objUpdate.Version)
                    Misc.AM.LogPermanent.WriteLine("Applied delta file: " & IO.Path.GetFileName(objUpdate.File))
                End If
            Next
            ' Stores the running software version, not the highest file applied, so any file
            ' numbered at or below that version is skipped on later runs.
            Config.SystemConfig.Write(Delta_Applied, SoftwareVersion.Version)
        End Sub
        ''' <summary>
        ''' Each ID in the file is resolved to target configs: "User_" IDs go to every user config
        ''' whose NominalAge matches the named age, other IDs go through Config.Standard, which
        ''' gives no target for the names it maps to Nothing. Errors are logged so later files in
        ''' ApplyDeltas still run.
        ''' </summary>
        Private Shared Sub ApplyDeltaFile(strFile As String, sngVersion As Single)
            Try
                Dim objDeltas As Dictionary(Of String, Config) = LoadDeltas(strFile)
                For Each strID As String In objDeltas.Keys
                    Dim lstTargets As New List(Of Config)
                    If strID.StartsWith("User_") Then
                        Dim eAge As LicenceBlock.Products = -1
                        Select Case strID
                            Case "User_Infant" : eAge = LicenceBlock.Products.SplashInfant
                            Case "User_Junior" : eAge = LicenceBlock.Products.SplashJunior
                            Case "User_Senior" : eAge = LicenceBlock.Products.SplashSenior
                            Case Else : Misc.AM.LogPermanent.WriteLine("ApplyDeltaFile: unexpected user age in update ID: " & strID)
                        End Select
                        For Each objTarget As Config In Misc.AM.Userconfigs
                            If objTarget.NominalAge = eAge Then lstTargets.Add(objTarget)
                        Next
                    Else
                        Dim objTarget As Config = Config.Standard(strID)
                        If objTarget IsNot Nothing Then lstTargets.Add(objTarget)
                    End If
                    ApplySingleDelta(objDeltas(strID), lstTargets)
                Next
                ' After the file's deltas, three specific versions also run one-off steps on
                ' particular user configs and activities.
                If sngVersion = 202.7F Then
                    For Each objJunior As Config In Misc.AM.Userconfigs.Where(Function(X) X.NominalAge = LicenceBlock.Products.SplashJunior)
                        Try
                            Misc.AM.LogPermanent.WriteLine("Checking for addition of simple equations to junior in config" & objJunior.ID.ToString)
                            ' The activity is added only if no start item already refers to it, so
                            ' a second run adds nothing.
                            If Not objJunior.Start.Items.OfType(Of StartActivity).Any(Function(X) X.ActivityID.Equals(Activities.SimpleEquationsID)) Then
                                objJunior.Start.Items.Add(New StartActivity(Activities.SimpleEquationsID, objJunior.Start))
                                Misc.AM.LogPermanent.WriteLine("Added simple equations")
                            End If
                        Catch ex As Exception
                            Misc.AM.LogPermanent.WriteLine("Failed to add simple equations to " & Path.GetFileNameWithoutExtension(strFile) & ": " & ex.Message)
                        End Try
                    Next
                ElseIf sngVersion = 204 Then
                    Dim objSenior As Document = ActivityConfig(Activities.SeniorNumbersID)
                    If objSenior IsNot Nothing Then objSenior.Name = Strings.Item("Activity_Numbers_Senior_Display", False)
                ElseIf sngVersion = 212.1F Then
                    Dim objSeniorPainting As Document = ActivityConfig(Activities.SeniorGeometricID)
                    If objSeniorPainting IsNot Nothing Then
                        objSeniorPainting.InitialFillStyle.Colour = Color.Transparent
                        Misc.AM.SaveAllActivityConfigs()
                    End If
                End If
            Catch ex As Exception
                Misc.LogSubError(ex, False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' An empty value removes the key and any other is written as text through Write; each
        ''' custom palette in the delta replaces or adds the palette with the same ID, the same
        ''' object being placed in every target config.
        ''' </summary>
        Friend Shared Sub ApplySingleDelta(objDelta As Config, colConfigs As List(Of Config))
            For Each objConfig As Config In colConfigs
                For Each strKey As String In objDelta.Values.Keys
                    If objDelta.Values(strKey) = "" Then
                        objConfig.RemoveValue(strKey)
                    Else
                        objConfig.Write(strKey, objDelta.Values(strKey))
                    End If
                Next strKey
                For Each pr As KeyValuePair(Of Guid, Datum) In objDelta.CustomPalettes
                    'This part of the algorithm doesn't need to check for deleted palettes, because this has already been done when the palettes were applied to the activities
                    Misc.AM.LogPermanent.WriteLine("Applied palette in config delta: " & pr.Key.ToString & " to " & objConfig.ID.ToString)
                    objConfig.CustomPalettes(pr.Key) = pr.Value
                Next
            Next
        End Sub
    End Structure

#End Region

#Region " Licences "

    ''' <summary>
    ''' Clears existing licences first; empty licence texts are logged and skipped rather than
    ''' stored.
    ''' </summary>
    Private Sub LoadLicenses(reader As DataReader)
        Licences.Clear()
        If reader.Version < 63 Then
            'Load old licence and remove from config values
            If Values.ContainsKey(Licence_Old) Then
                Licences.Add(0, New Licence(Values(Licence_Old), False))
                Values.Remove(Licence_Old)
            End If
        Else
            'Load licences
            Dim intCount As Integer = reader.ReadInt32
            For intC As Integer = 0 To intCount - 1
                Dim intProduct As Integer = reader.ReadInt32
                Dim strText As String = reader.ReadString
                If strText = "" Then
                    Misc.AM.Log.WriteLine("Null licence for " & intProduct.ToString)
                Else
                    Licences(intProduct) = New Licence(strText, False)
                    Misc.AM.Log.WriteLine("Licence (" & intProduct.ToString & ") = " & Licences(intProduct).Name)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Invalid or expired licences are dropped both from the file and from this config's Licences.
    ''' Versions below 63 are refused because licences there lived in Values.
    ''' </summary>
    Private Sub SaveLicenses(writer As DataWriter)
        If writer.Version < 63 Then Throw New InvalidOperationException("Config cannot save binary versions less than 63")
        Dim newLicences As New Dictionary(Of Integer, Licence)
        For Each intProduct As Integer In Licences.Keys
            If Licences(intProduct).Valid Then
                newLicences.Add(intProduct, Licences(intProduct))
            Else
                Misc.AM.LogPermanent.WriteLine("Discarding invalid/expired licence: " & Licences(intProduct).Name)
            End If
        Next
        Licences = newLicences
        writer.Write(Licences.Count)
        For Each intProduct As Integer In Licences.Keys
            Dim strText As String = ""
            Try
                strText = Licences(intProduct).GetText(True)
                writer.Write(intProduct)
                writer.Write(strText)
            Catch ex As Exception
                Misc.AM.LogPermanent.WriteLine("Failed to write one licence in config (GetText failed): " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Chooses the application's NominalProduct and Licence.CurrentApplication from this config's
    ''' licences. A preferred age with a licence wins outright; otherwise product 0 is taken first,
    ''' then product 4, then each age licence that is superior or equal, then a scan of further
    ''' product codes, and with nothing found a null SplashCombined licence is used.
    ''' </summary>
    Friend Sub SetAgeAndLicence(Optional ePreferredAge As LicenceBlock.Products = -1)
        'If there is no licence in the config, look for a licence.txt (created for beta testing)
        Try
            Dim strLicence As String = IO.Path.Combine(Misc.AM.EXEFolder, "licence.txt")
            Misc.AM.Log.WriteLine("Prog files licence exists: " & IO.File.Exists(strLicence).ToString & " @ " & strLicence)
            ' The licence.txt beside the executable is used only when the config has no licences
            ' at all, and only if valid; read failures are logged and ignored.
            If Not Licences.Any AndAlso IO.File.Exists(strLicence) Then
                Dim strText As String = IO.File.ReadAllText(strLicence)
                Misc.AM.LogPermanent.WriteLine("Using licence from prog files")
                Dim objLicence As New Licence(strText.Trim, False)
                If objLicence.Valid Then Licences.Add(objLicence.Data.Product, objLicence)
            End If
        Catch ex As Exception
            Misc.AM.LogPermanent.WriteLine("Failed loading licence.txt: " & ex.Message)
        End Try

        If ePreferredAge >= 0 AndAlso Licence.HasLicence(ePreferredAge, LicenceBlock.FeatureFlags.None) Then
            Misc.AM.NominalProduct = ePreferredAge
            Licence.CurrentApplication = Licences(ePreferredAge)
        Else
            Misc.AM.NominalProduct = LicenceBlock.Products.SplashCombined
            ' Even without a matching licence, a preferred age sets NominalProduct before the
            ' search below may override it.
            If ePreferredAge >= 0 Then Misc.AM.NominalProduct = ePreferredAge
            Dim objBest As Licence = Nothing
            If Licences.ContainsKey(0) Then
                objBest = Licences(0)                                       'Priority goes to an SNA licence, then SEN
            ElseIf Licences.ContainsKey(4) Then
                objBest = Licences(4) : Misc.AM.NominalProduct = LicenceBlock.Products.SplashInfantJunior 'If there is no partial licence, but there is an all-3 licence, display infant activities
            End If
            ' Product 4 is visited again in this loop, so an age licence superior or equal to it
            ' replaces it.
            For age As LicenceBlock.Products = LicenceBlock.Products.SplashInfant To 4
                If Licences.ContainsKey(age) Then
                    If objBest Is Nothing OrElse Licences(age).Data.SuperiorToOrEqual(objBest.Data, True) Then Misc.AM.NominalProduct = age : objBest = Licences(age)
                End If
            Next age
            If objBest Is Nothing Then
                ' Runs over the whole range, so when several codes are present the highest one
                ' found wins.
                For intC As Integer = 8448 To 9216
                    Dim eFirst As LicenceBlock.Products = CType(intC, LicenceBlock.Products)
                    If Licences.ContainsKey(eFirst) Then
                        Misc.AM.NominalProduct = eFirst
                        objBest = Licences(eFirst)
                    End If
                Next
            End If
            If objBest IsNot Nothing Then
                Licence.CurrentApplication = objBest
            Else
                Licence.CurrentApplication = Licence.CreateNull(LicenceBlock.Products.SplashCombined)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the licence under its product, replacing any previous one, then removes age licences
    ''' from SplashInfant to 3 that the new product contains and that it is superior or equal to.
    ''' </summary>
    Friend Sub SetLicence(objLicence As Licence)
        Licences(objLicence.Data.Product) = objLicence
        For eExisting As LicenceBlock.Products = LicenceBlock.Products.SplashInfant To 3
            If LicenceBlock.AgeContains(objLicence.Data.Product, eExisting) AndAlso Licences.ContainsKey(eExisting) AndAlso objLicence.Data.SuperiorToOrEqual(Licences(eExisting).Data, False) Then
                Licences.Remove(eExisting)
            End If
        Next
    End Sub
    Friend Sub RemoveLicence(objLicence As Licence)
        Try
            Licences.Remove(objLicence.Data.Product)
        Catch ex As Exception
            Misc.LogSubError("Failed to remove licence: " & ex.Message, True, False)
        End Try
    End Sub

#End Region

#Region " Palette positions "

    ''' <summary>
    ''' Only palettes the current config shows have their position recorded; positions for hidden
    ''' palettes stay as stored. IDs no longer in Palette.List are collected first and removed
    ''' afterwards, since a dictionary cannot be changed while its keys are enumerated.
    ''' </summary>
    Public Sub StorePalettePositions()
        'Remember palette positions for system palettes so they will be consistent across activities
        If PalettePositions Is Nothing Then PalettePositions = New Dictionary(Of String, PalettePosition)
        For Each objPalette As Palette In Palette.List.Values
            If Misc.AM.CurrentConfig.ShowPalette(objPalette) Then
                If Not PalettePositions.ContainsKey(objPalette.ID) Then
                    PalettePositions.Add(objPalette.ID, objPalette.Position.Clone)
                Else
                    PalettePositions(objPalette.ID).CopyFrom(objPalette.Position)
                End If
            End If
        Next
        'Remove any palettes that are already removed
        Dim lstRemove As New List(Of String)
        For Each strID As String In PalettePositions.Keys
            If Not Palette.List.ContainsKey(strID) Then lstRemove.Add(strID)
        Next
        For Each strID As String In lstRemove
            PalettePositions.Remove(strID)
        Next
    End Sub
    ''' <summary>
    ''' Stored positions for palettes that no longer exist are ignored.
    ''' </summary>
    Public Sub RestorePalettePositions()
        If PalettePositions IsNot Nothing Then
            For Each strID As String In PalettePositions.Keys
                If Palette.List.ContainsKey(strID) Then
                    Palette.List(strID).Position.CopyFrom(PalettePositions(strID))
                End If
            Next
        End If
    End Sub

#End Region

#Region " Starup menu and start item "

    Public Enum StartTypes
        ChooseUser = 0
        UserMenu = 1
        Document = 2
    End Enum
    ''' <summary>
    ''' The Save_To value picks one: Nothing or unrecognised text gives Windows, a "Folder:" prefix
    ''' gives AutoFolder and a "Menu:" prefix gives AutoMenu.
    ''' </summary>
    Public Enum SaveOptions
        Windows = 0
        AutoFolder = 1
        AutoMenu = 2
    End Enum
    Public ReadOnly Property SaveOption As SaveOptions
        Get
            Select Case ReadString(Save_To)
                Case Nothing : Return SaveOptions.Windows
                Case Else
                    If ReadString(Save_To).StartsWith("Folder:") Then Return SaveOptions.AutoFolder
                    If ReadString(Save_To).StartsWith("Menu:") Then Return SaveOptions.AutoMenu
                    Return SaveOptions.Windows
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Text after the first colon of Save_To: "Menu:Maths\Shapes" gives "Maths\Shapes", and a value
    ''' without a colon or an absent key gives "".
    ''' </summary>
    Public ReadOnly Property SaveAutoPath As String
        Get
            Dim strValue As String = ReadString(Save_To)
            If strValue Is Nothing OrElse Not strValue.Contains(":") Then Return ""
            Return strValue.Substring(strValue.IndexOf(":") + 1)
        End Get
    End Property

    ''' <summary>
    ''' Walks Start by path: the first segment is skipped as the root and each later segment must
    ''' equal the Text of a child of the current page, so "Root\Maths\Shapes" finds child "Maths" of
    ''' Start, then its child "Shapes". An empty path or missing Start returns Start itself; an
    ''' unknown segment, a path continuing below a non-page item, or a non-page result with
    ''' bolMustBePage set is logged and gives Nothing.
    ''' </summary>
    Public Function FindStartItemFromPath(strPath As String, Optional bolMustBePage As Boolean = False) As StartItem
        Dim objItem As StartItem = Start
        If strPath = "" OrElse objItem Is Nothing Then Return objItem
        Dim strParts() As String = strPath.Split(Path.DirectorySeparatorChar)
        Try
            For intC As Integer = 1 To strParts.Length - 1
                Dim objPage As StartPage = TryCast(objItem, StartPage)
                If objPage Is Nothing Then Throw New Exception("Path continues within a document")
                Dim objChild As StartItem = (From X As StartItem In objPage.Items Where X.Text.Replace(Path.DirectorySeparatorChar, "\"c) = strParts(intC)).FirstOrDefault
                If objChild Is Nothing Then
                    Misc.LogSubError("Cannot find '" & strParts(intC) & "' within path '" & strPath & "'", False, False)
                    Return Nothing
                Else
                    objItem = objChild
                End If
            Next
            If bolMustBePage AndAlso Not TypeOf objItem Is StartPage Then
                Misc.LogSubError("Specified start menu path '" & strPath & "' is not a page", False, False)
                Return Nothing
            End If
            Return objItem
        Catch ex As Exception
            Misc.LogSubError(ex, False, False, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saved and loaded from format version 91 behind a presence flag; CopyFrom clones the array.
    ''' </summary>
    Public ShapeSequence() As String

#End Region

#Region " Actions "

    ''' <summary>
    ''' A user action as a Parameters value plus text, serialised as "number=text" by ToString and
    ''' parsed back by New(String). Tool numbers from 1024 stand for palette shapes and are
    ''' converted to Action_PaletteShape holding the shape's ID.
    ''' </summary>
    Public Structure Action
        Public Change As Parameters
        Public TextValue As String
        Public Const CUSTOMVALUE As String = "-CUSTOM-"

        Public Sub New(eParameter As Parameters, intValue As Integer)
            Me.Change = eParameter
            TextValue = intValue.ToString
            ' GetPrompt treats numbers from 1024 up to 1024 plus the palette shape count as
            ' palette shapes, so this constructor stores the shape's GUID instead of the number.
            If Me.Change = Parameters.Tool AndAlso intValue >= 1024 Then
                Me.Change = Parameters.Action_PaletteShape
                TextValue = Misc.AM.CurrentConfig.GetPaletteShape(CType(intValue, w.Shapes)).ID.ToString
            End If
        End Sub
        Public Sub New(eParameter As Parameters, strValue As String)
            Me.Change = eParameter
            TextValue = strValue
        End Sub
        ''' <summary>
        ''' Split is limited to two parts so the text may itself contain "=": "5=a=b" gives Change 5
        ''' and TextValue "a=b". Text without "=" gives Parameters.Undefined with TextValue left
        ''' Nothing.
        ''' </summary>
        Public Sub New(strConfig As String)
            If Not strConfig.Contains("=") Then Change = Parameters.Undefined : Exit Sub
            Dim strParts() As String = Split(strConfig, "=", 2)
            ' Val reads the leading number and gives 0 for non-numeric text.
            Me.Change = Val(strParts(0))
            TextValue = strParts(1)
        End Sub
        Public Sub New(eVerb As frmMain.Verbs)
            Change = Parameters.Action_Verb
            TextValue = eVerb.ToString
        End Sub
        Public Sub New(eShape As w.Shapes, Optional bolTransient As Boolean = False)
            If eShape >= 1024 Then
                Change = Parameters.Action_PaletteShape
                TextValue = Misc.AM.CurrentConfig.GetPaletteShape(eShape).ID.ToString
            Else
                Change = Parameters.Tool
                TextValue = CInt(eShape).ToString
            End If
        End Sub
        Public Sub New(objFolder As ShapeFolder)
            Change = Parameters.ToolFolder
            TextValue = objFolder.ID.ToString
        End Sub
        Public Sub New(objShape As PaletteShape)
            If objShape Is Nothing Then Misc.LogSubError("Constructing Action from null PaletteShape", False, False) : Change = Parameters.None : Exit Sub
            Change = Parameters.Action_PaletteShape
            TextValue = objShape.ID.ToString
        End Sub
        Public Sub New(chType As Char)
            Change = Parameters.Action_Character
            TextValue = chType
        End Sub

        ''' <summary>
        ''' Encodes "rows/columns/bracket", so ForMatrix(2, 3, "["c) gives "2/3/[", which
        ''' MatrixValues parses back.
        ''' </summary>
        Public Shared Function ForMatrix(intRows As Integer, intColumns As Integer, chBracket As Char) As Action
            Return New Action(Parameters.Action_Matrix, intRows.ToString & "/" & intColumns.ToString & "/" & chBracket)
        End Function

        Public Overrides Function [ToString]() As String
            Return (CInt(Me.Change).ToString & "=" & TextValue)
        End Function

        Public ReadOnly Property IsEmpty As Boolean
            <DebuggerStepThrough>
            Get
                Return Me.Change = Parameters.None
            End Get
        End Property
        ''' <summary>
        ''' True for Change values 1 to 19, 100 to 149 and Action_NumberGridAutoMove.
        ''' </summary>
        Public ReadOnly Property IsParamSelectable As Boolean
            Get
                Select Case Me.Change
                    Case 1 To 19 : Return True
                    Case Parameters.Action_NumberGridAutoMove : Return True
                    Case 100 To 149 : Return True
                    Case Else : Return False
                End Select
            End Get
        End Property
        ''' <summary>
        ''' CUSTOMVALUE marks an action whose value is chosen later; CreateSampleImage shows a grey
        ''' question mark for it.
        ''' </summary>
        Public ReadOnly Property CustomRequiresParameter As Boolean
            Get
                Return TextValue = CUSTOMVALUE
            End Get
        End Property

        <DebuggerStepThrough>
        Public Function DescriptionWithoutAccelerator(Optional bolForSpeech As Boolean = False) As String
            Return DescriptionWithAccelerator(bolForSpeech).Replace("&", "")
        End Function
        ''' <summary>
        ''' Builds the display or spoken text for each kind of action; with bolForSpeech, key,
        ''' character and text actions return only their value, without the generic prefix.
        ''' </summary>
        Public Function DescriptionWithAccelerator(Optional bolForSpeech As Boolean = False) As String
            Select Case Me.Change
                Case Parameters.None
                    Return Strings.Item("Config_KeyNone", False)
                Case Parameters.Action_Verb
                    Return Strings.Item("Verb_" & TextValue, False)
                Case Parameters.Action_Palette
                    ' A numeric value names a built-in palette purpose; anything else is a custom
                    ' palette.
                    If IsNumeric(TextValue) Then
                        Return Strings.Item("Config_SwitchToPalette", False) & " (" & New Palette.Purpose(CInt(TextValue)).Name & ")"
                    Else
                        Return Strings.Item("Config_SwitchToPalette", False) & " (" & Palette.Purpose.Custom.Name & ")"
                    End If
                Case Parameters.Action_PaletteShape
                    Dim objShape As Config.PaletteShape = Misc.AM.CurrentConfig.FindPaletteShape(ValueAsGuid)
                    If objShape Is Nothing Then Return Strings.Item("Shape_Missing_Custom", False)
                    Return Strings.Translate(objShape.Name)
                Case Parameters.Action_Palette_Button
                    ' Button values 1 to 3 map to named strings; other values are returned as raw
                    ' text.
                    Select Case Val(TextValue)
                        Case 1 : Return Strings.Item("Config_Keys_Palette_Refine", False)
                        Case 2 : Return Strings.Item("Config_Keys_Palette_Transparent", False)
                        Case 3 : Return Strings.Item("Config_Keys_Palette_Rainbow", False)
                        Case Else : Return TextValue
                    End Select
                Case Parameters.Action_Snap
                    Return Strings.Item("Action_Snap_" & CType(Me.ValueAsInteger, w.SnapModes).ToString, False)
                Case Parameters.Action_NumberGridAutoMove
                    Return Strings.Item("Action_NumberGridAutoMove_" & CType(TextValue, NumberGrid.AutoMoves).ToString, False)
                Case Parameters.Tool
                    Dim eShape As w.Shapes = Me.ValueAsInteger
                    Return Strings.Item("Shape_" & eShape.ToString, False)
                Case Parameters.ToolFolder
                    Return Strings.Item("Config_Keys_Select_Folder", False).Replace("%0", Strings.Translate(Misc.AM.GetShapeFolder(ValueAsGuid).Name))
                Case Parameters.Action_Key
                    If Me.ValueAsInteger = 0 Then Return Strings.Item("Action_SimulateKey", False)
                    If bolForSpeech Then
                        Return ParameterSupport.KeyDescription(CType(Me.ValueAsInteger, Keys))
                    Else
                        Return Strings.Item("Action_SimulateKey", False) & " (" & ParameterSupport.KeyDescription(CType(Me.ValueAsInteger, Keys)) & ")"
                    End If
                Case Parameters.Action_Character
                    If Me.ValueAsInteger = 0 Then Return Strings.Item("Action_TypeCharacter", False)
                    If bolForSpeech Then
                        Return TextValue
                    Else
                        Return Strings.Item("Action_TypeCharacter", False) & " (" & TextValue & ")"
                    End If
                Case Parameters.Action_Text
                    If Me.ValueAsInteger = 0 Then Return Strings.Item("Action_TypeText", False)
                    If bolForSpeech Then
                        Return TextValue
                    Else
                        Return Strings.Item("Action_TypeText", False) & " (" & TextValue & ")"
                    End If
                Case Parameters.Toggle_First
                    Return Strings.Item("Action_Toggle_NumberGridLineTop", False)
                ' Builds the string key from the enum name of Change, so each value in this range
                ' needs an enum member and a matching string.
                Case 101 To 149
                    Return Strings.Item("Action_" & Me.Change.ToString, False)
                Case Parameters.Action_Symbol, Parameters.Action_Glyph, Parameters.Action_TimesItalic
                    Misc.Jabberwocky()
                    Return Strings.Item("Action_TypeSymbol", False)
                Case Parameters.Action_Matrix
                    Dim intRows As Integer, intColumns As Integer, chBracket As Char
                    MatrixValues(intRows, intColumns, chBracket)
                    Dim strBracket As String = "?"
                    Select Case chBracket
                        Case "("c : strBracket = Strings.Item("Action_Matrix_Brackets", False)
                        Case "["c : strBracket = Strings.Item("Action_Matrix_SquareBrackets", False)
                        Case "{"c : strBracket = Strings.Item("Action_Matrix_CurlyBrackets", False)
                    End Select
                    ' %0, %1 and %2 in the template take the rows, the columns and the bracket
                    ' name; an unrecognised bracket shows "?".
                    Return Strings.Item("Action_Matrix", False).Replace("%0", CStr(intRows)).Replace("%1", CStr(intColumns)).Replace("%2", strBracket)
                Case Else
                    Return ParameterSupport.GetParameterTypeName(Me.Change) & "=" & ParameterSupport.GetParameterValueName(Me.Change, CInt(Val(TextValue)))
            End Select
        End Function
        ''' <summary>
        ''' A resource image from GetSampleImageResourceID wins; otherwise some kinds draw their own
        ''' image and the rest return Nothing. Palette shapes use the 48 or 64 thumbnail for those
        ''' sizes and the 32 thumbnail for any other size.
        ''' </summary>
        Public Function CreateSampleImage(Optional intSize As Integer = 32) As Bitmap
            Dim strID As String = GetSampleImageResourceID(intSize)
            If strID IsNot Nothing Then Return GUIUtilities.VariableSizeImage(strID, "", intSize)
            Select Case Me.Change
                Case Parameters.None : Return Nothing 'do nothing
                Case Parameters.Action_Verb  'Do nothing
                Case Parameters.Action_Palette  'Do nothing
                Case Parameters.Action_PaletteShape
                    Dim objShape As Config.PaletteShape = Misc.AM.CurrentConfig.FindPaletteShape(ValueAsGuid)
                    If objShape Is Nothing Then Return Nothing
                    Select Case intSize
                        Case 48 : Return objShape.Thumbnail48.GetImage
                        Case 64 : Return objShape.Thumbnail64.GetImage
                        Case Else : Return objShape.Thumbnail32.GetImage
                    End Select
                Case Parameters.Tool 'Do nothing - toolbuttons always same size
                Case Parameters.Action_Snap 'Do nothing
                Case Parameters.Action_NumberGridAutoMove 'Do nothing
                Case Parameters.ToolFolder
                    Return Misc.AM.GetShapeFolder(ValueAsGuid).CreateImage(intSize)
                Case Parameters.Action_Text
                Case Parameters.Action_TimesItalic, Parameters.Action_Glyph, Parameters.Action_Symbol, Parameters.Action_Character
                    ' Character-like actions pass the code of the first character of TextValue.
                    Return ParameterSupport.CreateParameterSampleImage(Me.Change, AscW(TextValue))
                Case Parameters.Action_Matrix
                    Return Equation.GetMatrixSampleImage(Me, intSize)
                Case Else
                    If TextValue = CUSTOMVALUE Then
                        Return My.Resources.AM.GreyQuestion_32
                    Else
                        Return ParameterSupport.CreateParameterSampleImage(Me.Change, CInt(TextValue))
                    End If
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns a resource name only for verbs, tools, snap modes, number grid moves and the
        ''' four number grid toggles; palette, palette shape and folder actions return Nothing so
        ''' that CreateSampleImage draws them itself.
        ''' </summary>
        Public Function GetSampleImageResourceID(Optional intSize As Integer = 32) As String
            Select Case Me.Change
                Case Parameters.None
                    Return Nothing
                Case Parameters.Action_Verb
                    Return GUIUtilities.VariableSizeImageResourceID("Verb", "_" & TextValue, intSize)
                Case Parameters.Action_Palette 'Do nothing
                Case Parameters.Action_PaletteShape 'Do nothing
                Case Parameters.Tool
                    Return GUIUtilities.ShapeImageResourceID(CType(CInt(TextValue), w.Shapes), intSize)
                Case Parameters.Action_Snap
                    Select Case CType(Me.ValueAsInteger, w.SnapModes)
                        Case w.SnapModes.Angle : Return "AngleSnap"
                        Case w.SnapModes.Shape : Return "ShapeSnap"
                        Case w.SnapModes.Grid : Return "GridSnap"
                        Case w.SnapModes.Off : Return "NoSnap"
                        Case Else : Return Nothing
                    End Select
                Case Parameters.Action_NumberGridAutoMove
                    Select Case CType(Me.ValueAsInteger, NumberGrid.AutoMoves)
                        Case NumberGrid.AutoMoves.Off : Return "NumberGridAutoMoveOff"
                        Case NumberGrid.AutoMoves.Left : Return "NumberGridAutoMoveLeft"
                        Case NumberGrid.AutoMoves.Right : Return "NumberGridAutoMoveRight"
                        Case Else : Return Nothing
                    End Select
                Case Parameters.Toggle_NumberGridLineBottom : Return "NumberGridBottom"
                Case Parameters.Toggle_NumberGridLineLeft : Return "NumberGridLeft"
                Case Parameters.Toggle_NumberGridLineRight : Return "NumberGridRight"
                Case Parameters.Toggle_First : Return "NumberGridTop"
                Case Parameters.ToolFolder : Return Nothing
                Case Else
                    Return Nothing
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Verbs store the verb's name and parse it back to its number; character-like actions give
        ''' the code of the first character; every other kind, text and matrix included, falls to
        ''' Val, so "12abc" gives 12 and non-numeric text 0.
        ''' </summary>
        Public ReadOnly Property ValueAsInteger As Integer
            <DebuggerStepThrough>
            Get
                Select Case Me.Change
                    Case Parameters.Action_Verb
                        Return [Enum].Parse(GetType(frmMain.Verbs), TextValue)
                    Case Parameters.Action_Symbol, Parameters.Action_Glyph, Parameters.Action_TimesItalic, Parameters.Action_Character
                        Return AscW(TextValue)
                    Case Parameters.Action_Text, Parameters.Action_Matrix
                    Case Else : Return Val(TextValue)
                End Select
                Return Val(TextValue)
            End Get
        End Property
        ''' <summary>
        ''' New Guid throws FormatException when TextValue is not a GUID, so only use this on
        ''' actions that hold an ID.
        ''' </summary>
        Public ReadOnly Property ValueAsGuid As Guid
            <DebuggerStepThrough>
            Get
                Return New Guid(TextValue)
            End Get
        End Property

        ''' <summary>
        ''' Equal when both Change and TextValue match; any object that is not an Action is unequal.
        ''' </summary>
        <DebuggerStepThrough>
        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is Action Then Return False
            Dim objOther As Action = DirectCast(obj, Action)
            Return Me.Change = objOther.Change AndAlso TextValue = objOther.TextValue
        End Function

        ''' <summary>
        ''' Throws InvalidOperationException for non-matrix actions; text built by ForMatrix always
        ''' has the three parts parsed here.
        ''' </summary>
        Public Sub MatrixValues(ByRef intRows As Integer, ByRef intColumns As Integer, ByRef chBracket As Char)
            If Me.Change <> Parameters.Action_Matrix Then Throw New InvalidOperationException
            Dim arlParts() As String = TextValue.Split("/"c)
            intRows = Integer.Parse(arlParts(0))
            intColumns = Integer.Parse(arlParts(1))
            chBracket = CChar(arlParts(2))
        End Sub

        ''' <summary>
        ''' Shared empty action with Change None and TextValue "0", for which IsEmpty is true.
        ''' </summary>
        Public Shared Empty As New Action(Parameters.None, 0)
#Region " Save and load "
        ''' <summary>
        ''' Writes Change as an Int32 and then the text, the order in which New(DataReader) reads
        ''' them back.
        ''' </summary>
        Public Sub Write(writer As DataWriter)
            writer.Write(CInt(Me.Change))
            writer.WriteBufferedString(Me.TextValue)
        End Sub
        Public Sub New(reader As DataReader)
            Me.Change = reader.ReadInt32
            Me.TextValue = reader.ReadBufferedString()
        End Sub
#End Region

        Public Sub CopyFrom(objOther As Action)
            Change = objOther.Change
            TextValue = objOther.TextValue
        End Sub

        ''' <summary>
        ''' Builds an info prompt for number grid moves and toggles, built-in and palette tools,
        ''' verbs and palette shapes; other kinds give Nothing.
        ''' </summary>
        Public Function GetPrompt() As w.Prompt

            Select Case Change
                Case Parameters.Action_NumberGridAutoMove
                    Dim strType As String = CType(ValueAsInteger, NumberGrid.AutoMoves).ToString
                    Return New w.Prompt(w.ShapeVerbs.Info, "Prompts_NumberGridAutoMove" & strType, "NumberGridAutoMove" & strType & "_64", "")
                Case Parameters.Toggle_NumberGridLineBottom : Return New w.Prompt(w.ShapeVerbs.Info, "Prompts_NumberGridLineBottom", "NumberGridBottom_64", "")
                Case Parameters.Toggle_NumberGridLineLeft : Return New w.Prompt(w.ShapeVerbs.Info, "Prompts_NumberGridLineLeft", "NumberGridLeft_64", "")
                Case Parameters.Toggle_NumberGridLineRight : Return New w.Prompt(w.ShapeVerbs.Info, "Prompts_NumberGridLineRight", "NumberGridRight_64", "")
                Case Parameters.Toggle_First : Return New w.Prompt(w.ShapeVerbs.Info, "Prompts_NumberGridLineTop", "NumberGridTop_64", "")
                Case Parameters.Tool
                    Dim eShape As w.Shapes = ValueAsInteger
                    ' Numbers at or past 1024 plus the palette shape count give Nothing without
                    ' calling GetPaletteShape.
                    If eShape < 1024 Then
                        Dim strDesc As String = "Shape_" & eShape.ToString & "_Subtext"
                        ' The subtext key is passed only if it exists in Strings, otherwise an
                        ' empty string.
                        Return New w.Prompt(w.ShapeVerbs.Info, "Shape_" & eShape.ToString, "TOOLIMG_64_" & eShape.ToString.ToUpper,
                                            If(Strings.Exists(strDesc), strDesc, ""))
                    ElseIf eShape >= (1024 + Misc.AM.CurrentConfig.PaletteShapes().Count) Then
                        Return Nothing
                    Else
                        Dim objShape As PaletteShape = Misc.AM.CurrentConfig.GetPaletteShape(eShape)
                        Return New w.Prompt(w.ShapeVerbs.Info, Strings.Translate(objShape.Name), objShape.Thumbnail64.GetImage, "")
                    End If
                Case Parameters.Action_Verb
                    Dim eVerb As frmMain.Verbs = Me.ValueAsInteger
                    ' Verbs numbered 1107 to 1114 share the Verb_Prompt_Jump description; other
                    ' verbs get a prompt only when their own Verb_Prompt_ string exists.
                    If eVerb >= 1107 AndAlso eVerb <= 1114 Then
                        Return New w.Prompt(w.ShapeVerbs.Info, "Verb_" & TextValue, "Verb_" & TextValue, "Verb_Prompt_Jump")
                    Else
                        Dim strDesc As String = "Verb_Prompt_" & TextValue
                        If Not Strings.Exists(strDesc) Then
                            Return Nothing
                        Else
                            Return New w.Prompt(w.ShapeVerbs.Info, "Verb_" & TextValue, "Verb_" & TextValue, strDesc)
                        End If
                    End If
                Case Parameters.Action_PaletteShape
                    Dim objShape As PaletteShape = Misc.AM.CurrentConfig.FindPaletteShape(New Guid(TextValue))
                    If objShape Is Nothing Then Return Nothing
                    Return New w.Prompt(w.ShapeVerbs.Info, Strings.Translate(objShape.Name), objShape.Thumbnail64.GetImage, "")
            End Select
            Return Nothing
        End Function
    End Structure

#End Region

End Class
