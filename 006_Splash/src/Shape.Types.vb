Imports System.Drawing.Drawing2D

' The small types that belong to shapes: prompts, sockets, grab spots and movements, text
' fragments and locations, the line/fill/marker styles, and the resources of one drawing pass.
Partial Public MustInherit Class Shape

#Region " Prompt "
    ''' <summary>
    ''' One line of the help shown beside the drawing: what a verb does now. Text and image are
    ''' string and resource keys (or already the text / image).
    ''' </summary>
    Public Class Prompt
        Public ReadOnly Verbs As ShapeVerbs
        Public ReadOnly TextID As String
        Public ReadOnly ImageID As String
        Public ReadOnly Image As Image
        Public ReadOnly Description As String

        Public Sub New(ByVal eVerbs As ShapeVerbs, ByVal strTextID As String, Optional ByVal strImageID As String = "", Optional ByVal strDescription As String = "")
            Verbs = eVerbs
            TextID = strTextID
            ImageID = strImageID
            Description = strDescription
        End Sub

        Public Sub New(ByVal eVerbs As ShapeVerbs, ByVal strTextID As String, ByVal img As Image, ByVal strDescription As String)
            Verbs = eVerbs
            TextID = strTextID
            Image = img
            Description = strDescription
        End Sub

        ''' <summary>
        ''' The text to show: the string with that key, else the text itself.
        ''' </summary>
        Public ReadOnly Property Text As String
            Get
                If Strings.Exists(TextID) Then Return Strings.Item(TextID, False)
                Return TextID
            End Get
        End Property

        Public Function GetImage() As Image
            If Image IsNot Nothing OrElse String.IsNullOrEmpty(ImageID) Then Return Image
            Return TryCast(GUIUtilities.RM.GetObject(ImageID), Image)
        End Function

        Public Overrides Function ToString() As String
            Return Verbs.ToString & ": " & Text
        End Function
    End Class
#End Region

#Region " Socket, grab spot and movement "
    ''' <summary>
    ''' A point on a shape which others snap to; Index identifies which point of the shape.
    ''' </summary>
    Public Class Socket
        Public ReadOnly Shape As Shape
        Public ReadOnly Index As Integer
        Public Position As PointF

        Public Sub New(ByVal objShape As Shape, ByVal intIndex As Integer, ByVal ptPosition As PointF)
            Shape = objShape
            Index = intIndex
            Position = ptPosition
        End Sub
    End Class

    ''' <summary>
    ''' A handle on a selected shape which can be dragged.
    ''' </summary>
    Public Class GrabSpot
        Public ReadOnly Shape As Shape
        Public ReadOnly GrabType As GrabTypes
        Public Position As PointF
        Public ReadOnly ShapeIndex As Integer
        ''' <summary>
        ''' For radius grabs, the centre about which the spot turns.
        ''' </summary>
        Public Focus As PointF

        Public Sub New(ByVal objShape As Shape, ByVal eType As GrabTypes, ByVal ptPosition As PointF, Optional ByVal intShapeIndex As Integer = -1)
            Shape = objShape
            GrabType = eType
            Position = ptPosition
            ShapeIndex = intShapeIndex
        End Sub

        ''' <summary>
        ''' A spot with a focus (the fixed point it is dragged relative to).
        ''' </summary>
        Public Sub New(ByVal objShape As Shape, ByVal eType As GrabTypes, ByVal ptPosition As PointF, ByVal ptFocus As PointF)
            Me.New(objShape, eType, ptPosition, -1)
            Focus = ptFocus
        End Sub

        ''' <summary>
        ''' Whether a page point is on the spot (sngScale: pixels per page unit).
        ''' </summary>
        Public Function HitTest(ByVal pt As PointF, ByVal sngScale As Single) As Boolean
            If GrabType = GrabTypes.Invisible Then Return False
            Return Geometry.DistanceBetween(pt, Position) <= SIZE / Math.Max(sngScale, 0.01!)
        End Function

        ''' <summary>
        ''' The half-width of a grab spot on the screen, in pixels.
        ''' </summary>
        Public Const SIZE As Single = 5
    End Class

    ''' <summary>
    ''' A drag of a grab spot in progress: the spot, where it started and where it is now.
    ''' </summary>
    Public Class GrabMovement
        Public ReadOnly Shape As Shape
        Public ReadOnly GrabType As GrabTypes
        Public ReadOnly ShapeIndex As Integer
        Public ReadOnly Start As PointF
        Public ReadOnly Focus As PointF
        Public Current As EditableView.ClickPosition
        Public Transaction As Transaction

        Public Sub New(ByVal objSpot As GrabSpot, ByVal objPosition As EditableView.ClickPosition)
            Shape = objSpot.Shape
            GrabType = objSpot.GrabType
            ShapeIndex = objSpot.ShapeIndex
            Start = objSpot.Position
            Focus = objSpot.Focus
            Current = objPosition
            Transaction = objPosition.Transaction
        End Sub

        Public Property SnapMode As SnapModes
            Get
                Return Current.SnapMode
            End Get
            Set(ByVal value As SnapModes)
                Current.SnapMode = value
            End Set
        End Property

        ''' <summary>
        ''' Where the spot was when the drag started.
        ''' </summary>
        Public ReadOnly Property Position As PointF
            Get
                Return Start
            End Get
        End Property

        ''' <summary>
        ''' The drag as a move of the whole shape (for grabs which move it).
        ''' </summary>
        Public ReadOnly Property Transform As Transformation
            Get
                Return Transformation.CreateTranslation(Vector)
            End Get
        End Property

        ''' <summary>
        ''' How far the spot has been dragged.
        ''' </summary>
        Public ReadOnly Property Vector As SizeF
            Get
                Return Geometry.VectorTo(Start, Current.Snapped)
            End Get
        End Property
    End Class
#End Region

#Region " Text "
    ''' <summary>
    ''' A run of text placed at Bounds (text coordinates). Index is its place in the shape's list;
    ''' HardBreak: it starts a new line.
    ''' </summary>
    Public Class Fragment
        Public Text As String = ""
        Public Bounds As RectangleF
        Public Index As Integer
        Public HardBreak As Boolean
        ''' <summary>
        ''' Where the fragment starts along the text (its position in the layout).
        ''' </summary>
        Public StartOffset As Single

        ''' <summary>
        ''' The x offset (page units) of a character within the fragment.
        ''' </summary>
        Public Overridable Function CharacterOffsetWithin(ByVal intCharacter As Integer, ByVal objShape As Shape) As Single
            If String.IsNullOrEmpty(Text) OrElse intCharacter <= 0 Then Return 0
            If intCharacter >= Text.Length Then Return Bounds.Width
            Return Splash.Shape.MeasureText(Text.Substring(0, intCharacter), objShape.TextFragmentFont(Me)).Width
        End Function

        Public Overridable Function Clone() As Fragment
            Return DirectCast(MemberwiseClone(), Fragment)
        End Function

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' A place in a shape's text: a fragment and a character offset within it, with its page
    ''' position once calculated. Purpose tells which shared location (caret, selection) it is.
    ''' </summary>
    Public Class TextLocation
        Public Enum Purposes
            Unspecified
            Caret
            Selection
            SelectionRange0
            SelectionRange1
            Other
        End Enum

        Public Fragment As Fragment
        Public FragmentIndex As Integer = -1
        Public CharacterOffset As Integer
        Public Shape As Shape
        Public Location As PointF
        Public LineHeight As Single
        Public Purpose As Purposes = Purposes.Unspecified
        ''' <summary>
        ''' The x offset within the fragment that was clicked, if made from a click.
        ''' </summary>
        Public X As Single

        Public Shared ReadOnly Property Empty As TextLocation
            Get
                Return New TextLocation
            End Get
        End Property

        Private Sub New()
        End Sub

        Public Sub New(ByVal objFragment As Fragment, ByVal intCharacterOffset As Integer, ByVal objShape As Shape, Optional ByVal sngX As Single = 0)
            Fragment = objFragment
            FragmentIndex = If(objFragment Is Nothing, -1, objFragment.Index)
            CharacterOffset = intCharacterOffset
            Shape = objShape
            X = sngX
        End Sub

        Public Sub New(ByVal intFragmentIndex As Integer, ByVal intCharacterOffset As Integer, ByVal objShape As Shape, ByVal sngX As Single)
            FragmentIndex = intFragmentIndex
            If objShape IsNot Nothing AndAlso objShape.m_colFragments IsNot Nothing AndAlso intFragmentIndex >= 0 AndAlso intFragmentIndex < objShape.m_colFragments.Count Then
                Fragment = objShape.m_colFragments(intFragmentIndex)
            End If
            CharacterOffset = intCharacterOffset
            Shape = objShape
            X = sngX
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Fragment IsNot Nothing AndAlso Shape IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' A copy of this location with the purpose given.
        ''' </summary>
        Public Function SetPurpose(ByVal ePurpose As Purposes) As TextLocation
            Dim objNew As TextLocation = DirectCast(MemberwiseClone(), TextLocation)
            objNew.Purpose = ePurpose
            Return objNew
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim objOther As TextLocation = TryCast(obj, TextLocation)
            If objOther Is Nothing Then Return False
            Return objOther.Fragment Is Fragment AndAlso objOther.CharacterOffset = CharacterOffset AndAlso objOther.Shape Is Shape
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return CharacterOffset
        End Function
    End Class
#End Region

#Region " Styles "
    ''' <summary>
    ''' How a shape's outline is drawn.
    ''' </summary>
    Public Class LineStyleC
        Inherits StyleBase

        Public Colour As Color = Color.Black
        Public Width As Single = 0.5!
        Public Pattern As DashStyle = DashStyle.Solid

        Public Shared ReadOnly DEFAULTCOLOUR As Color = Color.Black

        Public Sub SetDefaults()
            Colour = DEFAULTCOLOUR
            Width = 0.5!
            Pattern = DashStyle.Solid
        End Sub

        Public Function CreateStroke(ByVal gr As Canvas, Optional ByVal intAlpha As Integer = 255) As Stroke
            Dim objStroke As Stroke = gr.CreateStroke(Color.FromArgb(intAlpha * Colour.A \ 255, Colour), Width)
            If Pattern <> DashStyle.Solid AndAlso Pattern <> DashStyle.Custom Then objStroke.DashStyle = Pattern
            objStroke.LineJoin = LineJoin.Round
            Return objStroke
        End Function

        Default Public Overrides ReadOnly Property ParameterValue(ByVal eParameter As Parameters) As Integer
            Get
                Select Case eParameter
                    Case Parameters.LineColour : Return Colour.ToArgb
                    Case Parameters.LineWidth : Return CInt(Width * 100)
                    Case Parameters.LinePattern : Return CInt(Pattern)
                End Select
                Return 0
            End Get
        End Property

        Public Overrides Sub SetParameterValue(ByVal value As Integer, ByVal eParameter As Parameters, ByVal eReason As Reason)
            Select Case eParameter
                Case Parameters.LineColour : Colour = Color.FromArgb(value)
                Case Parameters.LineWidth : Width = value / 100.0!
                Case Parameters.LinePattern : Pattern = CType(value, DashStyle)
            End Select
        End Sub

        Public Overrides Function ApplicableParameters() As Parameters()
            Return {Parameters.LineColour, Parameters.LineWidth, Parameters.LinePattern}
        End Function

        Public Shared Function Read(ByVal reader As DataReader) As LineStyleC
            Return New LineStyleC With {.Colour = reader.ReadColour, .Width = reader.ReadSingle, .Pattern = CType(reader.ReadInt32, DashStyle)}
        End Function

        Public Sub Write(ByVal writer As DataWriter)
            writer.Write(Colour)
            writer.Write(Width)
            writer.Write(CInt(Pattern))
        End Sub

        Public Function Clone() As LineStyleC
            Return DirectCast(MemberwiseClone(), LineStyleC)
        End Function
    End Class

    ''' <summary>
    ''' How a shape's area is filled. An empty colour is no fill.
    ''' </summary>
    Public Class FillStyleC
        Inherits StyleBase

        Public Enum Patterns
            Empty
            Solid
            Horizontal
            Vertical
            ForwardDiagonal
            BackwardDiagonal
            Cross
            DiagonalCross
        End Enum

        Public Shared ReadOnly DEFAULTCOLOUR As Color = Color.FromArgb(255, 255, 255, 160)

        Public Colour As Color = Color.Empty
        Public Pattern As Patterns = Patterns.Solid
        Public PatternColour As Color = Color.Black

        Public Sub SetDefaults()
            Colour = DEFAULTCOLOUR
            Pattern = Patterns.Solid
        End Sub

        Public Function CreateFill(ByVal gr As Canvas, Optional ByVal intAlpha As Integer = 255) As Fill
            Dim col As Color = Color.FromArgb(intAlpha * Colour.A \ 255, Colour)
            If Pattern = Patterns.Solid OrElse Pattern = Patterns.Empty Then Return gr.CreateFill(col)
            Return gr.CreateHatchBrush(Color.FromArgb(intAlpha * PatternColour.A \ 255, PatternColour), col, Pattern)
        End Function

        Default Public Overrides ReadOnly Property ParameterValue(ByVal eParameter As Parameters) As Integer
            Get
                Select Case eParameter
                    Case Parameters.FillColour : Return Colour.ToArgb
                    Case Parameters.FillPattern : Return CInt(Pattern)
                End Select
                Return 0
            End Get
        End Property

        Public Overrides Sub SetParameterValue(ByVal value As Integer, ByVal eParameter As Parameters, ByVal eReason As Reason)
            Select Case eParameter
                Case Parameters.FillColour : Colour = Color.FromArgb(value)
                Case Parameters.FillPattern : Pattern = CType(value, Patterns)
            End Select
        End Sub

        Public Overrides Function ApplicableParameters() As Parameters()
            Return {Parameters.FillColour, Parameters.FillPattern}
        End Function

        Public Shared Function Read(ByVal reader As DataReader) As FillStyleC
            Return New FillStyleC With {.Colour = reader.ReadColour, .Pattern = CType(reader.ReadInt32, Patterns), .PatternColour = reader.ReadColour}
        End Function

        Public Sub Write(ByVal writer As DataWriter)
            writer.Write(Colour)
            writer.Write(CInt(Pattern))
            writer.Write(PatternColour)
        End Sub

        ''' <summary>
        ''' The fill from a shape in the old file format.
        ''' </summary>
        Public Shared Function LegacyLoad(ByVal objFile As LegacyReader, ByVal objStructure As LegacyReader.ShapeStructure) As FillStyleC
            Dim objStyle As New FillStyleC
            If objStructure.lbStyle <> 1 Then objStyle.Colour = objStructure.lbColor ' brush style 1 is hollow
            Return objStyle
        End Function

        Public Function Clone() As FillStyleC
            Return DirectCast(MemberwiseClone(), FillStyleC)
        End Function
    End Class

    ''' <summary>
    ''' How a marker (a point shape) is drawn.
    ''' </summary>
    Public Class MarkerStyleC
        Inherits StyleBase

        Public Enum Types As Byte
            Cross
            Dot
            Circle
            Square
            Plus
        End Enum

        Public MarkerType As Types = Types.Cross
        Public Size As Byte = 3

        Default Public Overrides ReadOnly Property ParameterValue(ByVal eParameter As Parameters) As Integer
            Get
                Select Case eParameter
                    Case Parameters.MarkerType : Return CInt(MarkerType)
                    Case Parameters.MarkerSize : Return Size
                End Select
                Return 0
            End Get
        End Property

        Public Overrides Sub SetParameterValue(ByVal value As Integer, ByVal eParameter As Parameters, ByVal eReason As Reason)
            Select Case eParameter
                Case Parameters.MarkerType : MarkerType = CType(CByte(value), Types)
                Case Parameters.MarkerSize : Size = CByte(Math.Max(1, Math.Min(255, value)))
            End Select
        End Sub

        Public Overrides Function ApplicableParameters() As Parameters()
            Return {Parameters.MarkerType, Parameters.MarkerSize}
        End Function
    End Class
#End Region

#Region " DrawResources "
    ''' <summary>
    ''' The pens and brushes of one drawing pass of one shape, made by PrepareDraw (or
    ''' PrepareHighlight) on the canvas, and disposed with this object.
    ''' </summary>
    Public Class DrawResources
        Implements IDisposable

        Public ReadOnly Graphics As Canvas
        ''' <summary>
        ''' Pixels per page unit, and the scale of the canvas coordinates.
        ''' </summary>
        Public ReadOnly Scale As Single
        Public ReadOnly CoordScale As Single
        Public MainPen As Stroke
        Public MainBrush As Fill
        Public TextBrush As Fill
        Public TextBoundsPen As Stroke
        Public CentrePen As Stroke
        Public CustomPen As Stroke
        Public CustomBrush As Fill
        Public Font As Font
        Public EdgeAlpha As Integer = 255
        Public FillAlpha As Integer = 255
        Public Buffer As StaticView.InvalidationBuffer = StaticView.InvalidationBuffer.Base
        Public View As StaticView
        ''' <summary>
        ''' The view has the focus (the caret is shown only there).
        ''' </summary>
        Public ViewIsFocal As Boolean
        Public Highlight As Boolean
        ''' <summary>
        ''' The shape being drawn is the one being typed into.
        ''' </summary>
        Public ReadOnly Property IsTypingShape As Boolean
            Get
                Return g_shpCaret IsNot Nothing
            End Get
        End Property

        Public Sub New(ByVal gr As Canvas, ByVal sngScale As Single, ByVal sngCoordScale As Single)
            Graphics = gr
            Scale = sngScale
            CoordScale = sngCoordScale
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each objStroke As Stroke In {MainPen, TextBoundsPen, CentrePen, CustomPen}
                If objStroke IsNot Nothing Then objStroke.Dispose()
            Next
            For Each objFill As Fill In {MainBrush, TextBrush, CustomBrush}
                If objFill IsNot Nothing AndAlso objFill IsNot Graphics.BlackBrush AndAlso objFill IsNot Graphics.WhiteBrush AndAlso objFill IsNot Graphics.BlueBrush Then objFill.Dispose()
            Next
            MainPen = Nothing : TextBoundsPen = Nothing : CentrePen = Nothing : CustomPen = Nothing
            MainBrush = Nothing : TextBrush = Nothing : CustomBrush = Nothing
        End Sub
    End Class
#End Region

End Class
