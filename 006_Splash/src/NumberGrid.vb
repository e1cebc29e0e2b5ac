' Implements one cell of a number grid snapped to the page's paper squares, holding a number
' stack, a single symbol, a carry digit, edge lines and a decimal or separator mark between cells.
' Keystrokes arrive through CombinedKey, which edits Values, Text, the edges and the carry. It
' then hands control to DoAutoMove, Navigate, NavigateToEmpty or CarriageReturn, which end in
' MoveTo or MoveToEmptySpace. When the caret must pass to another cell, that cell is parked in
' m_objSpawned and the host collects it through Spawn after a Spawn or Substitute result.
' InternalDraw renders the same state, while Load, Save and CopyFrom persist it with version-gated
' fields that must stay in matching order.
Option Explicit On

Imports Splash.Display


''' <summary>
''' Shape for keeping one of a grid of numbers.
''' </summary>
<Serializable()>
Public Class NumberGrid
    Inherits BoundsDefines


    ''' <summary>
    ''' Chooses what DoAutoMove does after a keystroke finishes a cell. Off completes the cell,
    ''' Right and Left navigate one square sideways, and Undefined falls into DoAutoMove's Case
    ''' Else, which logs and returns Unexpected.
    ''' </summary>
    Public Enum AutoMoves As Integer
        Off = 0
        [Right] = 1
        [Left] = 2
        Undefined = -1
    End Enum

    ''' <summary>
    ''' Shared, so a single setting drives every grid cell at once; GetPrompts, DoAutoMove and the
    ''' comma/period handling in CombinedKey all read it.
    ''' </summary>
    Public Shared AutoMove As AutoMoves = AutoMoves.Off


#Region "Constants and Types"

    ''' <summary>
    ''' Caps typed digits: a digit is appended only while Abs(value)*10+9 stays within 999. For
    ''' example 99 accepts a third digit (99*10+9 = 999), but 123 ignores a fourth (1239 &gt; 999),
    ''' so numbers stop at three digits.
    ''' </summary>
    Private Const MAXVALUE As Integer = 999
    Private Const MINVALUE As Integer = -MAXVALUE 'NB there's an invariant that this is the negative of MAXVALUE
    ''' <summary>
    ''' Limits how many entries "/" may stack in Values; the edge loops also use it as the last
    ''' index of the four-element m_aEdge array.
    ''' </summary>
    Private Const MAXLEVELS = 3  'max number of terms that are crossed out


    ''' <summary>
    ''' Sentinel codes stored in Values; all lie below MINVALUE, so tests such as Values(0) &lt;
    ''' MINVALUE separate them from real numbers, and InternalDraw maps each one to a localised
    ''' string or to "?".
    ''' </summary>
    Private Const DECIMALPOINT = -10001
    Private Const CURRENCY = -10002
    Private Const SUBCURRENCY = -10003
    Private Const UNKNOWN = -10000  'placeholder

    ''' <summary>
    ''' Drawing scale factors: CURRENT shrinks the front entry's box and sizes single-character
    ''' text, while SUBSEQUENT sizes the nested box for the next entry and multi-character text.
    ''' </summary>
    Private Const CURRENT As Single = 0.7!
    Private Const SUBSEQUENT As Single = 0.6!
    ''' <summary>
    ''' The carry strip starts Height/6 above the cell bottom and is Height/2 tall, so it extends
    ''' past the bottom edge; with a height of 6 it spans bottom-1 to bottom+2, which RefreshBounds
    ''' covers by growing the height by half.
    ''' </summary>
    Private Const CARRYVERTICALFRACTION As Integer = 6

    ''' <summary>
    ''' The numeric values index m_aEdge directly (Top 0, Right 1, Bottom 2, Left 3) and give the
    ''' bit positions of the saved edge mask.
    ''' </summary>
    Public Enum Edges
        Top
        Right
        Bottom
        Left
    End Enum

    ''' <summary>
    ''' InternalDraw centres the mark on the cell's left border; from file version 106 it is saved
    ''' as this byte, and before that as a bare boolean.
    ''' </summary>
    Private Enum IntercellCharacters As Byte
        None
        DecimalPoint
        Separator
    End Enum

#End Region

#Region "Data and Initialisation"

    Private m_eIntercell As IntercellCharacters = IntercellCharacters.None  'in between cells
    Private m_aEdge(3) As Boolean        'around four edges, default = all False


    ''' <summary>
    ''' Index 0 is the entry currently being typed; AddValue inserts at index 0 and DiscardValue
    ''' removes index 0, so older entries shift toward the end of the array.
    ''' </summary>
    Private Values() As Integer  'if its nondegenerate and array is null, its a placeholder, if nondegenerate array has zero elements, its undefined
    'values from (topmost) left to (leftmost) right
    Private m_bolOnePrefix As Boolean       'are we one-prefixing?
    ''' <summary>
    ''' Holds a one-character symbol, a pending "-", or the digits typed after a decimal mark; when
    ''' non-empty it is drawn instead of the last Values entry, or alone when Values is Nothing.
    ''' </summary>
    Private Text As String = "" 'this is displayed, either text or values, not combination
    Private m_bolCrossed As Boolean = True  'if a value, is it on its way to being crossed out. if a placeholder, does it come from a crossed out term
    ''' <summary>
    ''' HasCarry tests against Integer.MinValue; a digit typed in carry mode replaces the carry
    ''' outright, and Backspace strips digits by integer division.
    ''' </summary>
    Private m_intCarry As Integer = Integer.MinValue 'negative means we're not typing carry


    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    Public Sub New()

        ' Gives StyleObjectForParameter and PrepareDraw a style object to read before Load or
        ' CopyFrom replaces it.
        TextStyle = New TextStyleC

    End Sub

#End Region

    Public Overrides ReadOnly Property Shape() As Shapes
        Get
            Return Shapes.NumberGrid
        End Get
    End Property

    Public Overrides ReadOnly Property Allows() As AllowedActions
        Get
            Return AllowedActions.TransformMove Or AllowedActions.TransformScale Or AllowedActions.Group Or AllowedActions.Typing
        End Get
    End Property

    Public Overrides Function AllowVerbWhenComplete(eVerb As frmMain.Verbs) As Boolean

        ' Verbs remain available after completion only while the front entry is a non-negative
        ' number, so sentinels and negative numbers block them.
        Return Me.HasValue

    End Function

    Public Overrides ReadOnly Property LabelMode() As LabelModes
        Get
            Return LabelModes.NotSupported
        End Get
    End Property

    Public Overrides ReadOnly Property Flags() As GeneralFlags
        Get
            Dim flg As GeneralFlags = GeneralFlags.ContinuousRefreshDuringCreation Or GeneralFlags.DisallowResetToolAfterCreation Or GeneralFlags.PromptExistingAsNew Or GeneralFlags.ProtectBounds
            ' An empty cell is flagged for deletion when it loses focus; the flag is absent from
            ' flg beforehand, so adding it equals a bitwise Or.
            If Not Me.HasContent Then flg += GeneralFlags.DeleteOnKillFocus
            Return flg
        End Get
    End Property

    ''' <summary>
    ''' Does it have a value?  Note: Placeholder is not a value!
    ''' </summary>
    Public ReadOnly Property HasValue() As Boolean
        Get
            ' The sentinels and typed negatives all fail the >= 0 test, so a cell showing "?", a
            ' currency sign or -4 reports no value.
            Return Not Me.Values Is Nothing AndAlso Me.Values.Length > 0 AndAlso Me.Values(0) >= 0
        End Get
    End Property


    ''' <summary>
    ''' Does it have content?  Any numeric content, or edges.  
    ''' Do NOT pass in True unless you really know what you are doing!
    ''' </summary>
    ''' <param name="bolIgnoreIntercell">set this True only in specific circumstances</param>
    Public ReadOnly Property HasContent(Optional bolIgnoreIntercell As Boolean = False) As Boolean
        Get
            ' Passing True skips both the edges and the intercell mark, so only text, carry and
            ' numeric entries count; the comma/period handling uses this to let an edged cell
            ' still take a mark.
            If bolIgnoreIntercell = False Then
                For i = 0 To MAXLEVELS
                    If Me.m_aEdge(i) Then Return True
                Next

                If Me.m_eIntercell Then Return True
            End If

            If Me.Text <> "" Then Return True

            If Me.HasCarry Then Return True

            ' A lone UNKNOWN entry counts as empty, so a cell showing only "?" is degenerate,
            ' whereas two or more entries count as content whatever they hold.
            If Me.Values Is Nothing OrElse Me.Values.Length = 0 Then
                Return False
            ElseIf Me.Values.Length > 1 Then
                Return True
            ElseIf Me.Values(0) <> UNKNOWN Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    Public ReadOnly Property HasEdge() As Boolean
        Get
            Return Me.m_aEdge(0) Or Me.m_aEdge(1) Or Me.m_aEdge(2) Or Me.m_aEdge(3)
        End Get
    End Property


#Region "Prompts and Interactions"


    ''' <summary>
    ''' Rebuilt from current state on each call, which is why changes to the carry mode or to
    ''' whether Values exists notify the parent with UpdatePrompts; screens narrower than 1400
    ''' pixels drop the Type prompt and, once the cell has content, the Navigate prompt.
    ''' </summary>
    Public Overrides Function GetPrompts() As Generic.List(Of Prompt)

        Dim lst As New List(Of Prompt)
        Dim bolSmall As Boolean = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width < 1400

        If Not Me.HasValue AndAlso Me.m_bolTypingCarry = False AndAlso bolSmall = False Then lst.Add(New Prompt(ShapeVerbs.Type, "NumberGrid_Type", "NumberGrid_Type", ""))


        If AutoMove = AutoMoves.Off Then
            If Not Me.HasContent OrElse bolSmall = False Then
                lst.Add(New Prompt(ShapeVerbs.Increment, "NumberGrid_Navigate", "NumberGrid_Navigate", ""))
            End If
        End If


        ' In carry mode only the finish prompt appears; otherwise value-dependent prompts are
        ' followed by the carry prompt.
        If Me.m_bolTypingCarry Then
            lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberGrid_Carry_Finish", "Prompts_NumberGrid_Carry_Finish", ""))
        Else
            If Me.HasValue Then
                lst.Add(New Prompt(ShapeVerbs.Decrement, "NumberGrid_Slash", "NumberGrid_Slash", ""))
                lst.Add(New Prompt(ShapeVerbs.Decrement, "NumberGrid_Ten", "NumberGrid_Ten", ""))
                lst.Add(New Prompt(ShapeVerbs.Decrement, "NumberGrid_Prefix", "NumberGrid_Prefix", ""))
            Else
                lst.Add(New Prompt(ShapeVerbs.Increment, "NumberGrid_Underline", "NumberGrid_Underline", ""))
            End If

            lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_NumberGrid_Carry", "Prompts_NumberGrid_Carry", ""))
        End If

        Return lst

    End Function


