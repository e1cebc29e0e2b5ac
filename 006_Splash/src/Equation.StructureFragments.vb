#Region " Imports "

Imports System.Math
Imports System.IO
Imports System.Drawing.Drawing2D

#End Region

Partial Public Class Equation
  Inherits w

#Region " Classes defining standard types of equation fragment "

  ''' <summary>
  ''' A fragment that defines a surd (square root sign) containing one child
  ''' </summary>
  ''' <remarks></remarks>
  Partial Private Class RootFragment
    Inherits EquationFragment

    ''' <summary>Calculates the relative ypos of the centre of the contents</summary>
    Public Overrides Function VerticalCentreDistance() As Single
      ' The contents start below the surd's top bar, past the spacing and line width, so their
      ' centre is half their height lower again.
      Return RelativePosition.Y + SPACING + LINEWIDTH + Children(1).TotalBounds.Height / 2
    End Function

    ''' <summary>Calculates the line height</summary>
    Public Overrides Function NaturalLineHeight() As Single
      Return Children(1).NaturalLineHeight
    End Function

    ''' <summary>
    ''' Draws the contents of the fragment
    ''' </summary>
    ''' <remarks>
    ''' Draw the surd symbol with the main pen, using the Bounds for the rectangle.
    ''' </remarks>
    Public Overrides Sub Draw(gr As Canvas, objResources As DrawResources)
      MyBase.Draw(gr, objResources)
      If objResources.MainPen IsNot Nothing Then
        ' The tick scales with the contents' width but is never less than 2 units, so narrow
        ' contents still get a visible hook.
        Dim sngTickHeight As Single = Math.Max(Children(1).TotalBounds.Width * TICKSIZERATIO, 2)
        With Bounds
          ' The 0.2 inset keeps the pen inside Bounds. The stroke runs from 60% of the height down
          ' to the bottom at half the tick width, up to the top at the full tick width, then along
          ' the top to the right edge.
          gr.DrawLines(New PointF() { _
            New PointF(.X + 0.2F, .Y + .Height * 0.6 + 0.2F), _
            New PointF(.X + sngTickHeight / 2 + 0.2F, .Bottom - 0.2F), _
            New PointF(.X + sngTickHeight + 0.2F, .Y + 0.2F), _
            New PointF(.Right - 0.2F, .Y + 0.2F)}, objResources.MainPen)
        End With
      End If
    End Sub

    ''' <summary>You can delete the root sign in deleting the child.</summary>
    Public Overrides Function IsDeleteableStructural(intFromIndex As Integer) As Integer
      Return 1
    End Function
  End Class

  ''' <summary>
  ''' A fragment that defines a 'big' proceessing symbol - sum, integral etc, containing three possible children
  ''' Two of that children may be loop terminators, which may be above and/or below.
  ''' </summary>
  ''' <remarks></remarks>
  Private Class SumFragment
    Inherits EquationFragment

    Protected Const ABOVE As Integer = 1 ' Indices into children array
    Protected Const BELOW As Integer = 2

    Private m_intPathIndex As Integer
    Protected ReadOnly m_eType As EquationFragment.Types
    Private Shared ReadOnly g_Paths(7) As PathInfo

    Public Sub New(eType As Types, objParent As EquationFragment, objEquation As Equation, bolCreateChildren As Boolean)
      MyBase.New(3, objParent, objEquation, bolCreateChildren)
      m_eType = eType
      ' Indices to paths array
      m_intPathIndex = m_eType - Types.Sum
      ' Closed integrals start at slot 5 however far their enum values are from Sum. Every type
      ' must land inside the eight slots of g_Paths.
      If m_eType >= Types.ClosedLineIntegral Then m_intPathIndex = m_eType - Types.ClosedLineIntegral + 5
      ' The outlines are shared by all instances. Only the first fragment of each type prepares
      ' its path, and later ones reuse it.
      With g_Paths(m_intPathIndex)
        If .Points Is Nothing Then
          .PreparePath(SampleCharacter, False)
        End If
      End With
    End Sub

    ''' <summary>Only the main child is required - indicate that to MyBase.New.</summary>
    ''' <param name="intIndex"></param>
    Public Overrides Function ChildRequired(intIndex As Integer) As Boolean
      Return intIndex = 0
    End Function

    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Return m_eType
      End Get
    End Property

    ''' <summary>Provide the character used for sizing the operator</summary>
    Protected ReadOnly Property SampleCharacter() As Char
      Get
        Select Case m_eType
          Case Types.Sum : Return ChrW(&H2211)
          Case Types.Product : Return ChrW(&H220F)
          Case Types.Integral : Return ChrW(&H222B)
          Case Types.DoubleIntegral : Return ChrW(&H222C)
          Case Types.TripleIntegral : Return ChrW(&H222D)
          Case Types.ClosedLineIntegral : Return ChrW(&H222E)
          Case Types.ClosedSurfaceIntegral : Return ChrW(&H222F)
          Case Types.ClosedVolumeIntegral : Return ChrW(&H2230)
          Case Else
            LogSubError("Invalid type in SumFragment.SampleCharacter: " + m_eType.ToString, False, False)
            Return "?"c
        End Select
      End Get
    End Property

    ''' <summary>You cannot delete a big process symbol by deleting a child.</summary>
    Public Overrides Function IsDeleteableStructural(intFromIndex As Integer) As Integer
      Return 0
    End Function

    ''' <summary>
    ''' Actually returns the size of the operator, i.e. the sum symbol.
    ''' </summary>
    ''' <remarks>
    ''' Size the character to fit. The children might be smaller or larger than the operator.
    ''' We've cached the outline, but we want to scale to the specific dimensions.
    ''' </remarks>
    Protected Overrides Function MeasureSelf(gr As Graphics) As SizeF
      Dim objPath As SizeF = g_Paths(m_intPathIndex).Source
      Dim sngHeight As Single = Children(0).NaturalLineHeight * 1.1

      ' Height is 1.1 times the integrand's line height, and width keeps the cached outline's
      ' aspect ratio. For example, a 10x20 source with a line height of 20 gives 11x22. CInt
      ' rounds both to whole units.
      Return New Size(CInt(objPath.Width * sngHeight / objPath.Height), CInt(sngHeight))
    End Function

    ''' <summary>Position the limits (if present)and integrand (always there).</summary>
    Protected Overrides Sub PlaceChildren()
      Dim sngTotalWidth As Single = Bounds.Right

      If Children(ABOVE) IsNot Nothing Then
        With Children(ABOVE)
          ' Place the upper loop terminator centred horizontally on the operator, above it
          .TotalBounds.X = Bounds.X + Bounds.Width / 2 - .TotalBounds.Width / 2
          .TotalBounds.Y = Bounds.Y - .TotalBounds.Height
          sngTotalWidth = Math.Max(sngTotalWidth, .TotalBounds.Right)
        End With
      End If

      If Children(BELOW) IsNot Nothing Then
        With Children(BELOW)
          .TotalBounds.X = Bounds.X + Bounds.Width / 2 - .TotalBounds.Width / 2
          .TotalBounds.Y = Bounds.Bottom
          sngTotalWidth = Math.Max(sngTotalWidth, .TotalBounds.Right)
        End With
      End If

      ' Place the integrand 
      With Children(0)
        If .TotalBounds.Height > Bounds.Height Then
          ' A limit wider than the operator pushes the integrand right only when the integrand is
          ' taller than the operator. Otherwise the integrand sits against the symbol and may run
          ' under a wide limit.
          .TotalBounds.X = sngTotalWidth
        Else
          .TotalBounds.X = Bounds.Right
        End If
        ' This centres the integrand's own vertical centre on the operator's mid-height, not its
        ' top.
        .TotalBounds.Y = Bounds.Y + Bounds.Height / 2 - .VerticalCentreDistance
      End With
    End Sub

    ''' <summary>This controls the horizontal line when there is no right fragment</summary>
    Public Overrides Function NaturalLineHeight() As Single
      Return Children(0).NaturalLineHeight
    End Function

    ''' <summary>
    ''' When navigating IN, go to a limit if going up or down, otherwise to the integrand
    ''' </summary>
    Public Overrides Function NavigateIn(eDirection As Direction, objLocation As w.TextLocation, Optional bolWantTextStep As Boolean = False) As VerbResult
      If eDirection = Direction.Up AndAlso Children(ABOVE) IsNot Nothing Then
        Return Children(ABOVE).NavigateIn(Direction.Up, objLocation)
      ElseIf eDirection = Direction.Down AndAlso Children(BELOW) IsNot Nothing Then
        Return Children(BELOW).NavigateIn(Direction.Down, objLocation)
      Else
        Return Children(0).NavigateIn(eDirection, objLocation)
      End If
    End Function

    ''' <summary>
    '''An outward navigation through a big sum.  Most transitions go to the child, but entering the quotient from above or below...
    ''' </summary>
    ''' <param name="eDirection"></param>
    ''' <param name="objChild"></param>
    ''' <returns></returns>
    Public Overrides Function NavigateOut(eDirection As Direction, objChild As EquationFragment, objLocation As w.TextLocation, _
                                          Optional bolWantTextStep As Boolean = False) As VerbResult

      Dim intChildIndex As Integer = Array.IndexOf(Children, objChild)
      ' Tab is direction 0. Moving from a limit back toward the operator lands in the integrand
      ' rather than leaving the fragment.
      If intChildIndex = ABOVE And eDirection = Direction.Down OrElse intChildIndex = BELOW And eDirection = Direction.Up Then
        ' Coming from above or below, go into the contents
        Return Children(0).NavigateIn(Direction.Right, objLocation)
      ElseIf intChildIndex <> 0 AndAlso eDirection = 0 Then
        ' Tabbing in goes to the children normally
        Return Children(0).NavigateIn(Direction.Right, objLocation)
      ElseIf intChildIndex = 0 AndAlso eDirection = Direction.Up AndAlso objLocation.Purpose = w.TextLocation.Purposes.Caret Then
        ' We select the top child if non-existent.
        Return CreateChild(ABOVE, Direction.Up)
      ElseIf intChildIndex = 0 AndAlso eDirection = Direction.Down AndAlso objLocation.Purpose = w.TextLocation.Purposes.Caret Then
        ' We select the bottom child if non-existent.
        Return CreateChild(BELOW, Direction.Down)
      ElseIf intChildIndex = 0 AndAlso (eDirection = 0) AndAlso Parent IsNot Nothing Then
        Return Parent.NavigateOut(eDirection, Me, objLocation, bolWantTextStep)
      ElseIf Parent IsNot Nothing AndAlso (intChildIndex = BELOW And eDirection = Direction.Down _
                          OrElse intChildIndex = ABOVE And eDirection = Direction.Up) Then
        Return Parent.NavigateOut(eDirection, Me, objLocation, bolWantTextStep)
      ElseIf eDirection = Direction.Left Then
        ' Unless this fragment is the first item of a linear parent, leftward exit stops just
        ' before it in the current line.
        If Parent Is Nothing OrElse Parent.IndexOf(Me) <> 0 OrElse Not TypeOf Parent Is LinearFragment Then
          ' -- May as well go to the previous character in this linear fragment
          Equation.SetLocationIndex(Me, 0, objLocation)
          Return VerbResult.Continuing
        Else
          ' If we're first in our parent line, go to the end of the parent's previous sibling line
          Return Parent.NavigateIn(Direction.Left, objLocation)
        End If
      Else
        ' Enumerate all transitions (done).
        Return VerbResult.Unexpected
      End If
    End Function

    ''' <summary>Tabbing goes to the integrand; other directions go out to the parent.</summary>
    ''' <param name="eDirection">Direction of navigation.</param>
    Public Overrides Function Navigate(eDirection As Direction, objLocation As w.TextLocation, bolWantTextStep As Boolean) As VerbResult
      If eDirection = 0 Then
        Return Children(0).NavigateIn(Direction.Right, objLocation)
      ElseIf Parent IsNot Nothing Then
        Return Parent.NavigateOut(eDirection, Me, objLocation)
      Else
        Return VerbResult.Unexpected
      End If
    End Function

    ''' <summary>A sum fragment only accepts its own type as a creation attachment, and we don't handle those creations here.</summary>
    Public Overrides Function AttachAsCreationContent(objAttach As EquationFragment) As Boolean
      Return False
    End Function

    ''' <summary>Text insertion, as in a root fragment, always goes to the left.</summary>
    Public Overrides Function InsertText2(strText As String, eGlyphType As GlyphTypes) As VerbResult
      ' The operator holds no text, so typing is redirected to its left.
      Return TypeLeftOfMe2(strText, eGlyphType)
    End Function

    ''' <summary>From within a sum fragment we go to the text position immediately to the left or right of it.</summary>
    Public Overrides Function CaretCharacterFromX(ByRef X As Single) As Integer
      ' The left half maps to the position before the operator and the right half to after it. The
      ' operator has no caret positions inside.
      If X < Bounds.Width / 2 Then
        Return 0
      Else
        Return -1
      End If
    End Function

    ''' <summary>
    ''' Draws the contents of the fragment
    ''' </summary>
    Public Overrides Sub Draw(gr As Canvas, objResources As DrawResources)
      MyBase.Draw(gr, objResources)
      If objResources.TextBrush IsNot Nothing Then
        ' Draw the symbol using the text brush
        g_Paths(m_intPathIndex).Draw(gr, objResources.TextBrush, Bounds)
      End If
    End Sub

  End Class

  ''' <summary>An integral fragment adds a few characteristics to the sum</summary>
  Private Class IntegralFragment
    Inherits SumFragment

    Public Sub New(eType As EquationFragment.Types, objParent As EquationFragment, objEquation As Equation, bolCreateChildren As Boolean)
      MyBase.New(eType, objParent, objEquation, bolCreateChildren)
    End Sub

    ''' <summary>Try to make integrals a little bigger</summary>
    Protected Overrides Function MeasureSelf(gr As Graphics) As SizeF
      Dim sizCharacter As SizeF = MyBase.MeasureSelf(gr)
      ' The extra height is applied after the base width was set, so an integral is taller but no
      ' wider than its outline's aspect ratio gives.
      sizCharacter.Height *= 1.7
      Return sizCharacter
    End Function

    ''' <summary>Position the children</summary>
    Protected Overrides Sub PlaceChildren()
      ' The base placement runs first and is then overwritten. The limits move to the right-hand
      ' side of the taller integral sign.
      MyBase.PlaceChildren()
      Dim sngTotalWidth As Single = Bounds.Right
      If Children(ABOVE) IsNot Nothing Then
        With Children(ABOVE)
          .TotalBounds.X = Bounds.Right
          .TotalBounds.Y = Bounds.Y + (Bounds.Height / 6) - .TotalBounds.Height
          sngTotalWidth = Math.Max(sngTotalWidth, .TotalBounds.Right)
        End With
      End If
      If Children(BELOW) IsNot Nothing Then
        With Children(BELOW)
          ' The lower limit is pulled left by an eighth of the width so it tucks under the slanted
          ' foot of the sign.
          .TotalBounds.X = Bounds.Right - Bounds.Width / 8
          .TotalBounds.Y = Bounds.Bottom - (Bounds.Height / 6)
          sngTotalWidth = Math.Max(sngTotalWidth, .TotalBounds.Right)
        End With
      End If

      ' Place the integrand 
      With Children(0)
        ' Unlike SumFragment, the integrand always starts after the widest limit, whatever its
        ' height.
        .TotalBounds.X = sngTotalWidth
        .TotalBounds.Y = Bounds.Y + Bounds.Height / 2 - .VerticalCentreDistance
      End With
    End Sub

  End Class

  ''' <summary>Defines an overline or overset</summary>
  Private Class OverlineFragment
    Inherits EquationFragment

