Imports System.Drawing.Drawing2D

''' <summary>
''' The base of everything drawn on a page. A shape is made by a tool through the verbs (Start on
''' the first click, Float as the pointer moves, Choose on later clicks, Complete to finish, Cancel
''' to step back), each answering a VerbResult to the view. Once complete it can be drawn,
''' hit-tested, moved by its grab spots, transformed, styled, typed into, saved and loaded.
''' Coordinates are page units (millimetres; the page spans Y from -height to 0, downwards on the
''' screen). Also known in the files as w, FreeShape and ScalableGraphic.
''' </summary>
Public MustInherit Class Shape
    Inherits Datum
    Implements IDisposable

#Region " Fields "
    ''' <summary>
    ''' The points defining the shape. Those beyond m_intDefinedVertices are still floating.
    ''' </summary>
    Public Vertices As New List(Of PointF)
    Protected m_intDefinedVertices As Integer = 0
    ''' <summary>
    ''' Cached bounds; Empty means they must be calculated again.
    ''' </summary>
    Protected Friend m_rctBounds As RectangleF = RectangleF.Empty
    ''' <summary>
    ''' Cached outline, made by CreatePath; Nothing means it must be made again.
    ''' </summary>
    Protected m_objPath As GraphicsPath
    Protected m_colIntersections As New List(Of Intersection)
    Protected m_eProtect As ProtectOptions = ProtectOptions.None

    Public Status As StatusValues = StatusValues.Creating
    Public Parent As IShapeParent
    Public LineStyle As New LineStyleC
    Public FillStyle As New FillStyleC
    Public TextStyle As New TextStyleC
    Protected m_strLabel As String = ""

    Public Property LabelText As String
        Get
            Return m_strLabel
        End Get
        Set(ByVal value As String)
            m_strLabel = value
        End Set
    End Property

    Public Const DiagnosticFormat As String = "0.00"
    Public Shared ReadOnly HIGHLIGHTCOLOUR As Color = Color.FromArgb(200, 255, 140, 0)
    Public Shared ReadOnly HIGHLIGHTCOLOUR2 As Color = Color.FromArgb(200, 0, 120, 255)
#End Region

#Region " Enumerations "
    ''' <summary>
    ''' The kinds of shape (tools). The value is the shape's type byte in files, so values must
    ''' never change and stay at or below FileMarkers.MaximumShape.
    ''' </summary>
    Public Enum Shapes As Integer
        Undefined = 0
        ' The kinds which existed in the old file format keep its record numbers (LegacyReader
        ' reads a record of type n as Shapes n).
        Selector = 2
        Line = 4
        ' Old files' arrows, loaded as lines with an arrowhead.
        Arrow = 6
        Circle = 16
        Ellipse = 17
        Semicircle = 18
        TextLine = 19
        Pie = 38
        Marker = 39
        ' Later kinds, above the old record numbers.
        Arc = 60
        InfiniteLine = 61
        Scissors = 62
        Protractor = 63
        NumberLine = 64
        NumberArcLine = 65
        NumberArc = 66
        NumberGrid = 67
        HundredGrid = 68
        Equation = 69
        Splatter = 70
        Stamp = 71
        Ant = 72
        JigsawPiece = 73
        Crayon = 74
        Acrylic = 75
        Chalk = 76
        TransformMove = 80
        TransformCopy = 81
        TransformMirror = 82
        TransformRotate = 83
        TransformScale = 84
        TransformLinearScale = 85
        TransformMoveVH = 86
    End Enum

    Public Enum VerbResult
        ''' <summary>The shape is still being made.</summary>
        Continuing
        ''' <summary>The verb means nothing here.</summary>
        Unexpected
        ''' <summary>Nothing changed.</summary>
        Unchanged
        ''' <summary>The verb was refused (e.g. the point is not allowed).</summary>
        Rejected
        ''' <summary>The shape is abandoned and removed.</summary>
        Destroyed
        ''' <summary>The shape is finished.</summary>
        Completed
        ''' <summary>The shape is finished and replaced by what it produced (e.g. pixels).</summary>
        Substitute
        ''' <summary>The shape is finished and the tool starts another (Spawn).</summary>
        Spawn
        ''' <summary>The shape handled it and the view need do nothing.</summary>
        Custom
        ''' <summary>A transformation has been applied to its shapes.</summary>
        TransformationComplete
    End Enum

    ''' <summary>
    ''' The verbs a prompt can describe; combined where one prompt serves several.
    ''' </summary>
    <Flags()> Public Enum ShapeVerbs
        None = 0
        Choose = 1
        Complete = 2
        Cancel = 4
        Increment = 8
        Decrement = 16
        Type = 32
        Info = 64
    End Enum

    Public Enum SnapModes
        Off = 0
        Grid = 1
        Shape = 2
        Angle = 3
        Socket = 4
    End Enum

    Public Enum StatusValues
        Creating
        Complete
        Moved
        RequiresLinkUpdate
        Unowned
        Deleted
    End Enum

    <Flags()> Public Enum GeneralFlags
        None = 0
        AddAtBack = 1
        AlwaysResetToolAfterCreation = 2
        DisallowResetToolAfterCreation = 4
        ContinuousRefreshDuringCreation = 8
        DeleteOnKillFocus = 16
        NoCutComplexMessage = 32
        NoEmptyLabelMessage = 64
        NoSelectAfterCreate = 128
        NonGeometric = 256
        NotWithinContainer = 512
        PromptExistingAsNew = 1024
        ProtectBounds = 2048
        StoreIfAbandoned = 4096
        Activity = 8192
    End Enum

    Public Enum LabelModes
        ''' <summary>A label can be typed onto the shape.</summary>
        Allowed
        ''' <summary>The shape's own text is its label.</summary>
        IntrinsicOnly
        NotSupported
    End Enum

    Public Enum LabelPositions
        Centre
        Line
        TextShape
    End Enum

    <Flags()> Public Enum ProtectOptions
        None = 0
        ''' <summary>Cannot be selected or changed at all.</summary>
        Protect = 1
        Points = 2
        Resize = 4
        SizeNoMove = 8
        Text = 16
        PointerColourShape = 32
    End Enum

    Public Enum LineLogics
        Standard
        Custom
    End Enum

    Public Enum GrabTypes
        SingleVertex
        Move
        Radius
        Invisible
    End Enum
#End Region

#Region " Factory and type "
    ''' <summary>
    ''' The shape's kind; also its type byte in files.
    ''' </summary>
    Public MustOverride ReadOnly Property Shape As Shapes

    Public Overrides ReadOnly Property TypeByte As Byte
        Get
            Return CByte(Shape)
        End Get
    End Property

    ''' <summary>
    ''' The tools a user can be given (those with a class of their own). TransformLinearScale is left out:
    ''' it is made only by grab-moves (CreateForGrabMove) and has no tool image.
    ''' </summary>
    Public Shared ReadOnly UserShapes() As Shapes = {Shapes.Selector, Shapes.Line, Shapes.InfiniteLine, Shapes.Pie, Shapes.Protractor, Shapes.NumberLine,
        Shapes.NumberArcLine, Shapes.NumberGrid, Shapes.HundredGrid, Shapes.Equation, Shapes.Splatter, Shapes.Stamp, Shapes.Crayon, Shapes.Acrylic,
        Shapes.Chalk, Shapes.Scissors, Shapes.TransformMove, Shapes.TransformCopy, Shapes.TransformMoveVH, Shapes.TransformRotate, Shapes.TransformScale}

    ''' <summary>
    ''' An empty shape of the kind, for loading or for a tool; Nothing for a kind which has no
    ''' class of its own (or needs arguments, as the transient tools do). The transform tools start
    ''' in eTransformMode (Copy with the Transform_Copy setting).
    ''' </summary>
    Public Shared Function CreateShape(ByVal eShape As Shapes, Optional ByVal eTransformMode As Transformation.Modes = Transformation.Modes.Move) As Shape
        Select Case eShape
            Case Shapes.Line : Return New Line
            Case Shapes.Arrow : Return New Arrow
            Case Shapes.Marker : Return New Marker
            Case Shapes.InfiniteLine : Return New InfiniteLine
            Case Shapes.Scissors : Return New Scissors
            Case Shapes.Pie : Return New Pie
            Case Shapes.Protractor : Return New Protractor
            Case Shapes.NumberLine : Return New NumberLine
            Case Shapes.NumberArcLine : Return New NumberArcLine
            Case Shapes.NumberArc : Return New NumberArcLine.NumberArc
            Case Shapes.NumberGrid : Return New NumberGrid
            Case Shapes.HundredGrid : Return New HundredGrid
            Case Shapes.Equation : Return New Equation
            Case Shapes.Splatter : Return New Splatter
            Case Shapes.Stamp : Return New Stamp
            Case Shapes.JigsawPiece : Return New Jigsaw.Piece
            Case Shapes.Crayon, Shapes.Acrylic, Shapes.Chalk : Return New Crayon(eShape)
            Case Shapes.TransformRotate : Return New TransformRotate(eTransformMode)
            Case Shapes.TransformScale : Return New TransformScale(eTransformMode)
            Case Shapes.TransformLinearScale : Return New TransformLinearScale(eTransformMode)
            Case Shapes.TransformMove : Return New TransformMove(eTransformMode)
            Case Shapes.TransformCopy : Return New TransformMove(Transformation.Modes.Copy)
            Case Shapes.TransformMoveVH : Return New TransformMoveVH(eTransformMode)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the shape is shown as its outline or filled: a default property, so shp(True) asks
    ''' whether the shape shows anything filled (its fill, or its text) at all.
    ''' </summary>
    Default Public ReadOnly Property IsVisibleContent(ByVal bolIncludeText As Boolean) As Boolean
        Get
            If Status = StatusValues.Deleted Then Return False
            If Filled Then Return True
            Return bolIncludeText AndAlso (Not String.IsNullOrEmpty(LabelText) OrElse Not String.IsNullOrEmpty(Text))
        End Get
    End Property

    Public Overridable ReadOnly Property Filled As Boolean
        Get
            Return FillStyle IsNot Nothing AndAlso Not FillStyle.Colour.IsEmpty AndAlso FillStyle.Colour.A > 0 AndAlso (Allows And AllowedActions.Fill) > 0
        End Get
    End Property

    Public Overridable ReadOnly Property Allows As AllowedActions
        Get
            Return AllowedActions.TransformMove Or AllowedActions.TransformRotate Or AllowedActions.TransformScale Or AllowedActions.Width
        End Get
    End Property

    Public Overridable ReadOnly Property Flags As GeneralFlags
        Get
            Return GeneralFlags.None
        End Get
    End Property

    Public Overridable ReadOnly Property LabelMode As LabelModes
        Get
            Return LabelModes.Allowed
        End Get
    End Property

    Protected Overridable ReadOnly Property LabelPosition As LabelPositions
        Get
            Return LabelPositions.Centre
        End Get
    End Property

    Public Overridable Property Protect As ProtectOptions
        Get
            Return m_eProtect
        End Get
        Set(ByVal value As ProtectOptions)
            m_eProtect = value
        End Set
    End Property

    Public Function IsProtected(ByVal eOption As ProtectOptions) As Boolean
        Return (Protect And eOption) <> 0
    End Function

    ''' <summary>
    ''' True if the shape has so little extent that it would be invisible (and is dropped on
    ''' completion).
    ''' </summary>
    Public Overridable ReadOnly Property Degenerate As Boolean
        Get
            Dim rct As RectangleF = Bounds
            Return rct.Width < 0.1! AndAlso rct.Height < 0.1!
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Shape.ToString
    End Function

    ''' <summary>
    ''' The display name used in prompts (a Strings key).
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return "Shape_" & Shape.ToString
        End Get
    End Property
#End Region

#Region " Verbs "
    ''' <summary>
    ''' The first click of the tool: by default the first vertex is defined and the second floats.
    ''' </summary>
    Public Overridable Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Vertices.Clear()
        Vertices.Add(objPosition.Snapped)
        Vertices.Add(objPosition.Snapped)
        m_intDefinedVertices = 1
        Status = StatusValues.Creating
        DiscardPath()
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' The pointer moved: the floating vertex follows it.
    ''' </summary>
    Public Overridable Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If Vertices.Count = 0 Then Return VerbResult.Unexpected
        If m_intDefinedVertices < Vertices.Count Then
            Vertices(Vertices.Count - 1) = objPosition.Snapped
        End If
        DiscardPath()
        m_rctBounds = RectangleF.Empty
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' A later click: by default the shape of two points is finished with it.
    ''' </summary>
    Public Overridable Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Float(objPosition)
        If Vertices.Count > 0 AndAlso m_intDefinedVertices > 0 AndAlso Geometry.ApproxEqual(Vertices(m_intDefinedVertices - 1), objPosition.Snapped) Then Return VerbResult.Rejected
        m_intDefinedVertices = Vertices.Count
        Return VerbResult.Completed
    End Function

    Public Overridable Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return Choose(objPosition)
    End Function

    ''' <summary>
    ''' Finishes the shape with the points already given (e.g. when the tool is changed).
    ''' </summary>
    Public Overridable Function CompleteRetrospective() As VerbResult
        If m_intDefinedVertices < 2 Then Return VerbResult.Destroyed
        While Vertices.Count > m_intDefinedVertices
            Vertices.RemoveAt(Vertices.Count - 1)
        End While
        DiscardPath()
        Return VerbResult.Completed
    End Function

    Public Overridable Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Destroyed
    End Function

    ''' <summary>
    ''' The shape to continue with after this one completes with VerbResult.Spawn.
    ''' </summary>
    Public Overridable Function Spawn() As Shape
        Return Nothing
    End Function

    ''' <summary>
    ''' A verb button (frmMain.Verbs) while this shape is being made or is selected.
    ''' </summary>
    Public Overridable Function OtherVerb(ByVal objPosition As EditableView.ClickPosition, ByVal eVerb As frmMain.Verbs) As VerbResult
        Return VerbResult.Unexpected
    End Function

    ''' <summary>
    ''' Whether a verb button applies to this shape once it is complete.
    ''' </summary>
    Public Overridable Function AllowVerbWhenComplete(ByVal eVerb As frmMain.Verbs) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' A click on this shape while it is complete and selected, with the tool that made it.
    ''' </summary>
    Public Overridable Function ClickExisting(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Unexpected
    End Function

    Public Overridable Sub DoDoubleClick(ByVal pnlView As EditableView, ByVal eSource As EditableView.ClickPosition.Sources)
    End Sub

    ''' <summary>
    ''' The text offered for editing on a double click, or Nothing if the shape has none.
    ''' </summary>
    Public Overridable Function DoubleClickText() As String
        Return Nothing
    End Function

    Public Overridable Function IsKeyApplicable(ByVal eKey As Keys) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' A key pressed while this shape has the caret or is selected. chCharacter is the typed
    ''' character, if any.
    ''' </summary>
    ''' <remarks>The base moves the caret (arrows, Home, End; Shift extends the selection) and
    ''' deletes forwards (Delete). It types no character and takes no Backspace: a shape with text
    ''' does those itself, after calling this (NumberArc) or instead of it (Equation).</remarks>
    Public Overridable Function CombinedKey(ByVal eKey As Keys, ByVal chCharacter As Char, ByVal objPage As Page, ByVal bolSimulated As Boolean, ByVal pnlView As EditableView) As VerbResult
        If Not HasCaret OrElse (eKey And (Keys.Control Or Keys.Alt)) <> 0 Then Return VerbResult.Unexpected
        Dim bolShift As Boolean = (eKey And Keys.Shift) <> 0
        Select Case eKey And Keys.KeyCode
            Case Keys.Left
                CaretMove(-1, bolShift)
                Return VerbResult.Continuing
            Case Keys.Right
                CaretMove(1, bolShift)
                Return VerbResult.Continuing
            Case Keys.Up
                Return If(CaretMoveLine(-1, bolShift), VerbResult.Continuing, VerbResult.Unchanged)
            Case Keys.Down
                Return If(CaretMoveLine(1, bolShift), VerbResult.Continuing, VerbResult.Unchanged)
            Case Keys.Home
                CaretHomeEnd(-1, bolShift)
                Return VerbResult.Continuing
            Case Keys.End
                CaretHomeEnd(1, bolShift)
                Return VerbResult.Continuing
            Case Keys.Delete
                Return TextTypeDelete(True)
        End Select
        Return VerbResult.Unexpected
    End Function

    ''' <summary>
    ''' Called when the transaction creating or editing this shape is stored.
    ''' </summary>
    Public Overridable Sub OnConclude(ByVal objTransaction As Transaction)
    End Sub

    Public Overridable Function SnapNext(ByVal eRequested As SnapModes) As SnapModes
        Return eRequested
    End Function

    ''' <summary>
    ''' The prompts shown to the user for the verbs while making (or editing) the shape.
    ''' </summary>
    Public Overridable Function GetPrompts() As List(Of Prompt)
        Dim col As New List(Of Prompt)
        If Status = StatusValues.Creating Then
            col.Add(New Prompt(ShapeVerbs.Choose, Shape.ToString & "_Choose", Shape.ToString & "_Choose", ""))
            col.Add(New Prompt(ShapeVerbs.Complete, Shape.ToString & "_Finish", Shape.ToString & "_Finish", ""))
            col.Add(New Prompt(ShapeVerbs.Cancel, "CancelAll", "CancelAll", ""))
        End If
        Return col
    End Function

    ''' <summary>
    ''' Text for the status bar: "Quantity: Value" lines.
    ''' </summary>
    Public Overridable Function StatusInformation(ByVal bolOngoing As Boolean) As String
        Return ""
    End Function

    Public Overridable Sub Diagnostic(ByVal output As System.Text.StringBuilder)
        output.AppendLine(Shape.ToString & " " & ID.ToString)
        For Each pt As PointF In Vertices
            output.Append("(").Append(pt.X.ToString(DiagnosticFormat)).Append(", ").Append(pt.Y.ToString(DiagnosticFormat)).Append(") ")
        Next
        output.AppendLine()
    End Sub