#End Region


    Public Property Edge(eEdges As Edges) As Boolean
        Get
            ' Indexes m_aEdge by the enum's numeric value, relying on Edges having exactly four
            ' members numbered 0 to 3.
            Return m_aEdge(eEdges)
        End Get
        Set(ByVal Value As Boolean)
            m_aEdge(eEdges) = Value
        End Set
    End Property


    Public Overrides ReadOnly Property Degenerate() As Boolean
        Get
            Return Not Me.HasContent
        End Get
    End Property


#Region "Styles"

    Public Overrides Function StyleObjectForParameter(ByVal eParameter As Parameters, Optional bolApplyingDefault As Boolean = False) As StyleBase

        ' Only the text colour maps to a style object here; every other parameter gets Nothing.
        Select Case eParameter

            Case Parameters.TextColour
                Return Me.TextStyle

        End Select

        Return Nothing

    End Function


#End Region

#Region "Activation, Mouse Clicks and Key Presses"

    ''' <summary>
    ''' Set by Start, MoveTo, NavigateToEmpty, MoveToEmptySpace and the comma/period handling, then
    ''' handed over and cleared by Spawn; whether the host treats it as a replacement or an extra
    ''' cell follows from the Substitute or Spawn result returned alongside it.
    ''' </summary>
    Private m_objSpawned As NumberGrid = Nothing


    ''' <summary>
    ''' Snaps the new cell to the paper square under the click; if a grid cell already occupies that
    ''' square it is returned by Substitute, so typing continues in it instead of stacking a
    ''' duplicate.
    ''' </summary>
    Public Overrides Function Start(objPosition As EditableView.ClickPosition) As VerbResult

        Dim lst As List(Of w) = objPosition.Page.HitTestAll(objPosition.Exact, 1, Shapes.NumberGrid, False)
        Dim rctClickBounds As RectangleF = BoundsClickPosition(objPosition.Exact, objPosition.Page)

        m_rctBounds = rctClickBounds

        If lst.Count > 0 Then
            m_objSpawned = lst(0)
            Return VerbResult.Substitute
        Else
            Return VerbResult.Continuing
        End If
    End Function


    ''' <summary>
    ''' Floors each coordinate to a multiple of the unit step: with a step of 5, a click at (12.3,
    ''' -7.1) gives X = floor(2.46)*5 = 10 and Y = floor(-1.42)*5 = -10, producing the square (10,
    ''' -10, 5, 5).
    ''' </summary>
    Private Function BoundsClickPosition(ptClick As PointF, objPage As Page) As RectangleF

        Dim fltStep As Single = objPage.Paper.UnitStep

        Dim ptTopLeft As New PointF(Math.Floor(ptClick.X / fltStep) * fltStep, _
                                    Math.Floor(ptClick.Y / fltStep) * fltStep)

        Return New RectangleF(ptTopLeft, New SizeF(fltStep, fltStep))

    End Function

    Public Overrides Function Float(ObjPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Unchanged
    End Function

    Public Overrides Function Cancel(objPosition As EditableView.ClickPosition) As VerbResult
        Return VerbResult.Destroyed
    End Function

    Public Overrides Function Choose(objPosition As EditableView.ClickPosition) As VerbResult


        ' A verb-button press is replayed as a Space keystroke, toggling the one-prefix; a click
        ' inside this cell keeps editing it, and a click elsewhere moves to the clicked square
        ' without moving the mouse.
        If objPosition.Source = EditableView.ClickPosition.Sources.VerbButton Then

            Return CombinedKey(Keys.None, " "c, objPosition.Page, False, objPosition.View)

        ElseIf m_rctBounds.Contains(objPosition.Exact) Then

            Return VerbResult.Continuing

        Else

            Return MoveTo(BoundsClickPosition(objPosition.Exact, objPosition.Page), objPosition.Page, False, False)

        End If

    End Function

    Public Overrides Function Complete(objPosition As EditableView.ClickPosition) As VerbResult
        'no further clicks are possible, so we must be completed already
        Return VerbResult.Completed

    End Function


    Public Overrides Function CompleteRetrospective() As VerbResult
        Return VerbResult.Completed
    End Function


    ''' <summary>
    ''' Increment and Decrement act only from the verb button and keep the front value within 0 to
    ''' 99; for example 99 plus 1 would give 100, so the cell stays Unchanged.
    ''' </summary>
    Public Overrides Function OtherVerb(objPosition As EditableView.ClickPosition, eVerb As frmMain.Verbs) As VerbResult

        Select Case eVerb
            Case frmMain.Verbs.Increment, frmMain.Verbs.Decrement

                Dim intIncrement As Integer = If(eVerb = frmMain.Verbs.Increment, 1, -1)

                If objPosition.Source <> EditableView.ClickPosition.Sources.VerbButton Then
                    Return VerbResult.Rejected
                ElseIf Not Me.HasValue Then
                    Return VerbResult.Unchanged
                Else
                    Dim intNew As Integer = Me.Values(0) + intIncrement
                    If intNew < 0 OrElse intNew > 99 Then
                        Return VerbResult.Unchanged
                    Else
                        Me.Values(0) = intNew
                        Return VerbResult.Continuing
                    End If
                End If

        End Select

        Return VerbResult.Rejected
    End Function


    ''' <summary>
    ''' Runs two Select blocks: the first on the key code for navigation and Delete, the second on
    ''' the character. A key-code case that does not return (Escape without a value) falls into the
    ''' character block, and character branches without their own Return end with Continuing.
    ''' </summary>
    Public Overrides Function CombinedKey(ByVal eKey As System.Windows.Forms.Keys, ByVal ch As Char, objPage As Page, _
                                        ByVal bolSimulated As Boolean, ByVal objFromView As EditableView) As VerbResult

        'navigation
        Select Case eKey

            Case Keys.Escape
                If Me.HasValue Then
                    Return CompleteRetrospective()
                End If

            Case Keys.Left
                ' Cursor moves pass bolCursorKey True, so Navigate destroys an empty cell whose
                ' move is rejected by protection.
                Return Navigate(New Size(-1, 0), objPage, True, bolSimulated)

            Case Keys.Right
                Return Navigate(New Size(1, 0), objPage, True, bolSimulated)

            Case Keys.Up
                ' Up while typing a carry leaves carry mode instead of moving to another cell.
                If Me.m_bolTypingCarry Then
                    Me.m_bolTypingCarry = False
                    Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
                    Return VerbResult.Continuing

                Else
                    Return Navigate(New Size(0, -1), objPage, True, bolSimulated)
                End If

            Case Keys.Down
                Return Navigate(New Size(0, 1), objPage, True, bolSimulated)

            ' Shift with an arrow, and plain Tab like Shift+Right, skips over cells with content
            ' to the next empty one via NavigateToEmpty.
            Case Keys.Left Or Keys.Shift
                Return NavigateToEmpty(New Size(-1, 0), objPage, bolSimulated)

            Case Keys.Tab, Keys.Right Or Keys.Shift
                Return NavigateToEmpty(New Size(1, 0), objPage, bolSimulated)

            Case Keys.Up Or Keys.Shift
                Return NavigateToEmpty(New Size(0, -1), objPage, bolSimulated)

            Case Keys.Down Or Keys.Shift
                Return NavigateToEmpty(New Size(0, 1), objPage, bolSimulated)

            Case Keys.Enter Or Keys.Shift
                Return CarriageReturn(objPage, bolSimulated)

                'ignore "navigate to end" because we're a single cell

            Case Keys.Delete
                ' Delete clears one layer per press: first a carry (when typing it or when there
                ' is no value), then for an empty stack the text or else all edges and the mark,
                ' for a stack the front entry, and otherwise the single entry along with its text
                ' and mark.
                If Me.HasContent = False And Me.m_eIntercell = IntercellCharacters.None Then
                    Return VerbResult.Unchanged
                End If
                Me.m_bolOnePrefix = False

                If Me.HasCarry Then
                    If Me.m_bolTypingCarry OrElse Me.HasValue = False Then
                        Me.m_intCarry = Integer.MinValue
                        Me.m_bolTypingCarry = False
                        Return VerbResult.Continuing
                    End If
                End If

                If Me.Values Is Nothing OrElse Me.Values.Length = 0 Then
                    If Me.Text <> "" Then
                        Me.Text = ""
                        Return VerbResult.Continuing
                    Else
                        For i = 0 To MAXLEVELS
                            Me.m_aEdge(i) = False
                        Next
                        Me.m_eIntercell = IntercellCharacters.None
                        Return VerbResult.Continuing
                    End If
                ElseIf Me.Values.Length > 1 Then
                    Me.DiscardValue()
                    ' After the front entry is dropped, any displayed text is replaced by the new
                    ' front number, or emptied when that entry is not a non-negative value.
                    If Me.Text <> "" Then Me.Text = If(Me.HasValue, Me.Values(0).ToString, "")
                Else
                    Me.m_eIntercell = IntercellCharacters.None
                    Me.Values = Nothing
                    Me.Text = ""
                End If

                Return VerbResult.Continuing
        End Select


        'degenerate - Escape not permitted (causes an extra unwanted undo step)

        'here we deal with various all-type characters
        Select Case ch

            Case "0"c To "9"c
                ' In carry mode a digit replaces the carry, so the carry is always the last digit
                ' typed.
                If Me.m_bolTypingCarry Then
                    m_intCarry = Val(ch)
                    Return VerbResult.Continuing


                Else
                    ' EnsureValue guarantees a numeric front entry, turning a sentinel or "?" into
                    ' 0 before the digit is applied.
                    Me.EnsureValue()

                    ' A pending "-" (left by Backspace or typed as a symbol) turns this digit into
                    ' a negative single-digit value, and the cell completes at once without
                    ' auto-moving.
                    If Me.Text = "-" Then
                        Me.Values(0) = -Val(ch)
                        Me.Text = ""
                        Return VerbResult.Completed
                    ElseIf Me.m_eIntercell AndAlso Me.Values.Length = 1 Then
                        If Me.Text Is Nothing OrElse Me.Text.Length < 3 Then Me.Text &= ch  'only 2 or 3 digits allowed after a decimal point
                        Me.Values(0) = Val(Me.Text)
                        Return Me.DoAutoMove(objPage, False, bolSimulated)
                    End If

                    Me.Text = ""
                    ' Captured so appended digits keep the sign: -4 followed by 2 becomes -42
                    ' rather than -38.
                    Dim intSign As Integer = If(Me.Values(0) < 0, -1, 1)

                    If Me.m_bolOnePrefix Then
                        Return VerbResult.Continuing
                    ElseIf Me.Values(0) < MINVALUE Or Me.Values(0) = 0 Then
                        Me.Values(0) = Val(ch)
                        Return Me.DoAutoMove(objPage, False, bolSimulated)
                    ElseIf Me.Values(0) >= 10 AndAlso Me.m_bolCrossed = False AndAlso Me.Values.Length > 1 Then
                        'digit cannot be reduced to single unless crossed out
                        Return VerbResult.Unchanged
                    Else
                        ' With NumberGrid_Single on, each digit replaces the value; otherwise it
                        ' is appended when the cap allows, and when the cap refuses the value
                        ' stays as it was but DoAutoMove still runs.
                        If Misc.AM.CurrentConfig.ReadBoolean("NumberGrid_Single", False) Then
                            Me.Values(0) = Val(ch) * intSign
                        ElseIf Math.Abs(Me.Values(0)) * 10 + 9 <= MAXVALUE Then
                            Me.Values(0) = (Me.Values(0) * 10) + (Val(ch) * intSign)
                        End If

                        Return Me.DoAutoMove(objPage, False, bolSimulated)
                    End If
                End If

            Case vbBack
                ' In carry mode Backspace strips the carry's last digit (12 becomes 1), clears a
                ' single-digit carry, or leaves carry mode when there is no carry.
                If Me.m_bolTypingCarry Then
                    If Me.HasCarry = False Then
                        Me.m_bolTypingCarry = False
                    ElseIf Me.m_intCarry >= 10 Then
                        Me.m_intCarry \= 10
                    Else
                        Me.m_intCarry = Integer.MinValue
                    End If

                    Return VerbResult.Continuing
                End If

                If Me.Text <> "" Then
                    ' With a decimal mark, Backspace removes one typed decimal digit and re-parses
                    ' it, and the value is dropped once Text empties; otherwise any text is
                    ' cleared, together with a lone entry.
                    If Me.m_eIntercell AndAlso Me.Values IsNot Nothing AndAlso Me.Values.Length = 1 AndAlso Me.Text.Length > 1 Then
                        Me.Text = Me.Text.Substring(0, Me.Text.Length - 1)
                        Me.Values(0) = Val(Me.Text)
                        If Me.Text = "" Then Me.DiscardValue()
                    Else
                        Me.Text = ""

                        If Me.Values IsNot Nothing AndAlso Me.Values.Length = 1 Then
                            Me.DiscardValue()
                        End If
                    End If

                    Return VerbResult.Continuing
                End If


                ' With no numbers, Backspace removes the intercell mark first, then all four
                ' edges, and is rejected only when neither exists.
                If Me.Values Is Nothing OrElse Me.Values.Length = 0 Then
                    If Me.m_eIntercell Then
                        Me.m_eIntercell = IntercellCharacters.None
                    ElseIf Me.HasEdge Then
                        Me.m_aEdge(0) = False
                        Me.m_aEdge(1) = False
                        Me.m_aEdge(2) = False
                        Me.m_aEdge(3) = False
                        If Not Me.Parent Is Nothing Then Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.StyleInformation)
                    Else
                        Return VerbResult.Rejected
                    End If

                    Return VerbResult.Continuing
                End If

                ' Number editing order: a one-prefix is removed first; then multi-digit values
                ' lose their last digit (123 to 12, -45 to -4); a lone single-digit negative
                ' becomes the pending "-" text; other single digits become "?", and a lone entry
                ' is discarded.
                If Me.m_bolOnePrefix Then
                    Me.m_bolOnePrefix = False
                ElseIf Me.Values(0) >= MINVALUE Then
                    If Me.Values(0) >= 10 Or Me.Values(0) <= -10 Then
                        Me.Values(0) \= 10
                    ElseIf Me.Values(0) < 0 And Me.Values.Length = 1 Then
                        Me.Values = Nothing
                        Me.Text = "-"
                    Else
                        Me.Values(0) = UNKNOWN
                        If Me.Values.Length = 1 Then Me.DiscardValue()
                    End If
                Else
                    ' A sentinel at the front (currency, decimal point) is removed whole.
                    Me.DiscardValue()
                End If

            Case " "c
                ' Space toggles the one-prefix only for front values 0 to 99; UNKNOWN and other
                ' negatives fall outside that range and leave the cell as it is.
                If Me.Values Is Nothing OrElse Me.Values.Length < 1 OrElse Me.m_bolTypingCarry Then
                    Return VerbResult.Unchanged
                ElseIf Me.Values(0) < 100 And Me.Values(0) >= 0 Then
                    Me.m_bolOnePrefix = Not Me.m_bolOnePrefix
                End If

            Case ChrW(&HA3), "$"c, ChrW(&H20AC)
                'this is pound, dollar and euro
                Return TypeSpecialValue(CURRENCY, objPage, bolSimulated)

            Case "-"c, "+"c, "("c, ")"c, "%"c, "*"c, ChrW(247), CChar(Strings.Item("Currency_SubUnit", False)), _
                 ChrW(&HB7), ":"c, ChrW(&HB0)
                'NB the subunit character is excluded from decimal point rule below. We allow it in the grid before decimal point: later
                Return TypeSymbol(ch, objPage, bolSimulated)

            Case "a"c To "z"c, "A"c To "Z"c, "?"c
                'ensure we can't type stuff like BC that would syntactically confuse Splash
                Return TypeSymbol(ch, objPage, bolSimulated)

            Case "="c
                ' Pressing "=" while the cell already shows "=" swaps it for "+", so repeated
                ' presses alternate between the two.
                Return TypeSymbol(If(Me.Text = "=", "+"c, "="c), objPage, bolSimulated)

            Case ","c, "."c
                If Me.m_bolTypingCarry Then Return VerbResult.Unchanged
                ' A key matching the localised decimal string becomes a decimal point; the other
                ' of comma and period becomes a thousands separator.
                Dim eIntercell As IntercellCharacters = If(CStr(ch) = Strings.Item("Local_Decimal", False), IntercellCharacters.DecimalPoint, IntercellCharacters.Separator)

                ' With Decimal_Between on, the mark goes on a cell boundary. A second decimal
                ' point on a cell that already has one does nothing; a cell with a value moves
                ' right and gives the mark to the next cell; with AutoMove Left the mark goes on
                ' the existing cell one step right if it holds a value; otherwise a cell without
                ' numeric, text or carry content takes the mark itself.
                If Misc.AM.CurrentConfig.ReadBoolean("Decimal_Between", True) Then
                    If Me.m_eIntercell = IntercellCharacters.DecimalPoint And eIntercell = IntercellCharacters.DecimalPoint Then
                        Return VerbResult.Continuing
                    ElseIf Me.HasValue And AutoMove <> AutoMoves.Left Then
                        Dim eVerb As VerbResult = Me.Navigate(New Size(1, 0), objPage, False, bolSimulated)
                        If Me.m_objSpawned IsNot Nothing Then
                            Me.m_objSpawned.m_eIntercell = eIntercell
                            Return eVerb
                        Else
                            Misc.LogSubError("NumberGrid type decimal, navigating didn't spawn", False, False)
                            Return VerbResult.Rejected
                        End If

                    ElseIf AutoMove = AutoMoves.Left Then
                        Dim ngrLeft As NumberGrid = Me.FindExisting(Me.AdjacentPosition(New Size(1, 0), objPage), objPage)

                        If ngrLeft Is Nothing OrElse ngrLeft.HasValue = False Then
                            'do nothing
                        Else
                            ngrLeft.m_eIntercell = eIntercell
                            ngrLeft.Parent.NotifyIndirectChange(ngrLeft, IShapeParent.ChangeAffects.RepaintNeeded Or IShapeParent.ChangeAffects.Bounds)
                            Return VerbResult.Continuing
                        End If
                    Else

                        If Not Me.HasContent(True) Then
                            Me.m_eIntercell = eIntercell
                        End If
                    End If
                Else
                    ' With Decimal_Between off, either key is typed as a symbol cell showing the
                    ' localised decimal character.
                    Return TypeSymbol(CChar(Strings.Item("Local_Decimal", False)), objPage, bolSimulated)
                End If

            Case "\"c
                ' Backslash cycles the horizontal edges: none, then bottom, then bottom and top,
                ' then none again.
                If Me.m_aEdge(2) Then
                    If Me.m_aEdge(0) Then
                        Me.m_aEdge(2) = False
                        Me.m_aEdge(0) = False
                    Else
                        Me.m_aEdge(0) = True
                    End If
                Else
                    Me.m_aEdge(2) = True
                End If
                Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.StyleInformation)
                Return VerbResult.Continuing

            Case "|"c
                ' The bar cycles the vertical edges the same way: none, then left, then left and
                ' right, then none.
                If Me.m_aEdge(3) Then
                    If Me.m_aEdge(1) Then
                        Me.m_aEdge(3) = False
                        Me.m_aEdge(1) = False
                    Else
                        Me.m_aEdge(1) = True
                    End If
                Else
                    Me.m_aEdge(3) = True
                End If
                Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.StyleInformation)
                Return VerbResult.Continuing


            Case "/"c, ChrW(&HB6)
                If Me.m_bolTypingCarry Then
                    Return VerbResult.Unchanged

                ElseIf Me.m_eIntercell <> IntercellCharacters.None AndAlso Me.Text.Length > 1 Then
                    Return VerbResult.Unchanged

                ElseIf Me.Values Is Nothing OrElse Me.Values.Length = 0 OrElse (Me.Values(0) < MINVALUE And Me.Values(0) <> UNKNOWN) Then
                    If ch = ChrW(&HB6) Then Return VerbResult.Unchanged 'these cannot start off a grid
                    Return Me.TypeSymbol(CChar(Strings.Item("Division_Symbol", False)), objPage, bolSimulated)
                ElseIf Me.Values.Length >= MAXLEVELS Then
                    Return VerbResult.Rejected
                ElseIf Me.Values.Length > 1 AndAlso Me.m_bolCrossed = False Then
                    'cannot match up
                    Return VerbResult.Rejected
                ElseIf Me.m_bolOnePrefix Then
                    ' A pending one-prefix is folded in before crossing: 5 becomes 15 and 23
                    ' becomes 123.
                    If Me.Values(0) >= 10 Then
                        Me.Values(0) += 100
                    Else
                        Me.Values(0) += 10
                    End If
                    Me.m_bolOnePrefix = False
                End If


                ' A "?" front passes the earlier sentinel test but is rejected here, so only a
                ' typed number can be crossed out.
                If Me.Values(0) < MINVALUE Then Return VerbResult.Rejected

                ' The crossed number moves to index 1 and an UNKNOWN front awaits the replacement
                ' digits; InternalDraw strikes through every entry after the first.
                Me.m_bolCrossed = True
                Me.AddValue()
                Me.Values(0) = UNKNOWN

            Case "["c
                If Me.m_bolTypingCarry Then
                    Return VerbResult.Unchanged

                ElseIf Me.Values Is Nothing OrElse Me.Values.Length = 0 Then
                    Return VerbResult.Rejected
                ElseIf Me.Values.Length > 1 And Me.m_bolCrossed Then
                    Return VerbResult.Rejected
                ElseIf Me.Values(0) < 0 Or Me.Values(0) >= 10 Then
                    Return VerbResult.Rejected
                ElseIf Me.Values.Length > 1 Then
                    'if so and we're here,  then we're crossing in
                    If Me.Values(0) <> UNKNOWN Then
                        Return VerbResult.Rejected
                    Else
                        Me.DiscardValue()
                        Me.m_bolCrossed = True
                    End If
                Else
                    ' A single digit 0 to 9 gets a new UNKNOWN entry in front of it with
                    ' m_bolCrossed False, which InternalDraw lays out as two overlapping uncrossed
                    ' entries.
                    Me.m_bolCrossed = False
                    Me.AddValue()
                    Me.Values(0) = UNKNOWN
                End If
            ' Because bolNavigateIfEmpty is True, the cell moves on even when it has no numbers.
            Case "#"c  'add top and bottom edges
                Me.m_aEdge(0) = True
                Me.m_aEdge(2) = True
                Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.StyleInformation)
                Return Me.DoAutoMove(objPage, True, bolSimulated)

            Case ";"c
                ' Carry mode cannot start while text is shown; entering it moves the mouse to just
                ' right of the cell's bottom corner (10% of the width beyond the right edge),
                ' unless the key was simulated or NumberGrid_MouseMove is off.
                If Me.Text <> "" And Not Me.m_bolTypingCarry Then
                    Return VerbResult.Unchanged
                Else
                    Me.m_bolTypingCarry = Not Me.m_bolTypingCarry
                    Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
                    If Me.m_bolTypingCarry AndAlso Misc.AM.CurrentConfig.ReadBoolean("NumberGrid_MouseMove", True) AndAlso Not bolSimulated Then Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.MoveMouse, New RectangleF(Me.Bounds.Right + (Me.Bounds.Width * 0.1), Me.Bounds.Bottom, 0, 0))
                    Return VerbResult.Continuing
                End If

            Case Else

                Return VerbResult.Unexpected
        End Select

        Return VerbResult.Continuing

    End Function

    ''' <summary>
    ''' Neither saved nor copied by CopyFrom, and reset on each caret gain and selection change, so
    ''' carry mode ends whenever the caret or selection moves.
    ''' </summary>
    Private m_bolTypingCarry As Boolean
    Public Overrides Sub CaretGain()
        MyBase.CaretGain()
        Me.m_bolTypingCarry = False
    End Sub

    Public Overrides Sub NotifySelectedChanged(bolSelected As Boolean)
        MyBase.NotifySelectedChanged(bolSelected)
        Me.m_bolTypingCarry = False
    End Sub

