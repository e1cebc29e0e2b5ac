''' <summary>
''' A palette of buttons beside the drawing. Palettes register themselves in List by ID while they
''' exist; each has a purpose (the style parameter it sets, or a special purpose such as the tools)
''' and a position. User-defined palettes are described by a document (CustomDocument).
''' </summary>
Public Class Palette

    ''' <summary>
    ''' What a palette is for: a style parameter (colours, widths...) or a special purpose.
    ''' </summary>
    Public Class Purpose

        ''' <summary>
        ''' The special purposes; their values are negative, below Parameters' actions, so that one
        ''' integer (Value) holds either kind.
        ''' </summary>
        Public Enum Specials
            None = 0
            Tools = -100
            Verbs = -101
            NumberPad = -102
            Keyboard = -103
            Custom = -104
        End Enum

        Public ReadOnly Special As Specials = Specials.None
        Public ReadOnly Parameter As Parameters = Parameters.None

        Public Shared ReadOnly Custom As New Purpose(Specials.Custom)

        Public Sub New(ByVal eSpecial As Specials)
            Special = eSpecial
        End Sub

        ''' <summary>
        ''' A purpose from its Value: a parameter, or a special purpose's value.
        ''' </summary>
        Public Sub New(ByVal intValue As Integer)
            If [Enum].IsDefined(GetType(Specials), intValue) AndAlso intValue <> 0 Then
                Special = CType(intValue, Specials)
            Else
                Parameter = CType(intValue, Parameters)
            End If
        End Sub

        Public Sub New(ByVal eParameter As Parameters)
            Me.New(CInt(eParameter))
        End Sub

        Public ReadOnly Property Value As Integer
            Get
                Return If(IsParameter, CInt(Parameter), CInt(Special))
            End Get
        End Property

        Public ReadOnly Property IsParameter As Boolean
            Get
                Return Special = Specials.None
            End Get
        End Property

        Public ReadOnly Property IsCustom As Boolean
            Get
                Return Special = Specials.Custom
            End Get
        End Property

        ''' <summary>
        ''' A pad shown below the drawing (the number pad, the keyboard).
        ''' </summary>
        Public ReadOnly Property IsPopupPad As Boolean
            Get
                Return Special = Specials.NumberPad OrElse Special = Specials.Keyboard
            End Get
        End Property

        ''' <summary>
        ''' Palettes for editing (not for using worksheets) need a licence which allows editing.
        ''' </summary>
        Public ReadOnly Property RequiresEditLicence As Boolean
            Get
                Return Special = Specials.Tools OrElse Special = Specials.Custom
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Strings.Item("Palette_" & If(IsParameter, Parameter.ToString, Special.ToString), False)
            End Get
        End Property

        ''' <summary>
        ''' Every purpose a palette can have: those Config.PaletteKeyFragment knows (line widths are
        ''' buttons of the line pattern palette).
        ''' </summary>
        Public Shared ReadOnly Property PossiblePurposes As List(Of Purpose)
            Get
                Dim col As New List(Of Purpose)
                For Each eSpecial As Specials In {Specials.Tools, Specials.Verbs, Specials.NumberPad, Specials.Keyboard}
                    col.Add(New Purpose(eSpecial))
                Next
                For Each eParameter As Parameters In {Parameters.FillColour, Parameters.LineColour, Parameters.LinePattern, Parameters.FillPattern, Parameters.MarkerType, Parameters.FontSize, Parameters.ArrowheadEndType}
                    col.Add(New Purpose(eParameter))
                Next
                Return col
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim objOther As Purpose = TryCast(obj, Purpose)
            Return objOther IsNot Nothing AndAlso objOther.Value = Value
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Value
        End Function
    End Class

    ''' <summary>
    ''' The palettes which exist, by ID.
    ''' </summary>
    Public Shared ReadOnly List As New Dictionary(Of String, Palette)

    Public ReadOnly ID As String
    Public PalettePurpose As Purpose
    Public Position As New PalettePosition
    ''' <summary>
    ''' For a user-defined palette, the document describing it.
    ''' </summary>
    Public ReadOnly CustomDocument As Document

    Public Sub New(ByVal strID As String, ByVal objPurpose As Purpose, Optional ByVal objDocument As Document = Nothing)
        ID = strID
        PalettePurpose = objPurpose
        CustomDocument = objDocument
        List(strID) = Me
    End Sub

    Public Sub New(ByVal objDocument As Document)
        Me.New(objDocument.ID.ToString, If(objDocument.PalettePurpose, Purpose.Custom), objDocument)
    End Sub

    Public ReadOnly Property UserDefined As Boolean
        Get
            Return CustomDocument IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The description shown when choosing between palettes.
    ''' </summary>
    Public ReadOnly Property EditDescription As String
        Get
            If UserDefined Then Return CustomDocument.PaletteDescription
            Return PalettePurpose.Name
        End Get
    End Property

    Public Shared Sub Deregister(ByVal strID As String)
        List.Remove(strID)
    End Sub

End Class