#End Region

#Region " Bounds and geometry "
    ''' <summary>
    ''' The area (page units) that drawing the shape can touch.
    ''' </summary>
    Public ReadOnly Property Bounds As RectangleF
        Get
            If m_rctBounds.IsEmpty Then RefreshBounds()
            Return m_rctBounds
        End Get
    End Property

    Protected Overridable Function CalculateBounds() As RectangleF
        Dim rct As RectangleF = Geometry.BoundsOfPoints(Vertices)
        If m_objPath IsNot Nothing AndAlso m_objPath.PointCount > 0 Then rct = RectangleF.Union(rct, m_objPath.GetBounds)
        Dim sngWidth As Single = If(LineStyle Is Nothing, 0, LineStyle.Width)
        rct.Inflate(sngWidth / 2 + 0.5!, sngWidth / 2 + 0.5!)
        Return rct
    End Function

    ''' <summary>
    ''' Works out the bounds again (and returns them).
    ''' </summary>
    Public Overridable Function RefreshBounds(Optional ByVal bolWithShadow As Boolean = False) As RectangleF
        m_rctBounds = CalculateBounds()
        Return m_rctBounds
    End Function

    Protected Sub EnsureBounds()
        If m_rctBounds.IsEmpty Then RefreshBounds()
    End Sub

    ''' <summary>
    ''' Works out the bounds again through CalculateBounds (for overrides of RefreshBounds which
    ''' then add to them), telling the parent.
    ''' </summary>
    Protected Function RefreshBoundsFromBounds(Optional ByVal bolWithShadow As Boolean = False) As RectangleF
        m_rctBounds = CalculateBounds()
        Parent?.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.Bounds)
        Return m_rctBounds
    End Function

    Public Function BoundsOfVertices() As RectangleF
        Return Geometry.BoundsOfPoints(Vertices)
    End Function

    Public Overridable ReadOnly Property Centre As PointF
        Get
            Return Geometry.Centre(Bounds)
        End Get
    End Property

    ''' <summary>
    ''' The point at the middle of the shape, e.g. for labels and moving.
    ''' </summary>
    Public Overridable Function Middle() As PointF
        If Vertices.Count = 0 Then Return Geometry.Centre(Bounds)
        Return Geometry.Centre(Geometry.BoundsOfPoints(Vertices))
    End Function

    Public Overridable Function GetSamplePoints() As IEnumerable(Of PointF)
        Return Vertices
    End Function

    Public Overridable Function GetRelevantAngles() As Single()
        Return Nothing
    End Function

    ''' <summary>
    ''' The outline as a path (made on demand, cached in m_objPath).
    ''' </summary>
    Protected Overridable Sub CreatePath()
        m_objPath = New GraphicsPath
        If Vertices.Count > 1 Then m_objPath.AddLines(Vertices.ToArray)
    End Sub

    Protected Overridable Sub DiscardPath()
        If m_objPath IsNot Nothing Then m_objPath.Dispose()
        m_objPath = Nothing
        m_rctBounds = RectangleF.Empty
    End Sub

    Public ReadOnly Property Path As GraphicsPath
        Get
            If m_objPath Is Nothing Then CreatePath()
            Return m_objPath
        End Get
    End Property

    ''' <summary>
    ''' Whether the click (page units) hits the shape; sngScale is pixels per page unit, so
    ''' tolerances stay the same on the screen at any zoom.
    ''' </summary>
    Public Overridable Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        Dim objPath As GraphicsPath = Me.Path
        If objPath Is Nothing OrElse objPath.PointCount = 0 Then Return Bounds.Contains(ptClick)
        If (bolTreatAsFilled OrElse Filled) AndAlso objPath.IsVisible(ptClick) Then Return True
        Dim sngWidth As Single = Math.Max(If(LineStyle Is Nothing, 1, LineStyle.Width), 0.1!) + HITTOLERANCE / Math.Max(sngScale, 0.01!)
        Using pn As New Pen(Color.Black, sngWidth)
            Return objPath.IsOutlineVisible(ptClick, pn)
        End Using
    End Function

    ''' <summary>
    ''' Pixels (on the screen) within which a click counts as on a line.
    ''' </summary>
    Public Const HITTOLERANCE As Single = 6

    ''' <summary>
    ''' Quick test against the bounds, then the detailed test.
    ''' </summary>
    Public Function HitTest(ByVal ptClick As PointF, ByVal sngScale As Single, Optional ByVal bolTreatAsFilled As Boolean = False) As Boolean
        If Status = StatusValues.Deleted Then Return False
        Dim rct As RectangleF = Bounds
        Dim sngMargin As Single = HITTOLERANCE / Math.Max(sngScale, 0.01!)
        rct.Inflate(sngMargin, sngMargin)
        If Not rct.Contains(ptClick) Then Return False
        Return HitTestDetailed(ptClick, sngScale, bolTreatAsFilled)
    End Function

    ''' <summary>
    ''' The page this shape is on, looking up through containers.
    ''' </summary>
    ''' <summary>
    ''' The shape on the page which holds this one (itself when it is on the page itself): a change
    ''' to a shape within another (an arc of a number arc line) is recorded for undo on the outer one.
    ''' </summary>
    Public Function OuterShape() As Shape
        Dim objShape As Shape = Me
        While TypeOf objShape.Parent Is Shape
            objShape = DirectCast(objShape.Parent, Shape)
        End While
        Return objShape
    End Function

    Public Function FindPage() As Page
        Dim objParent As IShapeParent = Parent
        Do
            If objParent Is Nothing Then Return Nothing
            If TypeOf objParent Is Page Then Return DirectCast(objParent, Page)
            If TypeOf objParent Is Shape Then
                objParent = DirectCast(objParent, Shape).Parent
            Else
                Return Nothing
            End If
        Loop
    End Function
#End Region

#Region " Drawing "
    ''' <summary>
    ''' Draws the shape: PrepareDraw makes the pens and brushes, InternalDraw uses them, DrawLabel
    ''' adds the label and ReleaseDraw disposes them. sngScale is pixels per page unit and
    ''' sngCoordScale the scale of the canvas' coordinates.
    ''' </summary>
    Public Overridable Sub Draw(ByVal gr As Canvas, ByVal sngScale As Single, ByVal sngCoordScale As Single, ByVal pnlView As StaticView, ByVal eBuffer As StaticView.InvalidationBuffer, Optional ByVal intFillAlpha As Integer = 255, Optional ByVal intEdgeAlpha As Integer = 255)
        If Status = StatusValues.Deleted Then Return
        Using objResources As New DrawResources(gr, sngScale, sngCoordScale)
            objResources.FillAlpha = intFillAlpha
            objResources.EdgeAlpha = intEdgeAlpha
            objResources.View = pnlView
            objResources.Buffer = eBuffer
            objResources.ViewIsFocal = pnlView IsNot Nothing AndAlso pnlView.IsFocal
            gr.StartGroup()
            PrepareDraw(objResources)
            ' With Display_Centres a shape which marks its centre (DrawCentre) does so in the view.
            If objResources.CentrePen Is Nothing AndAlso pnlView IsNot Nothing AndAlso pnlView.Settings.ReadBoolean(Config.Display_Centres) Then objResources.CentrePen = gr.CreateStroke(Color.FromArgb(intEdgeAlpha, Color.Black), 1 / sngScale)
            Try
                InternalDraw(gr, objResources)
                DrawLabel(gr, objResources)
            Finally
                ReleaseDraw()
                gr.EndGroup()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Draws the shape's outline in the highlight colour (shown for selected shapes).
    ''' </summary>
    Public Overridable Sub DrawHighlight(ByVal gr As Canvas, ByVal sngScale As Single, ByVal sngCoordScale As Single)
        If Status = StatusValues.Deleted Then Return
        Using objResources As New DrawResources(gr, sngScale, sngCoordScale)
            objResources.Highlight = True
            PrepareHighlight(objResources)
            Try
                InternalDraw(gr, objResources)
            Finally
                ReleaseDraw()
            End Try
        End Using
    End Sub

    Protected MustOverride Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)

    ''' <summary>
    ''' Makes the line pen, fill and text brush from the styles.
    ''' </summary>
    Protected Overridable Sub PrepareDraw(ByVal objResources As DrawResources)
        With objResources
            If LineStyle IsNot Nothing AndAlso LineStyle.Width > 0 AndAlso Not LineStyle.Colour.IsEmpty Then
                .MainPen = LineStyle.CreateStroke(.Graphics, .EdgeAlpha)
            End If
            If Filled Then .MainBrush = FillStyle.CreateFill(.Graphics, .FillAlpha)
            If TextStyle IsNot Nothing Then .TextBrush = .Graphics.CreateFill(Color.FromArgb(.EdgeAlpha * TextStyle.Colour.A \ 255, TextStyle.Colour))
            .Font = Font
        End With
    End Sub

    ''' <summary>
    ''' As PrepareDraw, but the pens are the highlight colour and nothing is filled.
    ''' </summary>
    Protected Overridable Sub PrepareHighlight(ByVal objResources As DrawResources)
        With objResources
            Dim sngWidth As Single = If(LineStyle Is Nothing, 1, LineStyle.Width) + 3 / Math.Max(.Scale, 0.01!)
            .MainPen = .Graphics.CreateStroke(CurrentHighlightColour, sngWidth)
            .MainPen.LineJoin = LineJoin.Round
            .MainPen.EndCap = LineCap.Round
        End With
    End Sub

    ''' <summary>
    ''' Called after drawing; the resources themselves are disposed with DrawResources.
    ''' </summary>
    Protected Overridable Sub ReleaseDraw()
    End Sub

    ''' <summary>
    ''' Draws the label text (LabelText) at the middle of the shape.
    ''' </summary>
    Protected Overridable Sub DrawLabel(ByVal gr As Canvas, ByVal objResources As DrawResources)
        If String.IsNullOrEmpty(LabelText) OrElse LabelMode = LabelModes.NotSupported OrElse objResources.TextBrush Is Nothing Then Return
        Dim sz As SizeF = gr.MeasureString(LabelText, Font)
        Dim pt As PointF = Middle()
        gr.DrawString(LabelText, Font, objResources.TextBrush, New RectangleF(pt.X - sz.Width / 2, pt.Y - sz.Height / 2, sz.Width + 1, sz.Height), GUIUtilities.StringFormatCentreCentre)
    End Sub

    Protected Overridable ReadOnly Property CurrentHighlightColour As Color
        Get
            Return HIGHLIGHTCOLOUR
        End Get
    End Property

    ''' <summary>
    ''' The text colour to use when the style gives none.
    ''' </summary>
    Protected Function GetDefaultTextColour() As Color
        If TextStyle IsNot Nothing AndAlso Not TextStyle.Colour.IsEmpty Then Return TextStyle.Colour
        Return Color.Black
    End Function

    ''' <summary>
    ''' Draws the cached path with the prepared pen and brush.
    ''' </summary>
    Protected Sub InternalDrawFromPath(ByVal gr As Canvas, ByVal objResources As DrawResources)
        gr.Path(Path, objResources.MainPen, objResources.MainBrush)
    End Sub

    ''' <summary>
    ''' An image of the shape drawn to fit the size, e.g. for palettes.
    ''' </summary>
    Public Function Thumbnail(ByVal sz As Size) As Bitmap
        Dim bmp As New Bitmap(Math.Max(1, sz.Width), Math.Max(1, sz.Height))
        Using gr As Graphics = Graphics.FromImage(bmp)
            gr.SmoothingMode = SmoothingMode.AntiAlias
            Dim rct As RectangleF = Bounds
            If rct.Width <= 0 OrElse rct.Height <= 0 Then Return bmp
            Dim sngScale As Single = Math.Min(sz.Width / rct.Width, sz.Height / rct.Height)
            gr.TranslateTransform(sz.Width / 2.0!, sz.Height / 2.0!)
            gr.ScaleTransform(sngScale, sngScale)
            gr.TranslateTransform(-Geometry.Centre(rct).X, -Geometry.Centre(rct).Y)
            Using objCanvas As New NetCanvas(gr, False)
                Draw(objCanvas, sngScale, 1, Nothing, StaticView.InvalidationBuffer.Base)
            End Using
        End Using
        Return bmp
    End Function