#Region " Member variables "

    Private Const CONTENTS As Integer = 1

    Private Const MINIMUMWIDTH As Single = 3

#End Region

#Region " Main code "

    Public Sub New(eType As EquationFragment.Types, objParent As EquationFragment, objEquation As Equation, bolCreateChildren As Boolean)
      MyBase.New(2, objParent, objEquation, bolCreateChildren)
      m_eType = eType
    End Sub

    ''' <summary>Only the main child is required - indicate that to MyBase.New.</summary>
    ''' <param name="intIndex"></param>
    Public Overrides Function ChildRequired(intIndex As Integer) As Boolean
      Return intIndex = CONTENTS
    End Function

    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Return m_eType
      End Get
    End Property


#Region " Measure (size and internal position) "

    ''' <summary>Just return a unit size if the child is empty, and never less than the minimum width.</summary>
    Protected Overrides Function MeasureSelf(gr As Graphics) As SizeF
      Dim sizResult As SizeF
      If Children(CONTENTS) Is Nothing Then
        ' The contents are not created, so the fragment takes a unit size. The next line then
        ' widens it to MINIMUMWIDTH.
        sizResult = New SizeF(1, 1)
      Else
        ' The bar or arrow height is a quarter of the current font height. For example, a 16-unit
        ' font gives 4.
        Dim sngArrowSize As Single = Equation.TextFragmentFont(Me, -1).GetHeight * HEIGHTASFRACTIONOFTEXT
        sizResult = New SizeF(Children(CONTENTS).TotalBounds.Width, sngArrowSize)
      End If
      sizResult.Width = Math.Max(sizResult.Width, MINIMUMWIDTH)
      Return sizResult
    End Function

    ''' <summary>
    ''' Sets the position of the child below the line (or at mid height for a strikeout)
    ''' </summary>
    Protected Overrides Sub PlaceChildren()
      ' Position the child (mandatory)
      If Children(CONTENTS) IsNot Nothing Then
        With Children(CONTENTS)
          .TotalBounds.X = Bounds.X
          ' The contents sit directly under the bar. For a strikeout they are moved up so the bar
          ' crosses their middle.
          .TotalBounds.Y = Bounds.Bottom
          If m_eType = EquationFragment.Types.Strikeout Then
            ' Force a special case where we fly at mid height, otherwise below height as determined above
            .TotalBounds.Y = Geometry.Centre(Me.Bounds).Y - Children(CONTENTS).TotalBounds.Height / 2
          End If
        End With
      End If
      If m_eType = EquationFragment.Types.Strikeout Then
        ' Embellish the one at mid height
        PlaceSimpleContinuation(Single.NaN, Geometry.Centre(Bounds).Y)
      Else
        PlaceSimpleContinuation(Single.NaN, Bounds.Bottom + Children(CONTENTS).TotalBounds.Height / 2)
      End If
    End Sub

    ''' <summary>Calculates the line height</summary>
    Public Overrides Function NaturalLineHeight() As Single
      Return Children(CONTENTS).NaturalLineHeight
    End Function

    ''' <summary>The offset is either the left or the right of the fragment.</summary>
    Public Overrides Function CharacterOffsetWithin(intTotalCharacter As Integer, shp As w) As Single
      ' Offsets of zero or less are the left edge, and any positive offset is the right edge.
      If intTotalCharacter <= 0 Then
        ' We are like the parent
        Return 0
      Else
        Return Me.Bounds.Width
      End If
    End Function

