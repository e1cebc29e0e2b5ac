' Draws a horizontal number line between two vertices and lets the user add arcs that jump between
' points along it, each arc carrying three text labels. The outer class owns the arcs in
' m_colArcs, draws them over the line, forwards change notices upward and handles keys that act on
' the whole line. A new arc starts in DoDoubleClick, follows the pointer through Float, is
' accepted or rejected by Complete, and joins the list in OnConclude. After any arc is added,
' moved or loaded, RecalculateHigher re-derives which arcs are drawn twice as tall because they
' enclose another. Tab, Enter and arrow handling walk the arcs in left-to-right order by middle X,
' moving the caret between fragments and across arcs.
Imports System.Text
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Xml.Serialization

''' <summary>
''' Acts as both the parent of its arcs (forwarding their notifications) and their container
''' (exposing m_colArcs as Contents). The line itself is the segment Vertices(0) to Vertices(1),
''' assumed left to right by the grab limits below.
''' </summary>
Public Class NumberArcLine
    Inherits BaseLine
    Implements IShapeParent, IShapeContainer
    ''' <summary>
    ''' One arc sitting on the parent line. Vertices(0) is where the arc starts and Vertices(1)
    ''' where it ends; both share the line's Y, and the end may lie left or right of the start. Its
    ''' three fragments are the start label, the label above the arc and the end label.
    ''' </summary>
    Friend Class NumberArc
        Inherits Shape
        ''' <summary>
        ''' New PointF(1) gives a two-element array, indices 0 and 1, filled in by Start or Load.
        ''' </summary>
        Friend Vertices() As PointF = New PointF(1) {}
        ''' <summary>
        ''' Used only by the parent's keyboard creation path, which moves the new arc's end this
        ''' many units from its start.
        ''' </summary>
        Public Const MINIMUMARC As Single = 10
        ''' <summary>
        ''' True when the last Float left the end exactly at the snapped pointer X, or after a nudge
        ''' reset, Load or CopyFrom. Complete and CompleteRetrospective reject the arc while it is
        ''' false, and InternalDraw draws a different curve for it.
        ''' </summary>
        Private m_bolValid As Boolean
        ''' <summary>
        ''' Serves as both the minimum horizontal length of an arc and the height of its curve above
        ''' the line; the height doubles when Higher is set.
        ''' </summary>
        Private Const ARCHEIGHT As Single = 10
        Public Overrides ReadOnly Property Shape() As Shapes
            Get
                Return Shapes.NumberArc
            End Get
        End Property
        Public Overrides ReadOnly Property Flags() As GeneralFlags
            Get
                Return GeneralFlags.DisallowResetToolAfterCreation Or GeneralFlags.PromptExistingAsNew Or GeneralFlags.NoEmptyLabelMessage Or GeneralFlags.NotWithinContainer
            End Get
        End Property
        Public Overrides ReadOnly Property Allows() As AllowedActions
            Get
                Return AllowedActions.Typing
            End Get
        End Property
        Public Overrides ReadOnly Property Centre() As PointF
            Get
                ' Also used by InternalDraw as a control point for the curve of an arc whose end
                ' is not yet valid.
                Return MidPoint(Vertices(0), Vertices(1))
            End Get
        End Property
        Public Overrides ReadOnly Property LabelMode() As LabelModes
            Get
                Return LabelModes.IntrinsicOnly
            End Get
        End Property
        Protected Overrides ReadOnly Property LabelPosition() As LabelPositions
            Get
                Return LabelPositions.TextShape
            End Get
        End Property
        Public Overrides Function AllowVerbWhenComplete(eVerb As frmMain.Verbs) As Boolean
            ' Increment and Decrement stay available after completion so the end of a finished arc
            ' can still be nudged through OtherVerb.
            If eVerb = frmMain.Verbs.Increment Or eVerb = frmMain.Verbs.Decrement Then Return True
            Return MyBase.AllowVerbWhenComplete(eVerb)
        End Function
        Private ReadOnly Property Line() As NumberArcLine
            Get
                ' Parent is converted implicitly to NumberArcLine, so every member that uses Line
                ' needs the arc to be parented to a line first; DoDoubleClick sets Parent before
                ' starting creation and Load/CopyFrom on the line reparent each arc.
                Return Parent
            End Get
        End Property
        Public Overrides Function SnapNext(eRequested As SnapModes) As SnapModes
            Return SnapModes.Shape
        End Function
        Public Overrides Sub Diagnostic(output As StringBuilder)
            output.Append("From: ")
            output.Append(" - ")
            output.AppendLine()
        End Sub
        ''' <summary>
        ''' Builds prompts for three states: still being created, complete with no caret, and
        ''' complete while typing. Protected text or protected shapes suppress the typing and delete
        ''' prompts, and the Pointer_User and Keyboard_User settings pick the prompt wording.
        ''' </summary>
        Public Overrides Function GetPrompts() As List(Of Prompt)
            Dim lst As New List(Of Prompt)
            If IsProtected(ProtectOptions.Protect) Then lst.Add(New Prompt(ShapeVerbs.Choose, "ShapeProtected", "", ""))
            If Status <> StatusValues.Complete Then
                lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_EndArc", "NumberArcLine_EndArc", ""))
                If Not AM.CurrentConfig.Pointer_User Then lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_IncDec", "NumberArcLine_IncDec", ""))
                lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_CancelArc", "NumberArcLine_CancelArc", ""))
            ElseIf Not HasCaret Then
                If AM.CurrentConfig.Pointer_User Then
                    If Not IsProtected(ProtectOptions.Text) Then lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberArcLine_StartTyping_Pointer", "back", ""))
                    If Not IsProtected(ProtectOptions.Protect) Then lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberArcLine_DeleteArc_Pointer", "Verb_64_Delete", ""))
                    lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberArcLine_Tab_Pointer", "Prompts_Tab_Keys", ""))
                Else
                    If Not IsProtected(ProtectOptions.Text) Then lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_StartTyping", "NumberArcLine_StartTyping", ""))
                    If Not IsProtected(ProtectOptions.Protect) Then lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_DeleteArc", "NumberArcLine_DeleteArc", ""))
                    lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_Tab", "NumberArcLine_Tab", ""))
                End If
                If AM.CurrentConfig.Keyboard_User Then
                    lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_NewArc_Keyboard", "NumberArcLine_NewArc", ""))
                Else
                    lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_NewArc_Mouse", "NumberArcLine_NewArc", ""))
                End If
            Else
                lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_TypeMove", "NumberArcLine_TypeMove", ""))
                ' The caret is moving onward unless it sits on the end label (fragment 2) of the
                ' arc that is last in m_colArcs, which is insertion order rather than
                ' left-to-right order; in that one case the stop-typing prompt is shown instead.
                If Caret.FragmentIndex < 2 OrElse Line.m_colArcs.IndexOf(Me) < Line.m_colArcs.Count - 1 Then
                    If AM.CurrentConfig.Pointer_User Then
                        lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_TypeEnter", "back", ""))
                    Else
                        lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_TypeEnter_Pointer", "NumberArcLine_TypeMove", ""))
                    End If
                ElseIf AM.CurrentConfig.Pointer_User Then
                    lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_StopTyping", "back", ""))
                Else
                    lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_StopTyping_Pointer", "NumberArcLine_StopTyping", ""))
                End If
            End If
            Return lst
        End Function
        ''' <summary>
        ''' +1 when the arc runs left to right (end at or right of start), -1 otherwise. Nudges and
        ''' caret moves multiply by it so that fragment order maps onto screen direction.
        ''' </summary>
        Private ReadOnly Property Sign() As Integer
            Get
                If Vertices(1).X >= Vertices(0).X Then Return 1
                Return -1
            End Get
        End Property
        Public Overrides Function Start(objPosition As EditableView.ClickPosition) As VerbResult
            Vertices(0) = objPosition.Snapped
            ' The first float position puts the end ARCHEIGHT units from the start, leftwards when
            ' the parent is Backwards. Example: start at X=50 on a forward line gives an end at
            ' X=60.
            Vertices(1) = New PointF(Vertices(0).X + ARCHEIGHT * If(Line.Backwards, -1, 1).ToSng, Vertices(0).Y)
            ' Each new arc gets its own default text style, centred so labels sit centred on their
            ' anchor points.
            TextStyle = New TextStyleC
            TextStyle.SetDefaults()
            TextStyle.Alignment = StringAlignment.Center
            Engine.NotifyKeyApplicabilityChanged()
            Return VerbResult.Continuing
        End Function
        Public Overrides Function Cancel(objPosition As EditableView.ClickPosition) As VerbResult
            Engine.NotifyKeyApplicabilityChanged()
            Return VerbResult.Destroyed
        End Function
        Public Overrides Function Float(objPosition As EditableView.ClickPosition) As VerbResult
            If If(Line.Arcs.Count = 0, Line.Backwards, objPosition.Exact.X < Vertices(0).X) Then
                Vertices(1) = New PointF(Max(Min(Vertices(0).X - ARCHEIGHT, objPosition.Snapped.X), Line.Vertices(0).X), Vertices(0).Y)
            Else
                Vertices(1) = New PointF(Min(Max(Vertices(0).X + ARCHEIGHT, objPosition.Snapped.X), Line.Vertices(1).X), Vertices(0).Y)
            End If
            ' Valid only when no clamping changed the pointer X; in the example above 60 differs
            ' from 55, so the arc stays invalid until the pointer passes 60.
            m_bolValid = (Vertices(1).X = objPosition.Snapped.X)
            ' Clearing m_rctBounds throughout this file forces the cached bounds to be recomputed
            ' on next use.
            m_rctBounds = RectangleF.Empty
            Return VerbResult.Continuing
        End Function
        ''' <summary>
        ''' A single choose action finishes the arc at its current floated end.
        ''' </summary>
        Public Overrides Function Choose(objPosition As EditableView.ClickPosition) As VerbResult
            Return Complete(objPosition)
        End Function
        Public Overrides Function Complete(objPosition As EditableView.ClickPosition) As VerbResult
            TextStyle.Alignment = StringAlignment.Center
            ' An arc whose end was clamped cannot be completed, so the user must move to a
            ' reachable position first.
            If Not m_bolValid Then Return VerbResult.Rejected
            FormatText()
            ' Selecting only the new arc lets the following keys (Enter, Tab, nudges) act on it
            ' straight away.
            FindPage.SelectOnly(Me)
            Engine.NotifyKeyApplicabilityChanged()
            Return VerbResult.Completed
        End Function
        ''' <summary>
        ''' Completion path without selection or key-applicability updates; it still needs a valid
        ''' end and lays out the text.
        ''' </summary>
        Public Overrides Function CompleteRetrospective() As VerbResult
            If Not m_bolValid Then Return VerbResult.Rejected
            FormatText()
            Return VerbResult.Completed
        End Function
        ''' <summary>
        ''' Adds the finished arc to its line inside the transaction; the line is passed to the
        ''' transaction's Edit before its arc list changes. Heights are then recalculated because
        ''' the new arc may enclose, or be enclosed by, an existing one.
        ''' </summary>
        Public Overrides Sub OnConclude(objTransaction As Transaction)
            Dim objNumberArcLine As NumberArcLine
            objNumberArcLine = Parent
            objTransaction.Edit(objNumberArcLine)
            objNumberArcLine.m_colArcs.Add(Me)
            Line.RecalculateHigher()
        End Sub
        ''' <summary>
        ''' Turns a click on a finished arc into typing: the hit section Text0..Text2 becomes
        ''' fragment index 0..2 by subtraction. Clicks on the curve or outside return Unchanged, as
        ''' does a click on a start label that is hidden because another arc ends at this start.
        ''' </summary>
        Public Overrides Function ClickExisting(objPosition As EditableView.ClickPosition) As VerbResult
            Dim eSection As Sections
            eSection = HitTestSections(objPosition.Exact)
            If eSection = NumberArcLine.Sections.Text0 AndAlso Not FirstTextAllowed() Then Return VerbResult.Unchanged
            If eSection < Sections.Text0 Then Return VerbResult.Unchanged
            CaretGain(eSection - Sections.Text0, False)
            Return VerbResult.Continuing
        End Function
        Public Overrides Function OtherVerb(objPosition As EditableView.ClickPosition, eVerb As frmMain.Verbs) As VerbResult
            Dim sngDelta As Single
            ' Pad input nudges by 3 units per step, any other source by 1.
            sngDelta = If(objPosition.Source = EditableView.ClickPosition.Sources.Pad, 3, 1)
            Select Case eVerb
                Case frmMain.Verbs.Increment
                    ' Increment moves the end away from the start in the arc's own direction, so
                    ' it always lengthens the arc. If the new end breaks EndValid, or the arc is
                    ' invalid, the end resets to ARCHEIGHT from the start and the arc becomes
                    ' valid. Only fragments 1 and 2 are re-laid out because fragment 0 depends
                    ' only on the start.
                    If EndValid(Vertices(1).X + sngDelta * Sign) AndAlso m_bolValid Then
                        Vertices(1) += New SizeF((sngDelta * Sign).ToSng, 0)
                        FormatText(1)
                    Else
                        Vertices(1).X = Vertices(0).X + ARCHEIGHT * Sign
                        m_bolValid = True
                    End If
                    ' Any change of length can change which arcs enclose others, so heights are
                    ' recalculated after every nudge.
                    Line.RecalculateHigher()
                    Return VerbResult.Continuing
                Case frmMain.Verbs.Decrement
                    ' Decrement shortens the arc by the same rule. Example: start 50, end 60, one
                    ' unit down gives 59, which fails the ARCHEIGHT minimum, so the end is reset
                    ' back to 60.
                    If EndValid(Vertices(1).X - sngDelta * Sign) And m_bolValid Then
                        Vertices(1) -= New SizeF((sngDelta * Sign).ToSng, 0)
                        FormatText(1)
                    Else
                        Vertices(1).X = Vertices(0).X + ARCHEIGHT * Sign
                        m_bolValid = True
                    End If
                    Line.RecalculateHigher()
                    Return VerbResult.Continuing
                Case Else
                    Return MyBase.OtherVerb(objPosition, eVerb)
            End Select
        End Function
        ''' <summary>
        ''' Accepts X as an end only on the side the end already occupies, at least ARCHEIGHT from
        ''' the start and not past that side's end of the line, so an end can never cross over the
        ''' start. Example: start 50 going right on a 0 to 100 line accepts 60 to 100.
        ''' </summary>
        Private Function EndValid(X As Single) As Boolean
            If Vertices(1).X < Vertices(0).X Then
                Return X <= Vertices(0).X - ARCHEIGHT AndAlso X >= Line.Vertices(0).X
            Else
                Return X >= Vertices(0).X + ARCHEIGHT AndAlso X <= Line.Vertices(1).X
            End If
        End Function
        Public Overrides Sub DoDoubleClick(objView As EditableView, eSource As EditableView.ClickPosition.Sources)
            ' Double-clicking on an arc behaves like double-clicking on its line, starting a new
            ' arc.
            Line.DoDoubleClick(objView, eSource)
        End Sub
        Public Overrides Function DoubleClickText() As String
            Return Line.DoubleClickText()
        End Function
        ''' <summary>
        ''' Set only by the parent's RecalculateHigher and CopyFrom; true doubles the curve height
        ''' so an enclosing arc clears the arcs inside it.
        ''' </summary>
        Private m_bolHigher As Boolean = False
        Public Property Higher() As Boolean
            Get
                Return m_bolHigher
            End Get
            Set(ByVal bolValue As Boolean)
                ' Returning early on an unchanged value keeps the bounds cache when heights are
                ' recalculated but do not change.
                If bolValue = m_bolHigher Then Return
                m_rctBounds = RectangleF.Empty
                m_bolHigher = bolValue
            End Set
        End Property
        Protected Overrides Function CalculateBounds() As RectangleF
            ' The arc's bounds cover both the area under the curve and its laid-out text.
            Return RectangleF.Union(LineBounds(), CalculateTextBounds())
        End Function
        ''' <summary>
        ''' Rectangle from the arc's left end to its right end, extending upward from the line by
        ''' the curve height. Example: start 50, end 30, Y=100, not higher gives (30, 90, 20, 10).
        ''' </summary>
        Private Function LineBounds() As RectangleF
            Dim sngHeight As Single = ARCHEIGHT * If(m_bolHigher, 2, 1).ToSng
            If Vertices(1).X < Vertices(0).X Then
                Return New RectangleF(Vertices(1).X, Vertices(1).Y - sngHeight, Vertices(0).X - Vertices(1).X, sngHeight)
            Else
                Return New RectangleF(Vertices(0).X, Vertices(0).Y - sngHeight, Vertices(1).X - Vertices(0).X, sngHeight)
            End If
        End Function
        ''' <summary>
        ''' Grows the base refresh area by half the line width (integer division, so a width of 3
        ''' gives 1 unit each side) only when the width exceeds 1. A shadow adds 1 to the width and
        ''' 2 units to the size, and every non-empty fragment's bounds are added.
        ''' </summary>
        Public Overrides Function RefreshBounds(Optional bolWithShadow As Boolean = False) As RectangleF
            Dim rctResult As RectangleF, singThickness As Single
            rctResult = MyBase.RefreshBounds(bolWithShadow)
            singThickness = LineStyle.Width
            If bolWithShadow Then singThickness += 1
            If singThickness > 1 Then rctResult.Inflate(singThickness \ 2, singThickness \ 2)
            If bolWithShadow Then
                rctResult.Width += 2
                rctResult.Height += 2
            End If
            ' Empty fragments are left out, so their 5 by 5 minimum boxes from FormatText do not
            ' enlarge the area to repaint.
            Return RectangleF.Union(rctResult, UnionRectangles((From X As Fragment In m_colFragments Where X.Text <> "").Select(Function(f) f.Bounds)))
        End Function
        Public Overrides Function HitTestDetailed(ptClick As PointF, sngScale As Single, bolTreatAsFilled As Boolean) As Boolean
            ' The Sections result is converted to Boolean, so None (zero) is a miss and any other
            ' section a hit.
            Return HitTestSections(ptClick)
        End Function
        ''' <summary>
        ''' After the ends move, each fragment is re-placed from the new vertices; fragment sizes
        ''' are kept as measured.
        ''' </summary>
        Public Overrides Sub ApplyTransformation(objTransformation As Transformation)
            MyBase.ApplyTransformation(objTransformation)
            objTransformation.TransformPoints(Vertices)
            For Each objFragment In m_colFragments
                PlaceFragment(objFragment)
            Next
            m_rctBounds = RectangleF.Empty
        End Sub
        ''' <summary>
        ''' Fragments are tested before the curve's box, so text wins where they overlap; fragment
        ''' index intI maps onto Text0 + intI. All three fragments are tested, and ClickExisting
        ''' discards a hit on a hidden start label.
        ''' </summary>
        Public Function HitTestSections(ptClick As PointF) As Sections
            For intI As Integer = 0 To 2
                If m_colFragments(intI).Bounds.Contains(ptClick) Then Return Sections.Text0 + intI
            Next
            If LineBounds.Contains(ptClick) Then Return Sections.Arc
            Return Sections.None
        End Function
        ''' <summary>
        ''' The Y of the moved vertex is forced to the start's Y so the arc stays level on the line;
        ''' labels follow because every fragment is re-placed.
        ''' </summary>
        Public Sub MoveVertex(intIndex As Integer, sngX As Single)
            Vertices(intIndex) = New PointF(sngX, Vertices(0).Y)
            m_rctBounds = RectangleF.Empty
            For Each objFragment In m_colFragments
                PlaceFragment(objFragment)
            Next objFragment
        End Sub
        ''' <summary>
        ''' Offers both ends as vertex snap targets so other shapes can attach at an arc's start or
        ''' end.
        ''' </summary>
        Public Overrides Function GenerateTargets(objFloat As UserSocket) As List(Of Target)
            Dim objTarget As Target
            Dim lstTargets As New List(Of Target)
            objTarget = New Target(Me, Vertices(0), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, Math.PI / 2, -1)
            lstTargets.Add(objTarget)
            objTarget = New Target(Me, Vertices(1), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, Math.PI / 2, -1)
            lstTargets.Add(objTarget)
            Return lstTargets
        End Function
        ''' <summary>
        ''' Left and Right give the span regardless of direction; RecalculateHigher and the parent's
        ''' grab limits compare spans with them.
        ''' </summary>
        Public ReadOnly Property Left As Single
            Get
                Return Min(Vertices(0).X, Vertices(1).X)
            End Get
        End Property
        Public ReadOnly Property Right As Single
            Get
                Return Max(Vertices(0).X, Vertices(1).X)
            End Get
        End Property
        Public Overrides Function GetGrabSpots(sngScale As Single) As List(Of GrabSpot)
            ' No grab handles are offered while any arc of the same line holds the caret.
            If Line.Arcs.Contains(g_shpCaret) Then Return Nothing
            Return New List(Of GrabSpot) From {New GrabSpot(Me, GrabTypes.SingleVertex, Vertices(0), 0), New GrabSpot(Me, GrabTypes.SingleVertex, Vertices(1), 1)}
        End Function
        ''' <summary>
        ''' Vertex drags are limited rather than clamped: a position that would make the arc shorter
        ''' than ARCHEIGHT, flip its direction or leave the line is ignored and the arc keeps its
        ''' shape. Example: start 50, end 70, dragging the start to 65 fails 65 &gt; 70 - 10 and is
        ''' ignored.
        ''' </summary>
        Protected Overrides Sub DoGrabMove(objMove As GrabMovement)
            Dim sngX As Single
            If objMove.GrabType <> GrabTypes.SingleVertex Then
                MyBase.DoGrabMove(objMove)
            Else
                sngX = objMove.Current.Snapped.X
                Select Case objMove.ShapeIndex Mod 2
                    Case 0
                        If Vertices(0).X > Vertices(1).X Then
                            If sngX < Vertices(1).X + ARCHEIGHT Then Exit Sub
                            If sngX > Line.Vertices(1).X Then Exit Sub
                        Else
                            If sngX > Vertices(1).X - ARCHEIGHT Then Exit Sub
                            If sngX < Line.Vertices(0).X Then Exit Sub
                        End If
                    Case 1
                        If Not EndValid(sngX) Then Exit Sub
                End Select
                ' ShapeIndex Mod 2 selects which end is moved; other grab types go to the base
                ' class.
                MoveVertex(objMove.ShapeIndex Mod 2, sngX)
                m_rctBounds = RectangleF.Empty
                Line.RecalculateHigher()
            End If
        End Sub
        Public Overrides Function StartGrabMove(objGrab As GrabMovement) As Boolean
            ' Grabbed ends snap to shapes, which includes the line and other arcs' end targets.
            objGrab.SnapMode = SnapModes.Shape
            Return MyBase.StartGrabMove(objGrab)
        End Function
        ''' <summary>
        ''' Arcs have no line style of their own; colour and width always come from the parent line.
        ''' </summary>
        Private ReadOnly Property LineStyle As LineStyleC
            Get
                Return DirectCast(Parent, NumberArcLine).LineStyle
            End Get
        End Property
        Protected Overrides Sub PrepareDraw(objResources As DrawResources)
            Dim sngThickness As Single
            MyBase.PrepareDraw(objResources)
            sngThickness = LineStyle.Width
            ' Wireframe drawing replaces the style width with 25.4 / (DpiX × Scale), a thin stroke
            ' that shrinks as DPI or zoom grows.
            If Lined.WireFrame Then sngThickness = 25.4! / (objResources.Graphics.DpiX * objResources.Scale)
            ' Full edge alpha uses the style colour as is; otherwise the alpha is combined with
            ' the colour.
            If objResources.EdgeAlpha = 255 Then
                objResources.MainPen = objResources.Graphics.CreateStroke(LineStyle.Colour, sngThickness.ToSng)
            Else
                objResources.MainPen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.EdgeAlpha, LineStyle.Colour), sngThickness.ToSng)
            End If
            objResources.MainPen.MiterLimit = 2.0!
        End Sub
        Protected Overrides Sub PrepareHighlight(objResources As DrawResources)
            Dim singWidth As Single
            MyBase.PrepareHighlight(objResources)
            singWidth = LineStyle.Width
            ' The highlight stroke is 1.1 units wider than the line, with round joins, so it shows
            ' around the normal stroke.
            objResources.MainPen = objResources.Graphics.CreateStroke(CurrentHighlightColour, singWidth + 1.1!)
            objResources.MainPen.LineJoin = LineJoin.Round
            objResources.MainPen.MiterLimit = 2.0!
            ' While typing, a second pen is prepared so InternalDraw outlines the fragment holding
            ' the caret.
            If HasCaret Then objResources.TextBoundsPen = objResources.Graphics.CreateStroke(CurrentHighlightColour, 1.2!)
        End Sub
        Protected Overrides Sub InternalDraw(gr As Canvas, objResources As DrawResources)
            Dim ptOffset As SizeF

            If objResources.MainPen IsNot Nothing Then
                ' Offset lifts the curve's control points straight up by the arc height, doubled
                ' for Higher arcs.
                ptOffset = New SizeF(0, -ARCHEIGHT * If(m_bolHigher, 2, 1).ToSng)
                ' A valid arc is a symmetric arch from start to end; an invalid one ends in the
                ' air above Vertices(1), using Centre as a middle control, which marks the floated
                ' end as not yet accepted.
                If m_bolValid = False Then
                    gr.DrawBezier(Vertices(0), Vertices(0) + ptOffset, Centre + ptOffset, Vertices(1) + ptOffset, objResources.MainPen)
                Else
                    gr.DrawBezier(Vertices(0), Vertices(0) + ptOffset, Vertices(1) + ptOffset, Vertices(1), objResources.MainPen)
                End If
            End If
            If objResources.TextBoundsPen IsNot Nothing Then gr.Rectangle(Caret.Fragment.Bounds, objResources.TextBoundsPen, Nothing)
        End Sub
        ''' <summary>
        ''' Labels are drawn only for allowed fragments, so a start label hidden by another arc
        ''' ending here never shows. Text selection is drawn only in the base and current buffers,
        ''' and the caret bar only when this arc holds g_shpCaret, the blink state is on and the
        ''' view is focal.
        ''' </summary>
        Protected Overrides Sub DrawLabel(gr As Canvas, objResources As DrawResources)
            Dim objFragment As Fragment
            TextStyle.EnsureFont(m_objFont, objResources.CoordScale)
            If HasSelection AndAlso (objResources.Buffer = StaticView.InvalidationBuffer.Base Or objResources.Buffer = StaticView.InvalidationBuffer.Current) Then
                DrawTextSelection(gr, objResources)
            End If
            If objResources.TextBrush Is Nothing Then Return
            For Each objFragment In AllowedFragments()
                gr.DrawString(objFragment.Text, m_objFont, objResources.TextBrush, objFragment.Bounds, GUIUtilities.StringFormatFindCharacter)
            Next
            If g_shpCaret Is Me AndAlso g_bolCaretAnimateState AndAlso objResources.ViewIsFocal Then _
                gr.Rectangle(Caret.Location.X - CARETLEFTOFFSET, Caret.Location.Y, CARETWIDTH, Caret.LineHeight, Nothing, gr.BlackBrush)
        End Sub
        ''' <summary>
        ''' Creates exactly three empty fragments with hard breaks; many members index fragments 0
        ''' to 2 directly, so the count must stay three.
        ''' </summary>
        Public Sub New()
            m_colFragments = New List(Of Fragment)
            For I As Integer = 0 To 2
                m_colFragments.Add(New Fragment With {.Index = I, .HardBreak = True, .Text = ""})
            Next I
        End Sub
        ''' <summary>
        ''' Fragment 0 centres under the start and fragment 2 under the end, both 2 units below the
        ''' line; fragment 1 centres above the arc midpoint with its bottom 2 units below the arc's
        ''' top edge. Example: Y=100, not higher, height 6 gives Y=86, bottom 92.
        ''' </summary>
        Protected Overrides Function PlaceFragment(objNew As Fragment) As Boolean
            Select Case objNew.Index
                Case 0
                    objNew.Bounds.X = Vertices(0).X - objNew.Bounds.Width / 2
                    objNew.Bounds.Y = Vertices(0).Y + 2
                Case 1
                    objNew.Bounds.X = (Vertices(0).X + Vertices(1).X) / 2 - objNew.Bounds.Width / 2
                    objNew.Bounds.Y = Vertices(0).Y - ARCHEIGHT * If(Higher, 2, 1).ToSng + 2 - objNew.Bounds.Height
                Case 2
                    objNew.Bounds.X = Vertices(1).X - objNew.Bounds.Width / 2
                    objNew.Bounds.Y = Vertices(1).Y + 2
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Measures each fragment from intFromFragment to 2 with a 1000-unit width limit, keeping
        ''' at least 5 by 5 so empty labels still have a clickable box. StartOffset counts
        ''' characters before each fragment, starting from the first re-laid fragment's existing
        ''' offset. Example: texts "3", "", "12" from 0 give offsets 0, 1, 1.
        ''' </summary>
        Protected Overrides Sub FormatText(Optional intFromFragment As Integer = 0)
            Dim sngPosition As Integer, objFragment As Fragment, objSize As SizeF

            TextStyle.EnsureFont(m_objFont, -1)
            sngPosition = m_colFragments(intFromFragment).StartOffset
            For intI As Integer = intFromFragment To 2
                objFragment = m_colFragments(intI)
                objSize = NetCanvas.MeasurementInstance.MeasureString(objFragment.Text, m_objFont, 1000, Nothing)
                objFragment.Bounds.Width = Max(objSize.Width, 5.0!)
                objFragment.Bounds.Height = Max(objSize.Height, 5.0!)
                objFragment.StartOffset = sngPosition
                sngPosition += objFragment.Text.Length
                PlaceFragment(m_colFragments(intI))
            Next intI
            m_rctBounds = RectangleF.Empty
        End Sub
        ''' <summary>
        ''' Backspace removes the character before the caret and Delete the one after it; at a
        ''' fragment's edge nothing changes, so deleting never joins two labels. Example: caret
        ''' offset 0 with backspace gives -1 and returns Unchanged.
        ''' </summary>
        Protected Overrides Function TextTypeDelete(bolForwards As Boolean) As VerbResult
            Dim intPosition As Integer
            intPosition = Caret.CharacterOffset + (If(bolForwards, 0, -1))
            If intPosition < 0 Or intPosition >= Caret.Fragment.Text.Length Then Return VerbResult.Unchanged
            Caret.Fragment.Text = Caret.Fragment.Text.Remove(intPosition, 1)
            FormatText(Caret.Fragment.Index)
            SetCaretLocation(New TextLocation(Caret.Fragment, intPosition, Me), True)
            Return VerbResult.Continuing
        End Function
        ''' <summary>
        ''' Handles navigation keys first and falls back to typing only when this arc holds the
        ''' caret.
        ''' </summary>
        Public Overrides Function CombinedKey(eKey As Keys, ch As Char, objPage As Page, bolSimulated As Boolean, objFromView As EditableView) As VerbResult
            Select Case eKey
                Case Keys.Escape
                    ' Escape with no caret anywhere steps the selection out from this arc to its
                    ' whole line.
                    If g_shpCaret Is Nothing AndAlso FindPage.IsShapeSelected(Me) Then
                        FindPage.SelectOnly(Line)
                        Return VerbResult.Continuing
                    End If
                ' With a caret, Tab moves between labels and across arcs; without one it selects
                ' the next or previous arc left to right, or the line itself past either end.
                ' Nothing happens while a selection is being moved.
                Case Keys.Tab, Keys.Shift Or Keys.Tab
                    If FindPage.IsShapeSelected(Me) AndAlso Not FindPage.MovingSelection Then
                        If HasCaret Then
                            CaretMoveLine(If(eKey = (Keys.Shift Or Keys.Tab), -1, 1), False)
                        Else
                            Dim intDelta As Integer = If(eKey = Keys.Tab, 1, -1)
                            Dim lstArcs As List(Of NumberArcLine.NumberArc) = Line.ArcsInSequence
                            Dim intI As Integer = lstArcs.IndexOf(Me) + intDelta
                            If intI < 0 OrElse intI >= lstArcs.Count Then
                                FindPage.SelectOnly(Line)
                            Else
                                FindPage.SelectOnly(lstArcs(intI))
                            End If
                        End If
                        Return VerbResult.Continuing
                    End If
                Case Keys.Enter
                    ' Enter on a complete valid arc either advances the caret, losing it after the
                    ' last reachable label, or starts typing. When another arc ends at this arc's
                    ' start and its end label is empty, typing starts in that label, since this
                    ' arc's start label is hidden there.
                    If m_bolValid AndAlso Status = StatusValues.Complete Then
                        If HasCaret Then
                            If CaretMoveLine(1, False) Then Return VerbResult.Continuing
                            CaretLose()
                        Else
                            Dim objArc As NumberArc = (From other As NumberArc In Line.m_colArcs Select other).FirstOrDefault(Function(A) Math.Abs(A.Vertices(1).X - Vertices(0).X) < 0.05!)
                            If objArc IsNot Nothing AndAlso objArc.m_colFragments(2).Text = "" Then
                                objArc.CaretGain(2, True)
                            Else
                                CaretGain()
                            End If
                        End If
                        ' The label under the caret changed, so the prompts are refreshed.
                        Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
                        Return VerbResult.Continuing
                    End If
                ' Space on a complete arc with no caret, or with the caret on the end label,
                ' starts a new arc via the parent; a Pad source makes the parent start at the last
                ' added arc's end. Otherwise Space moves to the next label rather than inserting a
                ' space.
                Case Keys.Space
                    If Status = StatusValues.Unowned Then Return VerbResult.Unexpected
                    If Not HasCaret OrElse Caret.FragmentIndex = 2 Then
                        If Status = StatusValues.Complete Then
                            DirectCast(Parent, NumberArcLine).DoDoubleClick(objFromView, If(bolSimulated, EditableView.ClickPosition.Sources.FromRecording, EditableView.ClickPosition.Sources.Pad))
                            objFromView.ActionUsingKeyboard = Not bolSimulated
                            Return VerbResult.Continuing
                        End If
                    End If
                    If HasCaret Then CaretMoveLine(1, False)
                    Return VerbResult.Continuing
                ' Ctrl+Space is always the line's behaviour, delegated to the parent.
                Case Keys.Control Or Keys.Space
                    Return DirectCast(Parent, Shape).CombinedKey(eKey, ch, objPage, bolSimulated, objFromView)
                ' Deletes a complete arc or cancels one still being created; there is no Return
                ' here, so control continues to the typing code below.
                Case Keys.Control Or Keys.Back
                    If Status = StatusValues.Complete Then
                        AM.PerformAction(New Config.Action(frmMain.Verbs.Delete), EditableView.ClickPosition.Sources.Irrelevant)
                    Else
                        AM.PerformAction(New Config.Action(frmMain.Verbs.Cancel), EditableView.ClickPosition.Sources.Irrelevant)
                    End If
            End Select

            ' From here only typing keys remain: the base class sees the key first, then backspace
            ' deletes, the Enter character is ignored, and printable characters are inserted.
            If Not HasCaret Then Return VerbResult.Unexpected
            Dim eReturn As VerbResult = MyBase.CombinedKey(eKey, ch, objPage, bolSimulated, objFromView)
            Select Case ch
                Case Chr(Keys.Back)
                    Return TextTypeDelete(False)
                Case Chr(Keys.Enter)
                Case Is >= " "c
                    Return TextType(ch)
            End Select
            Return eReturn
        End Function
        ''' <summary>
        ''' Line breaks are stripped so each label stays on one line; input that is empty afterwards
        ''' changes nothing. Text after the caret's fragment is re-laid out and the caret moves past
        ''' the inserted text.
        ''' </summary>
        Private Function TextType(ByVal strText As String) As VerbResult
            strText = strText.Replace(vbCr, "").Replace(vbLf, "")
            If strText = "" Then Return VerbResult.Unchanged
            Caret.Fragment.Text = Caret.Fragment.Text.Insert(Caret.CharacterOffset, strText)
            FormatText(Caret.FragmentIndex)
            SetCaretLocation(New TextLocation(Caret.Fragment, Caret.CharacterOffset + strText.Length, Me), True)
            m_rctBounds = RectangleF.Empty
            Return VerbResult.Continuing
        End Function
        ''' <summary>
        ''' Moves within a fragment; past either end it moves to the neighbouring label, multiplying
        ''' by Sign so right arrow always moves rightward on screen. Example: on a leftward arc the
        ''' start label is on the right, so stepping right out of the label above moves to fragment
        ''' 0.
        ''' </summary>
        Protected Overrides Sub CaretMove(intDelta As Integer, bolMoveSelection As Boolean)
            Dim intPosition As Integer

            If bolMoveSelection Then Return
            intPosition = Caret.CharacterOffset + intDelta
            If intPosition < 0 OrElse intPosition > Caret.Fragment.Text.Length Then
                CaretMoveLine(intDelta * Sign, False)
            Else
                SetCaretLocation(New TextLocation(Caret.Fragment, intPosition, Me), True)
            End If
        End Sub
        ''' <summary>
        ''' Steps to another label; the lowest reachable index is 1 when the start label is hidden.
        ''' Beyond the range, the step becomes a screen direction (times Sign) and moves to the
        ''' adjacent arc in left-to-right order, entering at the label nearest the side it came
        ''' from. Returns False only when no arc lies that way.
        ''' </summary>
        Protected Overrides Function CaretMoveLine(intDelta As Integer, bolMoveSelection As Boolean) As Boolean
            Dim intIndex As Integer, objFragment As Fragment, objNext As NumberArcLine.NumberArc, lstArcs As List(Of NumberArcLine.NumberArc), intI As Integer

            If bolMoveSelection Then Return False
            intIndex = Caret.FragmentIndex + intDelta
            If intIndex < If(FirstTextAllowed(), 0, 1) OrElse intIndex > 2 Then
                lstArcs = Line.ArcsInSequence
                intDelta *= Sign
                intI = lstArcs.IndexOf(Me) + intDelta
                If intI < 0 OrElse intI >= lstArcs.Count Then Return False
                objNext = lstArcs(intI)
                ' Example: moving right into an arc that runs right gives +1, so it enters at the
                ' start label; moving left into it gives -1, so it enters at the end label on its
                ' right.
                objNext.CaretGain(If(intDelta * objNext.Sign < 0, 2, If(objNext.FirstTextAllowed(), 0, 1)), True)
            Else
                objFragment = m_colFragments(intIndex)
                ' Moving forward puts the caret at the start of the new label, moving back at its
                ' end, like crossing a line boundary in ordinary text.
                SetCaretLocation(New TextLocation(objFragment, If(intDelta < 0, objFragment.Text.Length, 0), Me), True)
                Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
            End If
            Return True
        End Function
        ''' <summary>
        ''' Home and End stay within the current label.
        ''' </summary>
        Protected Overrides Sub CaretHomeEnd(intDirection As Integer, bolMoveSelection As Boolean)
            If bolMoveSelection Then Return
            SetCaretLocation(New TextLocation(Caret.Fragment, If(intDirection < 0, 0, Caret.Fragment.Text.Length), Me), True)
        End Sub
        Friend Function GetFragment(intIndex As Integer) As Fragment
            Return m_colFragments(intIndex)
        End Function
        ''' <summary>
        ''' Places the caret at the end of the last non-empty allowed label, or in the first allowed
        ''' label when all are empty. The parent is told grab spots changed because GetGrabSpots
        ''' hides them while an arc holds the caret.
        ''' </summary>
        Public Overrides Sub CaretGain()
            If g_shpCaret Is Me Then Return
            CaretDestroy()
            g_bolCaretAnimateState = True
            Caret.LineHeight = 0.0!
            Dim objFragment As Fragment = AllowedFragments.LastOrDefault(Function(X) X.Text <> "")
            If objFragment Is Nothing Then objFragment = m_colFragments(If(FirstTextAllowed(), 0, 1))
            g_shpCaret = Me
            SetCaretLocation(New TextLocation(objFragment, objFragment.Text.Length, Me), True)
            If Parent IsNot Nothing Then Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.GrabSpots)
            Engine.NotifyKeyApplicabilityChanged()
        End Sub
        ''' <summary>
        ''' Puts the caret in a given label at the end of its text; only label 0 with
        ''' bolCaretCanBeAtStart starts at offset 0. The arc is selected on its own so keys keep
        ''' going to it.
        ''' </summary>
        Public Overloads Sub CaretGain(intIndex As Integer, Optional bolCaretCanBeAtStart As Boolean = False)
            Dim objFragment As Fragment, intIP As Integer
            If Not g_shpCaret Is Me Then CaretDestroy()
            objFragment = GetFragment(intIndex)
            g_shpCaret = Me
            intIP = objFragment.Text.Length
            If intIndex = 0 And bolCaretCanBeAtStart Then intIP = 0
            SetCaretLocation(New TextLocation(objFragment, intIP, Me), True)
            FindPage.SelectOnly(Me)
            Engine.NotifyKeyApplicabilityChanged()
        End Sub
        ''' <summary>
        ''' Does nothing unless this arc holds the caret; afterwards the line's grab spots can
        ''' return.
        ''' </summary>
        Public Overrides Sub CaretLose()
            If g_shpCaret IsNot Me Then Return
            MyBase.CaretLose()
            Parent.NotifyIndirectChange(Parent, IShapeParent.ChangeAffects.GrabSpots)
            Engine.NotifyKeyApplicabilityChanged()
        End Sub
        ''' <summary>
        ''' False when any arc on the line ends within 0.05 units of this arc's start; the shared
        ''' point then shows only the earlier arc's end label. Example: arcs 20 to 40 and 40 to 70
        ''' hide the second arc's start label.
        ''' </summary>
        Public Function FirstTextAllowed() As Boolean
            Return Not (From other As NumberArc In Line.m_colArcs Select other).
            Where(Function(A) Math.Abs(A.Vertices(1).X - Vertices(0).X) < 0.05!).Any()
        End Function
        ''' <summary>
        ''' All three labels, or labels 1 and 2 when the start label is hidden.
        ''' </summary>
        Public Function AllowedFragments() As IEnumerable(Of Fragment)
            If FirstTextAllowed() Then Return m_colFragments
            Return m_colFragments.Skip(1)
        End Function
        Protected Overrides Sub CheckTextVerticalPositions(bolVerticalAlignChanged As Boolean)
            Throw New InvalidOperationException
        End Sub
        ''' <summary>
        ''' Identity transforms: fragment bounds are already in page coordinates and are placed
        ''' directly by PlaceFragment.
        ''' </summary>
        Protected Overrides Sub SetTextTransforms()
            m_objTextToPageTransform = New Matrix
            m_objPageToTextTransform = New Matrix
        End Sub
        Protected Overrides Sub ClearTextCache(Optional bolClearFormat As Boolean = True)
        End Sub
        Protected Overrides Sub SelectTextTo(ptLocation As TextLocation)
            Throw New InvalidOperationException
        End Sub
        ''' <summary>
        ''' Left and Right apply only while typing in this arc.
        ''' </summary>
        Public Overrides Function IsKeyApplicable(eKey As Keys) As Boolean
            Select Case eKey
                Case Keys.Left, Keys.Right
                    Return HasCaret
                Case Else
                    Return MyBase.IsKeyApplicable(eKey)
            End Select
        End Function
        ''' <summary>
        ''' Writes vertices, then text and bounds for each of the three labels, in the order Load
        ''' reads them.
        ''' </summary>
        Public Overrides Sub Save(writer As DataWriter)
            MyBase.Save(writer)
            writer.Write(Vertices)
            For Each objFragment In m_colFragments
                writer.WriteBufferedString(objFragment.Text)
                writer.Write(objFragment.Bounds)
            Next
        End Sub
        ''' <summary>
        ''' Loaded arcs are marked valid. Higher is not stored; the parent's Load recalculates it
        ''' after reading all arcs.
        ''' </summary>
        Public Overrides Sub Load(reader As DataReader)
            MyBase.Load(reader)
            Vertices = reader.ReadListPoints.ToArray
            For I As Integer = 0 To 2
                m_colFragments(I).Text = reader.ReadBufferedString()
                m_colFragments(I).Bounds = reader.ReadRectangleF
            Next
            m_bolValid = True
        End Sub
        ''' <summary>
        ''' Copies into the existing vertex array and label objects, so this arc keeps its own
        ''' fragments. Higher is set through its property, which clears cached bounds when the value
        ''' changes.
        ''' </summary>
        Public Overrides Sub CopyFrom(objOther As Datum, eDepth As CopyDepth, mapID As Mapping)
            Dim objNumberArc As NumberArc

            MyBase.CopyFrom(objOther, eDepth, mapID)
            objNumberArc = objOther
            Vertices(0) = objNumberArc.Vertices(0)
            Vertices(1) = objNumberArc.Vertices(1)
            m_bolValid = objNumberArc.m_bolValid
            Higher = objNumberArc.Higher
            For I As Integer = 0 To 2
                m_colFragments(I).Text = objNumberArc.m_colFragments(I).Text
                m_colFragments(I).Bounds = objNumberArc.m_colFragments(I).Bounds
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Text0 to Text2 must stay consecutive and after Arc: fragment indices are added to Text0, and
    ''' "&lt; Text0" means no text was hit.
    ''' </summary>
    Friend Enum Sections
        None
        MainLine
        Arc
        Text0
        Text1
        Text2
    End Enum
    ''' <summary>
    ''' Arcs in the order they were added. That order decides the tie-break in RecalculateHigher,
    ''' the last arc for Pad-started arcs and the typing prompts; left-to-right order comes from
    ''' ArcsInSequence.
    ''' </summary>
    Private m_colArcs As New List(Of Shape)

    ''' <summary>
    ''' Can change only while the line has no arcs. It fixes the first arc's direction, makes an
    ''' empty line start arcs at its right end and shows an arrow.
    ''' </summary>
    Private Backwards As Boolean = False
    ''' <summary>
    ''' The arc under creation, handed to the editor through Spawn.
    ''' </summary>
    Private m_objNewArc As NumberArc
    Public Overrides ReadOnly Property Shape() As Shapes
        Get
            Return Shapes.NumberArcLine
        End Get
    End Property
    Public Overrides ReadOnly Property Allows() As AllowedActions
        Get
            Return AllowedActions.TransformMove Or AllowedActions.Typing Or AllowedActions.Tidy
        End Get
    End Property
    Public Overrides ReadOnly Property LabelMode() As LabelModes
        Get
            Return LabelModes.IntrinsicOnly
        End Get
    End Property
    Public Overrides Function GetPrompts() As List(Of Prompt)
        Dim lst As New List(Of Prompt)
        ' While the line is being drawn only finish and cancel are offered; once complete, new-arc
        ' prompts are joined by Tab prompts when arcs exist or Backwards prompts when none do.
        If Status <> StatusValues.Complete Then
            lst.Add(New Prompt(ShapeVerbs.Complete, Shape.ToString & "_Finish", Shape.ToString & "_Finish", ""))
            lst.Add(New Prompt(ShapeVerbs.Cancel, "CancelAll", "CancelAll", ""))
        Else
            If IsProtected(ProtectOptions.Protect) Then lst.Add(New Prompt(ShapeVerbs.Choose, "ShapeProtected", "", ""))
            If AM.CurrentConfig.Keyboard_User Then
                lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_NewArc_Keyboard", "NumberArcLine_NewArc", ""))
            Else
                lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_NewArc_Mouse", "NumberArcLine_NewArc", ""))
            End If
            If m_colArcs.Count > 0 Then
                If AM.CurrentConfig.Pointer_User Then
                    lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberArcLine_Tab_Pointer", "Prompts_Tab_Keys", ""))
                Else
                    lst.Add(New Prompt(ShapeVerbs.Choose, "NumberArcLine_Tab", "NumberArcLine_Tab", ""))
                End If
            Else
                If AM.CurrentConfig.Pointer_User Then
                    lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberArcLine_Backwards_Palette", "NumberArcLineBackwards", ""))
                Else
                    lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberArcLine_Backwards_Key", "", ""))
                End If
            End If
        End If
        Return lst
    End Function
    Public Overrides ReadOnly Property Flags() As GeneralFlags
        Get
            Return MyBase.Flags() Or GeneralFlags.PromptExistingAsNew
        End Get
    End Property
    Public Overrides Function Choose(objPosition As EditableView.ClickPosition) As VerbResult
        ' Once both line ends are defined, a choose action is handled as a click on the existing
        ' line.
        If m_intDefinedVertices = 2 Then Return ClickExisting(objPosition)
        Return MyBase.Choose(objPosition)
    End Function
    ''' <summary>
    ''' Picks the new arc's start: an empty line starts at its left end, or right end when
    ''' Backwards; a Pad source starts at the last added arc's end; otherwise the pointer X snaps to
    ''' the nearest arc end within 4 units. Example: pointer at 42 with an arc ending at 40 starts
    ''' at 40.
    ''' </summary>
    Public Overrides Sub DoDoubleClick(objView As EditableView, eSource As EditableView.ClickPosition.Sources)
        Dim ptView As PointF, objClick As EditableView.ClickPosition

        objView.ActionUsingKeyboard = CBool(eSource)

        ptView = objView.MouseToData(objView.CursorPositionLocalAction)
        If m_colArcs.Count = 0 Then
            ptView = Vertices(If(Backwards, 1, 0))
        ElseIf eSource = EditableView.ClickPosition.Sources.Pad Then
            ptView = m_colArcs.OfType(Of NumberArc).Last.Vertices(1)
        Else
            Dim objNearest = m_colArcs.Select(Function(a) CType(a, NumberArc)).OrderBy(Function(a) Math.Min(Math.Abs(a.Vertices(0).X - ptView.X), Math.Abs(a.Vertices(1).X - ptView.X))).FirstOrDefault()
            If objNearest IsNot Nothing Then
                Dim ptEnd As PointF = If(Math.Abs(objNearest.Vertices(0).X - ptView.X) < Math.Abs(objNearest.Vertices(1).X - ptView.X), objNearest.Vertices(0), objNearest.Vertices(1))
                If Math.Abs(ptEnd.X - ptView.X) < 4.0! Then ptView = ptEnd
            End If
        End If
        CaretDestroy()
        ' A start outside the line's X range creates nothing; the caret has already been removed.
        If ptView.X < Vertices(0).X Or ptView.X > Vertices(1).X Then Return

        m_objNewArc = New NumberArc()
        m_objNewArc.Parent = Me
        m_objNewArc.Status = StatusValues.Creating
        objClick = New EditableView.ClickPosition(ptView, objView.CurrentPage, objView.Zoom, SnapModes.Off, SnapModes.Off, objView, eSource)
        objClick.Exact = ptView
        ' The start is forced onto the line's Y, whatever the pointer's height.
        objClick.Snapped = New PointF(ptView.X, Vertices(0).Y)
        objView.StartNewShape(m_objNewArc, objClick)
        ' The new arc keeps only protection options that the line also has.
        m_objNewArc.Protect = Me.Protect And m_objNewArc.Protect

        ' Keyboard access floats the end immediately MINIMUMARC units along the line's direction
        ' and moves the mouse cursor there. If that point is off the line, the arc is left at its
        ' starting position.
        If AM.CurrentConfig.AccessMethod = Config.AccessMethods.Keyboard Then
            Dim sngX As Single = ptView.X + NumberArc.MINIMUMARC * If(Backwards, -1, 1).ToSng
            If sngX < Vertices(0).X Then Return
            If sngX > Vertices(1).X Then Return
            ptView.X = sngX
            objClick.Exact = ptView
            objClick.Snapped = ptView
            m_objNewArc.Float(objClick)
            objView.MoveCursor(objView.PointToScreen(ToPoint(objView.DataToClient(ptView))), False)
        End If
    End Sub
    Public Overrides Function DoubleClickText() As String
        ' Double-click shows no text for the line.
        Return ""
    End Function
    Public Overrides Function Spawn() As Shape
        ' Returns the arc started by the latest DoDoubleClick.
        Return m_objNewArc
    End Function
    Protected Overrides Function Reset() As VerbResult
        Return VerbResult.Unchanged
    End Function
    Public Sub New()
    End Sub
    Protected Overrides Sub SetIntervalWidth()
    End Sub
    ''' <summary>
    ''' While the line is incomplete Enter and Space go to the base class; afterwards they start an
    ''' arc. Tab selects the first or last arc, Ctrl+Back is swallowed, minus toggles Backwards on
    ''' an empty line, and "=" or "+" start an arc with a keyboard source.
    ''' </summary>
    Public Overrides Function CombinedKey(eKey As Keys, ch As Char, objPage As Page, bolSimulated As Boolean, objFromView As EditableView) As VerbResult
        Select Case eKey
            Case Keys.Enter, Keys.Space
                If Status <> StatusValues.Complete Then
                    Return MyBase.CombinedKey(eKey, ch, objPage, bolSimulated, objFromView)
                End If
                DoDoubleClick(objFromView, If(bolSimulated, EditableView.ClickPosition.Sources.FromRecording, EditableView.ClickPosition.Sources.Pad))
                objFromView.ActionUsingKeyboard = Microsoft.VisualBasic.TriState.True
                Return VerbResult.Continuing
            Case Keys.Control Or Keys.Space
                If Status <> StatusValues.Complete Then Return VerbResult.Unexpected
                DoDoubleClick(objFromView, EditableView.ClickPosition.Sources.Pad)
                Return VerbResult.Continuing
            Case Keys.Shift Or Keys.Tab, Keys.Tab
                If Not FindPage.IsShapeSelected(Me) OrElse m_colArcs.Count = 0 Then Return VerbResult.Unexpected
                ' Tab goes to the leftmost arc and Shift+Tab to the rightmost, by middle X.
                FindPage.SelectOnly(ArcsInSequence(If(eKey = Keys.Tab, 0, m_colArcs.Count - 1)))
                Return VerbResult.Continuing
            Case Keys.Control Or Keys.Back
                Return VerbResult.Continuing
            Case Keys.OemMinus, Keys.Control Or Keys.Shift Or Keys.OemMinus
                If m_colArcs.Count = 0 Then
                    Backwards = Not Backwards
                End If
                Return VerbResult.Continuing
        End Select
        If (ch = "=") Or (ch = "+") Then
            DoDoubleClick(objFromView, EditableView.ClickPosition.Sources.Keyboard)
            objFromView.ActionUsingKeyboard = Microsoft.VisualBasic.TriState.True
            Return VerbResult.Continuing
        End If
        Return MyBase.CombinedKey(eKey, ch, objPage, bolSimulated, objFromView)
    End Function
    ''' <summary>
    ''' Only the line width is changed from the base defaults, taken from the third standard width
    ''' and divided by 100.
    ''' </summary>
    Public Overrides Function DefaultStylesApplied() As Boolean
        'Leave colours alone
        MyBase.DefaultStylesApplied()
        LineStyle.Width = ParameterSupport.StandardLineWidths(2) / 100.0#
        Return True
    End Function
    ''' <summary>
    ''' The line's box grows 1 unit sideways and 4 vertically, then takes in every arc's own bounds.
    ''' </summary>
    Protected Overrides Function CalculateBounds() As RectangleF
        Dim rctBounds As RectangleF

        rctBounds = BoundsOfVertices()
        rctBounds.Inflate(1, 4)
        'Arc text is special, must specially inflate and
        'is Unioned not InflatedBy
        Return UnionRectangles(Arcs.Select(Function(a) a.Bounds), rctBounds)
    End Function
    ''' <summary>
    ''' Refresh area covers each arc's refresh area, the line's own, and the Backwards arrow when it
    ''' is drawn.
    ''' </summary>
    Public Overrides Function RefreshBounds(Optional bolWithShadow As Boolean = False) As RectangleF
        Dim rctResult As RectangleF
        rctResult = UnionRectangles(Arcs.Select(Function(f) f.RefreshBounds(bolWithShadow)), RefreshBoundsFromBounds(bolWithShadow))
        If Backwards AndAlso Arcs.Count = 0 Then rctResult = RectangleF.Union(rctResult, BackwardsRectangle())
        Return rctResult
    End Function
    ''' <summary>
    ''' Any click within 2 units of the line's Y counts as a hit; X is not tested here.
    ''' </summary>
    Public Overrides Function HitTestDetailed(ptClick As PointF, sngScale As Single, bolTreatAsFilled As Boolean) As Boolean
        If Math.Abs(ptClick.Y - Vertices(0).Y) < 2.0! Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Arcs move with the line so they stay on it.
    ''' </summary>
    Public Overrides Sub ApplyTransformation(objTransformation As Transformation)
        MyBase.ApplyTransformation(objTransformation)
        For Each objArc In Arcs
            objArc.ApplyTransformation(objTransformation)
        Next
    End Sub
    ''' <summary>
    ''' The along-the-line target is offered only when neither this line nor any arc is selected;
    ''' both end vertices are always offered.
    ''' </summary>
    Public Overrides Function GenerateTargets(objFloat As UserSocket) As List(Of Target)
        Dim lstTargets As New List(Of Target)
        Dim objTarget As Target, lstShapes As List(Of Shape)

        lstShapes = FindPage.SelectedShapes
        If Not (lstShapes.OfType(Of NumberArc).Any OrElse lstShapes.Contains(Me)) Then
            objTarget = GenerateTargetOnOneLine(Me, objFloat, Vertices(0), Vertices(1), lstTargets, 0)
            If objTarget IsNot Nothing Then lstTargets.Add(objTarget)
        End If
        lstTargets.Add(New Target(Me, Vertices(0), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, Math.PI / 2, -1))
        lstTargets.Add(New Target(Me, Vertices(1), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, Math.PI / 2, -1))
        Return lstTargets
    End Function
    ''' <summary>
    ''' The Backwards arrow is drawn in a square of 12 units.
    ''' </summary>
    Private Const BACKWARDSSIZE As Single = 6 * 2

    ''' <summary>
    ''' Square 6 units to the right of the line's right end, centred on the line's Y (from Y-6 to
    ''' Y+6).
    ''' </summary>
    Private Function BackwardsRectangle() As RectangleF
        Return New RectangleF(Vertices(1).X + 6, Vertices(1).Y - 6, BACKWARDSSIZE, BACKWARDSSIZE)
    End Function
    ''' <summary>
    ''' At Transform depth with matching arc counts, each arc copies its positions in place;
    ''' otherwise the arcs are replaced by clones parented to this line.
    ''' </summary>
    Public Overrides Sub CopyFrom(objOther As Datum, eDepth As Datum.CopyDepth, mapID As Mapping)
        Dim objOtherLine As NumberArcLine = objOther
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Backwards = objOtherLine.Backwards
        If eDepth = CopyDepth.Transform And Arcs.Count = objOtherLine.Arcs.Count Then
            For I As Integer = 0 To Arcs.Count - 1
                Arcs(I).CopyFrom(objOtherLine.Arcs(I), eDepth, mapID)
            Next
        Else
            m_colArcs.Clear()
            For Each objArc In objOtherLine.m_colArcs
                Dim objNewArc As Shape = CType(objArc.Clone(mapID), Shape)
                objNewArc.Parent = Me
                m_colArcs.Add(objNewArc)
            Next
        End If

        m_rctBounds = RectangleF.Empty
    End Sub
    ''' <summary>
    ''' Reparents each loaded arc, reads Backwards only from version 102 on (older data keeps
    ''' False), then rebuilds the Higher flags.
    ''' </summary>
    Public Overrides Sub Load(reader As DataReader)
        MyBase.Load(reader)
        m_colArcs = reader.ReadShapeList()
        For Each objArc In Arcs
            objArc.Parent = Me
        Next
        If reader.Version >= 102 Then
            Backwards = reader.ReadBoolean()
        End If
        RecalculateHigher()
    End Sub
    ''' <summary>
    ''' Writes the arcs, then Backwards from version 102, matching Load.
    ''' </summary>
    Public Overrides Sub Save(writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(Arcs.Cast(Of Shape).ToList)
        If writer.Version >= 102 Then
            writer.Write(Backwards)
        End If
    End Sub
    ''' <summary>
    ''' Factory for a bare arc with its three empty labels.
    ''' </summary>
    Public Shared Function CreateArcObject() As Shape
        Return New NumberArc
    End Function
    Private ReadOnly Property Arcs() As IEnumerable(Of NumberArc)
        Get
            Return m_colArcs.Cast(Of NumberArc)
        End Get
    End Property
    ''' <summary>
    ''' A fresh list sorted by middle X on each call, so indices stay valid only until arcs change.
    ''' </summary>
    Private ReadOnly Property ArcsInSequence() As List(Of NumberArc)
        Get
            Return m_colArcs.OrderBy(Function(A) A.Middle.X).Cast(Of NumberArc).ToList()
        End Get
    End Property
    ''' <summary>
    ''' An arc becomes Higher when any other arc lies within its span. Of two arcs with the same
    ''' span (within 0.05), the one added first is raised. Example: arcs 20 to 60 and 30 to 40 raise
    ''' only the first. Height never exceeds double.
    ''' </summary>
    Private Sub RecalculateHigher()
        Dim bolAnyChange As Boolean = False
        For Each objShape In m_colArcs
            Dim objArc As NumberArc = CType(objShape, NumberArc)
            Dim bolOld As Boolean = objArc.Higher
            objArc.Higher = False
            For Each objTestArc In (From X As NumberArc In Arcs Where X.Left >= objArc.Left AndAlso X.Right <= objArc.Right)
                If objTestArc Is objArc Then Continue For
                If Math.Abs(objTestArc.Left - objArc.Left) < 0.05! _
                        AndAlso Math.Abs(objTestArc.Right - objArc.Right) < 0.05! _
                        AndAlso m_colArcs.IndexOf(objArc) > m_colArcs.IndexOf(objTestArc) Then Continue For
                objArc.Higher = True
                Exit For
            Next objTestArc
            If bolOld <> objArc.Higher Then bolAnyChange = True
        Next objShape
        ' Higher changes alter the line's bounds, so repaint is requested and the bounds cache
        ' cleared; no notice is sent when the line has no parent.
        If bolAnyChange AndAlso Parent IsNot Nothing Then
            Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
            m_rctBounds = RectangleF.Empty
            Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
        End If
    End Sub
    ''' <summary>
    ''' Arcs report changes through this line to its own parent.
    ''' </summary>
    Shadows Sub NotifyIndirectChange(objShape As Shape, eAffected As IShapeParent.ChangeAffects) Implements IShapeParent.NotifyIndirectChange
        Parent.NotifyIndirectChange(objShape, eAffected)
    End Sub
    Shadows Sub NotifyIndirectChange(objShape As Shape, eAffected As IShapeParent.ChangeAffects, rctArea As RectangleF) Implements IShapeParent.NotifyIndirectChange
        Parent.NotifyIndirectChange(objShape, eAffected, rctArea)
    End Sub
    ''' <summary>
    ''' Any click point is accepted for the contents.
    ''' </summary>
    Function AllowClick(ptTarget As PointF) As Boolean Implements IShapeContainer.AllowClick
        Return True
    End Function
    Public ReadOnly Property Contents() As List(Of Shape) Implements IShapeContainer.Contents
        Get
            ' Exposes the live arc list, not a copy.
            Return m_colArcs
        End Get
    End Property
    ''' <summary>
    ''' Recalculates heights once container edits are done.
    ''' </summary>
    Public Sub FinishedModifyingContents(objTransaction As Transaction, Optional objMove As GrabMovement = Nothing) Implements IShapeContainer.FinishedModifyingContents
        RecalculateHigher()
    End Sub
    ''' <summary>
    ''' Arcs cannot be moved into or within the line through this route.
    ''' </summary>
    Function MoveWithin(colShapes As List(Of Shape), ptTarget As PointF, objMove As GrabMovement, objTransaction As Transaction) As Boolean Implements IShapeContainer.MoveWithin
        Return False
    End Function
    Public ReadOnly Property Reverse() As IEnumerable(Of Shape) Implements IShapeContainer.Reverse
        Get
            ' Reverse of insertion order, not of left-to-right order.
            Return Arcs.Reverse
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Shape) Implements System.Collections.Generic.IEnumerable(Of Shape).GetEnumerator
        Return Arcs.GetEnumerator()
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Arcs.GetEnumerator()
    End Function
    ''' <summary>
    ''' Gives the caret to the first arc added; does nothing on an empty line.
    ''' </summary>
    Public Overrides Sub CaretGain()
        If Arcs.Count = 0 Then Return
        Arcs(0).CaretGain()
    End Sub
    ''' <summary>
    ''' Ctrl+Back and arrows never apply to the line itself; Tab applies only when arcs exist.
    ''' </summary>
    Public Overrides Function IsKeyApplicable(eKey As Keys) As Boolean
        Select Case eKey
            Case Keys.Control Or Keys.Back
                Return False
            Case Keys.Left, Keys.Right
                Return False
            Case Keys.Tab, Keys.Shift Or Keys.Tab
                Return m_colArcs.Count > 0
            Case Else
                Return MyBase.IsKeyApplicable(eKey)
        End Select
    End Function
    Public Overrides Function GetGrabSpots(sngScale As Single) As List(Of GrabSpot)
        ' Handles are hidden while an arc of this line holds the caret.
        If g_shpCaret IsNot Nothing AndAlso TypeOf g_shpCaret Is NumberArc AndAlso Arcs.Contains(g_shpCaret) Then Return Nothing
        Return New List(Of GrabSpot) From {New GrabSpot(Me, GrabTypes.SingleVertex, Vertices(0), 0), New GrabSpot(Me, GrabTypes.SingleVertex, Vertices(1), 1)}
    End Function
    ''' <summary>
    ''' Rejected drags return without moving the end. Example: right end at 100, dragging the left
    ''' end to 85 fails 100 - 20 &lt;= 85 and is ignored. DiscardPath runs after every grab move.
    ''' </summary>
    Protected Overrides Sub DoGrabMove(objMove As GrabMovement)
        If objMove.GrabType <> GrabTypes.SingleVertex Then
            MyBase.DoGrabMove(objMove)
        Else
            Dim sngX As Single = objMove.Current.Snapped.X
            Select Case objMove.ShapeIndex
                Case 0
                    ' The line must stay longer than 20 units. Its left end cannot pass any arc's
                    ' left extent and its right end cannot pass any arc's right extent.
                    If Vertices(1).X - (10.0! * 2) <= sngX Then Exit Sub
                    If Arcs.Count > 0 AndAlso sngX > Arcs.Min(Function(a) a.Left) Then Exit Sub
                    Vertices(0) = New PointF(sngX, Vertices(0).Y)
                Case 1
                    If Vertices(0).X + (10.0! * 2) >= sngX Then Exit Sub
                    If Arcs.Count > 0 AndAlso sngX < Arcs.Max(Function(a) a.Right) Then Exit Sub
                    Vertices(1) = New PointF(sngX, Vertices(1).Y)
            End Select
            m_rctBounds = RectangleF.Empty
        End If
        DiscardPath()
    End Sub
    ''' <summary>
    ''' Arcs are drawn after the line so they lie on top, with the same alpha values.
    ''' </summary>
    Public Overrides Sub Draw(gr As Canvas, sngScale As Single, sngCoordScale As Single, pnlView As StaticView, eBuffer As StaticView.InvalidationBuffer, Optional intFillAlpha As Integer = 255, Optional intEdgeAlpha As Integer = 255)
        MyBase.Draw(gr, sngScale, sngCoordScale, pnlView, eBuffer, intFillAlpha, intEdgeAlpha)
        For Each objArc In Arcs
            objArc.Draw(gr, sngScale, sngCoordScale, pnlView, eBuffer, intFillAlpha, intEdgeAlpha)
        Next
    End Sub
    Protected Overrides Sub InternalDraw(gr As Canvas, objResources As DrawResources)
        If objResources.MainPen IsNot Nothing Then gr.DrawLine(Vertices(0), Vertices(1), objResources.MainPen)
        ' The arrow appears only in the base buffer and only while there are no arcs, the only
        ' time Backwards can be toggled.
        If Backwards AndAlso objResources.Buffer = StaticView.InvalidationBuffer.Base AndAlso Arcs.Count = 0 Then gr.DrawImage("LeftRedArrrow", 32, BackwardsRectangle())
    End Sub
End Class