#End Region

#Region " Styles "
    ''' <summary>
    ''' The style object holding a style parameter (line, fill or text), or Nothing if the shape has
    ''' no such style. bolForSetting: the caller intends to change it.
    ''' </summary>
    Public Overridable Function StyleObjectForParameter(ByVal eParameter As Parameters, Optional ByVal bolForSetting As Boolean = False) As StyleBase
        Select Case eParameter
            Case Parameters.LineColour, Parameters.LinePattern, Parameters.LineWidth, Parameters.ArrowheadEndSize, Parameters.ArrowheadEndType, Parameters.ArrowheadStartSize, Parameters.ArrowheadStartType
                Return LineStyle
            Case Parameters.FillColour, Parameters.FillPattern
                If (Allows And AllowedActions.Fill) = 0 Then Return Nothing
                Return FillStyle
            Case Parameters.TextColour, Parameters.TextAlignment, Parameters.TextVerticalAlignment, Parameters.FontSize, Parameters.FontStyle, Parameters.FontFace
                Return TextStyle
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets a style parameter as the user changes it, and tells the shape.
    ''' </summary>
    Public Sub SetStyleValue(ByVal eParameter As Parameters, ByVal intValue As Integer)
        Dim objStyle As StyleBase = StyleObjectForParameter(eParameter, True)
        Dim intOld As Integer = objStyle(eParameter)
        objStyle.SetParameterValue(intValue, eParameter, StyleBase.Reason.UserChanged)
        NotifyStyleChanged(eParameter, intOld, intValue)
    End Sub

    ''' <summary>
    ''' Called after a style parameter changed value.
    ''' </summary>
    Public Overridable Sub NotifyStyleChanged(ByVal eParameter As Parameters, ByVal intOldValue As Integer, ByVal intNewValue As Integer)
        Select Case eParameter
            Case Parameters.FontFace, Parameters.FontSize, Parameters.FontStyle
                m_objFont = Nothing
                ClearTextCache()
                FormatText()
                If HasCaret Then Caret.LineHeight = 0 : CaretRealculateCoordinates(False)
        End Select
        DiscardPath()
    End Sub

    ''' <summary>
    ''' Applies the defaults of the shape kind; True if anything changed.
    ''' </summary>
    Public Overridable Function DefaultStylesApplied() As Boolean
        Return False
    End Function

    Public Overridable Sub NotifyEnvironmentChanged(ByVal eChange As EnvironmentChanges)
    End Sub

    ''' <summary>
    ''' The font of the shape's text.
    ''' </summary>
    Protected m_objFont As Font

    Public ReadOnly Property Font As Font
        Get
            If m_objFont Is Nothing Then m_objFont = TextStyle.CreateFont
            Return m_objFont
        End Get
    End Property