#End Region

#Region " Settings "

    ''' <summary>The contents count as base text.</summary>
    Protected Overrides Function ChildTextLevel(intIndex As Integer) As Integer
      Return 0
    End Function

#End Region

#Region " Position data (Structure and location in document) "

    ''' <summary>Calculates the relative ypos of the child.</summary>
    Public Overrides Function VerticalCentreDistance() As Single
      If m_eType = EquationFragment.Types.Strikeout Then
        ' Strikeout goes at mid height
        Return RelativePosition.Y + (Bounds.Height / 2)
      Else
        ' Unless it is a strikeout, the contents' centre lies below the bar: the bar height plus
        ' half the contents' height.
        Return Bounds.Height + RelativePosition.Y + (Children(CONTENTS).Bounds.Height / 2)
      End If
    End Function

#End Region

#Region " Navigation "

    ''' <summary>
    ''' Leaving the contents leftwards places the caret at the left of this fragment, unless we are first in a parent line.
    ''' </summary>
    Public Overrides Function NavigateOut(eDirection As Direction, objChild As EquationFragment, objLocation As w.TextLocation, _
                                   Optional bolWantTextStep As Boolean = False) As VerbResult
      If IndexOf(objChild) = 1 And eDirection = Direction.Left Then
        ' Leaving leftwards from the contents
        If Parent Is Nothing OrElse Parent.IndexOf(Me) <> 0 OrElse Not TypeOf Parent Is LinearFragment Then
          Equation.SetLocationIndex(Me, 0, objLocation)
          Return VerbResult.Unchanged
        End If
      End If
      Return DefaultNavigateOut(eDirection, Array.IndexOf(Children, objChild), objLocation, False)
    End Function

    ''' <summary>
    ''' In some cases we navigate directly into the child because the structure of the parent relates to the content.
    ''' </summary>
    Public Overrides Function NavigateIn(eDirection As Direction, objLocation As w.TextLocation, Optional bolWantTextStep As Boolean = False) As VerbResult
      Return Children(1).NavigateIn(eDirection, objLocation)
    End Function

    ''' <summary>
    ''' Cross navigation into this box. If we like this direction we act on it
    ''' </summary>
    Public Overrides Function Navigate(eDirection As Direction, objLocation As w.TextLocation, bolWantTextStep As Boolean) As VerbResult
      ' An offset of zero or less means the caret is entering from the left of the fragment.
      If objLocation.CharacterOffset <= 0 Then
        ' Coming from outside
        If eDirection = 0 Then
          Return Children(CONTENTS).NavigateIn(Direction.Right, objLocation)
        End If
      ElseIf eDirection = Direction.Left Then
        Return Children(CONTENTS).NavigateIn(Direction.Left, objLocation)
      ElseIf (eDirection = 0) AndAlso Children(0) IsNot Nothing Then
        ' Tabbing into a non-empty linear fragment
        Return Children(0).NavigateIn(Direction.Right, objLocation)
      End If
      If Parent IsNot Nothing Then
        Return Parent.NavigateOut(eDirection, Me, objLocation)
      Else
        Return VerbResult.Unexpected
      End If
    End Function

#End Region

#Region " Edit operations "

    ''' <summary>
    ''' Called from the root to decide what to do with a text fragment.  If the caret is
    ''' to the right of the overline, the text is passed into the following fragment.
    ''' Otherwise goes to left of overline
    ''' </summary>
    Public Overrides Function InsertText2(strText As String, eGlyphType As GlyphTypes) As VerbResult
      ' An offset of 1 or more means the caret is to the right of the overline. Text then goes
      ' into the continuation child 0, which must be a LinearFragment of the same glyph type.
      If Caret.CharacterOffset >= 1 Then
        ' We are at an interior position 
        If Children(0) Is Nothing Then
          ' No linear child - create it
          If CreateChild(0, Direction.Right) = VerbResult.Unexpected Then
            Return VerbResult.Unexpected ' Should never fail
          End If
        ElseIf Not (TypeOf Children(0) Is LinearFragment) OrElse DirectCast(Children(0), LinearFragment).GlyphType <> eGlyphType Then
          ' Not a linear child or linear with the wrong text glyph - add an intervenining linear child
          Dim objReplacing As EquationFragment = Children(0)
          ' The existing child is detached before the new linear child is made. It then becomes
          ' the first child of the new linear child, with its Parent pointer updated to match.
          Children(0) = Nothing
          CreateChild(0, Direction.Right)
          Children(0).Children(0) = objReplacing
          objReplacing.Parent = Children(0)
        End If
        ' Act on the linear child
        Children(0).NavigateIn(Direction.Right, Caret)
        Return Children(0).InsertText2(strText, eGlyphType)
      Else
        ' Outward navigate from the right
        Return TypeLeftOfMe2(strText, eGlyphType)
      End If
    End Function

    ''' <summary>You can delete the overline in deleting the contents child.</summary>
    Public Overrides Function IsDeleteableStructural(intFromIndex As Integer) As Integer
      Return 1
    End Function

#End Region

#End Region


#Region " Drawing "

    ''' <summary>From within the overline we go to the position immediately to the left or right of it.</summary>
    Public Overrides Function CaretCharacterFromX(ByRef X As Single) As Integer
      If X < Bounds.Width / 2 Then
        Return 0
      Else
        Return 1
      End If
    End Function

    ''' <summary>
    ''' Draws the contents of the fragment
    ''' </summary>
    ''' <remarks>
    ''' Draw the line or arrow path for this type with the main pen, scaled to the Bounds.
    ''' </remarks>
    Public Overrides Sub Draw(gr As Canvas, objResources As DrawResources)
      MyBase.Draw(gr, objResources)
      If objResources.MainPen IsNot Nothing Then
        ' The path index is the offset of the type from Overline, so overline types must map into
        ' the five g_Paths entries in enum order.
        Using lgpPath As GraphicsPath = g_Paths(m_eType - Types.Overline).GetDrawPath(MyBase.Bounds)
          gr.Path(lgpPath, objResources.MainPen, Nothing)
        End Using
      End If
    End Sub

