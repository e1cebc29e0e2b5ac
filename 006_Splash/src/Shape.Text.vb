Imports System.Drawing.Drawing2D

' The text within shapes: a shape's text is a list of fragments (m_colFragments), each placed by
' PlaceFragment at its Bounds (text coordinates, mapped to the page by m_objTextToPageTransform).
' One shape at a time has the caret (g_shpCaret); the caret, the selection end and the selection
' range are shared.
Partial Public MustInherit Class Shape

#Region " Fields "
    Protected m_colFragments As List(Of Fragment)
    Protected m_objTextToPageTransform As Matrix
    Protected m_objPageToTextTransform As Matrix

    ''' <summary>
    ''' The shape with the caret, if any.
    ''' </summary>
    Protected Shared g_shpCaret As Shape
    ''' <summary>
    ''' Whether the blinking caret is currently shown; g_bolCaretSkipAnimate keeps it shown for one
    ''' blink after it moves.
    ''' </summary>
    Protected Shared g_bolCaretAnimateState As Boolean = True
    Protected Shared g_bolCaretSkipAnimate As Boolean = False
    Protected Shared Caret As TextLocation = TextLocation.Empty
    Protected Shared SelectionLocation As TextLocation = TextLocation.Empty
    Protected Shared SelectionRange() As TextLocation = {TextLocation.Empty, TextLocation.Empty}

    Public Const CARETWIDTH As Single = 0.4!
    Public Const CARETLEFTOFFSET As Single = 0.2!
    Private Const TEXTMARGIN As Single = 1.0!
#End Region

#Region " Text "
    ''' <summary>
    ''' All the text of the shape (fragments joined with line breaks).
    ''' </summary>
    Public Overridable Property Text As String
        Get
            If m_colFragments Is Nothing OrElse m_colFragments.Count = 0 Then Return ""
            Dim sb As New System.Text.StringBuilder
            For Each objFragment As Fragment In m_colFragments
                If sb.Length > 0 AndAlso objFragment.HardBreak Then sb.Append(vbCrLf)
                sb.Append(objFragment.Text)
            Next
            Return sb.ToString
        End Get
        Set(ByVal value As String)
            CaretLose()
            m_colFragments = New List(Of Fragment)
            Dim aLines() As String = If(value, "").Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            For intIndex As Integer = 0 To aLines.Length - 1
                m_colFragments.Add(New Fragment With {.Index = intIndex, .Text = aLines(intIndex), .HardBreak = True})
            Next
            FormatText()
        End Set
    End Property

    Public Function AddFragment(ByVal objFragment As Fragment) As Fragment
        If m_colFragments Is Nothing Then m_colFragments = New List(Of Fragment)
        objFragment.Index = m_colFragments.Count
        m_colFragments.Add(objFragment)
        Return objFragment
    End Function

    Public Sub RemoveFragment(ByVal objFragment As Fragment)
        If m_colFragments Is Nothing Then Return
        m_colFragments.Remove(objFragment)
        ReindexFragments()
    End Sub

    Protected Sub ReindexFragments()
        For intIndex As Integer = 0 To m_colFragments.Count - 1
            m_colFragments(intIndex).Index = intIndex
        Next
    End Sub

    ''' <summary>
    ''' The font for a fragment (sngSize overrides the style's size if given).
    ''' </summary>
    Protected Overridable Function TextFragmentFont(ByVal objFragment As Fragment, Optional ByVal sngSize As Single = -1) As Font
        If sngSize <= 0 Then Return Font
        Return New Font(Font.FontFamily, sngSize / (GUIUtilities.SystemDPI / 25.4!), Font.Style)
    End Function

    ''' <summary>
    ''' Lays the fragments out from intFromFragment on: each measured and placed by PlaceFragment.
    ''' </summary>
    Protected Overridable Sub FormatText(Optional ByVal intFromFragment As Integer = 0)
        If m_colFragments Is Nothing Then Return
        For intIndex As Integer = Math.Max(0, intFromFragment) To m_colFragments.Count - 1
            PlaceFragment(m_colFragments(intIndex))
        Next
        CheckTextVerticalPositions(False)
        m_rctBounds = RectangleF.Empty
    End Sub

    ''' <summary>
    ''' Measures and positions one fragment; by default the lines are stacked from the top left of
    ''' the shape. Returns False if the fragment does not fit.
    ''' </summary>
    Protected Overridable Function PlaceFragment(ByVal objFragment As Fragment) As Boolean
        Dim sz As SizeF = MeasureText(objFragment.Text, TextFragmentFont(objFragment))
        Dim ptOrigin As PointF = TextOrigin()
        If objFragment.Index > 0 AndAlso m_colFragments IsNot Nothing AndAlso objFragment.Index <= m_colFragments.Count Then
            Dim objPrevious As Fragment = m_colFragments(objFragment.Index - 1)
            ptOrigin.Y = objPrevious.Bounds.Bottom
        End If
        objFragment.Bounds = New RectangleF(ptOrigin, sz)
        Return True
    End Function

    ''' <summary>
    ''' Where the text starts (top left, page units).
    ''' </summary>
    Protected Overridable Function TextOrigin() As PointF
        If Vertices.Count = 0 Then Return PointF.Empty
        Dim rct As RectangleF = Geometry.BoundsOfPoints(Vertices)
        Return New PointF(rct.X + TEXTMARGIN, rct.Y + TEXTMARGIN)
    End Function

    ''' <summary>
    ''' Measures text in page units (millimetres) with a font made for pages.
    ''' </summary>
    Protected Shared Function MeasureText(ByVal strText As String, ByVal fnt As Font) As SizeF
        Dim sz As SizeF = NetCanvas.MeasurementInstance.Underlying.MeasureString(If(String.IsNullOrEmpty(strText), "W", strText), fnt, PointF.Empty, StringFormat.GenericTypographic)
        If String.IsNullOrEmpty(strText) Then sz.Width = 0
        Return sz
    End Function

    ''' <summary>
    ''' The x offset (page units) of a character within a fragment's text.
    ''' </summary>
    Protected Function CharacterX(ByVal objFragment As Fragment, ByVal intCharacter As Integer) As Single
        Dim intLength As Integer = Math.Max(0, Math.Min(intCharacter, If(objFragment.Text, "").Length))
        Return MeasureText(objFragment.Text.Substring(0, intLength), TextFragmentFont(objFragment)).Width
    End Function

    Protected Overridable Sub CheckTextVerticalPositions(ByVal bolForce As Boolean)
    End Sub

    Protected Overridable Sub SetTextTransforms()
        m_objTextToPageTransform = New Matrix
        m_objPageToTextTransform = New Matrix
    End Sub

    ''' <summary>
    ''' Forgets cached text layout (and fonts).
    ''' </summary>
    Protected Overridable Sub ClearTextCache(Optional ByVal bolIncludeFonts As Boolean = True)
        If bolIncludeFonts Then m_objFont = Nothing
        m_objTextToPageTransform = Nothing
        m_objPageToTextTransform = Nothing
    End Sub

    Protected Function CalculateTextBounds() As RectangleF
        Dim rct As RectangleF = RectangleF.Empty
        If m_colFragments Is Nothing Then Return rct
        For Each objFragment As Fragment In m_colFragments
            Geometry.Extend(rct, objFragment.Bounds)
        Next
        Return rct
    End Function

    ''' <summary>
    ''' Draws the fragments' text.
    ''' </summary>
    Protected Sub DrawFragments(ByVal gr As Canvas, ByVal objResources As DrawResources)
        If m_colFragments Is Nothing OrElse objResources.TextBrush Is Nothing Then Return
        For Each objFragment As Fragment In m_colFragments
            If String.IsNullOrEmpty(objFragment.Text) Then Continue For
            gr.DrawString(objFragment.Text, TextFragmentFont(objFragment), objResources.TextBrush, objFragment.Bounds.Location, StringFormat.GenericTypographic)
        Next
    End Sub
#End Region

#Region " Caret "
    Public ReadOnly Property HasCaret As Boolean
        Get
            Return g_shpCaret Is Me
        End Get
    End Property

    Public Shared ReadOnly Property CaretShape As Shape
        Get
            Return g_shpCaret
        End Get
    End Property

    Public ReadOnly Property HasSelection As Boolean
        Get
            Return HasCaret AndAlso SelectionLocation.IsValid AndAlso SelectionLocation.Shape Is Me AndAlso
                (SelectionLocation.Fragment IsNot Caret.Fragment OrElse SelectionLocation.CharacterOffset <> Caret.CharacterOffset)
        End Get
    End Property

    ''' <summary>
    ''' Gives this shape the caret, at the end of its text.
    ''' </summary>
    Public Overridable Sub CaretGain()
        If g_shpCaret Is Me Then Return
        CaretDestroy()
        If m_colFragments Is Nothing OrElse m_colFragments.Count = 0 Then
            m_colFragments = New List(Of Fragment) From {New Fragment With {.Index = 0, .Text = "", .HardBreak = True}}
            FormatText()
        End If
        g_shpCaret = Me
        Dim objLast As Fragment = m_colFragments.Last
        SetCaretLocation(New TextLocation(objLast, objLast.Text.Length, Me), True)
    End Sub

    Public Overridable Sub CaretLose()
        If g_shpCaret IsNot Me Then Return
        CaretInvalidate(Caret)
        ClearSelection(False)
        g_shpCaret = Nothing
        Caret = TextLocation.Empty
    End Sub

    ''' <summary>
    ''' Takes the caret from whichever shape has it.
    ''' </summary>
    Public Shared Sub CaretDestroy()
        If g_shpCaret IsNot Nothing Then g_shpCaret.CaretLose()
        g_shpCaret = Nothing
        Caret = TextLocation.Empty
        SelectionLocation = TextLocation.Empty
    End Sub

    ''' <summary>
    ''' Moves the caret (works out its coordinates) and repaints it.
    ''' </summary>
    Protected Sub SetCaretLocation(ByVal objLocation As TextLocation, ByVal bolForceDisplay As Boolean)
        CaretInvalidate(Caret)
        Caret = objLocation.SetPurpose(TextLocation.Purposes.Caret)
        CaretRealculateCoordinates(bolForceDisplay)
    End Sub

    ''' <summary>
    ''' Works out the caret's page position from its fragment and offset.
    ''' </summary>
    Protected Sub CaretRealculateCoordinates(ByVal bolForceDisplay As Boolean)
        If Caret.Fragment IsNot Nothing Then
            Caret.Location = New PointF(Caret.Fragment.Bounds.X + Caret.Fragment.CharacterOffsetWithin(Caret.CharacterOffset, Me), Caret.Fragment.Bounds.Y)
            If Caret.LineHeight <= 0 Then Caret.LineHeight = Math.Max(Caret.Fragment.Bounds.Height, TextStyle.Size * 0.3528!)
        End If
        If bolForceDisplay Then
            g_bolCaretAnimateState = True
            g_bolCaretSkipAnimate = True
        End If
        CaretInvalidate(Caret)
    End Sub

    ''' <summary>
    ''' Asks for the area of the caret to be repainted.
    ''' </summary>
    Protected Sub CaretInvalidate(ByVal objLocation As TextLocation)
        If objLocation Is Nothing OrElse Not objLocation.IsValid OrElse Parent Is Nothing Then Return
        Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, New RectangleF(objLocation.Location.X - 1, objLocation.Location.Y - 1, CARETWIDTH + 2, objLocation.LineHeight + 2))
    End Sub

    ''' <summary>
    ''' Moves the caret by a number of characters (with bolSelect extending the selection).
    ''' </summary>
    Protected Overridable Sub CaretMove(ByVal intDelta As Integer, ByVal bolSelect As Boolean)
        If Not Caret.IsValid Then Return
        Dim intOffset As Integer = Caret.CharacterOffset + intDelta
        Dim objFragment As Fragment = Caret.Fragment
        Dim intIndex As Integer = objFragment.Index
        While intOffset < 0 AndAlso intIndex > 0
            intIndex -= 1
            objFragment = m_colFragments(intIndex)
            intOffset += objFragment.Text.Length + 1
        End While
        While intOffset > objFragment.Text.Length AndAlso intIndex < m_colFragments.Count - 1
            intOffset -= objFragment.Text.Length + 1
            intIndex += 1
            objFragment = m_colFragments(intIndex)
        End While
        intOffset = Math.Max(0, Math.Min(intOffset, objFragment.Text.Length))
        MoveCaretTo(New TextLocation(objFragment, intOffset, Me), bolSelect)
    End Sub

    ''' <summary>
    ''' Moves the caret up or down lines; False if it could not move.
    ''' </summary>
    Protected Overridable Function CaretMoveLine(ByVal intDelta As Integer, ByVal bolSelect As Boolean) As Boolean
        If Not Caret.IsValid Then Return False
        Dim intIndex As Integer = Caret.Fragment.Index + intDelta
        If intIndex < 0 OrElse intIndex >= m_colFragments.Count Then Return False
        Dim objFragment As Fragment = m_colFragments(intIndex)
        MoveCaretTo(New TextLocation(objFragment, Math.Min(Caret.CharacterOffset, objFragment.Text.Length), Me), bolSelect)
        Return True
    End Function

    Protected Overridable Sub CaretHomeEnd(ByVal intDirection As Integer, ByVal bolSelect As Boolean)
        If Not Caret.IsValid Then Return
        MoveCaretTo(New TextLocation(Caret.Fragment, If(intDirection < 0, 0, Caret.Fragment.Text.Length), Me), bolSelect)
    End Sub

    Private Sub MoveCaretTo(ByVal objLocation As TextLocation, ByVal bolSelect As Boolean)
        If bolSelect Then
            If Not SelectionLocation.IsValid OrElse SelectionLocation.Shape IsNot Me Then SelectionLocation = Caret.SetPurpose(TextLocation.Purposes.Selection)
            Dim objAnchor As TextLocation = SelectionLocation
            SetCaretLocation(objLocation, True)
            SelectTextTo(objAnchor)
        Else
            ClearSelection(True)
            SetCaretLocation(objLocation, True)
        End If
    End Sub

    ''' <summary>
    ''' Moves the caret a step in a direction (-1 left / +1 right).
    ''' </summary>
    Protected Sub CaretNavigate(ByVal eDirection As Integer)
        CaretMove(If(eDirection < 0, -1, 1), False)
    End Sub
#End Region

#Region " Selection "
    ''' <summary>
    ''' Extends the selection from the caret to objLocation.
    ''' </summary>
    Protected Overridable Sub SelectTextTo(ByVal objLocation As TextLocation)
        If SelectionLocation.IsValid Then InvalidateSelection()
        SelectionLocation = objLocation.SetPurpose(TextLocation.Purposes.Selection)
        SelectionRange(0) = Caret
        SelectionRange(1) = SelectionLocation
        If Caret.Fragment IsNot Nothing AndAlso SelectionLocation.Fragment IsNot Nothing AndAlso
            (SelectionLocation.Fragment.Index < Caret.Fragment.Index OrElse (SelectionLocation.Fragment Is Caret.Fragment AndAlso SelectionLocation.CharacterOffset < Caret.CharacterOffset)) Then
            SelectionRange(0) = SelectionLocation
            SelectionRange(1) = Caret
        End If
        InvalidateSelection()
    End Sub

    Public Sub ClearSelection(ByVal bolInvalidate As Boolean)
        If bolInvalidate AndAlso SelectionLocation.IsValid Then InvalidateSelection()
        SelectionLocation = TextLocation.Empty
        SelectionRange(0) = TextLocation.Empty
        SelectionRange(1) = TextLocation.Empty
    End Sub

    Protected Overridable Sub InvalidateSelection()
        Parent?.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
    End Sub

    ''' <summary>
    ''' The selected part of one fragment (page units), Empty if none of it is selected.
    ''' </summary>
    Protected Function SelectionBoundsWithinFragment(ByVal intFragment As Integer) As RectangleF
        If Not HasSelection Then Return RectangleF.Empty
        Dim objStart As TextLocation = SelectionRange(0), objEnd As TextLocation = SelectionRange(1)
        If Not objStart.IsValid OrElse Not objEnd.IsValid Then Return RectangleF.Empty
        If intFragment < objStart.FragmentIndex OrElse intFragment > objEnd.FragmentIndex Then Return RectangleF.Empty
        Dim objFragment As Fragment = m_colFragments(intFragment)
        Dim intFrom As Integer = If(intFragment = objStart.FragmentIndex, objStart.CharacterOffset, 0)
        Dim intTo As Integer = If(intFragment = objEnd.FragmentIndex, objEnd.CharacterOffset, objFragment.Text.Length)
        Dim sngLeft As Single = objFragment.CharacterOffsetWithin(intFrom, Me)
        Dim sngRight As Single = objFragment.CharacterOffsetWithin(intTo, Me)
        Return New RectangleF(objFragment.Bounds.X + sngLeft, objFragment.Bounds.Y, sngRight - sngLeft, objFragment.Bounds.Height)
    End Function

    ''' <summary>
    ''' Draws the selection highlight and the caret.
    ''' </summary>
    Protected Overridable Sub DrawTextSelection(ByVal gr As Canvas, ByVal objResources As DrawResources)
        If HasSelection AndAlso m_colFragments IsNot Nothing Then
            Using objBrush As Fill = gr.CreateFill(Color.FromArgb(80, SystemColors.Highlight))
                For Each objFragment As Fragment In m_colFragments
                    Dim rct As RectangleF = SelectionBoundsWithinFragment(objFragment.Index)
                    If Not rct.IsEmpty Then gr.Rectangle(rct, Nothing, objBrush)
                Next
            End Using
        End If
        If HasCaret AndAlso Caret.IsValid AndAlso g_bolCaretAnimateState AndAlso objResources.ViewIsFocal Then
            gr.Rectangle(New RectangleF(Caret.Location.X - CARETLEFTOFFSET, Caret.Location.Y, CARETWIDTH, Caret.LineHeight), Nothing, gr.BlackBrush)
        End If
    End Sub

    ''' <summary>
    ''' The selected text of the shape with the caret.
    ''' </summary>
    Public Function SelectedText() As String
        If Not HasSelection Then Return ""
        Dim sb As New System.Text.StringBuilder
        For intIndex As Integer = SelectionRange(0).FragmentIndex To SelectionRange(1).FragmentIndex
            Dim objFragment As Fragment = m_colFragments(intIndex)
            Dim intFrom As Integer = If(intIndex = SelectionRange(0).FragmentIndex, SelectionRange(0).CharacterOffset, 0)
            Dim intTo As Integer = If(intIndex = SelectionRange(1).FragmentIndex, SelectionRange(1).CharacterOffset, objFragment.Text.Length)
            If intIndex > SelectionRange(0).FragmentIndex Then sb.Append(vbCrLf)
            sb.Append(objFragment.Text.Substring(intFrom, Math.Max(0, intTo - intFrom)))
        Next
        Return sb.ToString
    End Function
#End Region

#Region " Typing and hit testing of text "
    ''' <summary>
    ''' Typed text at the caret (replacing any selection).
    ''' </summary>
    Public Overridable Function TextType(ByVal strText As String) As VerbResult
        If Not HasCaret OrElse Not Caret.IsValid Then Return VerbResult.Unexpected
        If IsProtected(ProtectOptions.Text) Then Return VerbResult.Rejected
        If HasSelection Then TextTypeDelete(True)
        Dim objFragment As Fragment = Caret.Fragment
        Dim intOffset As Integer = Math.Min(Caret.CharacterOffset, objFragment.Text.Length)
        objFragment.Text = objFragment.Text.Insert(intOffset, strText)
        FormatText(objFragment.Index)
        SetCaretLocation(New TextLocation(objFragment, intOffset + strText.Length, Me), True)
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' Deletes the selection, or the character after (bolForwards) or before the caret.
    ''' </summary>
    Protected Overridable Function TextTypeDelete(ByVal bolForwards As Boolean) As VerbResult
        If Not HasCaret OrElse Not Caret.IsValid Then Return VerbResult.Unexpected
        If HasSelection Then
            Dim objStart As TextLocation = SelectionRange(0), objEnd As TextLocation = SelectionRange(1)
            Dim objFirst As Fragment = m_colFragments(objStart.FragmentIndex)
            Dim objLast As Fragment = m_colFragments(objEnd.FragmentIndex)
            objFirst.Text = objFirst.Text.Substring(0, objStart.CharacterOffset) & objLast.Text.Substring(objEnd.CharacterOffset)
            For intIndex As Integer = objEnd.FragmentIndex To objStart.FragmentIndex + 1 Step -1
                m_colFragments.RemoveAt(intIndex)
            Next
            ReindexFragments()
            ClearSelection(True)
            FormatText(objFirst.Index)
            SetCaretLocation(New TextLocation(objFirst, objStart.CharacterOffset, Me), True)
            Return VerbResult.Continuing
        End If
        Dim objFragment As Fragment = Caret.Fragment
        Dim intPosition As Integer = Caret.CharacterOffset + If(bolForwards, 0, -1)
        If intPosition < 0 Then
            If objFragment.Index = 0 Then Return VerbResult.Unchanged
            Dim objPrevious As Fragment = m_colFragments(objFragment.Index - 1)
            Dim intJoin As Integer = objPrevious.Text.Length
            objPrevious.Text &= objFragment.Text
            m_colFragments.Remove(objFragment)
            ReindexFragments()
            FormatText(objPrevious.Index)
            SetCaretLocation(New TextLocation(objPrevious, intJoin, Me), True)
        ElseIf intPosition >= objFragment.Text.Length Then
            If objFragment.Index >= m_colFragments.Count - 1 Then Return VerbResult.Unchanged
            Dim objNext As Fragment = m_colFragments(objFragment.Index + 1)
            objFragment.Text &= objNext.Text
            m_colFragments.Remove(objNext)
            ReindexFragments()
            FormatText(objFragment.Index)
            SetCaretLocation(New TextLocation(objFragment, Caret.CharacterOffset, Me), True)
        Else
            objFragment.Text = objFragment.Text.Remove(intPosition, 1)
            FormatText(objFragment.Index)
            SetCaretLocation(New TextLocation(objFragment, intPosition, Me), True)
        End If
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' Where in the text a page point falls (TextLocation.Empty if outside the text).
    ''' </summary>
    Protected Overridable Function TextHitLocation(ByVal ptPage As PointF) As TextLocation
        If m_colFragments Is Nothing Then Return TextLocation.Empty
        For Each objFragment As Fragment In m_colFragments
            Dim rct As RectangleF = objFragment.Bounds
            If ptPage.Y >= rct.Top AndAlso ptPage.Y <= rct.Bottom Then
                Return New TextLocation(objFragment, NearestCharacter(objFragment, ptPage.X - rct.X), Me)
            End If
        Next
        Return TextLocation.Empty
    End Function

    Private Function NearestCharacter(ByVal objFragment As Fragment, ByVal sngX As Single) As Integer
        For intIndex As Integer = 0 To objFragment.Text.Length
            Dim sngThis As Single = objFragment.CharacterOffsetWithin(intIndex, Me)
            If sngThis >= sngX Then
                If intIndex > 0 AndAlso sngX - objFragment.CharacterOffsetWithin(intIndex - 1, Me) < sngThis - sngX Then Return intIndex - 1
                Return intIndex
            End If
        Next
        Return objFragment.Text.Length
    End Function

    ''' <summary>
    ''' Whether the page point lies on the text of the shape.
    ''' </summary>
    Public Function TextHitTest(ByVal ptPage As PointF) As Boolean
        Return TextHitLocation(ptPage).IsValid
    End Function

    ''' <summary>
    ''' Places the caret at a clicked point; False if the click is not on the text.
    ''' </summary>
    Public Function ClickText(ByVal ptPage As PointF, ByVal bolSelect As Boolean) As Boolean
        Dim objLocation As TextLocation = TextHitLocation(ptPage)
        If Not objLocation.IsValid Then Return False
        If g_shpCaret IsNot Me Then CaretDestroy()
        g_shpCaret = Me
        MoveCaretTo(objLocation, bolSelect)
        Return True
    End Function

    ''' <summary>
    ''' A verb which acts on the document rather than this shape, passed to the editor.
    ''' </summary>
    Protected Function DoGlobalVerb(ByVal eVerb As frmMain.Verbs, ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If Misc.AM Is Nothing Then Return VerbResult.Unexpected
        Misc.AM.PerformAction(New Config.Action(eVerb), EditableView.ClickPosition.Sources.Irrelevant)
        Return VerbResult.Custom
    End Function
#End Region

End Class