#End Region

#Region " Grab spots and moving "
    Public Overridable Function GetGrabSpots(ByVal sngScale As Single) As List(Of GrabSpot)
        Dim col As New List(Of GrabSpot)
        If IsProtected(ProtectOptions.Points) Then Return col
        For intIndex As Integer = 0 To Vertices.Count - 1
            col.Add(New GrabSpot(Me, GrabTypes.SingleVertex, Vertices(intIndex), intIndex))
        Next
        Return col
    End Function

    ''' <summary>
    ''' Starting to drag one of the grab spots; False refuses.
    ''' </summary>
    Public Overridable Function StartGrabMove(ByVal objMove As GrabMovement) As Boolean
        Return Not IsProtected(ProtectOptions.Points)
    End Function

    ''' <summary>
    ''' The drag moved: a single vertex follows the pointer.
    ''' </summary>
    Protected Overridable Sub DoGrabMove(ByVal objMove As GrabMovement)
        If objMove.GrabType = GrabTypes.SingleVertex AndAlso objMove.ShapeIndex >= 0 AndAlso objMove.ShapeIndex < Vertices.Count Then
            Vertices(objMove.ShapeIndex) = objMove.Current.Snapped
        End If
        DiscardPath()
    End Sub

    ''' <summary>
    ''' Snaps the dragged point to the angles of the neighbouring vertices.
    ''' </summary>
    Public Overridable Sub DoGrabAngleSnap(ByVal objMove As GrabMovement)
        If objMove.ShapeIndex > 0 AndAlso objMove.ShapeIndex < Vertices.Count Then
            objMove.Current.Snapped = Geometry.AngleSnapPoint(objMove.Current.Exact, Vertices(objMove.ShapeIndex - 1), -1)
        ElseIf objMove.ShapeIndex = 0 AndAlso Vertices.Count > 1 Then
            objMove.Current.Snapped = Geometry.AngleSnapPoint(objMove.Current.Exact, Vertices(1), -1)
        End If
    End Sub

    ''' <summary>
    ''' Applies a grab movement, notifying the parent of the change.
    ''' </summary>
    Public Sub GrabMove(ByVal objMove As GrabMovement)
        If objMove.Current.SnapMode = SnapModes.Angle Then DoGrabAngleSnap(objMove)
        Parent?.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
        DoGrabMove(objMove)
        m_rctBounds = RectangleF.Empty
        Status = StatusValues.Moved
        Parent?.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.Bounds Or IShapeParent.ChangeAffects.GrabSpots)
    End Sub

    ''' <summary>
    ''' Moves every vertex through the transformation (move, rotate, scale...).
    ''' </summary>
    Public Overridable Sub ApplyTransformation(ByVal objTransformation As Transformation)
        If Vertices.Count > 0 Then
            Dim aPoints() As PointF = Vertices.ToArray
            objTransformation.TransformPoints(aPoints)
            Vertices = aPoints.ToList
        End If
        DiscardPath()
        m_rctBounds = RectangleF.Empty
        ClearTextCache()
    End Sub

    ''' <summary>
    ''' Tidies the vertices to the snap mode (e.g. onto the grid); False if the shape became
    ''' unacceptable.
    ''' </summary>
    Public Overridable Function Tidy(ByVal eMode As SnapModes, ByVal objPage As Page) As Boolean
        If eMode = SnapModes.Grid AndAlso objPage IsNot Nothing Then
            For intIndex As Integer = 0 To Vertices.Count - 1
                Vertices(intIndex) = objPage.SnapToGrid(Vertices(intIndex))
            Next
            DiscardPath()
        End If
        Return True
    End Function

    ''' <summary>
    ''' The points that snap to other shapes when this shape is moved.
    ''' </summary>
    Public Overridable Function GetPointsWhichSnapWhenMoving() As List(Of UserSocket)
        Return Vertices.Select(Function(pt) UserSocket.CreateForPoint(pt)).ToList
    End Function

    ''' <summary>
    ''' The points other shapes may snap to.
    ''' </summary>
    Public Overridable Function GetSockets() As List(Of Socket)
        Dim col As New List(Of Socket)
        For intIndex As Integer = 0 To Vertices.Count - 1
            col.Add(New Socket(Me, intIndex, Vertices(intIndex)))
        Next
        Return col
    End Function

    ''' <summary>
    ''' The targets a floating point may snap to on this shape.
    ''' </summary>
    Public Overridable Function GenerateTargets(ByVal objFloat As UserSocket) As List(Of Target)
        Dim col As New List(Of Target)
        For intIndex As Integer = 0 To Vertices.Count - 1
            col.Add(New Target(Me, Vertices(intIndex), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, 0, intIndex))
        Next
        Return col
    End Function

    ''' <summary>
    ''' The point on line ptA-ptB of objShape nearest the floating point, as a target (Nothing if
    ''' the nearest point is beyond the ends, or already among colExisting).
    ''' </summary>
    Public Shared Function GenerateTargetOnOneLine(ByVal objShape As Shape, ByVal objFloat As UserSocket, ByVal ptA As PointF, ByVal ptB As PointF, ByVal colExisting As List(Of Target), ByVal intIndex As Integer) As Target
        If objFloat Is Nothing OrElse Geometry.ApproxEqual(ptA, ptB) Then Return Nothing
        Dim szLine As SizeF = Geometry.VectorTo(ptA, ptB)
        Dim sngT As Single = Geometry.ProjectionScalar(Geometry.VectorTo(ptA, objFloat.Position), szLine) / Geometry.Length(szLine)
        If sngT < 0 OrElse sngT > 1 Then Return Nothing
        Dim pt As PointF = ptA + Geometry.MultiplyBy(szLine, sngT)
        If colExisting IsNot Nothing AndAlso colExisting.Any(Function(X) Geometry.ApproxEqual(X.Position, pt)) Then Return Nothing
        Return New Target(objShape, pt, Target.Types.Line, objFloat, Target.Priorities.Standard, Geometry.VectorAngle(szLine), intIndex)
    End Function

    ''' <summary>
    ''' Draws the line on which a target lies, to show the user what is being snapped to.
    ''' </summary>
    Public Shared Sub DrawLineTargetGivenPoints(ByVal gr As Graphics, ByVal pn As Pen, ByVal intActivePhase As Integer, ByVal ptTarget As PointF, ByVal ptA As PointF, ByVal ptB As PointF)
        gr.DrawLine(pn, ptA, ptB)
    End Sub

    Public Overridable Sub DrawLineTarget(ByVal objTarget As Target, ByVal gr As Graphics, ByVal pn As Pen, ByVal intSize As Integer)
    End Sub

    ''' <summary>
    ''' Called when shapes this shape is linked to changed; True if this shape changed too.
    ''' </summary>
    Public Overridable Function PerformLinkedChanges(ByVal objTransaction As Transaction, ByVal frm As frmMain) As Boolean
        Return False
    End Function

    Public Overridable Sub UpdateReferencesIDsChanged(ByVal mapID As Mapping, ByVal objDocument As Document)
    End Sub

    ''' <summary>
    ''' The shapes this one makes when cut by the scissors (this one is then deleted), or Nothing
    ''' if it cannot be cut.
    ''' </summary>
    Public Overridable Function Cut(ByVal objScissors As Scissors, ByVal objTransaction As Transaction) As List(Of Shape)
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the scissors would cut this shape: it can be cut (its class has a Cut of its own)
    ''' and the scissors' line crosses it. The crossings found are taken away again.
    ''' </summary>
    Public Overridable Function IsCut(ByVal objScissors As Scissors) As Boolean
        If Not CanBeCut(Me.GetType) Then Return False
        CheckIntersectionsWithLine(objScissors, 0, 0, objScissors.CutStart, objScissors.CutEnd, False)
        Dim bolCrossed As Boolean = m_colIntersections.Any(Function(X) X.ContainsShape(objScissors))
        m_colIntersections.RemoveAll(Function(X) X.ContainsShape(objScissors))
        objScissors.Intersections.RemoveAll(Function(X) X.ContainsShape(Me))
        Return bolCrossed
    End Function

    Private Shared ReadOnly g_colCanBeCut As New Dictionary(Of Type, Boolean)

    Private Shared Function CanBeCut(ByVal typ As Type) As Boolean
        SyncLock g_colCanBeCut
            If Not g_colCanBeCut.ContainsKey(typ) Then g_colCanBeCut(typ) = typ.GetMethod("Cut", {GetType(Scissors), GetType(Transaction)}).DeclaringType IsNot GetType(Shape)
            Return g_colCanBeCut(typ)
        End SyncLock
    End Function
#End Region

#Region " Intersections "
    ''' <summary>
    ''' Works out where this shape crosses objShape, recording each Intersection on both. Shapes
    ''' hand themselves to the other's CheckIntersectionsWithLine / WithBezier.
    ''' </summary>
    Public Overridable Sub CheckIntersectionsWith(ByVal objShape As Shape)
        Dim aPoints() As PointF = Vertices.ToArray
        For intIndex As Integer = 0 To aPoints.Length - 2
            objShape.CheckIntersectionsWithLine(Me, intIndex, 0, aPoints(intIndex), aPoints(intIndex + 1), intIndex < aPoints.Length - 2)
        Next
    End Sub

    Public Overridable Sub CheckIntersectionsWithLine(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal sngShapeParameter As Single, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolIgnoreEndPoint As Boolean)
        Dim aPoints() As PointF = Vertices.ToArray
        For intIndex As Integer = 0 To aPoints.Length - 2
            DefaultCheckIntersectionBetweenLines(objShape, aPoints(intIndex), aPoints(intIndex + 1), intIndex < aPoints.Length - 2, intIndex, 0, ptA, ptB, bolIgnoreEndPoint, intShapeIndex, sngShapeParameter)
        Next
    End Sub

    Public Overridable Sub CheckIntersectionsWithBezier(ByVal objShape As Shape, ByVal intShapeIndex As Integer, ByVal Q() As PointF)
        Dim aPoints() As PointF = Vertices.ToArray
        For intIndex As Integer = 0 To aPoints.Length - 2
            DefaultCheckOneLineWithBezier(aPoints(intIndex), aPoints(intIndex + 1), intIndex, objShape, intShapeIndex, Q, intIndex < aPoints.Length - 2)
        Next
    End Sub

    Public Overridable Sub CheckIntersectionsWithSelf()
    End Sub

    Friend Overridable Sub AddIntersection(ByVal objIntersection As Intersection)
        m_colIntersections.Add(objIntersection)
    End Sub

    Public ReadOnly Property Intersections As List(Of Intersection)
        Get
            Return m_colIntersections
        End Get
    End Property

    Public Sub ClearIntersections()
        m_colIntersections.Clear()
    End Sub

    Public Sub RemoveIntersection(ByVal objIntersection As Intersection)
        m_colIntersections.Remove(objIntersection)
    End Sub

    ''' <summary>
    ''' A quick measure of how far apart two points are (the larger of the distances along X and
    ''' along Y).
    ''' </summary>
    Public Shared Function DirtyDistance(ByVal ptA As PointF, ByVal ptB As PointF) As Single
        Return Math.Max(Math.Abs(ptA.X - ptB.X), Math.Abs(ptA.Y - ptB.Y))
    End Function

    Public Function HasIntersectionWith(ByVal objShape As Shape) As Boolean
        Return m_colIntersections.Any(Function(X) X.OtherShape(Me) Is objShape)
    End Function

    ''' <summary>
    ''' Adds the shapes crossing this one to the list.
    ''' </summary>
    ''' <summary>
    ''' Adds objShape and every shape joined to it through intersections (directly or through
    ''' others) to the list.
    ''' </summary>
    Public Shared Sub AddIntersectingShapes(ByVal objShape As Shape, ByVal colShapes As List(Of Shape))
        If objShape Is Nothing OrElse colShapes.Contains(objShape) Then Return
        colShapes.Add(objShape)
        For Each objIntersection As Intersection In objShape.m_colIntersections.ToList
            AddIntersectingShapes(objIntersection.OtherShape(objShape), colShapes)
        Next
    End Sub

    ''' <summary>
    ''' Prepares the fill brush (if bolFilled) from the fill style.
    ''' </summary>
    Protected Shared Sub DefaultPrepareFillDraw(ByVal objFill As FillStyleC, ByVal objResources As DrawResources, ByVal bolFilled As Boolean)
        If Not bolFilled OrElse objFill Is Nothing OrElse objFill.Colour.A = 0 Then Return
        If objResources.MainBrush IsNot Nothing Then objResources.MainBrush.Dispose()
        objResources.MainBrush = objFill.CreateFill(objResources.Graphics, objResources.FillAlpha)
    End Sub

    ''' <summary>
    ''' Intersections of other shapes which lie at the same point as one on this shape.
    ''' </summary>
    Public Overridable Sub ConcurrentIntersections(ByVal pt As PointF, ByVal colIntersections As List(Of Intersection))
        For Each objIntersection As Intersection In m_colIntersections
            If Geometry.ApproxEqual(objIntersection.Position, pt) AndAlso Not colIntersections.Contains(objIntersection) Then colIntersections.Add(objIntersection)
        Next
    End Sub

    ''' <summary>
    ''' Records the crossing (if any) of line ptA1-ptA2 (this shape, index intIndexA) and ptB1-ptB2
    ''' (objOther, index intIndexB).
    ''' </summary>
    Protected Sub DefaultCheckIntersectionBetweenLines(ByVal objOther As Shape, ByVal ptA1 As PointF, ByVal ptA2 As PointF, ByVal bolIgnoreEndA As Boolean, ByVal intIndexA As Integer, ByVal sngParameterA As Single, ByVal ptB1 As PointF, ByVal ptB2 As PointF, ByVal bolIgnoreEndB As Boolean, ByVal intIndexB As Integer, ByVal sngParameterB As Single)
        Dim sngT, sngU As Single
        If Not Intersection.SegmentIntersection(ptA1, ptA2, ptB1, ptB2, sngT, sngU) Then Return
        If bolIgnoreEndA AndAlso sngT > 1 - 0.000001 Then Return
        If bolIgnoreEndB AndAlso sngU > 1 - 0.000001 Then Return
        Dim pt As PointF = ptA1 + Geometry.MultiplyBy(Geometry.VectorTo(ptA1, ptA2), sngT)
        Dim objIntersection As New Intersection(pt, Me, intIndexA, sngParameterA + sngT, objOther, intIndexB, sngParameterB + sngU)
        m_colIntersections.Add(objIntersection)
        objOther.AddIntersection(objIntersection)
    End Sub

    ''' <summary>
    ''' Records the crossings of the straight line ptA-ptB (this shape, index intIndex) with the
    ''' Bézier Q of objOther.
    ''' </summary>
    Protected Sub DefaultCheckOneLineWithBezier(ByVal ptA As PointF, ByVal ptB As PointF, ByVal intIndex As Integer, ByVal objOther As Shape, ByVal intOtherIndex As Integer, ByVal Q() As PointF, ByVal bolIgnoreEnd As Boolean)
        Dim colPairs As List(Of Intersection.BezierParameterPair) = Intersection.Bezier_LineIntersection(Q, ptA, ptB)
        If colPairs Is Nothing Then Return
        For Each objPair As Intersection.BezierParameterPair In colPairs
            Dim pt As PointF = Bezier.GetPoint(Q, objPair.Tp)
            Dim sngLine As Single = Intersection.LineParameter(ptA, ptB, pt)
            If bolIgnoreEnd AndAlso sngLine > 1 - 0.000001 Then Continue For
            Dim objIntersection As New Intersection(pt, Me, intIndex, sngLine, objOther, intOtherIndex, objPair.Tp, Intersection.CertaintyFromDepth(objPair.Recursion))
            m_colIntersections.Add(objIntersection)
            objOther.AddIntersection(objIntersection)
        Next
    End Sub

    ''' <summary>
    ''' The nearest intersection on line intIndex of this shape after ptFrom towards ptTo (exclusive
    ''' of ptFrom), or Nothing.
    ''' </summary>
    Protected Function FindLineSegmentIntersection(ByVal intIndex As Integer, ByVal ptFrom As PointF, ByVal ptTo As PointF) As Intersection
        Dim objBest As Intersection = Nothing
        Dim sngBest As Single = Single.MaxValue
        Dim sngLength As Single = Geometry.DistanceBetween(ptFrom, ptTo)
        For Each objIntersection As Intersection In m_colIntersections
            If objIntersection(Me) <> intIndex Then Continue For
            Dim sngDistance As Single = Geometry.DistanceBetween(ptFrom, objIntersection.Position)
            If sngDistance < Geometry.TOLERANCE OrElse sngDistance > sngLength + Geometry.TOLERANCE Then Continue For
            If Geometry.DistanceBetween(objIntersection.Position, ptTo) > sngLength Then Continue For
            If sngDistance < sngBest Then
                sngBest = sngDistance
                objBest = objIntersection
            End If
        Next
        Return objBest
    End Function

    ''' <summary>
    ''' The part of this shape's outline from an intersection to the next, going forward or back,
    ''' for walking round areas (Ant, Splatter); Nothing if there is none.
    ''' </summary>
    Public Overridable Function GetSegment(ByVal objFrom As Intersection, ByVal bolForward As Boolean) As Segment
        Dim intIndex As Integer = objFrom(Me)
        If intIndex < 0 OrElse intIndex >= Vertices.Count - 1 Then Return Nothing
        Dim ptEnd As PointF = If(bolForward, Vertices(intIndex + 1), Vertices(intIndex))
        If Geometry.ApproxEqual(ptEnd, objFrom.Position) Then Return Nothing
        Return New Segment(Me, objFrom.Position, ptEnd, intIndex, bolForward, FindLineSegmentIntersection(intIndex, objFrom.Position, ptEnd))
    End Function

    ''' <summary>
    ''' Whether this shape's outline runs along the segment.
    ''' </summary>
    Public Overridable Function ContainsSegment(ByVal objSegment As Segment) As Boolean
        If Not objSegment.IsLine Then Return False
        For intIndex As Integer = 0 To Vertices.Count - 2
            If Geometry.PointApproxOnLine(Vertices(intIndex), Vertices(intIndex + 1), objSegment.P(0)) AndAlso Geometry.PointApproxOnLine(Vertices(intIndex), Vertices(intIndex + 1), objSegment.EndPoint) Then Return True
        Next
        Return False
    End Function