#End Region

#Region " Data "

    Private ReadOnly m_eType As EquationFragment.Types

    Private Const HEIGHTASFRACTIONOFTEXT As Single = 0.25F ' Height of the arrow head relative to the text size
    ' One path for each overline type.
    Private Shared ReadOnly g_Paths() As PathInfo

    Shared Sub New()
      g_Paths = New PathInfo(4) {}
      With g_Paths(0)
        .Points = New PointF() {New PointF(0, 0.5), New PointF(1, 0.5)}
        ' Type bytes are GraphicsPath point types: 0 starts a figure, 1 is a line and 3 is a
        ' Bezier point. Points are in a unit square that is scaled to Bounds.
        .Types = New Byte() {0, 1}
        .Source = New SizeF(1, 1)
      End With
      With g_Paths(1)
        .Points = New PointF() {New PointF(0, 0.6), New PointF(0.5, 0.1), New PointF(1, 0.6)}
        .Types = New Byte() {0, 1, 1}
        .Source = New SizeF(1, 1)
      End With
      With g_Paths(2)
        ' The second 0 starts a separate figure for the arrow head, which runs from the top
        ' through the tip to the bottom.
        .Points = New PointF() {New PointF(0, 0.5), New PointF(1, 0.5), New PointF(0.8, 0), New PointF(1, 0.5), New PointF(0.8, 1)}
        .Types = New Byte() {0, 1, 0, 1, 1}
        .Source = New SizeF(1, 1)
      End With
      With g_Paths(3)
        .Points = New PointF() {New PointF(0, 0.65), New PointF(0, 0.5), New PointF(0.15, 0), New PointF(HEIGHTASFRACTIONOFTEXT, 0), _
                   New PointF(0.45, 0), New PointF(0.65, 1), New PointF(0.75, 1), New PointF(0.85, 1), New PointF(1, 0.5), New PointF(1, 0.35)}
        ' After the start point, Bezier points come in groups of three per cubic segment. These
        ' nine make three curves, so edits must keep the count a multiple of three.
        .Types = New Byte() {0, 3, 3, 3, 3, 3, 3, 3, 3, 3}
        .Source = New SizeF(1, 1)
      End With
      With g_Paths(4)
        .Points = New PointF() {New PointF(0, 0.5), New PointF(1, 0.5)}
        .Types = New Byte() {0, 1}
        .Source = New SizeF(1, 1)
      End With
    End Sub

