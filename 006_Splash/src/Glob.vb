' Declares the shared vocabulary of the program: byte-sized file markers, numeric codes for style
' parameters, toggles and actions, user levels, version constants, and the interfaces through
' which shapes, containers, palettes, wizard pages and loggers are used. A further block mirrors
' the Win32 open-file dialog structures so the dialog can be called through interop with a hook
' callback. The enumerations hold only constants, so their numeric ranges are the rules other code
' can test against.
Imports Splash.SharedFunctions
Imports Splash.CharIndexes
Imports System.Runtime.InteropServices
Imports System.Drawing.Text
Imports System.Collections.Generic
Imports Splash.SymbolsTable
Imports SWF = System.Windows.Forms

#Region "Enumerations"

''' <summary>
''' The Byte base type keeps every marker within 0 to 255, with Undetermined at the top;
''' E5_WorksheetFile reuses Document's value, so a stored 234 matches both names.
''' </summary>
Public Enum FileMarkers As Byte

    MaximumShape = 149
    ButtonStyle = 228
    Splash = 229
    Page = 230
    Paper = 231
    IsometricPaper = 232
    GraphPaper = 233
    Document = 234
    SharedBitmap = 235
    ShapeList = 236
    Config = 237
    ShapeFolder = 238
    Omitted = 239
    ErrorReport = 240
    PaletteShape = 242
    ConfigDocumentFile = 243
    ConfigDelta = 244
    WorksheetList = 245
    WorksheetPackage = 246
    ExportedUser = 247
    ' A worksheet file is a document file: the name is the one the package scanner reads it by.
    E5_WorksheetFile = Document
    ResourcesPackage = 248
    DeltaFile = 249
    Undetermined = 255

End Enum

Public Enum Parameters As Integer
    ''' <summary>
    ''' FirstStyle and LastStyle alias 3 and 19, so a range test between them covers the 17 style
    ''' entries from FillColour to FontFace and excludes TextFillPattern (20) onward.
    ''' </summary>
    FirstStyle = 3
    LastStyle = 19
    Undefined = -1
    None = 0
    Tool = 1
    ToolFolder = 2
    FillColour = 3
    LineColour = 4
    TextColour = 5
    LinePattern = 6
    LineWidth = 7
    FillPattern = 8
    MarkerType = 9
    MarkerSize = 10
    TextAlignment = 11
    TextVerticalAlignment = 12
    FontSize = 13
    ArrowheadEndType = 14
    ArrowheadEndSize = 15
    ArrowheadStartType = 16
    ArrowheadStartSize = 17
    FontStyle = 18
    FontFace = 19
    TextFillPattern = 20
    TextLineColour = 21
    TextLinePattern = 22
    Number = 23
    ''' <summary>
    ''' Toggle_First and Toggle_Last bracket 100 to 149; the four number-grid-line toggles take 100
    ''' to 103, listed out of numeric order.
    ''' </summary>
    Toggle_First = 100
    Toggle_Last = 149
    Toggle_NumberGridLineBottom = 102
    Toggle_NumberGridLineTop = 100
    Toggle_NumberGridLineLeft = 103
    Toggle_NumberGridLineRight = 101
    ''' <summary>
    ''' Actions are negative from -2 downwards, so they never collide with Undefined (-1), None (0)
    ''' or any positive parameter.
    ''' </summary>
    Action_Verb = -2
    Action_Palette = -3
    Action_Palette_Button = -4
    Action_PaletteShape = -5
    Action_Snap = -6
    Action_NumberGridAutoMove = -7
    Action_Key = -8
    Action_Character = -9
    Action_Symbol = -10
    Action_Matrix = -11
    Action_Text = -12
    Action_Glyph = -13
    Action_TimesItalic = -14
End Enum

Public Enum Users As Integer
    Undefined = -1
    User = 0
    Teacher = 1
    Administrator = 2
End Enum
#End Region