#End Region

#Region " Saving and copying "
    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        Vertices = reader.ReadListPoints
        m_intDefinedVertices = Vertices.Count
        LineStyle = LineStyleC.Read(reader)
        FillStyle = FillStyleC.Read(reader)
        TextStyle = TextStyleC.Read(reader)
        m_eProtect = CType(reader.ReadInt32, ProtectOptions)
        LabelText = reader.ReadString
        Dim intFragments As Integer = reader.ReadInt32
        m_colFragments = New List(Of Fragment)
        For intIndex As Integer = 0 To intFragments - 1
            m_colFragments.Add(New Fragment With {.Index = intIndex, .Text = reader.ReadString, .HardBreak = reader.ReadBoolean})
        Next
        Status = StatusValues.Complete
        DiscardPath()
        m_objFont = Nothing
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(Vertices)
        LineStyle.Write(writer)
        FillStyle.Write(writer)
        TextStyle.Write(writer)
        writer.Write(CInt(m_eProtect))
        writer.Write(If(LabelText, ""))
        Dim colFragments As List(Of Fragment) = If(m_colFragments, New List(Of Fragment))
        writer.Write(colFragments.Count)
        For Each objFragment As Fragment In colFragments
            writer.Write(If(objFragment.Text, ""))
            writer.Write(objFragment.HardBreak)
        Next
    End Sub

    ''' <summary>
    ''' Loading from the old file format (LegacyReader); the kinds of shape which existed then
    ''' override this.
    ''' </summary>
    Public Overridable Sub LegacyLoad(ByVal objFile As LegacyReader)
        Throw New InvalidDataException("Shape " & Shape.ToString & " is not supported in old files")
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Dim shpOther As Shape = DirectCast(objOther, Shape)
        Vertices = New List(Of PointF)(shpOther.Vertices)
        m_intDefinedVertices = shpOther.m_intDefinedVertices
        If eDepth <> CopyDepth.Transform Then
            LineStyle = shpOther.LineStyle.Clone
            FillStyle = shpOther.FillStyle.Clone
            TextStyle = shpOther.TextStyle.Clone
            m_eProtect = shpOther.m_eProtect
            LabelText = shpOther.LabelText
            m_objFont = Nothing
            If shpOther.m_colFragments Is Nothing Then
                m_colFragments = Nothing
            Else
                m_colFragments = shpOther.m_colFragments.Select(Function(X) X.Clone).ToList
            End If
        End If
        If eDepth = CopyDepth.Undo OrElse eDepth = CopyDepth.UndoRedo Then
            Status = shpOther.Status
            Parent = shpOther.Parent
        ElseIf shpOther.Status <> StatusValues.Creating Then
            Status = StatusValues.Complete
        End If
        DiscardPath()
        m_rctBounds = RectangleF.Empty
    End Sub

    ''' <summary>
    ''' A new shape of the same kind with the same content (and a new ID).
    ''' </summary>
    Public Overloads Function Clone() As Shape
        Dim objNew As Shape = DirectCast(Datum.Create(TypeByte), Shape)
        objNew.CopyFrom(Me, CopyDepth.Duplicate, Mapping.Ignore)
        Return objNew
    End Function

    ''' <summary>
    ''' Releases what the shape holds (images, caret); the shape stays usable for undo.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If HasCaret Then CaretLose()
        DiscardPath()
    End Sub

    Public Overrides Function IdenticalTo(ByVal objOther As Datum) As Boolean
        If Not MyBase.IdenticalTo(objOther) Then Return False
        Dim shpOther As Shape = DirectCast(objOther, Shape)
        If shpOther.Vertices.Count <> Vertices.Count Then Return False
        For intIndex As Integer = 0 To Vertices.Count - 1
            If Not Geometry.ApproxEqual(Vertices(intIndex), shpOther.Vertices(intIndex)) Then Return False
        Next
        If Not LineStyle.IdenticalTo(shpOther.LineStyle) OrElse Not FillStyle.IdenticalTo(shpOther.FillStyle) OrElse Not TextStyle.IdenticalTo(shpOther.TextStyle) Then Return False
        Return m_eProtect = shpOther.m_eProtect AndAlso LabelText = shpOther.LabelText AndAlso Text = shpOther.Text
    End Function
#End Region

End Class