#End Region

  End Class

  ''' <summary>Provides a matrix and determinant</summary>
  Private Class MatrixFragment
    Inherits EquationFragment

#Region " Member variables "

    Private m_intColumns As Integer = 2
    Private Const SPACING As Single = 0.5 ' Vertical and horizontal

#End Region

#Region " Main code "

    Public Sub New(objParent As EquationFragment, objEquation As Equation, bolCreateChildren As Boolean, _
                                         Optional intRows As Integer = 2, Optional intColumns As Integer = 2)
      MyBase.New(intRows * intColumns + 1, objParent, objEquation, bolCreateChildren)
      m_intColumns = intColumns
    End Sub

    Public Overrides Function ChildRequired(intIndex As Integer) As Boolean
      Return intIndex <> 0
    End Function

    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Return Types.Matrix
      End Get
    End Property

    Private ReadOnly Property Lines() As Integer
      Get
        ' The continuation slot is excluded. For example, 7 slots with 3 columns gives 2 lines.
        Return (Children.Count - 1) \ m_intColumns
      End Get
    End Property

    Private Function Element(X As Integer, Y As Integer) As EquationFragment
      ' Slot 0 is the continuation, so cells start at 1, row by row. For example, with 3 columns
      ' (1,2) is index 8.
      Return Children(1 + X + Y * m_intColumns)
    End Function

    Protected Overrides Function DiagnosticText() As String
      Return m_intColumns.ToString + "x" + Lines.ToString
    End Function

    ''' <summary>Just return our size - not used.</summary>
    Protected Overrides Function MeasureSelf(gr As Graphics) As System.Drawing.SizeF
      ' The grid size comes from the children placed in PlaceChildren, so this unit size only
      ' keeps measurement defined.
      Return New SizeF(1, 1)
    End Function

    Protected Overrides Sub PlaceChildren()
      ' Each column is as wide as its widest cell, and each row as high as its tallest cell.
      Dim asngWidths(m_intColumns - 1) As Single, asngHeights(Lines - 1) As Single, sngY As Single
      ' Create arrays of actual column widths / row heights
      For X As Integer = 0 To m_intColumns - 1
        For Y As Integer = 0 To Lines - 1
          With Element(X, Y).TotalBounds.Size
            asngWidths(X) = Math.Max(asngWidths(X), .Width)
            asngHeights(Y) = Math.Max(asngHeights(Y), .Height)
          End With
        Next Y
      Next X
      ' Position elements in cells centrally within the cell
      sngY = Bounds.Y
      For Y As Integer = 0 To Lines - 1
        Dim sngX As Single = Bounds.X
        For X As Integer = 0 To m_intColumns - 1
          With Element(X, Y)
            ' Each cell is centred within its column width and row height.
            .TotalBounds.Location = New PointF( _
                sngX + (asngWidths(X) - .TotalBounds.Size.Width) / 2, _
                sngY + (asngHeights(Y) - .TotalBounds.Size.Height) / 2)
          End With
          sngX += asngWidths(X) + SPACING
        Next X
        sngY += asngHeights(Y) + SPACING
      Next Y
      ' The continuation goes after the last column and at the grid's vertical middle. For
      ' example, widths 4 and 6 with spacing 0.5 give an x offset of 10.5.
      PlaceSimpleContinuation(Bounds.X + asngWidths.Sum + (m_intColumns - 1) * SPACING, Bounds.Y + (sngY - SPACING - Bounds.Y) / 2)
    End Sub

    ''' <summary>Generic left/right code - prefer zero index if no preferred source place.</summary>
    Public Overrides Function NavigateIn(eDirection As Direction, objLocation As w.TextLocation, Optional bolWantTextStep As Boolean = False) As VerbResult
      ' Entering leftwards starts at the right column, and entering upwards starts at the bottom
      ' row. Otherwise entry starts at the top-left cell.
      Return Element(If(eDirection = Direction.Left, m_intColumns - 1, 0), If(eDirection = Direction.Up, Lines - 1, 0)).NavigateIn(eDirection, objLocation)
    End Function

    ''' <summary>Direction from one element to the next.  This code wraps simply.</summary>
    Public Overrides Function NavigateOut(eDirection As Direction, objChild As EquationFragment, objLocation As w.TextLocation, _
                                          Optional bolWantTextStep As Boolean = False) As VerbResult
      Dim intIndex As Integer = Array.IndexOf(Children, objChild), X As Integer, Y As Integer

      If intIndex = 0 Then
        If eDirection = Direction.Left Then
          ' Index m_intColumns is the last cell of the first row, so leaving the continuation
          ' leftwards re-enters the matrix at its top right.
          Return Children(m_intColumns).NavigateIn(eDirection, objLocation, bolWantTextStep)
        Else
          Return DefaultNavigateOut(eDirection, intIndex, objLocation, bolWantTextStep)
        End If
      Else
        X = (intIndex - 1) Mod m_intColumns : Y = (intIndex - 1) \ m_intColumns
        Select Case eDirection
          Case Direction.Up : Y -= 1 ' decrement y for upwards movement
          Case Direction.Down : Y += 1 ' increment y for downwards movement
          Case Direction.Right : X += 1 ' increment x for rightwards movement
          Case Direction.Left : X -= 1 ' decrement x for leftwards movement
          Case Else : Throw New ArgumentException
        End Select
        ' Moves do not wrap between rows. Any step off an edge leaves the matrix.
        If X < 0 Or X >= m_intColumns Or Y < 0 Or Y >= Lines Then
          ' Off a matrix edge, we just escape the object in the appropriate way.
          If eDirection = 0 AndAlso Children(0) IsNot Nothing Then
            Return Children(0).NavigateIn(eDirection, objLocation)
          Else
            Dim resResult As VerbResult = w.VerbResult.Unexpected
            If Parent IsNot Nothing Then
              resResult = Parent.NavigateOut(eDirection, Me, objLocation)
            End If
            ' If the parent cannot take the move, the default outward navigation is used instead,
            ' so the caret is not left stranded.
            If resResult <> w.VerbResult.Unexpected And resResult <> w.VerbResult.Rejected Then
              Return resResult
            Else
              Return DefaultNavigateOut(eDirection, intIndex, objLocation, bolWantTextStep)
            End If
          End If
        Else
          Return Element(X, Y).NavigateIn(eDirection, objLocation)
        End If
      End If
    End Function

    ''' <summary>Save the matrix size.</summary>
    Protected Overrides Sub SaveExtras(writer As DataWriter)
      ' ReadExtras reads these back in this order, so the two must change together.
      writer.Write(Me.Lines)
      writer.Write(m_intColumns)
    End Sub

    ''' <summary>Read the column count and thus the element number.</summary>
    ''' <param name="reader"></param>
    Protected Overrides Sub ReadExtras(reader As DataReader)
      Dim intLines As Integer, intColumns As Integer
      MyBase.ReadExtras(reader)
      ' This is the order SaveExtras writes in: lines first, then columns.
      intLines = reader.ReadInt32
      intColumns = reader.ReadInt32
      ' The product is checked in Long so that a slot count of lines*columns+1 still fits an
      ' Integer array. Zero or negative sizes are refused because Lines divides by the column
      ' count.
      If intLines < 1 OrElse intColumns < 1 OrElse CLng(intLines) * CLng(intColumns) >= Integer.MaxValue Then
        Throw New InvalidDataException("Invalid matrix dimensions")
      End If
      m_intColumns = intColumns
      ' ReDim with an upper bound of lines*columns gives one continuation slot plus one slot per
      ' cell. For example, 2x3 gives 7 slots.
      ReDim Children(intLines * m_intColumns)
    End Sub

    ''' <summary>Extends cloning to copy the matrix size</summary>
    Public Overrides Function ShallowClone() As UnlinkedFragment
      Dim ufReturn As UnlinkedFragment = MyBase.ShallowClone

      ' The clone needs the same slot count and column count, or Lines and Element would compute a
      ' different grid.
      ReDim ufReturn.Fragment.Children(UBound(Children))
      CType(ufReturn.Fragment, MatrixFragment).m_intColumns = m_intColumns
      ReDim ufReturn.ChildrenIndices(UBound(ufReturn.Fragment.Children))
      For X As Integer = 0 To UBound(Children)
        ' ChildrenIndices has one entry per child slot, including the continuation slot 0.
        ufReturn.ChildrenIndices(X) = EquationFragment.SafeIndex(Children(X))
      Next X
      Return ufReturn
    End Function

    ''' <summary>Handles common code for inserting object across the menu.</summary>
    ''' <param name="eVerb">The verb - add row/column or remove row/column.</param>
    ''' <param name="objFromCell">The element containing the cursor. Its position defines the column or rowcontaining the relevant change, and first row.</param>
    ''' <param name="objEquation">The ultimate parent to manage the actual structural stuff.</param>
    Public Function DoRowColumnVerb(eVerb As frmMain.Verbs, objFromCell As EquationFragment, objEquation As Equation) As VerbResult
      Dim intIndex As Integer = Array.IndexOf(Children, objFromCell)
      Dim intRows As Integer, X As Integer, Y As Integer, lngChildren As List(Of EquationFragment)
      ' Index 0 is the continuation and -1 means the cell is not a child. Neither has a row or
      ' column.
      If intIndex <= 0 Then
        ' Called from a cell that didn't exist.
        Misc.LogSubError("DoRowColumnVerb: invalid basis cell", False, False)
        Return VerbResult.Unexpected
      End If

      intRows = Lines : lngChildren = New List(Of EquationFragment) : lngChildren.AddRange(Children)
      ' Cell index i (i >= 1) maps to column (i-1) Mod columns and row (i-1) \ columns. For
      ' example, with 3 columns index 8 is X=1, Y=2.
      X = (intIndex - 1) Mod m_intColumns : Y = (intIndex - 1) \ m_intColumns
      Select Case eVerb

        Case frmMain.Verbs.AddColumn
          ' The column count is increased before inserting. Each insert position then uses the new
          ' width, which already counts the cells inserted into earlier rows. For example, 2x2
          ' with X=0 inserts at 2 and then 5, giving a N b / c N d.
          m_intColumns += 1
          ' Insert space column with the cursor to the right of the current child.
          For intRow As Integer = 0 To intRows - 1
            Dim lnfNew As LinearFragment = New LinearFragment(Me, objEquation, GlyphTypes.Standard)
            lnfNew.Parent = Me : lngChildren.Insert(intRow * m_intColumns + 1 + X + 1, lnfNew) : objEquation.AddFragment(lnfNew)
          Next intRow
          X += 1

        Case frmMain.Verbs.AddRow
          ' Add a row below the current cell and go to the new cell.
          For intColumn As Integer = 0 To Me.m_intColumns - 1
            Dim lnfNew As LinearFragment = New LinearFragment(Me, objEquation, GlyphTypes.Standard)
            ' Inserts go in ascending column order at consecutive positions, so the new row lands
            ' whole after row Y. For example, 2x2 with Y=0 inserts at 3 and 4.
            lnfNew.Parent = Me : lngChildren.Insert((Y + 1) * m_intColumns + 1 + intColumn, lnfNew) : objEquation.AddFragment(lnfNew)
          Next intColumn
          Y += 1

        Case frmMain.Verbs.RemoveColumn
          ' Never remove a single column
          If Me.m_intColumns = 1 Then Return VerbResult.Unexpected
          ' Remove a column. We logically place the preceding column.
          For rowRemove As Integer = intRows - 1 To 0 Step -1
            objEquation.RemoveFragment(Children(rowRemove * m_intColumns + 1 + X), True)
            lngChildren.RemoveAt(rowRemove * m_intColumns + 1 + X)
          Next
          m_intColumns -= 1
          ' The caret goes to the preceding column. When column 0 was removed, it stays at X=0,
          ' which is now the former second column.
          If X > 0 Then
            X -= 1
          End If

        Case frmMain.Verbs.RemoveRow
          ' Never remove a single row
          If Me.Lines = 1 Then Return VerbResult.Unexpected
          ' Remove a row. We logically place the cursor in the preceding row.
          For intColumn As Integer = 0 To m_intColumns - 1
            ' Children is still the old array here, so the cell indices of row Y stay valid
            ' throughout the loop. The list is then trimmed in one RemoveRange.
            objEquation.RemoveFragment(Children(Y * Me.m_intColumns + 1 + intColumn), True)
          Next
          lngChildren.RemoveRange(Y * m_intColumns + 1, m_intColumns)
          If (Y > 0) Then
            Y -= 1
          End If

        Case Else
          Throw New ArgumentException

      End Select
      Children = lngChildren.ToArray
      ' Layout must be redone before the caret is placed so the new or remaining cells have
      ' bounds.
      objEquation.FormatText(0) ' This deals with children being added or removed.
      ' X and Y were adjusted above to point at the new cell, or at the cell before the removed
      ' one.
      objEquation.SetLocationIndex(Element(X, Y), 0, Caret)
      Return VerbResult.Continuing
    End Function

    Protected Overrides Function WantRenderEmptyChild(intIndex As Integer) As Boolean
      Return intIndex <> 0
    End Function