Namespace ExtensibleDialogs

    ''' <summary>
    ''' Flags allows styles to be combined with Or; &amp;H80000000 as an Integer literal is
    ''' negative, so WsPopup sets the sign bit.
    ''' </summary>
    <Flags()>
    Friend Enum DlgStyle As Integer
        DsSetFont = &H40
        Ds3dLook = &H4
        DsControl = &H400
        WsChild = &H40000000
        WsClipSiblings = &H4000000
        WsVisible = &H10000000
        WsGroup = &H20000
        WsPopup = &H80000000
        SsNotify = &H100
    End Enum

End Namespace

Public Module DataUtilities

#Region "Fields"
    Public Const FILEVERSION As Integer = 108
    Public Const MINIMUMSUPPORTEDVERSION As Integer = 60
    Public Const MINIMUMCOMPATIBLEVERSION As Single = 205
    Public Const MINIMUMPACKAGEVERSION As Single = 31
    Public Const VERSION2VERSION As Integer = 72
    Public Const PACKAGEFILEVERSION As Integer = 104
#End Region

End Module

#Region "Interfaces"
Public Interface IKeyControl
    Sub CombinedKeyDown(ByVal e As Splash.CombinedKeyEvent)
    Sub CombinedKeyUp(ByVal e As Splash.CombinedKeyEvent)
End Interface

Public Interface IPaletteContainer
    Sub PaletteVerb(ByVal eVerb As frmMain.Verbs)
End Interface

Public Interface ISpeakContent
    Sub SpeakControl(ByVal ctr As System.Windows.Forms.Control, ByVal pt As System.Drawing.Point)
End Interface

Public Interface ILogger
    Sub WriteLine(ByVal str As String)

    ''' <summary>
    ''' Date is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Enum TimeStamps

        None
        Time
        [Date]

    End Enum

    Function GetEntireContent() As String
    Property TimeStampEx() As TimeStamps
    Property Indent() As Integer
End Interface

Public Interface IToggleAnimated
    Property ToggleState() As Boolean
End Interface

Public Interface IBlendableColourDisplay
    Property VariableColour() As System.Drawing.Color
End Interface

Friend Interface IInvokeable
    Sub PerformClick()
End Interface

Public Interface IShapeParent
    ''' <summary>
    ''' Each value is a distinct power of two so several effects combine in one argument, e.g.
    ''' RepaintNeeded Or Bounds gives 3; Test sits on bit 15 (32768), leaving 4096 to 16384
    ''' unassigned.
    ''' </summary>
    <Flags()>
    Enum ChangeAffects
        RepaintNeeded = 1
        Bounds = 2
        GrabSpots = 4
        Intersections = 8
        IterateRainbowOnTransform = 16
        Diagnostic = 32
        StyleInformation = 64
        UpdatePrompts = 128
        MoveMouse = 256
        ApplyDefaultStyles = 512
        UpdateVerbButtonApplicability = 1024
        SetPaletteExclusion = 2048
        Test = 1 << 15
    End Enum

    Sub NotifyIndirectChange(ByVal objShape As Shape, ByVal eAffected As ChangeAffects)
    Sub NotifyIndirectChange(ByVal objShape As Shape, ByVal eAffected As ChangeAffects, ByVal rctArea As System.Drawing.RectangleF)
End Interface

''' <summary>
''' Inheriting IEnumerable(Of Shape) lets a container be iterated with For Each, while Reverse
''' supplies the opposite order.
''' </summary>
Public Interface IShapeContainer
    Inherits IEnumerable(Of Shape)

#Region "Properties"
    Function MoveWithin(ByVal colShapes As List(Of Shape), ByVal ptTarget As PointF, ByVal objMove As Shape.GrabMovement, ByVal objTransaction As Transaction) As Boolean
    ReadOnly Property Reverse() As IEnumerable(Of Shape)
    ReadOnly Property Contents() As List(Of Shape)
#End Region

#Region "IShapeContainer - Functions"
    ''' <summary>
    ''' objMove is optional and arrives as Nothing when the caller omits it.
    ''' </summary>
    Sub FinishedModifyingContents(ByVal objTransaction As Transaction, Optional ByVal objMove As Shape.GrabMovement = Nothing)
    Function AllowClick(ByVal ptTarget As PointF) As Boolean
#End Region

End Interface

