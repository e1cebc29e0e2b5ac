' Holds the tree of fragments that makes up an equation and the shared behaviour of every fragment
' kind. Each fragment has Text, a fixed-size Children array, a Parent, an Index, and two
' rectangles: Bounds for its own content and TotalBounds for the area it covers with its
' descendants. Children(0) is the continuation slot, meaning the next fragment on the same line.
' The other slots hold inner content one text level smaller. Fragments are built through Create,
' written by Save, and read by Load into UnlinkedFragment records that store parent and child
' links as indices until RelinkIntoEquation turns them back into references. Layout runs Measure
' bottom-up and then Place top-down, tracked by a position state that RelativePosition depends on.
Partial Public Class Equation
    Inherits w
    Partial Private MustInherit Class EquationFragment
        Inherits w.Fragment

        ''' <summary>
        ''' Save writes these values with CInt and Load reads them back, so renumbering a member
        ''' breaks previously saved data. Values 1 to 4 are the linear text kinds and the 13xx
        ''' values are the structural kinds.
        ''' </summary>
        Public Enum Types
            LinearText = 1
            LinearSymbol = 2
            LinearGlyph = 3
            LinearTimesItalic = 4
            Divide = 1310
            Bracket = 1301
            SquareBracket = 1302
            CurlyBracket = 1303
            Root = 1300
            ModulusBracket = 1304
            Integral = 1315
            Sum = 1316
            Product = 1317
            Overline = 1320
            Circumflex = 1321
            VectorArrow = 1322
            Tilde = 1323
            Strikeout = 1324
            Matrix = 1330
            DoubleIntegral = 1318
            TripleIntegral = 1319
            ClosedLineIntegral = 1350
            ClosedSurfaceIntegral = 1351
            ClosedVolumeIntegral = 1352
            EquationReactionRight = 1360
            EquationReactionLeft = 1361
            EquationReactionEquilibrium = 1362
        End Enum
        ''' <summary>
        ''' Carries a fragment whose links cannot be resolved yet, so its parent and children are
        ''' held as Index values, with -1 meaning none (see SafeIndex). Load and ShallowClone
        ''' produce these records, and RelinkIntoEquation consumes them.
        ''' </summary>
        Public Structure UnlinkedFragment
            Public Fragment As EquationFragment
            Public ParentIndex As Integer
            Public ChildrenIndices() As Integer
        End Structure

        ''' <summary>
        ''' Records which layout pass the fragment is in, because RelativePosition reads Bounds
        ''' differently in each pass.
        ''' </summary>
        Protected Enum PositionStates
            Complete
            Measuring
            AwaitingPlacement
            Placing
        End Enum
        ''' <summary>
        ''' Size level relative to the root. The default ChildTextLevel keeps the continuation at
        ''' the same level and puts other slots one lower. For example, a fragment at 0 gives its
        ''' slot 1 a level of -1.
        ''' </summary>
        Public TextLevel As Integer = 0
        Protected m_ePositionState As PositionStates = PositionStates.Complete

        ''' <summary>
        ''' Sizes Children to intChildren slots. When bolCreateChildren is set, each slot for which
        ''' ChildRequired is true gets an empty LinearFragment, which is registered with the
        ''' equation and set to the right level.
        ''' </summary>
        Protected Sub New(ByVal intChildren As Integer,
            ByVal objParent As EquationFragment, ByVal objEquation As Equation, ByVal bolCreateChildren As Boolean)
            MyBase.New()
            Text = ""
            Parent = objParent
            Equation = objEquation
            ' The new fragment starts at its parent's level, so a continuation matches the line it
            ' extends.
            If objParent IsNot Nothing Then TextLevel = objParent.TextLevel
            ' ReDim takes the upper bound, so 3 gives slots 0 to 2, and 0 gives an empty array.
            ReDim Children(intChildren - 1)
            If bolCreateChildren Then
                for intIndex as Integer = 0 to ubound(Children)
                    If ChildRequired(intIndex) Then
                        Children(intIndex) = New LinearFragment(Me, Equation, GlyphTypes.Standard)
                        objEquation.AddFragment(Children(intIndex))
                        Children(intIndex).TextLevel = TextLevel + ChildTextLevel(intIndex)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds a fresh fragment of the same type with no children and copies the plain fields
        ''' into it. Links are recorded only as indices. The copy's Parent and children stay
        ''' unresolved until RelinkIntoEquation is run against the target equation.
        ''' </summary>
        Public Overridable Function ShallowClone() As UnlinkedFragment
            Dim objResult As UnlinkedFragment
            objResult.Fragment = Create(FragmentType, Parent, Equation, False)
            objResult.Fragment.Bounds = Bounds
            objResult.Fragment.TotalBounds = TotalBounds
            objResult.Fragment.Text = Text
            objResult.Fragment.TextLevel = TextLevel
            objResult.Fragment.Index = Index
            objResult.ParentIndex = SafeIndex(Parent)
            If TypeOf Me Is MatrixFragment = False Then
                ' Sized from the new fragment's Children, which Create allocated for the same
                ' type, so the count matches this fragment's slots.
                redim objResult.ChildrenIndices(Ubound(objResult.Fragment.Children))
                for intIndex as integer = 0 to ubound(Children)
                    objResult.ChildrenIndices(intIndex) = SafeIndex(Children(intIndex))
                Next
            End If
            ShallowClone = objResult
        End Function

        ''' <summary>
        ''' Resolves the stored indices through objEquation.GetFragment. If a slot comes back as
        ''' Nothing but ChildRequired says it must exist, the error is logged and an empty
        ''' LinearFragment is created and registered. Loaded structures therefore always have their
        ''' required slots filled.
        ''' </summary>
        Public Overridable Sub RelinkIntoEquation(ByVal objUnlinked As UnlinkedFragment, ByVal objEquation As Equation)
            Parent = objEquation.GetFragment(objUnlinked.ParentIndex)
            Equation = objEquation
            for intIndex as integer = 0 to ubound(Children)
                Children(intIndex) = objEquation.GetFragment(objUnlinked.ChildrenIndices(intIndex))
                if Children(intIndex) Is Nothing AndAlso ChildRequired(intIndex) Then
                    LogSubError("Equation missing required child", False, False)
                    Children(intIndex) = New LinearFragment(Me, objEquation, GlyphTypes.Standard)
                    Equation.AddFragment(Children(intIndex))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Maps a stored type code to its class. Several codes share one class, which receives
        ''' eType to tell them apart. A Matrix is always created 2 by 2. An unknown code is logged
        ''' and Nothing is returned.
        ''' </summary>
        Public Shared Function Create(ByVal eType As Types, ByVal objParent As EquationFragment, ByVal objEquation As Equation, ByVal bolCreateChildren As Boolean) As EquationFragment
            Select Case eType
                Case Types.LinearText : Return New LinearFragment(objParent, objEquation, GlyphTypes.Standard)
                Case Types.LinearSymbol : Return New LinearFragment(objParent, objEquation, GlyphTypes.SymbolFont)
                Case Types.LinearGlyph : Return New LinearFragment(objParent, objEquation, GlyphTypes.Other)
                Case Types.LinearTimesItalic : Return New LinearFragment(objParent, objEquation, GlyphTypes.TimesItalic)
                Case Types.Bracket, Types.SquareBracket, Types.CurlyBracket, Types.ModulusBracket : Return New BracketFragment(eType, objParent, objEquation, bolCreateChildren)
                Case Types.Divide : Return New DivideFragment(objParent, objEquation, bolCreateChildren)
                Case Types.Root : Return New RootFragment(objParent, objEquation, bolCreateChildren)
                Case Types.Sum, Types.Product : Return new SumFragment(eType, objParent, objEquation, bolCreateChildren)
                Case Types.Integral, Types.DoubleIntegral, Types.TripleIntegral : Return new IntegralFragment(eType, objParent, objEquation, bolCreateChildren)
                Case Types.ClosedLineIntegral, Types.ClosedSurfaceIntegral, Types.ClosedVolumeIntegral : Return new IntegralFragment(eType, objParent, objEquation, bolCreateChildren)
                Case Types.Overline, Types.Circumflex, Types.VectorArrow, Types.Tilde, Types.Strikeout : Return new OverlineFragment(eType, objParent, objEquation, bolCreateChildren)
                Case Types.Matrix : Return new MatrixFragment(objParent, objEquation, bolCreateChildren, 2, 2)
                Case Types.EquationReactionRight, Types.EquationReactionLeft, Types.EquationReactionEquilibrium : Return new ReactionFragment(eType, objParent, objEquation, bolCreateChildren)
                Case Else
                    LogSubError("Unexpected equation fragment type/verb: " & eType.ToString, False, False)
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes fields in a fixed order: type, Index, Bounds, TotalBounds, Text ("" in place of
        ''' Nothing), TextLevel, parent index, subclass extras, then one index per child slot. Load
        ''' reads the same order, so any change here must be mirrored there.
        ''' </summary>
        Public Sub Save(ByVal writer As DataWriter)
            writer.Write(CInt(FragmentType))
            writer.Write(Index)
            writer.Write(Bounds)
            writer.Write(TotalBounds)
            writer.Write(If(Text Is Nothing, "", Text))
            writer.Write(TextLevel)
            writer.Write(SafeIndex(Parent))
            SaveExtras(writer)
            for intIndex as integer = 0 to ubound(Children)
                writer.Write(SafeIndex(Children(intIndex)))
            Next
        End Sub

        Protected Overridable Sub SaveExtras(ByVal writer As DataWriter)
            'Override me
        End Sub
        Protected Overridable Sub ReadExtras(ByVal reader As DataReader)
            'Override me
        End Sub

        ''' <summary>
        ''' Reads the type first because it decides the subclass, and the subclass decides how many
        ''' child indices follow. The fragment is created with no parent or equation. Those are
        ''' supplied later by RelinkIntoEquation.
        ''' </summary>
        Public Shared Function Load(ByVal reader As DataReader) As UnlinkedFragment
            Dim eType As Types = reader.ReadInt32
            Dim objResult As UnlinkedFragment
            objResult.Fragment = Create(eType, Nothing, nothing, false)
            objResult.Fragment.Index = reader.ReadInt32
            objResult.Fragment.Bounds = reader.ReadRectangleF
            objResult.Fragment.TotalBounds = reader.ReadRectangleF
            objResult.Fragment.Text = reader.ReadString
            objResult.Fragment.TextLevel = reader.ReadInt32
            objResult.ParentIndex = reader.ReadInt32
            ' Extras sit between the parent index and the child indices, matching where Save calls
            ' SaveExtras.
            objResult.Fragment.ReadExtras(reader)
            redim objResult.ChildrenIndices(ubound(objResult.Fragment.Children))
            for intIndex as integer = 0 to ubound(objResult.ChildrenIndices)
                objResult.ChildrenIndices(intIndex) = reader.ReadInt32
            Next
            Return objResult
        End Function

        ''' <summary>
        ''' Maps an absent fragment to -1 so that links can be stored as plain integers.
        ''' </summary>
        Protected Shared Function SafeIndex(ByVal objFragment As EquationFragment) As Integer
            If objFragment Is Nothing Then Return -1
            Return objFragment.Index
        End Function

        Public ReadOnly Property IsLinearFragment() As Boolean
            Get
                Return TypeOf Me Is LinearFragment
            End Get
        End Property

        ''' <summary>
        ''' True if any slot holds a child that passes the filters. bolIgnoreEmpty skips empty
        ''' children, and bolIgnoreContinuation skips slot 0. For Children = {A, Nothing, B},
        ''' HasChildren(False, True) is still true because of B.
        ''' </summary>
        Default Public ReadOnly Property HasChildren(ByVal bolIgnoreEmpty As Boolean, Optional ByVal bolIgnoreContinuation As Boolean = False) As Boolean
            Get
                Return Children.Any(Function(c As EquationFragment) ( _
                    c IsNot Nothing AndAlso (Not bolIgnoreEmpty OrElse Not c.IsEmpty) AndAlso (Not bolIgnoreContinuation OrElse Array.IndexOf(Children, c) > 0)))
            End Get
        End Property

        ''' <summary>
        ''' Only a LinearFragment can be empty. It is empty when its text is "" and every non-null
        ''' child is itself an empty LinearFragment. Any structural fragment counts as non-empty.
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                If Text <> "" Then Return False
                If TypeOf Me Is LinearFragment = False Then Return False
                Return Children.All(Function(x As EquationFragment) (x Is Nothing OrElse (TypeOf x Is LinearFragment And x.IsEmpty)))
            End Get
        End Property

        Public Function IndexOf(ByVal objChild As Fragment) As Integer
            Return Array.IndexOf(Children, objChild)
        End Function
        ''' <summary>
        ''' Climbs only while each step is slot 0 of its parent, so it is true only when objTest is
        ''' reached along a chain of continuations on one line. A fragment counts as its own
        ''' descendant.
        ''' </summary>
        Public Function IsContinuationDescendantOf(ByVal objTest As EquationFragment) As Boolean
            If objTest Is Me Then Return True
            If Parent Is Nothing Then Return False
            If Parent.IndexOf(Me) <> 0 Then Return False
            If Parent Is objTest Then Return True
            return Parent.IsContinuationDescendantOf(objTest)
        End Function
        ''' <summary>
        ''' Like IsContinuationDescendantOf but follows any slot, so inner content counts too. A
        ''' fragment counts as its own descendant.
        ''' </summary>
        Public Function IsDescendantOf(ByVal objTest As EquationFragment) As Boolean
            If objTest Is Me Then Return True
            If Parent Is Nothing Then Return False
            If Parent Is objTest Then Return True
            return Parent.IsDescendantOf(objTest)
        End Function

        Public Overridable ReadOnly Property AcceptCaretOnClick() As Boolean
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' The base version only logs and reports Unexpected.
        ''' </summary>
        Public Overridable Function Navigate(ByVal eDirection As Direction, ByVal objLocation As TextLocation, ByVal bolWantTextStep As Boolean) As VerbResult
            LogSubError("Navigate not implemented in fragment of type: " & FragmentType.ToString, False, False)
            Return VerbResult.Unexpected
        End Function
        ''' <summary>
        ''' Called when the caret leaves child slot intIndex. Moving left out of the continuation
        ''' re-enters this fragment from the right. Moving right out of inner content goes into the
        ''' continuation if there is one. Otherwise the parent gets the first chance, and if it
        ''' declines, a new continuation is created or the move is passed up to the parent.
        ''' </summary>
        Protected Function DefaultNavigateOut(ByVal eDirection As Direction, ByVal intIndex As Integer, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult 'Do not make Overridable, Handled by hierarchy above
            If intIndex = 0 And eDirection = Direction.Left Then Return NavigateIn(Direction.Left, objLocation, bolWantTextStep)
            If eDirection = Direction.Right Then 'Right or Up or Down
                If Children(0) IsNot Nothing AndAlso intIndex <> 0 Then Return Children(0).NavigateIn(Direction.Right, objLocation, bolWantTextStep)
                'We are at a 0 (double-backed) index
                If Parent IsNot Nothing AndAlso (HasChildren(False) = False OrElse IsEmpty) Then 'Parent should sort this
                    DefaultNavigateOut = Parent.NavigateOut(Direction.Right, Me, objLocation)
                    if DefaultNavigateOut <> VerbResult.Unexpected then Return DefaultNavigateOut
                End If
                ' Leaving inner content of a non-empty fragment with the caret creates an empty
                ' continuation at slot 0 and moves into it.
                If intIndex <> 0 AndAlso IsEmpty = False AndAlso objLocation.Purpose = TextLocation.Purposes.Caret Then 'else we've got to the end of something that is in some way linear (and thus not allowed a 0 index)
                    Return CreateChild()
                ElseIf Parent IsNot Nothing Then
                    Return Parent.NavigateOut(Direction.Right, Me, objLocation)
                End If
                Return VerbResult.Unexpected
            End If
            ' Moves up or down, and leftward moves from slots other than 0, are always resolved by
            ' the parent, which receives Me as the source.
            If Parent Is Nothing Then Return VerbResult.Unexpected
            Return Parent.NavigateOut(eDirection, Me, objLocation)
        End Function


        ''' <summary>
        ''' Position 1 within this fragment.
        ''' </summary>
        Public Overridable Function GetTrailingLocation() As TextLocation
            Return new TextLocation(Me, 1, Equation)
        End Function

        ''' <summary>
        ''' Follows slot 0 to the end of the line. Every fragment in the chain needs at least one
        ''' slot, or reading Children(0) throws.
        ''' </summary>
        Public Function GetLastContinuationFragment() As EquationFragment
            Dim objFragment As EquationFragment = Me
            Do Until objFragment.Children(0) Is Nothing
                objFragment = objFragment.Children(0)
            Loop
            Return objFragment
        End Function

        Public Overridable Function CaretCharacterFromX(ByRef X As Single) As Integer
            Return -1
        End Function

        ''' <summary>
        ''' Measures children first so their TotalBounds sizes are known. It then sizes itself at
        ''' the origin, lets PlaceChildren position the children around it, and takes the union of
        ''' everything. Bounds is shifted so the union's top-left becomes (0,0). For example, self
        ''' 10x8 with a child at (10,-4) sized 5x5 gives a union of (0,-4) sized 15x12, so Bounds
        ''' ends at (0,4).
        ''' </summary>
        Public Function Measure(ByVal gr As Graphics) As SizeF
            m_ePositionState = PositionStates.Measuring
            For Each objChild As EquationFragment In Children.Where(Function(c As EquationFragment) c IsNot Nothing)
                objChild.Measure(gr)
            Next
            Bounds.Size = MeasureSelf(gr)
            Bounds.Location = PointF.Empty
            TotalBounds.Location = PointF.Empty
            PlaceChildren()
            Dim rctUnion As RectangleF = Geometry.UnionRectangles(Children.Where(Function(c As EquationFragment) c IsNot Nothing).Select(Function(c As EquationFragment) c.TotalBounds), Bounds)
            TotalBounds.Size = rctUnion.Size
            Bounds.X = -rctUnion.X
            Bounds.Y = -rctUnion.Y
            ' From here on, Bounds.Location holds this fragment's offset inside its TotalBounds,
            ' which is what RelativePosition returns in this state.
            m_ePositionState = PositionStates.AwaitingPlacement
            Return rctUnion.Size
        End Function
        ''' <summary>
        ''' The parent's PlaceChildren has already set TotalBounds.Location to an absolute position.
        ''' Adding the stored offset makes Bounds absolute. With the Measure example and TotalBounds
        ''' at (100,50), Bounds becomes (100,54). PlaceChildren then runs again with absolute Bounds
        ''' before each child is placed.
        ''' </summary>
        Public Overridable Sub Place()
            Bounds.X = TotalBounds.X + Bounds.X
            Bounds.Y = TotalBounds.Y + Bounds.Y
            m_ePositionState = PositionStates.Placing
            PlaceChildren()
            for each objChild as EquationFragment in Children.Where(Function(c as EquationFragment) c isnot nothing)
                objChild.Place
            Next
            m_ePositionState = PositionStates.Complete
        End Sub
        ''' <summary>
        ''' Puts the continuation just right of Bounds by default and lines up vertical centres. For
        ''' example, a centre at Y 6 and a child with centre distance 4 gives the child a
        ''' TotalBounds.Y of 2.
        ''' </summary>
        Protected Sub PlaceSimpleContinuation(Optional ByVal sngX As Single = Single.NaN, Optional ByVal sngY As Single = Single.NaN)
            If Children(0) IsNot Nothing Then
                If Single.IsNaN(sngX) Then sngX = Bounds.Right
                If Single.IsNaN(sngY) Then sngY = TotalBounds.Y + VerticalCentreDistance()
                With Children(0)
                    .TotalBounds.X = sngX
                    .TotalBounds.Y = sngY - .VerticalCentreDistance
                End With
            End If
        End Sub

        ''' <summary>
        ''' Default centre line is half the total height. Subclasses can override this to align on
        ''' something else.
        ''' </summary>
        Public Overridable Function VerticalCentreDistance() As Single
            Return TotalBounds.Height / 2
        End Function
        Public Overridable Function NaturalLineHeight() As Single
            Return Me.Bounds.Height
        End Function

        ''' <summary>
        ''' Slot 0 continues the line at the same size, and every other slot is one level smaller.
        ''' </summary>
        Protected Overridable Function ChildTextLevel(ByVal intIndex As Integer) As Integer
            If intIndex > 0 Then Return -1
            Return 0
        End Function
        ''' <summary>
        ''' Reapplies ChildTextLevel through the whole subtree, which is needed after a fragment's
        ''' own level or position in the tree changes.
        ''' </summary>
        Public Sub ResetTextLevels()
            for intIndex as integer = 0 to ubound(Children)
                If Children(intIndex) IsNot Nothing Then
                    Children(intIndex).TextLevel = TextLevel + ChildTextLevel(intIndex)
                    Children(intIndex).ResetTextLevels
                End If
            Next
        End Sub

        ''' <summary>
        ''' Offset of Bounds inside TotalBounds in any pass. It is zero while measuring, before the
        ''' shift. It is the stored Bounds.Location after Measure. It is the difference of the
        ''' absolute values once placement starts.
        ''' </summary>
        Protected ReadOnly Property RelativePosition() As PointF
            Get
                Select Case m_ePositionState
                    Case PositionStates.Complete, PositionStates.Placing
                        Return New PointF(Bounds.X - TotalBounds.X, Bounds.Y - TotalBounds.Y)
                    Case PositionStates.Measuring
                        Return PointF.Empty
                    Case PositionStates.AwaitingPlacement
                        Return Bounds.Location
                    Case Else
                        Throw new InvalidOperationException
                End Select
            End Get
        End Property

        Public Overridable Sub PrepareForInsertion(ByVal objLocation As TextLocation, ByVal objUpdateLocation As TextLocation, ByVal bolTendRight As Boolean)
        End Sub
        ''' <summary>
        ''' Only sets the slot and the child's Parent. It neither registers the fragment with the
        ''' equation nor clears the old occupant's Parent. A Nothing fragment is ignored.
        ''' </summary>
        Public Sub AttachFragment(ByVal objFragment As EquationFragment, Optional ByVal intIndex As Integer = 0)
            If objFragment Is Nothing Then Exit Sub
            Children(intIndex) = objFragment
            objFragment.Parent = Me
        End Sub
        Public Overridable Function InsertText2(ByVal strText As String, ByVal eGlyphType As GlyphTypes) As VerbResult
            Return VerbResult.Unchanged
        End Function
        Public Overridable Function CreateSuperSub(ByVal eDirection As Direction, ByVal objLocation As TextLocation) As VerbResult
            Return VerbResult.Unexpected
        End Function
        Public Overridable Function CreateSuperSubFromChild(ByVal eDirection As Direction, ByVal objChild As EquationFragment) As VerbResult
            Return VerbResult.Unexpected
        End Function
        ''' <summary>
        ''' If the slot is already filled, the caret simply moves in and that result is returned.
        ''' Otherwise an empty LinearFragment is made at the slot's text level, registered, and
        ''' entered, and the result is Continuing.
        ''' </summary>
        Protected Function CreateChild(Optional ByVal intIndex As Integer = 0, Optional ByVal eNavigateDirection As Direction = Direction.Right) As VerbResult
            If Children(intIndex) IsNot Nothing Then
                Return Children(intIndex).NavigateIn(eNavigateDirection, Caret)
            Else
                Children(intIndex) = New LinearFragment(Me, Equation, GlyphTypes.Standard)
                Children(intIndex).TextLevel = TextLevel + ChildTextLevel(intIndex)
                Equation.AddFragment(Children(intIndex))
                Children(intIndex).NavigateIn(eNavigateDirection, Caret)

                Return VerbResult.Continuing
            End If
        End Function
        ''' <summary>
        ''' Puts objAttach into slot 1. Any fragment already there is first removed from the
        ''' equation. Fragments with fewer than two slots refuse the attach.
        ''' </summary>
        Public Overridable Function AttachAsCreationContent(ByVal objAttach As EquationFragment) As Boolean
            'Returns whether attach was successful
            If Ubound(Children) < 1 Then Return false
            If Children(1) IsNot Nothing Then Me.Equation.RemoveFragment(Children(1), False)
            Children(1) = objAttach
            If objAttach IsNot Nothing Then objAttach.Parent = Me
            Return True
        End Function
        Public Overridable Function IsDeleteableStructural(ByVal intFromIndex As Integer) As Integer
            'Returns -1 if cannot delete current structure, or index of direction caret should going in (literally index of fragment, so Left=1, Right=0) - fragment is up to fragment, in 90% caset hat index, but sub/super/divide (etc) case index (or indeed sub/super)
            Return -1
        End Function

        ''' <summary>
        ''' The new fragment shares this fragment's parent and level. The caret is moved into it
        ''' before the text is inserted, so the typing lands in the new fragment rather than this
        ''' one.
        ''' </summary>
        Protected Function TypeLeftOfMe2(ByVal strText As String, ByVal eGlyphType As GlyphTypes) As VerbResult
            'Create a new text entity next to me containing the current text
            Dim objNew As LinearFragment
            objNew = New LinearFragment(Parent, Equation, eGlyphType)
            objNew.TextLevel = TextLevel
            Equation.AddFragment(objNew)
            Equation.InsertFragment(objNew, Me)
            objNew.NavigateIn(Direction.Left, Caret)
            Return objNew.InsertText2(strText, eGlyphType)
        End Function

        ''' <summary>
        ''' Draws a placeholder box only for an empty fragment whose parent wants that slot shown,
        ''' and only in the selection buffer. Each side is pulled in by a tenth, so 20x10 becomes
        ''' 16x8, centred.
        ''' </summary>
        Public Overridable Sub Draw(ByVal gr As Canvas, ByVal objResources As DrawResources)
            If IsEmpty AndAlso Parent IsNot Nothing AndAlso Parent.WantRenderEmptyChild(Array.IndexOf(Parent.Children, Me)) AndAlso objResources.Buffer = StaticView.InvalidationBuffer.Selection Then
                'Draw an empty representation
                Dim rctBounds As RectangleF = Bounds
                rctBounds.Inflate(-rctBounds.Width / 10, -rctBounds.Height / 10)
                gr.Rectangle(rctBounds, Nothing, objResources.CustomBrush)
            End If
        End Sub
        ''' <summary>
        ''' Draws Text at the top-left of Bounds, using the font the equation chooses for this
        ''' fragment at the current scale.
        ''' </summary>
        Public Overridable Sub DrawText(ByVal gr As Canvas, ByVal objResources As DrawResources)
            gr.DrawString(Text, Equation.TextFragmentFont(Me, objResources.CoordScale), objResources.TextBrush, Bounds.Location, Nothing)
        End Sub

        ''' <summary>
        ''' By default no empty child gets a placeholder.
        ''' </summary>
        Protected Overridable Function WantRenderEmptyChild(ByVal intIndex As Integer) As Boolean
            return false
        End Function

        Protected Overridable Function DiagnosticText() As string
            Return Text
        End Function
        ''' <summary>
        ''' Produces text such as LinearFragment 5 'x'  &gt; [-,7,-] Parent=3, with "-" for an empty
        ''' slot and the nested-type prefix removed.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim objBuilder As New System.Text.StringBuilder
            objBuilder.Append(Me.GetType.ToString.Replace("Splash.Equation+", ""))
            objBuilder.Append(" ")
            objBuilder.Append(Index)
            objBuilder.Append(" '")
            objBuilder.Append(DiagnosticText)
            objBuilder.Append("'  > [")
            for intChildLoop as integer = 0 to ubound(Children)
                if intChildLoop > 0 then objBuilder.Append(",")
                if Children(intChildLoop) Is Nothing then
                    objBuilder.Append("-")
                Else
                    objBuilder.Append(Children(intChildLoop).Index)
                end if
            Next
            objBuilder.Append("]")
            if Parent isnot nothing then _
                objBuilder.Append(" Parent=").Append(Parent.Index)
            return objBuilder.ToString
        End Function

        'INNER CLASSES
        Protected Structure PathInfo
            ''' <summary>
            ''' Shared by every PathInfo, so the fallback font search below runs only once.
            ''' </summary>
            Private Shared Family As FontFamily
            Public Types() As Byte
            Public Points() As PointF
            Public Source As SizeF

            ''' <summary>
            ''' Builds the text outline at size 10 in either the glyph font or the fallback family.
            ''' It then moves every point so the outline's bounding box starts at (0,0) and keeps
            ''' that box size in Source for later scaling.
            ''' </summary>
            Public Sub PreparePath(ByVal strText As String, ByVal bolMathFont As Boolean)
                Dim gp As New System.Drawing.Drawing2D.GraphicsPath
                Dim objFamily As FontFamily
                If bolMathFont Then
                    EnsureGlyphSupport
                    objFamily = m_objGlyph
                ElseIf Family Is nothing
                    Dim objArial As FontFamily = Nothing
                    ' Calibri ends the search immediately. Arial is only remembered, and it is
                    ' used if Calibri never appears. The generic sans serif family is used if
                    ' neither is found.
                    For Each objFont As FontFamily In FontFamily.Families
                        If objFont.Name = "Arial" Then
                            objArial = objFont
                        ElseIf objFont.Name = "Calibri" Then
                            Family = objFont
                            Exit For
                        End If
                    Next
                    If Family is nothing Then
                        if objArial Is Nothing Then
                            Family = FontFamily.GenericSansSerif
                        Else
                            Family = objArial
                        End If
                    End If
                End If
                If Not bolMathFont Then objFamily = Family
                gp.AddString(strText, objFamily, CInt(FontStyle.Regular), 10, New PointF(0, 0), StringFormatTopLeft)
                Dim rctResult As RectangleF = gp.GetBounds
                Types = gp.PathTypes
                Points = gp.PathPoints
                gp.Dispose()
                for intPointLoop as integer = 0 to ubound(Points)
                    Points(intPointLoop) = New PointF(Points(intPointLoop).X - rctResult.X, Points(intPointLoop).Y - rctResult.Y)
                Next
                Source = rctResult.Size
            End Sub
            ''' <summary>
            ''' Stretches the outline on each axis independently to fill rctDestination. For
            ''' example, with Source 10x20 and destination (5,5,20,20), point (10,20) becomes
            ''' (25,25).
            ''' </summary>
            Public Function GetDrawPath(ByVal rctDestination As RectangleF) As System.Drawing.Drawing2D.GraphicsPath
                Dim pts() As PointF = New PointF(Ubound(Points)){}
                for intPointLoop as integer = 0 to ubound(Points)
                    pts(intPointLoop).X = Points(intPointLoop).X * rctDestination.Width / Source.Width + rctDestination.X
                    pts(intPointLoop).Y = Points(intPointLoop).Y * rctDestination.Height / Source.Height + rctDestination.Y
                Next
                Return New System.Drawing.Drawing2D.GraphicsPath(pts, Types)
            End Function
            ''' <summary>
            ''' Fills the scaled outline with br and disposes of the temporary path afterwards.
            ''' </summary>
            Public Sub Draw(ByVal gr As Canvas, ByVal br As Fill, ByVal rctDestination As RectangleF)
                Using gp As System.Drawing.Drawing2D.GraphicsPath = GetDrawPath(rctDestination)
                    gr.Path(gp, Nothing, br)
                End Using
            End Sub
        End Structure
    End Class

    Partial Private Class LinearFragment
        Inherits EquationFragment
        Private Const ABOVE As Integer = 1, BELOW As Integer = 2

        ''' <summary>
        ''' Every linear fragment has three slots and starts with none filled. The glyph type
        ''' decides which font its text is drawn in.
        ''' </summary>
        Public Sub New(ByVal objParent As EquationFragment, ByVal objEquation As Equation, Optional ByVal eGlyphType As GlyphTypes = GlyphTypes.Standard)
            MyBase.New(3, objParent, objEquation, False)
            m_eGlyphType = eGlyphType
        End Sub

        Private Const m_sngGlyphHeightAdjust As Single = 1

        ''' <summary>
        ''' No slot of a linear fragment is filled automatically, either on creation or when
        ''' relinking.
        ''' </summary>
        Public Overrides Function ChildRequired(ByVal intIndex As Integer) As Boolean
            Return False
        End Function
    End Class
End Class