#Region "Typing and Movement Commands"


    ''' <summary>
    ''' Replaces the content with a single symbol
    ''' </summary>
    ''' <param name="ch">to use</param>
    Private Function TypeSymbol(ch As Char, objPage As Page, bolSimulatedKey As Boolean) As VerbResult

        ' Refused while a carry exists or is being typed; otherwise all numbers, the one-prefix
        ' and the mark are cleared so the symbol stands alone.
        If Me.m_bolTypingCarry OrElse Me.HasCarry Then Return VerbResult.Unchanged

        Me.Values = Nothing
        Me.Text = ch
        Me.m_bolOnePrefix = False
        Me.m_eIntercell = IntercellCharacters.None

        Return Me.DoAutoMove(objPage, False, bolSimulatedKey)
    End Function

    Private Function TypeSpecialValue(ByVal intValue As Integer, objPage As Page, bolSimulatedKey As Boolean) As VerbResult

        If Me.m_bolTypingCarry OrElse Me.HasCarry Then Return VerbResult.Unchanged

        ' Fills only an empty cell; with a value or text already present the cell is left
        ' unchanged but still reports Continuing.
        If Me.HasValue Then
            'do nothing
        ElseIf Me.Text <> "" Then
            'do nothing
        Else
            Me.EnsureValue()
            Me.Value = intValue
            Me.m_bolOnePrefix = False
            Me.m_eIntercell = IntercellCharacters.None

            Return Me.DoAutoMove(objPage, False, bolSimulatedKey)
        End If

        Return VerbResult.Continuing
    End Function


    Private Function Navigate(ByVal sz As Size, objPage As Page, ByVal bolCursorKey As Boolean, ByVal bolSimulatedKey As Boolean) As VerbResult
        ' The mouse follows unless the key was simulated; a rejected cursor-key move from an empty
        ' cell destroys it, and since off-page moves return Unchanged, only protection triggers
        ' this.
        Dim eVerb = MoveTo(AdjacentPosition(sz, objPage), objPage, Not bolSimulatedKey, bolCursorKey)

        If eVerb = VerbResult.Rejected AndAlso bolCursorKey AndAlso Not Me.HasContent Then Return VerbResult.Destroyed

        Return eVerb
    End Function

    ''' <summary>
    ''' Steps repeatedly in the given direction past cells with content; an existing empty cell is
    ''' reached by returning Spawn with it, open paper goes through MoveToEmptySpace, and leaving
    ''' the page or hitting protection returns Unchanged. From a cell with the next two squares
    ''' filled and the third empty, the walk lands on the third.
    ''' </summary>
    Private Function NavigateToEmpty(ByVal sz As Size, objPage As Page, ByVal bolSimulatedKey As Boolean) As VerbResult

        Dim fltStep As Single = objPage.Paper.UnitStep
        Dim rctThis As RectangleF = m_rctBounds

        Do
            rctThis.X += fltStep * sz.Width
            rctThis.Y += fltStep * sz.Height

            ' The page spans X from 0 to its width and Y from -height to 0, with a 0.1 tolerance
            ' on each edge.
            If rctThis.Right < 0.1 OrElse rctThis.Top > -0.1 Then Return VerbResult.Unchanged
            If rctThis.Left > objPage.Size.Width - 0.1 OrElse rctThis.Bottom < -objPage.Size.Height + 0.1 Then Return VerbResult.Unchanged
            ' Protection applies only to an ordinary user in Full protection mode, and is tested
            ' at the centre of the candidate square.
            If Misc.AM.User = Users.User AndAlso Misc.AM.CurrentDocument.ProtectionMode = Document.ProtectionModes.Full AndAlso Not objPage.PointPermitted(New PointF(rctThis.X + rctThis.Width / 2, rctThis.Y + rctThis.Height / 2), 1) Then Return VerbResult.Unchanged

            Dim ngrExisting As NumberGrid = Me.FindExisting(rctThis, objPage)

            If Not ngrExisting Is Nothing Then
                If ngrExisting.HasContent Then
                    Continue Do
                Else

                    'substitute this number grid from where we are (which is de facto the same as moving to it)
                    Me.m_objSpawned = ngrExisting
                    If Not bolSimulatedKey Then Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.MoveMouse, New RectangleF(rctThis.X + rctThis.Width * 0.6, rctThis.Top + rctThis.Height * 0.8, 0, 0))
                    Return VerbResult.Spawn
                End If
            Else
                Exit Do
            End If
        Loop

        If Not bolSimulatedKey Then Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.MoveMouse, New RectangleF(rctThis.X + rctThis.Width * 0.6, rctThis.Top + rctThis.Height * 0.8, 0, 0))

        'otherwise must take rctThis as the point to move to on an empty place
        Return Me.MoveToEmptySpace(rctThis)

    End Function

    ''' <summary>
    ''' Walks left from the current cell while the squares hold cells with content, stops at the
    ''' first empty or missing cell, page edge or protected square, then steps back one square right
    ''' and one square in the Down direction; with filled columns 3 to 5 and the caret at 5, the
    ''' walk stops at 2 and lands at column 3 on the next row.
    ''' </summary>
    Private Function CarriageReturn(objPage As Page, ByVal bolSimulatedKey As Boolean) As VerbResult

        Dim fltStep As Single = objPage.Paper.UnitStep
        Dim rctReturn As RectangleF = m_rctBounds

        Do
            rctReturn.X -= fltStep

            If rctReturn.Right < 0.1 OrElse rctReturn.Top > -0.1 Then Exit Do
            If rctReturn.Left > objPage.Size.Width - 0.1 Then Exit Do
            If rctReturn.Bottom < -objPage.Size.Height + 0.1 Then Exit Do
            If Misc.AM.User = Users.User AndAlso Misc.AM.CurrentDocument.ProtectionMode = Document.ProtectionModes.Full AndAlso Not objPage.PointPermitted(New PointF(rctReturn.X + rctReturn.Width / 2, rctReturn.Y + rctReturn.Height / 2), 1) Then Exit Do

            Dim ngrExisting As NumberGrid = Me.FindExisting(rctReturn, objPage)

            If ngrExisting Is Nothing OrElse Not ngrExisting.HasContent Then
                Exit Do
            End If
        Loop

        rctReturn.X += fltStep
        rctReturn.Y += fltStep

        Return Me.MoveTo(rctReturn, objPage, Not bolSimulatedKey, False)

    End Function


    Private Function FindExisting(rctNew As RectangleF, objPage As Page) As NumberGrid

        ' Hit-tests the centre of the square for grid cells and takes the first hit.
        Dim lst As List(Of w) = objPage.HitTestAll(New PointF(rctNew.X + rctNew.Width / 2, rctNew.Y + rctNew.Height / 2), 1, Shapes.NumberGrid, False)

        If lst.Count = 0 Then
            Return Nothing
        Else
            Return lst(0)
        End If
    End Function

    Private Function AdjacentPosition(sz As Size, objPage As Page) As RectangleF
        Dim fltStep As Single = objPage.Paper.UnitStep
        Dim rctNew As RectangleF = m_rctBounds

        rctNew.X += fltStep * sz.Width
        rctNew.Y += fltStep * sz.Height

        Return rctNew
    End Function

    ''' <summary>
    ''' Off-page targets return Unchanged. A protected target returns Rejected, after moving the
    ''' mouse only when bolMoveMouseIfProtected allows. An existing cell there becomes the spawned
    ''' object, returned as Spawn when this cell has content and as Substitute when it is empty so
    ''' the empty one is replaced. Otherwise MoveToEmptySpace decides.
    ''' </summary>
    Private Function MoveTo(rctNew As RectangleF, objPage As Page, bolMoveMouse As Boolean, Optional bolMoveMouseIfProtected As Boolean = False) As VerbResult

        If rctNew.Right < 0.1 OrElse rctNew.Top > -0.1 Then Return VerbResult.Unchanged
        If rctNew.Left > objPage.Size.Width - 0.1 OrElse rctNew.Bottom < -objPage.Size.Height + 0.1 Then Return VerbResult.Unchanged

        Dim bolProtected As Boolean = False

        If Misc.AM.User = Users.User AndAlso Misc.AM.CurrentDocument.ProtectionMode = Document.ProtectionModes.Full AndAlso Not objPage.PointPermitted(New PointF(rctNew.X + rctNew.Width / 2, rctNew.Y + rctNew.Height / 2), 1) Then bolProtected = True
        ' The mouse is aimed 60% across and 80% down the target square.
        If bolMoveMouse AndAlso Misc.AM.CurrentConfig.ReadBoolean("NumberGrid_MouseMove", True) AndAlso (bolProtected = False OrElse bolMoveMouseIfProtected) Then Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.MoveMouse, New RectangleF(rctNew.X + rctNew.Width * 0.6, rctNew.Top + rctNew.Height * 0.8, 0, 0))
        If bolProtected Then Return VerbResult.Rejected

        'check for an existing grid first..so that we get those numbers to piggy-back off
        Dim ngrExisting As NumberGrid = Me.FindExisting(rctNew, objPage)

        If Not ngrExisting Is Nothing Then
            m_objSpawned = ngrExisting
            If Me.HasContent Then
                Return VerbResult.Spawn
            Else
                Return VerbResult.Substitute
            End If
        End If


        Return Me.MoveToEmptySpace(rctNew)

    End Function

    Private Function MoveToEmptySpace(rctNew As RectangleF) As VerbResult

        ' A cell with content stays where it is and a fresh cell is spawned at the target with
        ' default styles applied through the parent; an empty cell instead moves itself, sending
        ' the repaint notice while its bounds still hold the old square.
        If Me.HasContent OrElse Me.Parent Is Nothing Then
            Me.m_objSpawned = New NumberGrid
            Me.m_objSpawned.m_rctBounds = rctNew
            If Not Me.Parent Is Nothing Then Me.Parent.NotifyIndirectChange(Me.m_objSpawned, IShapeParent.ChangeAffects.ApplyDefaultStyles)
            Return VerbResult.Spawn
        Else

            Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
            Me.m_rctBounds = rctNew
            Return VerbResult.Continuing

        End If

    End Function

    Public Overrides Function Spawn() As w
        ' Clears the field as it hands it over, so each parked cell is returned once.
        Dim objReturn As w = m_objSpawned
        m_objSpawned = Nothing
        Return objReturn
    End Function

    Private Function DoAutoMove(objPage As Page, Optional bolNavigateIfEmpty As Boolean = False, Optional bolSimulatedKey As Boolean = False) As VerbResult

        'only head off if we have some content
        If Not Me.HasContent AndAlso Not bolNavigateIfEmpty Then
            Return VerbResult.Continuing
        End If

        Select Case AutoMove

            Case AutoMoves.Off
                If Me.HasContent Then Return VerbResult.Completed Else Return VerbResult.Continuing

            Case AutoMoves.Left
                ' Auto-moves pass bolCursorKey False, so a rejected move never destroys the cell.
                Return Me.Navigate(New Size(-1, 0), objPage, False, bolSimulatedKey)

            Case AutoMoves.Right
                Return Me.Navigate(New Size(1, 0), objPage, False, bolSimulatedKey)

            Case Else
                Misc.LogSubError("Unexpected NumberGrid.AutoMove: " & AutoMove.ToString, False, False)
                Return VerbResult.Unexpected

        End Select

    End Function

    Private Sub EnsureValue()
        If Me.Values Is Nothing OrElse Me.Values.Length = 0 Then AddValue()
        ' Any sentinel or "?" at the front is reset to 0 so digit arithmetic starts from a number.
        If Me.Values(0) < MINVALUE Then Me.Values(0) = 0
    End Sub

    ''' <summary>
    ''' From Nothing this makes a one-element array holding 0 and refreshes prompts; otherwise the
    ''' array grows by one, entries shift up, and -1 is placed at the front, so [7] becomes [-1, 7]
    ''' and callers then overwrite the front.
    ''' </summary>
    Private Sub AddValue()
        If Me.Values Is Nothing Then
            ReDim Me.Values(0)

            If Me.Parent IsNot Nothing Then
                Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
            End If
        Else
            'insert at front
            ReDim Preserve Me.Values(Me.Values.Length)
            For i = UBound(Me.Values) To 1 Step -1
                Me.Values(i) = Me.Values(i - 1)
            Next

            Me.Values(0) = -1
        End If
    End Sub

    ''' <summary>
    ''' A stack of one or none becomes Nothing and prompts refresh; longer stacks shift down and
    ''' shrink by one, so [UNKNOWN, 7] becomes [7].
    ''' </summary>
    Private Sub DiscardValue()
        If Me.Values Is Nothing OrElse Me.Values.Length <= 1 Then
            Me.Values = Nothing
            Me.Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
        Else
            'chop off first values
            For i As Integer = 1 To UBound(Me.Values)
                Me.Values(i - 1) = Me.Values(i)
            Next
            ReDim Preserve Me.Values(Me.Values.Length - 2) 'chop chop shorter
        End If

    End Sub

    Public Property Value() As Integer
        Get
            ' Reads 0 for an empty cell, a sentinel or a negative front, so 0 cannot be told apart
            ' from no value here.
            If Me.Values IsNot Nothing AndAlso Me.Values.Length > 0 AndAlso Me.Values(0) >= 0 Then Return Me.Values(0)
            Return 0
        End Get
        Set(value As Integer)
            ' Setting writes the front entry, creating a one-element array first when none exists.
            If Me.Values Is Nothing Then ReDim Me.Values(0)
            Me.Values(0) = value
        End Set
    End Property

    Private ReadOnly Property HasCarry() As Boolean
        Get
            Return m_intCarry > Integer.MinValue
        End Get
    End Property

#End Region


#End Region


#Region "Drawing"

    Protected Overrides Sub PrepareDraw(objResources As DrawResources)

        MyBase.PrepareDraw(objResources)

        'when typing, alert to presense of grid
        If objResources.ViewIsFocal AndAlso objResources.IsTypingShape AndAlso objResources.Buffer <> StaticView.InvalidationBuffer.Base Then

            objResources.CustomBrush = objResources.Graphics.CreateFill(Color.FromArgb(80, Color.Yellow))
            If Me.Status = StatusValues.Complete Then objResources.MainPen = objResources.Graphics.CreateStroke(CurrentHighlightColour, 1.3000001!)

        End If

        If objResources.EdgeAlpha > 0 Then
            Dim clr As Color = Me.TextStyle.Colour
            ' A fully transparent style colour (alpha 0) falls back to the default text colour.
            If clr.A = 0 Then clr = GetDefaultTextColour()
            objResources.TextBrush = objResources.Graphics.CreateFill(clr)
        End If

        ' The red cross-out pen is created only when the stack holds more than one entry, using
        ' EdgeAlpha as its alpha.
        If objResources.EdgeAlpha > 0 AndAlso Me.Values IsNot Nothing AndAlso Values.Length > 1 Then
            objResources.CustomPen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.EdgeAlpha, 255, 0, 0), 0.2)
        End If


        If (Me.m_aEdge(0) Or Me.m_aEdge(1) Or Me.m_aEdge(2) Or Me.m_aEdge(3)) Then
            objResources.TextBoundsPen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.EdgeAlpha, Color.Black), 0.4)
        End If


    End Sub

    Protected Overrides Sub PrepareHighlight(objResources As DrawResources)

        MyBase.PrepareHighlight(objResources)

        objResources.MainPen = objResources.Graphics.CreateStroke(CurrentHighlightColour, 1.3000001!)

    End Sub

    Protected Overrides Sub InternalDraw(gr As Canvas, objResources As DrawResources)


        ' The background is drawn when either the fill or the outline exists; in carry mode only
        ' the carry strip is filled.
        If Not (objResources.CustomBrush Is Nothing And objResources.MainPen Is Nothing) Then
            Dim rct As RectangleF = m_rctBounds
            'When typing a carry, draw in lower part only because upper part is typing area
            If Me.m_bolTypingCarry Then
                rct = New RectangleF(rct.X, rct.Bottom - rct.Height / CARRYVERTICALFRACTION, rct.Width, rct.Height / 2)
            End If
            gr.Rectangle(rct, objResources.MainPen, objResources.CustomBrush)
        End If

        'cell edging, independent of text culling rules
        If Not objResources.TextBoundsPen Is Nothing Then
            ' Edges are drawn from the full cell bounds whatever the text layout is.
            If Me.m_aEdge(2) Then gr.DrawLine(m_rctBounds.Left, m_rctBounds.Bottom, m_rctBounds.Right, m_rctBounds.Bottom, objResources.TextBoundsPen)
            If Me.m_aEdge(0) Then gr.DrawLine(m_rctBounds.Left, m_rctBounds.Top, m_rctBounds.Right, m_rctBounds.Top, objResources.TextBoundsPen)
            If Me.m_aEdge(3) Then gr.DrawLine(m_rctBounds.Left, m_rctBounds.Bottom, m_rctBounds.Left, m_rctBounds.Top, objResources.TextBoundsPen)
            If Me.m_aEdge(1) Then gr.DrawLine(m_rctBounds.Right, m_rctBounds.Bottom, m_rctBounds.Right, m_rctBounds.Top, objResources.TextBoundsPen)
        End If


        'this draws just the one value first
        If (Me.Values IsNot Nothing AndAlso Me.Values.Length > 0) OrElse Me.Text <> "" OrElse Me.HasCarry OrElse Me.m_bolTypingCarry Then
            Dim rctCumulative As RectangleF = m_rctBounds

            Dim intValue As Integer = 0
            Dim fcDrawing As Font

            'When carry is present it is drawn small (half size) in the lower part of the cell, aligned right
            If HasCarry OrElse Me.m_bolTypingCarry Then
                If Not objResources.TextBrush Is Nothing Then
                    fcDrawing = GetFont(rctCumulative.Height / 2)
                    Dim rctCarry As New RectangleF(rctCumulative.Left, rctCumulative.Bottom - rctCumulative.Height / CARRYVERTICALFRACTION, rctCumulative.Width, rctCumulative.Height / 2)
                    Dim CarryText As String = If(HasCarry, m_intCarry.ToString, "?")
                    gr.DrawString(CarryText, fcDrawing, gr.BlueBrush, rctCarry, GUIUtilities.StringFormatCentreRight)
                End If
            End If

            ' Each pass draws entry intValue in rctCharacterBox, then narrows rctCumulative to the
            ' area for the next entry, so older entries nest inside newer ones.
            Do
                Dim rctCharacterBox As RectangleF = rctCumulative
                Dim rctThis As RectangleF = rctCumulative

                'get next rectangle to draw into/crossing it out (if necessary)
                If Not Me.Values Is Nothing AndAlso intValue < UBound(Me.Values) Then
                    ' Crossed stack: the current entry takes the top-left 70%, the next gets the
                    ' bottom-right 60%. For a cell height of 10, entry 0 is 7 high, entry 1 sits 4
                    ' in and is 6 high with a 4.2 box, and so on.
                    If Me.m_bolCrossed Then
                        rctCharacterBox.Width *= CURRENT
                        rctCharacterBox.Height *= CURRENT
                        rctThis.X += rctThis.Width * (1 - SUBSEQUENT)
                        rctThis.Width *= SUBSEQUENT
                        rctThis.Y += rctThis.Height * (1 - SUBSEQUENT)
                        rctThis.Height *= SUBSEQUENT
                    ElseIf intValue = 0 Then
                        rctCharacterBox.Width *= 0.8
                        rctCharacterBox.Height *= 0.8
                        rctThis.X += rctThis.Width * 0.35
                        rctThis.Width = rctCharacterBox.Width
                        rctThis.Y += rctThis.Height * 0.2
                        rctThis.Height = rctCharacterBox.Height
                    End If
                End If

                If Not objResources.TextBrush Is Nothing Then

                    Dim CurrentText As String = ""
                    Dim fltSize As Single = rctCharacterBox.Height

                    'get string to display and sort out font size scaling
                    If Me.Text <> "" AndAlso (Me.Values Is Nothing OrElse intValue = UBound(Me.Values)) Then
                        CurrentText = Me.Text
                    ElseIf Not Me.Values Is Nothing Then
                        Select Case Me.Values(intValue)

                            Case UNKNOWN
                                CurrentText = "?"

                            Case DECIMALPOINT
                                CurrentText = Strings.Item("Local_Decimal", False)
                                ' The decimal point gets double the font size and is lifted by a
                                ' quarter of the box height.
                                fltSize *= 2
                                rctCharacterBox.Y -= rctCharacterBox.Height / 4

                            Case CURRENCY
                                CurrentText = Strings.Item("Local_Currency", False)

                            Case SUBCURRENCY
                                CurrentText = Strings.Item("Currency_SubUnit", False)

                            Case Is >= MINVALUE
                                CurrentText = Me.Values(intValue).ToString

                            Case Else
                                CurrentText = "?"
                        End Select

                    End If
                    ' The font starts at the box height, times 0.7 for one character or 0.6 for
                    ' more; numbers of three or more characters (counting a one-prefix) shrink by
                    ' 0.7 again and of four or more by a further 0.8, so "123" in a box of 10 gets
                    ' 10*0.6*0.7 = 4.2.
                    fltSize *= If(CurrentText.Length > 1, SUBSEQUENT, CURRENT)

                    If Not Me.Values Is Nothing AndAlso Me.Values.Length > intValue AndAlso Me.Values(intValue) >= MINVALUE Then
                        Dim intLength As Integer = CurrentText.Length + If(Me.m_bolOnePrefix, 1, 0)
                        If intLength >= 3 Then fltSize *= 0.7
                        If intLength >= 4 Then fltSize *= 0.8
                    End If


                    fcDrawing = GetFont(fltSize)

                    ' With a one-prefix, the value is placed three quarters of the way across the
                    ' spare width, and a 75%-size "1" is right-aligned into the gap left of it.
                    If Me.m_bolOnePrefix AndAlso intValue = 0 Then
                        'draw the 1 over
                        'measure the current string
                        Dim rctString As RectangleF = gr.MeasureTextExact(CurrentText, fcDrawing, New RectangleF(0, 0, 10000, 10000), GUIUtilities.StringFormatMeasureLine, Integer.MaxValue)
                        Dim ptMapped As New PointF(rctCharacterBox.Left + (rctCharacterBox.Width - rctString.Width) * 3 / 4 - rctString.Left, rctCharacterBox.Top + (rctCharacterBox.Height - rctString.Height) / 2)

                        gr.DrawString(CurrentText, fcDrawing, objResources.TextBrush, ptMapped, Nothing)

                        'now smaller font for the 1
                        fcDrawing = GetFont(fcDrawing.Size * 0.75)

                        Dim rct As New RectangleF(rctCharacterBox.Left, ptMapped.Y, ptMapped.X + rctString.Left - rctCharacterBox.Left, rctString.Height)
                        gr.DrawString("1", fcDrawing, gr.BlackBrush, rct, GUIUtilities.StringFormatTopRight)

                    Else
                        ' Multi-character text in an uncrossed stack is left-aligned so it does
                        ' not collide with the overlapping entry.
                        If Not Me.m_bolCrossed AndAlso Not Me.Values Is Nothing AndAlso Me.Values.Length > 1 AndAlso CurrentText.Length > 1 Then
                            gr.DrawString(CurrentText, fcDrawing, objResources.TextBrush, rctCharacterBox, GUIUtilities.StringFormatCentreLeft)
                        Else
                            gr.DrawString(CurrentText, fcDrawing, objResources.TextBrush, rctCharacterBox, GUIUtilities.StringFormatCentreCentre)
                        End If
                    End If

                End If

                'crossing it out if necessary
                If intValue > 0 AndAlso Not objResources.CustomPen Is Nothing AndAlso Me.m_bolCrossed Then
                    gr.DrawLine(rctCharacterBox.X, rctCharacterBox.Bottom, rctCharacterBox.Right, rctCharacterBox.Y, objResources.CustomPen)
                End If

                rctCumulative = rctThis
                intValue += 1
            Loop While Not Me.Values Is Nothing AndAlso intValue <= UBound(Me.Values)
        End If


        ' The mark uses 80% of the cell height inside a box two cells wide whose centre is this
        ' cell's left border.
        If Me.m_eIntercell Then
            Dim fcDrawing As Font = GetFont(m_rctBounds.Height * 0.8)
            Dim ch As String = If(Me.m_eIntercell = IntercellCharacters.DecimalPoint, Strings.Item("Local_Decimal", False), Strings.Item("Local_ThousandsSeparator", False))
            gr.DrawString(ch, fcDrawing, gr.BlackBrush, New Rectangle((m_rctBounds.Left - m_rctBounds.Width), m_rctBounds.Top, m_rctBounds.Width * 2, m_rctBounds.Height), GUIUtilities.StringFormatTopCentre) 'not exact because actually may be drawn to left
        End If

    End Sub


    ''' <summary>
    ''' Shared across all cells and keyed by pixel size; this class only ever adds entries, so each
    ''' distinct size creates one font that is then reused.
    ''' </summary>
    Shared g_colFonts As New Dictionary(Of Single, Font)

    Private Function GetFont(sngSize As Single) As Font

        If g_colFonts.ContainsKey(sngSize) Then
            Return g_colFonts.Item(sngSize)
        Else

            Dim fcNew As New Font(FontFamily.GenericSansSerif, sngSize, FontStyle.Regular, GraphicsUnit.Pixel)

            g_colFonts.Add(sngSize, fcNew)

            Return fcNew

        End If

    End Function

    Public Overrides Function RefreshBounds(Optional bolWithShadow As Boolean = False) As System.Drawing.RectangleF
        Dim r As RectangleF = MyBase.RefreshBounds(bolWithShadow)

        'room for the intercell character drawn on the left
        If Me.m_eIntercell Then
            ' Widens the bounds one unit to the left to include the intercell mark drawn across
            ' the left border.
            r.X -= 1
            r.Width += 1
        End If


        If Me.m_bolTypingCarry OrElse Me.HasCarry Then
            ' Grows the height by half so the carry strip, which extends below the cell, stays
            ' inside the bounds.
            r.Height *= 1.5
        End If


        Return r
    End Function


#End Region

#Region "Hit Testing"

    Public Overrides Sub CheckIntersectionsWithBezier(objShape As w, intShapeIndex As Integer, Q() As PointF)
        'do nothing
    End Sub

#End Region


#Region "Data Retention"


    ''' <summary>
    ''' Implements the load method for any structure that inherits drawbase
    ''' </summary>
    ''' <param name="reader">load reader</param>
    Public Overrides Sub Load(reader As DataReader)

        ' Fields are read in exactly the order Save writes them, with the same version checks; an
        ' empty value list is stored as Nothing.
        MyBase.Load(reader)

        Me.Values = reader.ReadListInteger.ToArray
        If Me.Values.Length = 0 Then Me.Values = Nothing

        Me.m_bolOnePrefix = reader.ReadBoolean
        If reader.Version >= 106 Then
            Me.m_eIntercell = DirectCast(reader.ReadByte, IntercellCharacters)
        Else
            ' Files before version 106 store only a boolean, so a stored mark always loads as a
            ' decimal point.
            Me.m_eIntercell = If(reader.ReadBoolean, IntercellCharacters.DecimalPoint, IntercellCharacters.None)
        End If


        Dim intEdges As Integer = reader.ReadInt32
        For i = 0 To MAXLEVELS
            ' Bit i of the mask maps to m_aEdge(i); for example a mask of 5 sets the top and
            ' bottom edges.
            Me.m_aEdge(i) = (intEdges And (1 << i)) > 0
        Next


        Me.TextStyle = TextStyleC.Read(reader)

        Me.Text = reader.ReadString

        ' Files before version 68 use small negative codes at the front, remapped here to the
        ' current sentinels; -11 is kept as it is.
        If reader.Version < 68 AndAlso Me.Values IsNot Nothing AndAlso Me.Values.Length > 0 Then
            Select Case Me.Values(0)
                Case -9
                    Me.Values(0) = DECIMALPOINT
                Case -10
                    Me.Values(0) = CURRENCY
                Case -11
                    'left unchanged
                Case -12
                    Me.Values(0) = SUBCURRENCY
                Case -1
                    Me.Values(0) = UNKNOWN
            End Select
        End If

        ' Older files keep the field initialisers: m_bolCrossed stays True and the carry stays
        ' absent.
        If reader.Version >= 68 Then Me.m_bolCrossed = reader.ReadBoolean
        If reader.Version >= 101 Then Me.m_intCarry = reader.ReadInt32

    End Sub

    ''' <summary>
    ''' Implements the save method for any structure that uses the drawbase of shapes
    ''' </summary>
    ''' <param name="writer">save writer</param>
    Public Overrides Sub Save(writer As DataWriter)

        ' Writes in the order Load reads; any change here needs the matching change there, gated
        ' on the same version numbers.
        MyBase.Save(writer)

        writer.Write(Me.Values)
        writer.Write(Me.m_bolOnePrefix)

        If writer.Version >= 106 Then
            writer.WriteByte(Me.m_eIntercell)
        Else
            writer.Write(Me.m_eIntercell <> IntercellCharacters.None)
        End If

        Dim intEdges As Integer = 0
        ' Packs the edges into a mask with bit i set for m_aEdge(i), so top plus left gives 1 + 8
        ' = 9.
        For i = 0 To MAXLEVELS
            If Me.m_aEdge(i) Then
                intEdges += 1 << i
            End If
        Next
        writer.Write(intEdges)


        Me.TextStyle.Write(writer)

        writer.Write(Me.Text)

        If writer.Version >= 68 Then
            writer.Write(Me.m_bolCrossed)
        End If

        If writer.Version >= 101 Then
            writer.Write(Me.m_intCarry)
        End If

    End Sub

    ''' <summary>
    ''' Copies nondestination properties from another object.
    ''' This is not a complete deep copy or clone - it is just for Undo implementation.
    ''' </summary>
    ''' <param name="objOther">Other object to copy from</param>
    Public Overrides Sub CopyFrom(objOther As Datum, eDepth As CopyDepth, mapID As Mapping)

        ' Bounds and display state are always copied, but Values only at UndoRedo depth or deeper;
        ' the carry-typing flag and any parked spawned cell are not copied.
        MyBase.CopyFrom(objOther, eDepth, mapID)

        Dim objGrid As NumberGrid = DirectCast(objOther, NumberGrid)

        Me.m_rctBounds = objGrid.m_rctBounds

        If eDepth >= CopyDepth.UndoRedo Then
            If objGrid.Values Is Nothing Then
                Me.Values = Nothing
            Else
                ' Values and, below, the edge array are cloned so the two cells never share an
                ' array that later edits would change in both.
                Me.Values = DirectCast(objGrid.Values.Clone, Integer())
            End If
        End If
        Me.m_bolOnePrefix = objGrid.m_bolOnePrefix
        Me.m_aEdge = DirectCast(objGrid.m_aEdge.Clone, Boolean())
        Me.m_eIntercell = objGrid.m_eIntercell
        Me.Text = objGrid.Text
        Me.m_bolCrossed = objGrid.m_bolCrossed
        Me.m_intCarry = objGrid.m_intCarry

        objGrid = Nothing
    End Sub

#End Region

End Class
