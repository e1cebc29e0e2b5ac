' Implements the node types of an equation tree: text runs with an optional superscript and
' subscript, brackets, fractions and roots. Each node has three child slots. Slot 0 holds whatever
' follows the node on the same line, and slots 1 and 2 hold the structure's own parts. Caret moves
' pass between nodes through Navigate, NavigateIn and NavigateOut: a node that cannot finish a
' move hands it to its parent's NavigateOut, which picks the sibling or child to enter through
' NavigateIn. Layout sizes each node with MeasureSelf, then positions its children against its
' Bounds in PlaceChildren. Editing methods split and rejoin text fragments and create child
' structures as the user types.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Splash.Utilities

Partial Public Class Equation
  Inherits Shape

  Partial Private Class LinearFragment
    Inherits EquationFragment

    ''' <summary>
    ''' A fragment holds text of a single glyph type. InsertText2 starts a new fragment when the
    ''' type changes, and TryRejoinRight merges only matching fragments, or any fragment into an
    ''' empty one.
    ''' </summary>
    Private m_eGlyphType As GlyphTypes
    ''' <summary>
    ''' Standard and any unlisted glyph type both report LinearText.
    ''' </summary>
    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Select Case m_eGlyphType
          Case GlyphTypes.SymbolFont : Return Types.LinearSymbol
          Case GlyphTypes.Other : Return Types.LinearGlyph
          Case GlyphTypes.TimesItalic : Return Types.LinearTimesItalic
          Case Else : Return Types.LinearText
        End Select
      End Get
    End Property
    Public ReadOnly Property GlyphType() As GlyphTypes
      Get
        Return m_eGlyphType
      End Get
    End Property

    ''' <summary>
    ''' Left and Right step one character within this fragment's text. At either end the move is
    ''' handed upward. For Up and Down, the code enters an existing superscript (Up) or subscript
    ''' (Down) when the caret is at the end of non-empty text. Otherwise the parent is tried first,
    ''' and a new superscript or subscript is created only for the caret.
    ''' </summary>
    Public Overrides Function Navigate(ByVal eDirection As Direction, ByVal objLocation As TextLocation, ByVal bolWantTextStep As Boolean) As VerbResult

      Select Case eDirection
        Case Direction.Left
          ' The location may belong to another fragment when control arrives from a child. An
          ' offset of 0 also falls through to the parent.
          If objLocation.Fragment Is Me AndAlso objLocation.CharacterOffset > 0 Then
            Equation.SetLocationIndex(objLocation.Fragment, objLocation.CharacterOffset - 1, objLocation)
            Return VerbResult.Unchanged
          ElseIf Parent Is Nothing Then
            Return VerbResult.Unexpected
          Else
            Return Parent.NavigateOut(Direction.Left, Me, objLocation)
          End If
        Case Direction.Right
          If objLocation.Fragment Is Me AndAlso objLocation.CharacterOffset < Text.Length Then
            Equation.SetLocationIndex(objLocation.Fragment, objLocation.CharacterOffset + 1, objLocation)
            Return VerbResult.Unchanged
          Else
            ' Passing -1, the value Array.IndexOf gives for a non-child, tells DefaultNavigateOut
            ' that the move starts from this fragment itself.
            Return DefaultNavigateOut(Direction.Right, -1, objLocation, bolWantTextStep AndAlso Not _
            Me(True, True))
          End If
        Case Direction.Up, Direction.Down
          ' Slot 1 is the superscript, reached by Up; slot 2 is the subscript, reached by Down.
          Dim intDirection As Integer = If(eDirection = Direction.Up, 1, 2)
          ' An empty fragment, or a caret before the last character, never enters a superscript or
          ' subscript. For example, with caret offset 2 in "abc", Up goes to the parent.
          If objLocation.CharacterOffset = Text.Length AndAlso objLocation.CharacterOffset > 0 AndAlso Children(intDirection) IsNot Nothing Then
            Return Children(intDirection).NavigateIn(eDirection, objLocation)
          Else
            If Parent IsNot Nothing Then
              Dim vrResult As VerbResult = Parent.NavigateOut(eDirection, Me, objLocation)
              ' Unexpected from the parent means it could not take the move, so this fragment
              ' tries to handle it itself.
              If vrResult <> VerbResult.Unexpected Then Return vrResult
            End If
            ' Only the caret may create new structure. Locations with other purposes fail here
            ' instead.
            If objLocation.Purpose = TextLocation.Purposes.Caret Then
              Return CreateSuperSub(eDirection, objLocation)
            Else
              Return VerbResult.Unexpected
            End If
          End If
        Case Else : Return VerbResult.Unexpected
      End Select
    End Function
    ''' <summary>
    ''' Called when a move leaves one of this fragment's children. Leaving the superscript downward
    ''' or the subscript upward returns to this base text. A rightward exit from anything but the
    ''' follower continues rightwards from this fragment. A leftward exit from slot 1 or 2 lands at
    ''' the end of the text. A leftward exit from the follower enters this fragment from the right.
    ''' Every other case goes up to the parent.
    ''' </summary>
    Public Overrides Function NavigateOut(ByVal eDirection As Direction, ByVal objChild As EquationFragment, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

      Dim intIndex As Integer = Array.IndexOf(Children, objChild)
      If (intIndex = 1 And eDirection = Direction.Down) OrElse (intIndex = 2 And eDirection = Direction.Up) Then
        If Me(True, False) Then
          Return Navigate(Direction.Right, objLocation, False)
        Else
          Return NavigateIn(Direction.Left, objLocation, False)
        End If
      ElseIf intIndex <> 0 AndAlso eDirection = Direction.Right Then
        Return Navigate(Direction.Right, objLocation, bolWantTextStep)
      ElseIf eDirection = Direction.Left Then
        If intIndex = 1 OrElse intIndex = 2 Then
          ' Example: for text "abc", when a text step is wanted and Me(True, True) is False, the
          ' offset becomes 2; otherwise it is 3.
          Equation.SetLocationIndex(Me, Text.Length - If(bolWantTextStep AndAlso Text.Length > 0 AndAlso Not Me(True, True), 1, 0), objLocation)
          Return VerbResult.Unchanged
        End If
        Return NavigateIn(Direction.Left, objLocation, bolWantTextStep)
      ElseIf Parent Is Nothing Then
        Return VerbResult.Unexpected
      Else
        Return Parent.NavigateOut(eDirection, Me, objLocation, bolWantTextStep)
      End If
    End Function
    ''' <summary>
    ''' Entering while moving Left means arriving from the right side. If a follower exists and the
    ''' location is not already inside it, the move descends into the follower first, so the caret
    ''' reaches the far right end. Entering while moving Right lands at offset 0, or at 1 when a
    ''' text step is wanted. Up and Down choose the start or the end by which half of the bounds
    ''' holds the location's X.
    ''' </summary>
    Public Overrides Function NavigateIn(ByVal eDirection As Direction, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

      If eDirection = Direction.Left Then
        ' When the location is already inside the follower, the move is coming out of it, so the
        ' caret stops in this fragment.
        If Children(0) IsNot Nothing AndAlso Not CType(objLocation.Fragment, EquationFragment).IsDescendantOf(Children(0)) Then
          Return Children(0).NavigateIn(eDirection, objLocation)
        Else : Equation.SetLocationIndex(Me, Text.Length - If(bolWantTextStep AndAlso Text.Length > 0 AndAlso Not Me(True, True), 1, 0), objLocation)
        End If
      ElseIf eDirection = Direction.Right Then
        Equation.SetLocationIndex(Me, If(bolWantTextStep And Text.Length > 0, 1, 0), objLocation)
      Else
        ' Example: with Bounds.X 10 and Width 20, an X of 15 lands at offset 0, and an X of 25
        ' lands at Text.Length.
        If objLocation.Location.X < Bounds.X + Bounds.Width / 2 Then
          Equation.SetLocationIndex(Me, 0, objLocation)
        Else
          Equation.SetLocationIndex(Me, Text.Length, objLocation)
        End If
      End If
      Return VerbResult.Unchanged
    End Function
    Public Overrides Function GetTrailingLocation() As TextLocation
      Return New TextLocation(Me, Me.Text.Length, Equation)
    End Function
    Public Overrides Function CaretCharacterFromX(ByRef X As Single) As Integer
      ' Hit testing is done by the Equation, which looks this fragment up by its Index.
      Return Equation.FindCharacterWithinFragment(Index, X)
    End Function
    Protected Overrides Function MeasureSelf(ByVal gr As System.Drawing.Graphics) As System.Drawing.SizeF

      ' Empty text is measured as "x" so it keeps a normal line height. Its width is then cut to
      ' 1, leaving a thin target for the caret.
      Dim objRectf As SizeF = gr.MeasureString(If(Text = "", "x", Text), Equation.TextFragmentFont(Me, -1), 10000, GUIUtilities.StringFormatFindCharacter)
      If Text = "" Then objRectf.Width = 1
      If m_eGlyphType = GlyphTypes.Other Then objRectf.Height *= 1
      Return objRectf
    End Function
    ''' <summary>
    ''' The superscript's bottom sits at the vertical middle of the text, and the subscript's top
    ''' sits two thirds of the way down. Example: with Top 0 and Height 12, a superscript 8 high
    ''' gets Y -2 and the subscript gets Y 8. X ends at the right edge of the wider of the two, and
    ''' that value is passed to PlaceSimpleContinuation.
    ''' </summary>
    Protected Overrides Sub PlaceChildren()

      Dim X As Single = Me.Bounds.Right
      If Children(1) IsNot Nothing Then
        With Children(1)
          .TotalBounds.X = Me.Bounds.Right
          .TotalBounds.Y = Me.Bounds.Top + Me.Bounds.Height / 2 - .TotalBounds.Height
          X = Me.Bounds.Right + .TotalBounds.Width
        End With
      End If
      If Children(2) IsNot Nothing Then
        With Children(2)
          .TotalBounds.X = Me.Bounds.Right
          .TotalBounds.Y = Me.Bounds.Bottom - Me.Bounds.Height / 3
          X = Max(X, Me.Bounds.Right + .TotalBounds.Width)
        End With
      End If

      PlaceSimpleContinuation(X, Single.NaN)
    End Sub
    Public Overrides Function VerticalCentreDistance() As Single
      ' Symbol-font glyphs are centred lower, at 56% of the height. Example: a height of 10 gives
      ' 5.6 instead of 5, plus RelativePosition.Y.
      If m_eGlyphType = GlyphTypes.SymbolFont Then
        Return CSng(Me.Bounds.Height * 0.56 + RelativePosition.Y)
      Else
        Return CSng(Me.Bounds.Height / 2 + RelativePosition.Y)
      End If
    End Function
    Public Overrides Function CharacterOffsetWithin(ByVal intCharacterOffset As Integer, ByVal shp As Shape) As Single

      Return MyBase.CharacterOffsetWithin(intCharacterOffset, shp)
    End Function
    ''' <summary>
    ''' Makes a fragment boundary at objLocation and moves the location of the same purpose to where
    ''' insertion continues. There are four cases. An empty fragment sitting in its parent's
    ''' follower slot is replaced by its own follower. At offset 0, a left-tending location moves to
    ''' the parent's end. At the end of the text, a right-tending location moves into the follower.
    ''' Anywhere in the middle, the text is split in two.
    ''' </summary>
    Public Overrides Sub PrepareForInsertion(ByVal objLocation As TextLocation, ByVal objUpdateLocation As TextLocation, ByVal bolTendRight As Boolean)

      Dim objNewLocation As TextLocation = TextLocation.Empty
      ' Parent.IndexOf(Me) = 0 means this fragment is its parent's follower.
      If Text.Length = 0 AndAlso Parent IsNot Nothing AndAlso Parent.IndexOf(Me) = 0 Then
        If bolTendRight AndAlso Children(0) IsNot Nothing Then 'Remove from hierarchy
          objNewLocation = New TextLocation(Children(0), 0, Equation)
          Equation.ReplaceFragment(Me, Children(0))
        ElseIf Not bolTendRight AndAlso Parent IsNot Nothing AndAlso Children(0) IsNot Nothing Then
          objNewLocation = Parent.GetTrailingLocation
          Equation.ReplaceFragment(Me, Children(0))
        End If
      ElseIf objLocation.CharacterOffset = 0 Then
        If Not bolTendRight AndAlso Parent IsNot Nothing AndAlso Me Is Parent.Children(0) Then
          objNewLocation = Parent.GetTrailingLocation 'Range then ends here
        End If
      ElseIf objLocation.CharacterOffset >= Text.Length Then
        If bolTendRight AndAlso Children(0) IsNot Nothing Then
          objNewLocation = New TextLocation(Children(0), 0, Equation)
        End If
      Else
        ' Example: "abcd" split at offset 1 leaves "a" here and puts "bcd" in the new fragment.
        ' The new fragment takes over all three child slots.
        Dim objFragment As New LinearFragment(Me, Equation, m_eGlyphType)
        objFragment.Text = Text.Substring(objLocation.CharacterOffset)
        Text = Text.Substring(0, objLocation.CharacterOffset)
        objFragment.AttachFragment(Children(0), 0)
        objFragment.AttachFragment(Children(1), 1)
        objFragment.AttachFragment(Children(2), 2)
        ' The superscript and subscript belonged to the end of the original text, which is now the
        ' end of the new fragment, so this fragment keeps neither.
        Children(1) = Nothing
        Children(2) = Nothing
        ' The new fragment is registered with the Equation and becomes this fragment's follower,
        ' so the line reads on into it.
        Equation.AddFragment(objFragment) : Children(0) = objFragment
        If bolTendRight Then
          objNewLocation = New TextLocation(objFragment, 0, Equation)
        Else
          objNewLocation = GetTrailingLocation()
        End If

        ' A second location that pointed past the split is rebased into the new fragment. Example:
        ' offset 3 in "abcd" split at 1 becomes offset 2 in "bcd".
        If objUpdateLocation.Purpose <> TextLocation.Purposes.Unspecified AndAlso objUpdateLocation.Fragment Is Me AndAlso objUpdateLocation.CharacterOffset > objLocation.CharacterOffset Then 'Update location
          Equation.SetLocationIndex(objFragment, objUpdateLocation.CharacterOffset - Text.Length, objUpdateLocation)
        End If
      End If

      ' objNewLocation stays TextLocation.Empty when no branch chose a destination. The location
      ' is moved only when IsValid holds.
      If objNewLocation.IsValid Then SetLocation(objLocation.Purpose, objNewLocation)
    End Sub
    ''' <summary>
    ''' Text of a different glyph type goes into a new fragment inserted at the caret, with the
    ''' caret left after it. An empty fragment simply adopts the new type instead.
    ''' </summary>
    Public Overrides Function InsertText2(ByVal strText As String, ByVal eGlyphType As GlyphTypes) As VerbResult

      If eGlyphType <> m_eGlyphType Then
        If Text.Length > 0 Then
          Dim objFragment As New LinearFragment(Me, Equation, eGlyphType) With {.Text = strText, .TextLevel = Me.TextLevel}
          Equation.InsertFragmentAtCaret(objFragment)
          Equation.SetLocationIndex(objFragment, strText.Length, Caret)
          Return VerbResult.Continuing
        Else : m_eGlyphType = eGlyphType
        End If
      End If
      ' The caret offset is clamped to the text length. Example: text "ab" with the caret at 5
      ' inserts at 2.
      Dim intIndex As Integer = Min(Caret.CharacterOffset, Text.Length)
      Text = Text.Insert(intIndex, strText)
      Equation.SetLocationIndex(Caret.Fragment, intIndex + strText.Length, Caret)
      Return VerbResult.Continuing
    End Function
    ''' <summary>
    ''' Fails when there is nothing to attach to, meaning empty text with no follower or an empty
    ''' follower. At offset 0 of non-empty text, the parent gets the first chance. Failing that, an
    ''' empty Standard fragment is put in front of this one and the superscript or subscript is
    ''' created on it. At the end of the text, the child is created directly. In the middle, the
    ''' text is split first so the caret becomes this fragment's end.
    ''' </summary>
    Public Overrides Function CreateSuperSub(ByVal eDirection As Direction, ByVal objLocation As TextLocation) As VerbResult

      Dim intIndex As Integer = If(eDirection = Direction.Up, 1, 2)

      If Text.Length = 0 AndAlso (Children(0) Is Nothing OrElse Children(0).IsEmpty) Then Return VerbResult.Unexpected

      If objLocation.CharacterOffset = 0 And Text.Length > 0 Then
        If Parent IsNot Nothing Then
          Dim vrResult As VerbResult = Parent.CreateSuperSubFromChild(eDirection, Me)
          If vrResult <> VerbResult.Unexpected Then Return vrResult
        End If
        Dim objFragment As New LinearFragment(Me, Equation, GlyphTypes.Standard) With {.Text = "", .TextLevel = Me.TextLevel}
        ' The new empty fragment takes this one as its follower before it is registered and
        ' inserted through Equation.InsertFragment.
        objFragment.Children(0) = Me : Equation.AddFragment(objFragment) : Equation.InsertFragment(objFragment, Me)
        objFragment.NavigateIn(Direction.Left, objLocation, False)
        objLocation = New TextLocation(objFragment, 0, Equation) With {.Purpose = objLocation.Purpose}
        ' The recursive call cannot loop here, because the new fragment's text is empty and the
        ' caret sits at its end.
        Return objFragment.CreateSuperSub(eDirection, objLocation)
      ElseIf objLocation.CharacterOffset = Text.Length Then
        Return CreateChild(intIndex, eDirection)
      Else
        ' Splitting with a left tendency leaves this fragment ending at the caret, so CreateChild
        ' attaches at the caret position.
        PrepareForInsertion(objLocation, Nothing, False)
        Return CreateChild(intIndex, eDirection)
      End If
    End Function
    ''' <summary>
    ''' Only the follower may ask. The caret moves to the end of this fragment's text, so a
    ''' superscript typed at the start of "b" in "ab" attaches to "a".
    ''' </summary>
    Public Overrides Function CreateSuperSubFromChild(eDirection As Direction, objChild As EquationFragment) As VerbResult
      If objChild Is Children(0) Then
        NavigateIn(Direction.Left, Caret)
        Return CreateSuperSub(eDirection, Caret)
      Else : Return VerbResult.Unexpected
      End If
    End Function
    ''' <summary>
    ''' Merges the follower into this fragment. This happens only when this fragment has no
    ''' superscript or subscript, the follower is a LinearFragment, and the glyph types match or
    ''' this fragment's text is empty. The follower's three children move here and the follower is
    ''' removed. The function returns False, changing nothing, whenever a condition fails.
    ''' </summary>
    Public Function TryRejoinRight() As Boolean
      If Children(1) IsNot Nothing OrElse Children(2) IsNot Nothing Then Return False
      If Children(0) Is Nothing Then Return False
      If TypeOf Children(0) IsNot LinearFragment Then Return False
      Dim objFragment As LinearFragment = CType(Children(0), LinearFragment)
      If objFragment.m_eGlyphType <> m_eGlyphType And Text.Length > 0 Then Return False
      Dim intFromIndex As Integer = Text.Length
      Me.Text &= objFragment.Text : m_eGlyphType = objFragment.m_eGlyphType
      For Index As Integer = 0 To 2
        AttachFragment(objFragment.Children(Index), Index) : objFragment.Children(Index) = Nothing
      Next
      Equation.RemoveFragment(objFragment, False)

      ' The caret is remapped onto the merged text. Example: "ab" plus "cd" with the caret at 1 in
      ' "cd" gives offset 3. A caret in this fragment keeps its offset, and a caret anywhere else
      ' is set to the join point.
      Dim intNewIndex As Integer = intFromIndex
      If CaretEquationFragment Is objFragment Then
        intNewIndex = intFromIndex + Caret.CharacterOffset
      ElseIf CaretEquationFragment Is Me Then
        intNewIndex = Caret.CharacterOffset
      End If
      Equation.SetLocationIndex(Me, intNewIndex, Caret)
      Return True
    End Function
    Public Overrides Sub DrawText(ByVal gr As Canvas, ByVal objResources As DrawResources)

      If m_eGlyphType <> GlyphTypes.Other Then
        ' Text is drawn from the top-left of Bounds, with the font scaled by the draw resources'
        ' CoordScale.
        gr.DrawString(Text, Equation.TextFragmentFont(Me, objResources.CoordScale), objResources.TextBrush, Me.Bounds.Location, Nothing)
      Else
        Dim sglDisplacement As Single = Bounds.Height / 1
        Dim objTargetLocation As New PointF(Bounds.X, Bounds.Y - _
          0 * sglDisplacement / 2)
        gr.DrawString(Text, Equation.TextFragmentFont(Me, objResources.CoordScale), objResources.TextBrush, objTargetLocation,
                      Nothing)
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Draws a pair of brackets around slot 1 (the contents), with an optional superscript in slot 2
  ''' and a follower in slot 0. The caret has two offsets on the bracket itself: 0 before it and 1
  ''' after it.
  ''' </summary>
  Private Class BracketFragment : Inherits EquationFragment

    Private Const CONTENTS As Integer = 1 : Private Const SUPERSCRIPT As Integer = 2
    Private ReadOnly m_eType As Types
    Private Const BRACKETWIDTH As Integer = 1
    ''' <summary>
    ''' Each bracket type shares one path. The array is indexed by m_eType - Types.Bracket, so the
    ''' four bracket types must be consecutive enum values starting at Bracket.
    ''' </summary>
    Private Shared ReadOnly g_Paths(0 To 3) As PathInfo

    Public Sub New(ByVal eType As Types, ByVal objParent As EquationFragment, ByVal objEquation As Equation, ByVal bolCreateChildren As Boolean)
      MyBase.New(3, objParent, objEquation, bolCreateChildren) : m_eType = eType
      ' The shared path is built on first construction from the left bracket character. The right
      ' bracket is drawn by mirroring it in Draw.
      With g_Paths(m_eType - Types.Bracket)
        If .Points Is Nothing Then .PreparePath(LeftBracket, False)
      End With
    End Sub
    Private ReadOnly Property LeftBracket() As String
      Get
        Select Case m_eType
          Case Types.Bracket : Return "("
          Case Types.CurlyBracket : Return "{"
          Case Types.SquareBracket : Return "["
          Case Types.ModulusBracket : Return "|"
          ' An unrecognised type is logged and shown as "?".
          Case Else : LogSubError("Invalid bracket type: " & m_eType.ToString, False, False) : Return "?"
        End Select
      End Get
    End Property
    Public Overrides Function ChildRequired(ByVal intIndex As Integer) As Boolean
      Return intIndex = 1
    End Function
    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Return m_eType
      End Get
    End Property
    Protected Overrides Function DiagnosticText() As String
      Return LeftBracket
    End Function
    Public Overrides ReadOnly Property AcceptCaretOnClick() As Boolean
      Get
        Return False
      End Get
    End Property
    ''' <summary>
    ''' Adds one bracket width on each side of the contents. Example: contents 20 by 10 give 22 by
    ''' 10. Without contents the size is 1 by 1.
    ''' </summary>
    Protected Overrides Function MeasureSelf(ByVal gr As Graphics) As SizeF
      If Children(1) Is Nothing Then
        Return New SizeF(BRACKETWIDTH, 1)
      Else
        Return New SizeF(Children(1).TotalBounds.Width + BRACKETWIDTH * 2, Children(1).TotalBounds.Height)
      End If
    End Function
    Protected Overrides Sub PlaceChildren()
      If Children(1) IsNot Nothing Then
        With Children(1)
          .TotalBounds.X = Bounds.X + BRACKETWIDTH
          .TotalBounds.Y = Bounds.Y
        End With
      End If
      Dim X As Single = Bounds.Right
      If Children(2) IsNot Nothing Then
        With Children(2)
          .TotalBounds.X = Bounds.Right
          ' The superscript's vertical centre is placed on the bracket's top edge.
          .TotalBounds.Y = Bounds.Top - .TotalBounds.Height / 2
          X = .TotalBounds.Right
        End With
      End If
      PlaceSimpleContinuation(X, Single.NaN)
    End Sub
    ''' <summary>
    ''' Relies on the contents slot being filled, which ChildRequired demands.
    ''' </summary>
    Public Overrides Function NaturalLineHeight() As Single
      Return Children(1).NaturalLineHeight
    End Function
    Public Overrides Function CharacterOffsetWithin(ByVal intTotalCharacter As Integer, ByVal shp As Shape) As Single
      ' Offset 0 is before the bracket, and any positive offset is past its full width.
      If intTotalCharacter <= 0 Then Return 0
      Return Bounds.Width
    End Function
    ''' <summary>
    ''' The contents always use text level 0. The other slots use the base rule.
    ''' </summary>
    Protected Overrides Function ChildTextLevel(ByVal intIndex As Integer) As Integer
      If intIndex = CONTENTS Then Return 0
      Return MyBase.ChildTextLevel(intIndex)
    End Function
    Public Overrides Function VerticalCentreDistance() As Single
      Return Children(1).VerticalCentreDistance + RelativePosition.Y
    End Function
    Public Overrides Function NavigateOut(ByVal eDirection As Direction, ByVal objChild As EquationFragment, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

      ' Leaving the superscript to the left or downward lands just after the bracket. Leaving the
      ' contents to the right, when there is no follower, lands at offset 1. Leaving the contents
      ' to the left lands at offset 0, unless this bracket follows a LinearFragment; then the
      ' default path carries the caret into that text. Leaving the contents upward enters the
      ' superscript.
      Dim intChildIndex As Integer = IndexOf(objChild)
      If intChildIndex = SUPERSCRIPT AndAlso (eDirection = Direction.Left Or eDirection = Direction.Down) Then
        Return NavigateIn(Direction.Left, objLocation)
      ElseIf intChildIndex = CONTENTS AndAlso eDirection = Direction.Right AndAlso Children(0) Is Nothing Then
        ' CONTENTS doubles as character offset 1, the position just after the bracket.
        Equation.SetLocationIndex(Me, CONTENTS, objLocation)
        Return VerbResult.Unchanged
      ElseIf intChildIndex = CONTENTS And eDirection = Direction.Left AndAlso Not (Parent IsNot Nothing AndAlso Parent.IndexOf(Me) = 0 AndAlso TypeOf Parent Is LinearFragment) Then
        Equation.SetLocationIndex(Me, 0, objLocation)
        Return VerbResult.Unchanged
      ElseIf intChildIndex = CONTENTS AndAlso eDirection = Direction.Up AndAlso Children(SUPERSCRIPT) IsNot Nothing Then
        Return Children(SUPERSCRIPT).NavigateIn(Direction.Up, objLocation)
      Else
        Return DefaultNavigateOut(eDirection, Array.IndexOf(Children, objChild), objLocation, bolWantTextStep)
      End If
    End Function
    Public Overrides Function NavigateIn(ByVal eDirection As Direction, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

      ' Entering from the right without a text step stops after the bracket. Every other entry
      ' dives into the contents.
      If eDirection = Direction.Left And Not bolWantTextStep Then
        Equation.SetLocationIndex(Me, CONTENTS, objLocation)
        Return VerbResult.Unchanged
      Else
        Return Children(CONTENTS).NavigateIn(eDirection, objLocation)
      End If
    End Function
    Public Overrides Function Navigate(ByVal eDirection As Direction, ByVal objLocation As TextLocation, ByVal bolWantTextStep As Boolean) As VerbResult
      ' From offset 1: Left enters the contents from the right, Up enters the superscript, and
      ' Right enters the follower. From offset 0, Right enters the contents. Anything left over
      ' goes to the parent.
      If objLocation.CharacterOffset > 0 Then
        If eDirection = Direction.Left Then Return Children(CONTENTS).NavigateIn(Direction.Left, objLocation)
        If eDirection = Direction.Up And Children(SUPERSCRIPT) IsNot Nothing Then Return Children(SUPERSCRIPT).NavigateIn(Direction.Up, objLocation)
        If eDirection = Direction.Right AndAlso Children(0) IsNot Nothing Then Return Children(0).NavigateIn(Direction.Right, objLocation)
      ElseIf eDirection = Direction.Right Then
        Return Children(CONTENTS).NavigateIn(Direction.Right, objLocation)
      End If
      If Parent IsNot Nothing Then Return Parent.NavigateOut(eDirection, Me, objLocation) Else Return VerbResult.Unexpected
    End Function
    Public Overrides Function CreateSuperSub(ByVal eDirection As Direction, ByVal objLocation As TextLocation) As VerbResult
      ' Brackets accept only a superscript. A subscript request fails.
      If eDirection <> Direction.Up Then Return VerbResult.Unexpected
      Return CreateChild(SUPERSCRIPT, Direction.Up)
    End Function
    Public Overrides Function CreateSuperSubFromChild(eDirection As Direction, objChild As EquationFragment) As VerbResult
      ' A follower asking for a superscript gets one on the bracket.
      If objChild Is Children(0) AndAlso eDirection = Direction.Up Then
        Return CreateChild(SUPERSCRIPT, eDirection)
      Else : Return MyBase.CreateSuperSubFromChild(eDirection, objChild)
      End If
    End Function
    ''' <summary>
    ''' Typing with the caret before the bracket goes to TypeLeftOfMe2. After the bracket, the text
    ''' must go into a LinearFragment follower of the same glyph type. If none exists, one is
    ''' created, and any existing follower is pushed behind it.
    ''' </summary>
    Public Overrides Function InsertText2(ByVal strText As String, ByVal eGlyphType As GlyphTypes) As VerbResult
      If Caret.CharacterOffset < 1 Then Return TypeLeftOfMe2(strText, eGlyphType)
      If Children(0) Is Nothing Then
        If CreateChild(0, Direction.Right) = VerbResult.Unexpected Then Return VerbResult.Unexpected
      ElseIf TypeOf Children(0) IsNot LinearFragment OrElse CType(Children(0), LinearFragment).GlyphType <> eGlyphType Then
        Dim objFragment As EquationFragment = Children(0) : Children(0) = Nothing
        ' The old follower is reattached as the new fragment's follower, with its Parent updated
        ' to match.
        CreateChild(0, Direction.Right) : Children(0).Children(0) = objFragment : objFragment.Parent = Children(0)
      End If
      Children(0).NavigateIn(Direction.Right, Caret)
      Return Children(0).InsertText2(strText, eGlyphType)
    End Function
    Public Overrides Function IsDeleteableStructural(ByVal intFromIndex As Integer) As Integer
      ' Always reports the contents slot, whatever intFromIndex is.
      Return CONTENTS
    End Function
    Public Overrides Function CaretCharacterFromX(ByRef X As Single) As Integer
      ' The left half of the bracket maps to offset 0 and the right half to 1.
      Return If(X < Bounds.Width / 2, 0, 1)
    End Function
    Public Overrides Sub Draw(ByVal gr As Canvas, ByVal objResources As DrawResources)

      MyBase.Draw(gr, objResources)
      ' With no text brush, only the base drawing is done.
      If objResources.TextBrush Is Nothing Then Exit Sub
      With g_Paths(m_eType - Types.Bracket)
        .Draw(gr, objResources.TextBrush, New RectangleF(Bounds.X, Bounds.Y, BRACKETWIDTH, Bounds.Height))
        ' The negative width mirrors the shared left-bracket path to form the right bracket.
        .Draw(gr, objResources.TextBrush, New RectangleF(Bounds.Right, Bounds.Y, -BRACKETWIDTH, Bounds.Height))
      End With
    End Sub
  End Class

  ''' <summary>
  ''' A fraction. Slot 1 is the numerator and slot 2 the denominator, both required. The node's own
  ''' Bounds is the dividing bar, and slot 0 is the follower.
  ''' </summary>
  Private Class DivideFragment : Inherits EquationFragment
    Private Const TOP As Integer = 1 : Private Const BOTTOM As Integer = 2
    Private Const BARWIDTH As Single = 0.5F : Private Const BARSPACING As Single = 0.5F
    ''' <summary>
    ''' The minimum bar width is scaled by the font size. Example: size 10 gives at least 3.
    ''' </summary>
    Private Const MINWIDTHPERFONT As Single = 0.3F

    Public Sub New(ByVal objParent As EquationFragment, ByVal objEquation As Equation, ByVal bolCreateChildren As Boolean)
      MyBase.New(3, objParent, objEquation, bolCreateChildren)
    End Sub
    Public Overrides Function ChildRequired(ByVal intIndex As Integer) As Boolean
      Return intIndex <> 0
    End Function
    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Return Types.Divide
      End Get
    End Property
    Protected Overrides Function ChildTextLevel(ByVal intIndex As Integer) As Integer
      Return 0
    End Function
    Protected Overrides Function MeasureSelf(ByVal gr As System.Drawing.Graphics) As System.Drawing.SizeF
      ' Example: numerator 12 wide, denominator 8 wide and font size 20 give a width of max(12, 8,
      ' 6) = 12, with a height equal to the bar thickness.
      Dim sglWidth As Single = Max(Children(TOP).TotalBounds.Width, Children(BOTTOM).TotalBounds.Width)
      sglWidth = Max(sglWidth, Equation.TextStyle.Size * MINWIDTHPERFONT)
      Return New SizeF(sglWidth, BARWIDTH)
    End Function
    ''' <summary>
    ''' Both parts are centred on the bar. Example: with the bar at Y 10 and a numerator 6 high, the
    ''' numerator gets Y 3.5 and the denominator gets Y 11.
    ''' </summary>
    Protected Overrides Sub PlaceChildren()
      With Children(TOP)
        .TotalBounds.X = Bounds.Left + Bounds.Width / 2 - .TotalBounds.Width / 2
        .TotalBounds.Y = Bounds.Y - BARSPACING - .TotalBounds.Height
      End With
      With Children(BOTTOM)
        .TotalBounds.X = Bounds.Left + Bounds.Width / 2 - .TotalBounds.Width / 2
        .TotalBounds.Y = Bounds.Y + BARSPACING + BARWIDTH
      End With
      PlaceSimpleContinuation(Single.NaN, Single.NaN)
    End Sub
    Public Overrides Function NaturalLineHeight() As Single
      ' Reports 70% of the total height.
      Return CSng(TotalBounds.Height * 0.7)
    End Function
    Public Overrides Function VerticalCentreDistance() As Single
      Return RelativePosition.Y + Bounds.Height / 2
    End Function
    Public Overrides Function NavigateIn(ByVal eDirection As Direction, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult
      ' Entering upward comes from below, so it lands in the denominator. Every other direction
      ' enters the numerator.
      If eDirection = Direction.Up Then Return Children(BOTTOM).NavigateIn(Direction.Up, objLocation) Else Return Children(TOP).NavigateIn(eDirection, objLocation)
    End Function
    Public Overrides Function NavigateOut(ByVal eDirection As Direction, ByVal objChild As EquationFragment, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

      Dim intIndex As Integer = Array.IndexOf(Children, objChild)
      ' Up from the denominator crosses the bar into the numerator, and Down from the numerator
      ' crosses into the denominator.
      If intIndex = BOTTOM And eDirection = Direction.Up Then
        Return Children(TOP).NavigateIn(Direction.Up, objLocation)
      ElseIf intIndex = TOP And eDirection = Direction.Down Then
        Return Children(BOTTOM).NavigateIn(Direction.Down, objLocation)
      Else
        Return DefaultNavigateOut(eDirection, intIndex, objLocation, False)
      End If
    End Function
    Public Overrides Sub Draw(ByVal gr As Canvas, ByVal objResources As DrawResources)
      ' The bar is drawn as a filled rectangle the size of Bounds.
      If objResources.TextBrush IsNot Nothing Then gr.Rectangle(Bounds, Nothing, objResources.TextBrush)
    End Sub
    Public Overrides Function IsDeleteableStructural(ByVal intFromIndex As Integer) As Integer
      ' Returns the numerator slot when the denominator is missing or empty, and -1 otherwise.
      Return If(Children(BOTTOM) Is Nothing OrElse Children(BOTTOM).IsEmpty, TOP, -1)
    End Function
  End Class

  Partial Private Class RootFragment
    Inherits EquationFragment

    ''' <summary>
    ''' Slot 1 holds the contents under the radical sign, and slot 2, named ROOT, holds the small
    ''' index drawn at the tick.
    ''' </summary>
    Private Const CONTENTS As Integer = 1 : Private Const ROOT As Integer = 2
    ''' <summary>
    ''' The tick width is 10% of the contents width, but at least 2. Example: contents 30 wide give
    ''' 3, and 10 wide give 2.
    ''' </summary>
    Private Const MINIMUMTICKSIZE As Single = 2.0F, TICKSIZERATIO As Single = 0.1F, SPACING As Single = 0.8F

    Public Sub New(ByVal objParent As EquationFragment, ByVal objEquation As Equation, ByVal bolCreateChildren As Boolean)
      MyBase.New(3, objParent, objEquation, bolCreateChildren)
    End Sub
    Public Overrides Function ChildRequired(ByVal intIndex As Integer) As Boolean
      Return intIndex = CONTENTS
    End Function
    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Return Types.Root
      End Get
    End Property
    Protected Overrides Function ChildTextLevel(ByVal intIndex As Integer) As Integer
      Select Case intIndex
        ' The index is drawn two text levels smaller. Any other slot number is logged and treated
        ' as level 0.
        Case 0, 1 : Return 0 : Case 2 : Return -2 : Case Else : LogSubError("Incorrect child index in RootFragment", False, False) : Return 0
      End Select
    End Function
    Public Overrides Function NavigateIn(ByVal eDirection As Direction, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

      ' Entering from the left lands in the index when it exists, and otherwise in the contents.
      If eDirection = Direction.Right AndAlso Children(ROOT) IsNot Nothing Then
        Return Children(ROOT).NavigateIn(Direction.Right, objLocation)
      Else
        Return Children(CONTENTS).NavigateIn(eDirection, objLocation)
      End If
    End Function
    Public Overrides Function NavigateOut(ByVal eDirection As Direction, ByVal objChild As EquationFragment, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

      Dim intIndex As Integer = Array.IndexOf(Children, objChild)
      ' Moving the caret left out of the contents goes into the index. If there is no index, an
      ' empty Standard fragment two levels smaller is created for it first.
      If intIndex = CONTENTS AndAlso eDirection = Direction.Left AndAlso objLocation.Purpose = TextLocation.Purposes.Caret Then
        If Children(ROOT) Is Nothing Then
          Children(2) = New LinearFragment(Me, Equation, GlyphTypes.Standard)
          Children(2).TextLevel = TextLevel - 2 : Equation.AddFragment(Children(2))
          Children(2).NavigateIn(Direction.Left, objLocation) : Return VerbResult.Continuing
        Else
          Return Children(ROOT).NavigateIn(Direction.Left, objLocation)
        End If
      ElseIf intIndex = ROOT AndAlso (eDirection = Direction.Right Or eDirection = Direction.Down) Then
        Return Children(CONTENTS).NavigateIn(Direction.Right, objLocation)
      Else
        Return DefaultNavigateOut(eDirection, intIndex, objLocation, False)
      End If
    End Function
    Protected Overrides Function MeasureSelf(ByVal gr As System.Drawing.Graphics) As System.Drawing.SizeF
      With Children(CONTENTS).TotalBounds
        Dim sglTick As Single = Max(.Width * TICKSIZERATIO, MINIMUMTICKSIZE)
        ' Example: contents 30 by 10 give a tick of 3, a width of 30 + 0.8 + 3 + LINEWIDTH and a
        ' height of 10 + 0.8 + LINEWIDTH.
        Return New SizeF(.Width + SPACING + sglTick + LINEWIDTH, .Height + SPACING + LINEWIDTH)
      End With
    End Function
    Protected Overrides Sub PlaceChildren()

      ' The contents are placed right of the tick and below the top line. The index ends at the
      ' middle of the tick, with its bottom at the vertical middle of the root.
      Dim sglTick As Single = Max(Children(CONTENTS).TotalBounds.Width * TICKSIZERATIO, MINIMUMTICKSIZE)
      With Children(CONTENTS)
        .TotalBounds.X = Bounds.X + SPACING + sglTick + LINEWIDTH
        .TotalBounds.Y = Bounds.Y + SPACING + LINEWIDTH
      End With
      If Children(ROOT) IsNot Nothing Then
        With Children(ROOT).TotalBounds
          .X = Bounds.X + sglTick / 2 - .Width
          .Y = Bounds.Y + Bounds.Height / 2 - .Height
        End With
      End If
      PlaceSimpleContinuation(Single.NaN, Single.NaN)

      ' The follower is positioned after PlaceSimpleContinuation, so these values are the ones
      ' left in place.
      If Children(0) IsNot Nothing Then
        With Children(0)
          .TotalBounds.X = Bounds.Right
          ' Its vertical centre is aligned with the middle of the contents, measured from the
          ' contents' top edge.
          .TotalBounds.Y = Bounds.Y + SPACING + LINEWIDTH + Children(CONTENTS).Bounds.Height / 2 - .VerticalCentreDistance()
        End With
      End If
    End Sub
  End Class

End Class