''' <summary>
''' Commit receives the page that currently follows and returns an IWizardPage, so an implementation
''' can either keep that page or hand back another one.
''' </summary>
Public Interface IWizardPage
    Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage
    Sub Display(ByVal objState As WizardState)
    Sub Hiding()

#Region "Properties"
    ReadOnly Property IsLast() As Boolean

#End Region
End Interface

Public Interface IShapeTarget
    Sub DrawHover(ByVal gr As Canvas, ByVal sngScale As Single, ByVal sngCoordScale As Single)
    Function Accept(ByVal objShape As Shape) As Boolean
    Sub DropNotContainer(ByVal objShape As Shape, ByVal objTransaction As Transaction)

End Interface

Public Interface IAutoSize
    Function AutoSize(ByVal szTarget As System.Drawing.SizeF) As System.Drawing.SizeF
    Sub SetBounds(ByVal rctBounds As System.Drawing.RectangleF, Optional ByVal objTransaction As Transaction = Nothing)

End Interface

Public Interface IAnimationNotifyComplete
    Sub Complete()

End Interface

Public Interface IPalette
    Sub Initialise()
    Sub SetToolTips(ByVal tt As System.Windows.Forms.ToolTip)
    Sub BringPointerInsideOnActivation()
    Function SizeFromSize(ByVal szRequested As System.Drawing.Size) As Size
    Function SizeFromWidth(ByVal intRequested As Integer) As Size

#Region "Event Declarations"
    Event FocusChanged()
    Event Accessed(ByVal sender As System.Object, ByVal e As System.EventArgs)
#End Region

End Interface

#End Region

Namespace ExtensibleDialogs

#Region "Imported Structures"

    ''' <summary>
    ''' Delegate signature for the dialog hook stored in OpenFileName.lpfnHook; the marshaller
    ''' passes it to Windows as a function pointer, so the delegate object must stay referenced for
    ''' as long as the dialog can call it.
    ''' </summary>
    Friend Delegate Function OfnHookProc(ByVal hWnd As IntPtr, ByVal msg As UShort, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' Field order follows the Win32 OPENFILENAME structure under the default sequential layout;
    ''' lStructSize must hold the marshalled size before the call. The string fields are IntPtr, so
    ''' the caller allocates unmanaged buffers, and nMaxFile gives the lpstrFile buffer length in
    ''' characters.
    ''' </summary>
    Friend Structure OpenFileName
        Public lStructSize As Integer
        Public hwndOwner As IntPtr
        Public hInstance As IntPtr
        Public lpstrFilter As IntPtr
        Public lpstrCustomFilter As IntPtr ' used for Custom Filters
        Public nMaxCustFilter As Integer ' used for Custom Filters
        Public nFilterIndex As Integer
        Public lpstrFile As IntPtr
        Public nMaxFile As Integer
        Public lpstrFileTitle As IntPtr
        Public nMaxFileTitle As Integer
        Public lpstrInitialDir As IntPtr
        Public lpstrTitle As IntPtr
        Public Flags As Integer
        Public nFileOffset As Short
        Public nFileExtension As Short
        Public lpstrDefExt As IntPtr
        Public lCustData As Integer
        Public lpfnHook As OfnHookProc
        Public lpTemplateName As IntPtr
        Public pvReserved As IntPtr
        Public dwReserved As Integer
        Public FlagsEx As Integer
    End Structure

    ''' <summary>
    ''' The explicit offsets 0, 4 and 8 assume a 4-byte IntPtr, as in a 32-bit process.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)>
    Friend Structure NMHDR
        <FieldOffset(0)>
        Public hWndFrom As IntPtr
        <FieldOffset(4)>
        Public idFrom As UShort
        <FieldOffset(8)>
        Public code As UShort
    End Structure

    ''' <summary>
    ''' Mirrors the notification block a hook receives: the 12-byte header first, then the pointer
    ''' to the dialog's OPENFILENAME at 12 and the file-name pointer at 16.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)>
    Friend Structure OfNotify
        <FieldOffset(0)>
        Public hdr As NMHDR
        <FieldOffset(12)>
        Public ipOfn As IntPtr
        <FieldOffset(16)>
        Public ipFile As IntPtr
    End Structure

#End Region

End Namespace