#End Region

  End Class

  ''' <summary>Block handles the logic for a reaction block.</summary>
  Partial Private Class ReactionFragment
    Inherits EquationFragment

#Region " Constants "

    Private Const TOP As Integer = 1
    Private Const BOTTOM As Integer = 2

    ' Dimensions
    Private Const MINBARLENGTH As Single = 30 ' This stops the size becoming ridiculously small
    Private Const ARROWHALFHEIGHT As Single = 3
    Private Const CENTREMARGIN As Single = 1 ' Between the meeting point and the top of the bottom child / below the top child

#End Region

#Region " Main code "

    Public Sub New(eType As EquationFragment.Types, objParent As EquationFragment, objEquation As Equation, bolCreateChildren As Boolean)
      MyBase.New(3, objParent, objEquation, bolCreateChildren)
      m_eType = eType
    End Sub

    Public Overrides Function ChildRequired(intIndex As Integer) As Boolean
      ' The top label is created with the fragment. The bottom label is created only on demand, so
      ' Children(BOTTOM) may be Nothing.
      Return intIndex <> BOTTOM
    End Function

    Public Overrides ReadOnly Property FragmentType() As EquationFragment.Types
      Get
        Return m_eType
      End Get
    End Property

#Region " Measure (size and internal position) "

    ''' <summary>The size of a reaction fragment.</summary>
    Protected Overrides Function MeasureSelf(gr As Graphics) As SizeF
      Dim sngWidth As Single
      sngWidth = Children(TOP).TotalBounds.Width
      If Children(BOTTOM) IsNot Nothing Then
        sngWidth = Math.Max(sngWidth, Children(BOTTOM).TotalBounds.Width)
      End If
      ' The bar never gets shorter than MINBARLENGTH, even with empty labels. Its height is fixed
      ' by the arrow head, not by the labels.
      Return New SizeF(Math.Max(sngWidth, MINBARLENGTH), ARROWHALFHEIGHT * 2)
    End Function

    ''' <summary>Position the top and bottom texts.</summary>
    Protected Overrides Sub PlaceChildren()
      With Children(TOP)
        .TotalBounds.X = Bounds.Left + Bounds.Width / 2 - .TotalBounds.Width / 2
        ' The top label sits above the arrow's centre line, and the bottom label below it, each
        ' CENTREMARGIN away.
        .TotalBounds.Y = Geometry.Centre(Bounds).Y - CENTREMARGIN - .TotalBounds.Height
      End With
      If Children(BOTTOM) IsNot Nothing Then
        With Children(BOTTOM)
          .TotalBounds.X = Bounds.Left + Bounds.Width / 2 - .TotalBounds.Width / 2
          .TotalBounds.Y = Geometry.Centre(Bounds).Y + CENTREMARGIN
        End With
      End If
      ' We do not place a continuation element - as that would try and go left of the fragment and therefore
      ' left of the main line.  Draw will actually put the next continuation element to the right of the arrow.
      PlaceSimpleContinuation(Single.NaN, Single.NaN)
    End Sub

    ''' <summary>Calculates the relative ypos of the child.</summary>
    Public Overrides Function VerticalCentreDistance() As Single
      Return RelativePosition.Y + (Bounds.Height / 2)
    End Function

#End Region

#Region " Settings "

    ''' <summary>The continuation child is base text, the top and bottom children are not.</summary>
    Protected Overrides Function ChildTextLevel(intIndex As Integer) As Integer
      ' Only the continuation is base-level text. The labels get the reduced level -1.
      If intIndex = 0 Then Return 0 Else Return -1
    End Function


#End Region

#End Region

  End Class

#End Region

End Class
