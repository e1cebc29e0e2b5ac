Imports System.Drawing.Drawing2D

Partial Public Class Equation
  Inherits Splash.Shape

  Private m_ptOrigin As PointF
  Private Const LINEWIDTH As Single = 0.4

  Private Shared g_rctHashBox, g_rctCodesBox As RectangleF
  Private Shared g_bolShowSelectionMarker As Boolean

  Private Sub CaretLeftFragment(objOld As EquationFragment, ByRef eResult As VerbResult)
    ' Only children the parent does not require are removed when left empty. Required slots stay
    ' as empty placeholders.
    If objOld.IsEmpty AndAlso objOld.Parent IsNot Nothing AndAlso Not objOld.Parent.ChildRequired(objOld.Parent.IndexOf(objOld)) Then
      ' We've had a cursor move from an ex-empty fragment (ex-empty denoted by acceptance of the
      ' leftward jump!) So, we've "used up" it's emptyness, typically we had a cursor jump into 
      ' space we didn't need (so we left an empty space) and then had to navigate somewhere else, and
      ' wasted an extra space.  In short, we now don't need the fragment as an empty marker, so remove it.
      ' As it's empty, there's no undo item to remove.
      RemoveFragment(objOld, False)
      eResult = VerbResult.Continuing
    End If

    If Caret.Fragment IsNot Nothing AndAlso TypeOf Caret.Fragment Is LinearFragment Then
      If DirectCast(Caret.Fragment, LinearFragment).TryRejoinRight() Then
        eResult = VerbResult.Continuing
      ElseIf CaretEquationFragment.Parent IsNot Nothing AndAlso TypeOf CaretEquationFragment.Parent Is LinearFragment Then
        ' Rejoining the parent is tried only when the caret sits at offset 0 of its fragment.
        If Caret.CharacterOffset = 0 AndAlso DirectCast(CaretEquationFragment.Parent, LinearFragment).TryRejoinRight Then
          eResult = VerbResult.Continuing
        End If
      End If
    End If
  End Sub

  Private Sub FixCaretFragmentIndices()
    ' Altering the tree structure invalidates the caching of the index.
    ' This sub ensures that if the caret or selection point is dependent, then the
    ' caching is corrected for it
    If Caret.Shape Is Me AndAlso Caret.Fragment IsNot Nothing Then
      Caret.FragmentIndex = Caret.Fragment.Index
    End If
    If SelectionLocation.Shape Is Me AndAlso SelectionLocation.Fragment IsNot Nothing Then
      SelectionLocation.FragmentIndex = SelectionLocation.Fragment.Index
    End If
  End Sub

  ''' <summary>
  ''' A negative intDirection deletes backwards, a positive one forwards.
  ''' </summary>
  Private Function EquationTextDelete(intDirection As Integer, Optional ByVal bolHaveTriedMoving As Boolean = False) As VerbResult
    ' The _GENERAL_ tricks...
    ' 1.  Starting fragment is always linear unless the start of equation
    ' 2.  Always make sure fragments beside structural bracket's symbols are bracket symbols
    ' 3.  Always make sure empty fragments beside content are empty
    Dim intIndexCaret, intIndex As Integer
    If HasSelection Then
      Return DeleteSelection()

    ElseIf Caret.Fragment.Text.Length = 0 AndAlso Not CaretEquationFragment.IsEmpty(True) Then
      ' Caret in an empty fragment that has stuff either side of it, can we delete structural element...
      Return RequestDeleteEmpty(DirectCast(Caret.Fragment, EquationFragment), intDirection)

    Else

      ' Record the index of the existing caret fragment within its parent
      intIndexCaret = -1
      ' Stays -1 when the caret fragment is the top of the tree.
      If CaretEquationFragment.Parent IsNot Nothing Then intIndexCaret = Array.IndexOf(CaretEquationFragment.Parent.Children, CaretEquationFragment)

      ' Backspace at offset 0, or forward delete at the end of a linear fragment, crosses a
      ' fragment boundary instead of removing a character.
      If (intDirection < 0 AndAlso Caret.CharacterOffset = 0) OrElse (intDirection > 0 AndAlso TypeOf CaretEquationFragment Is LinearFragment AndAlso Caret.CharacterOffset = CaretEquationFragment.Text.Length) Then
        ' We're deleting the start of a linear block.
        ' It it a low-level structural element that will now need cleaning up when empty?
        ' If so, collapse it down, but leave the caret where it is
        If CaretEquationFragment.Parent IsNot Nothing Then
          intIndex = CaretEquationFragment.Parent.IsDeleteableStructural(intIndexCaret)
          If intIndex >= 0 Then
            DoTextDeleteStructural(CaretEquationFragment.Parent, intIndex)
            Return VerbResult.Continuing
          End If

          ' Not the kind of fragment we want to remove deeply, so back it up and recurse...
          ' ...but only if we haven't done so already!
          If Not bolHaveTriedMoving Then
            ' Step the caret out to the left and retry once. The recursive call passes True, so
            ' this path can recurse at most one level.
            CaretEquationFragment.Parent.NavigateOut(Direction.Left, CaretEquationFragment, Caret, False)
            CaretRealculateCoordinates(False)
            Return EquationTextDelete(intDirection, True)
          End If
        End If
      End If

      ' If this is an empty fragment, and it's a structural deal bracket, check values and remove if need be...
      If (intDirection > 0 AndAlso Caret.CharacterOffset = 0) OrElse (intDirection < 0 AndAlso Caret.CharacterOffset > 0) Then
        If Caret.Fragment.Text.Length = 0 Then
          intIndex = CaretEquationFragment.IsDeleteableStructural(intIndexCaret)
          If intIndex >= 0 Then
            DoTextDeleteStructural(CaretEquationFragment, intIndex)
            Return VerbResult.Continuing
          End If
        End If
      End If

      ' Still at the edge after the structural checks, so nothing is deleted.
      If (intDirection < 0 AndAlso Caret.CharacterOffset = 0) OrElse (intDirection > 0 AndAlso Caret.CharacterOffset >= Caret.Fragment.Text.Length) Then
        Return VerbResult.Unexpected
      Else

        ' Do stuff that's general to linear and structural fragments...
        If CaretEquationFragment.Text.Length = 0 AndAlso CaretEquationFragment.IsEmpty(True) Then
          ' Nothing in text and no fragment content - assume we're backing into the fragment head, and that the tail of the 
          ' last descendant needs the styling updated...
          ' If not, move to the left (or right for a repeat in the same location as we're on the left edge)...
          SetCaretLocation(CaretEquationFragment.Children.Last(Function(X) X IsNot Nothing AndAlso Not X.IsEmpty).GetTrailingLocation, True)
          Return VerbResult.Unexpected
        Else
          ' Backspace removes the character before the caret, forward delete the one after it, and
          ' the caret ends at intIndex either way. Example: "abcd" at offset 3 loses 'c' on
          ' backspace, 'd' on delete, leaving the caret at 2 or 3.
          intIndex = Caret.CharacterOffset + If(intDirection < 0, -1, 0)


          CaretEquationFragment.Text = CaretEquationFragment.Text.Remove(intIndex, 1)
          ' Reinstate the caret after the deletion...
          SetCaret(Caret.Fragment, intIndex, False)


          ' Are we now rejoining a linear fragment?
          If Caret.Fragment.Text.Length = 0 AndAlso DirectCast(Caret.Fragment, LinearFragment).TryRejoinRight() Then
            FormatText(Caret.FragmentIndex)
          ElseIf CaretEquationFragment.Parent IsNot Nothing AndAlso TypeOf CaretEquationFragment.Parent Is LinearFragment AndAlso Caret.CharacterOffset = CaretEquationFragment.Text.Length AndAlso DirectCast(CaretEquationFragment.Parent, LinearFragment).TryRejoinRight() Then
            ' Are we rejoining from within a linear fragment to within a structural presentation?
            FormatText(0)
          Else
            FormatText(Caret.FragmentIndex)
          End If
          Return VerbResult.Continuing
        End If
      End If
    End If
  End Function

  Private Sub DoTextDeleteStructural(objDelete As EquationFragment, intMaintain As Integer)

    Dim objKeep, objChildJoin As EquationFragment
    Dim intIndex As Integer
    Dim bolRejoined As Boolean


    ' Joining logic...
    '   Do the link first, otherwise the linear fragment check is upset...
    If intMaintain > 0 Then
      ' So, we now have something that will need joining to the kept argument...
      objKeep = objDelete.Children(intMaintain)

    Else
      objKeep = Nothing

    End If
    objChildJoin = objDelete.Children(0)
    ' Both kept subtrees are detached from objDelete before it is removed further down.
    ' intMaintain 0 clears the same slot twice, which is harmless.
    objDelete.Children(0) = Nothing
    objDelete.Children(intMaintain) = Nothing

    ' With intMaintain 0 there is no kept argument, so the following sequence takes objDelete's
    ' place on its own. Otherwise that sequence is hung off the end of the kept argument's own
    ' first-child chain.
    If objKeep Is Nothing Then
      objKeep = objChildJoin

    ElseIf objChildJoin IsNot Nothing Then
      Dim objJoinTo As EquationFragment = objKeep.GetLastContinuationFragment
      objJoinTo.Children(0) = objChildJoin
      objChildJoin.Parent = objJoinTo
      If TypeOf objJoinTo Is LinearFragment Then
        bolRejoined = DirectCast(objJoinTo, LinearFragment).TryRejoinRight()
      End If
    End If

    ' Now fixing the parent matter...
    If objDelete.Parent IsNot Nothing Then
      intIndex = objDelete.Parent.IndexOf(objDelete)
      objDelete.Parent.Children(intIndex) = objKeep
      objKeep.Parent = objDelete.Parent
      If TypeOf objKeep.Parent Is LinearFragment Then
        bolRejoined = DirectCast(objKeep.Parent, LinearFragment).TryRejoinRight()
      End If

      RemoveFragment(objDelete, False)

    Else
      ' objDelete was the top of the tree, so the kept fragment becomes the new top and the
      ' fragment list is rebuilt from it.
      objKeep.Parent = Nothing
      m_colFragments.Clear()
      AddTreeToList(objKeep)
    End If


    ' Formatting...
    FormatText(0)


    ' Selection updating...
    If objKeep Is CaretEquationFragment Or bolRejoined Then
      FixCaretFragmentIndices()
      CaretRealculateCoordinates(True)
    ElseIf objKeep.NavigateIn(Direction.Left, Caret, False) = VerbResult.Rejected Then
      CaretDestroy()
      CaretGain()
    End If

  End Sub


  Public Overrides Function TextType(ByVal strText As String) As VerbResult
    LoseCode()
    Return TextTypeAs(strText, GlyphTypes.Standard)
  End Function

  Private Function TextTypeAs(ByVal strText As String, eGlyphType As GlyphTypes) As VerbResult
    ' General stuff for typing into any equation...
    ' Must always keep selections in their linear block, so the add occurs into the current caret linear fragment.
    Dim bolWasSelection As Boolean

    If HasSelection Then
      bolWasSelection = True
      ' If the selection cannot be removed, nothing is typed.
      If DeleteSelection() <> VerbResult.Continuing Then Return VerbResult.Unexpected
    Else
      ' Capture a potential special case, no selection, and a division symbol is about to be added.
      ' We want this to turn into the combine verb...
      If strText = "/" AndAlso TypeOf CaretEquationFragment Is LinearFragment Then
        Dim strText2 As String = CaretEquationFragment.Text
        If Caret.CharacterOffset > 0 AndAlso strText2.Chars(Caret.CharacterOffset - 1) = "/" Then
          ' Remove the division symbol 
          EquationTextDelete(-1, False)
          Return DoGlobalVerb(frmMain.Verbs.EquationDivide, Nothing)
        End If
      End If
    End If
    Dim eResult As VerbResult
    eResult = CaretEquationFragment.InsertText2(strText, eGlyphType)
    ' After a selection is deleted the tree has changed, so formatting runs even when the insert
    ' itself was not Continuing.
    If eResult = VerbResult.Continuing Or bolWasSelection Then
      FormatText(Caret.FragmentIndex)
      CaretRealculateCoordinates(True)
    End If
    ' Replacing a selection reports Continuing whatever the insert returned.
    If bolWasSelection Then Return VerbResult.Continuing
    Return eResult
  End Function

  Private Function TypeClosingBracket() As VerbResult
    ' Interactive navigating to the right from the end of a bracket argument...
    ClearSelection(True)

    ' The selection is cleared even when the caret is not at the end of a bracket argument and
    ' Unchanged is returned.
    If CaretEquationFragment.Parent Is Nothing Then Return VerbResult.Unchanged
    If Not TypeOf CaretEquationFragment.Parent Is BracketFragment Then Return VerbResult.Unchanged
    If Caret.CharacterOffset <> CaretEquationFragment.GetTrailingLocation.CharacterOffset Then Return VerbResult.Unchanged

    CaretNavigate(Direction.Right)

    Return VerbResult.Continuing

  End Function

  Private Function DeleteSelection() As VerbResult
    ' There are some funny things about selection, the first of which is that it should never
    ' begin or end in a structural presentation, it always joins to a linear fragment in these
    ' cases
    SelectionFragment(0).PrepareForInsertion(SelectionRange(0), SelectionRange(1), True)
    SelectionFragment(1).PrepareForInsertion(SelectionRange(1), SelectionRange(0), False)

    ' After both ends are prepared, equal ranges mean nothing is left to delete.
    If SelectionRange(1).Equals(SelectionRange(0)) Then
      ClearSelection(True)
      Return VerbResult.Continuing
    Else

      Dim objContinue As EquationFragment
      ' Save the fragment to continue with or null if none...
      objContinue = SelectionFragment(1).Children(0)

      ' Disconnect within the sequence (the root fragment remains connected to top and needs to be typically reused)...
      If objContinue IsNot Nothing Then
        ' Splice the sequence that followed the selection into the start fragment's slot in its
        ' parent.
        objContinue.Parent.Children(0) = Nothing
        objContinue.Parent = SelectionFragment(0).Parent
      End If
      If SelectionFragment(0).Parent IsNot Nothing Then
        SelectionFragment(0).Parent.Children(0) = objContinue
      End If

      ' Remove the elements in selection...
      If SelectionFragment(0).Index > 0 Then
        RemoveFragment(SelectionFragment(0), True)
      Else
        ' The first fragment of the selection is the top of the tree, so the list is rebuilt. When
        ' nothing follows the selection, a new empty linear fragment keeps the equation from
        ' having no fragments.
        m_colFragments.Clear()
        If objContinue Is Nothing Then
          m_colFragments.Add(New LinearFragment(Nothing, Me, GlyphTypes.Standard))
        Else
          AddTreeToList(objContinue)
        End If
      End If

      ' Formatting...
      Root.TextLevel = 0
      Root.ResetTextLevels()
      FormatText(0)

      ReattachCaretAfter(SelectionFragment(0).Parent)

      Return VerbResult.Continuing
    End If
  End Function
  Private Sub ReattachCaretAfter(objFragment As EquationFragment)
    ' This sub places the caret again after deleting the selection.
    Dim objCaret As EquationFragment
    Dim intIndex As Integer
    ' With no surviving parent, the caret restarts in the first fragment of the list.
    If objFragment Is Nothing Then
      objCaret = m_colFragments(0)
    Else
      ' The selection sequence's root fragment survives the deletion, so continue from its first child...
      objCaret = objFragment.Children(0)
    End If


    If objCaret IsNot Nothing Then
      ' A negative offset means the fragment gives no caret position, so the fallbacks below are
      ' tried.
      intIndex = objCaret.CaretCharacterFromX(0)
      If intIndex >= 0 Then
        SetCaret(objCaret, intIndex, True)
        Exit Sub
      End If
    End If

    ' No caret location found in the continuing fragment, so try the end of the fragment itself...
    intIndex = -1
    If objFragment IsNot Nothing Then intIndex = objFragment.CaretCharacterFromX(objFragment.Bounds.Width)
    If intIndex >= 0 Then

      SetCaret(objFragment, intIndex, True)

    Else
      CaretLose()
      CaretGain()
    End If
  End Sub

  ' Worth updating from linear to stop the scroll around on the page (location snap-back)...
  Protected Overrides Function TextHitLocation(ptPage As PointF) As TextLocation
    If m_colFragments Is Nothing Then
      Return TextLocation.Empty
    End If

    ' Just an idea as to how this would work...
    ' We need a structural fragment that we're not "folding down" from.  Obviously the members in
    ' a structural fragment tend to be the same "size" unless mixing brackets of different sizes
    ' or operators maybe.  Presuming most simple clicks with a mouse will prefer linear blocks over
    ' structural blocks, perhaps its best to get as much help from linear fragments as possible?
    ' 1.  Top-level to fine: get candidates, head and tail rectangles?
    ' 2.  Linear fragments strongly preferred, but get first structural reject for ability to just
    '     click and be top left.  Preference may be to the right or bottom of the click?  But
    ' 3.  Following almost identical code for the reverse leads on to a possible preference up and
    '     left?  However, recursion copes with where I choose to go next and precedence has been
    '     somewhat already set within the fragment...
    ' 4.  Prior code ("crude") searches the highest level, and returns the lowest whose ESTIMATE is
    '     enclosed within the click arguments.
    Dim objFragment, objReject As EquationFragment


    Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.Diagnostic)

    ' Iterating from the end means a later fragment in the list wins over an earlier one whose
    ' bounds also hold the point.
    For intIndex As Integer = m_colFragments.Count - 1 To 0 Step -1
      objFragment = m_colFragments(intIndex)
      If objFragment.AcceptCaretOnClick Then
        If objFragment.Bounds.Contains(ptPage) Then
          ' Page co-ordinates - step down in steps...
          Dim sngX As Single = ptPage.X - objFragment.Bounds.X
          Dim intOffset As Integer = objFragment.CaretCharacterFromX(sngX)
          If intOffset >= 0 Then
            ' Structural brackets don't return a target
            Return New TextLocation(objFragment.Index, intOffset, Me, sngX)
          ElseIf Not TypeOf objFragment Is LinearFragment AndAlso objReject Is Nothing Then
            objReject = objFragment
          End If
          ' Hmm, if we choose to go from a rejected bracket, does HitTest really guarantee that
          ' the returned area will be okay next time (could be empty for instance!)
        End If
      End If
    Next

    If objReject IsNot Nothing Then
      ' Returns on the first linear child found. With none, the hit is empty.
      For Each objFragment In objReject.Children.OfType(Of LinearFragment)
        Return New TextLocation(objFragment, 0, Me)
      Next
    End If

    Return TextLocation.Empty
  End Function

  Private Function GoEnd() As VerbResult
    ClearSelection(True)

    ' Find the leftmost leaf...
    Dim objL As EquationFragment = DirectCast(Caret.Fragment, EquationFragment)
    Dim objStore As EquationFragment = DirectCast(Caret.Fragment, EquationFragment)
    Dim intStore As Integer = Caret.CharacterOffset

    While objL.Children(0) IsNot Nothing
      objL = objL.Children(0)
    End While

    ' Position at this fragments leftemost character...
    objL.NavigateIn(Direction.Left, Caret, False)

    ' Only true when the loop did not descend and the caret fragment is an argument, not a first
    ' child. The search then restarts from the parent's first-child chain.
    If Caret.Fragment Is objStore AndAlso Caret.CharacterOffset = intStore AndAlso objL.Parent IsNot Nothing AndAlso objL.Parent.IndexOf(objL) <> 0 Then
      ' No move, so the root tree fragment was already leftmost, jump to the furthest away leftemost term...
      objL = objL.Parent
      While objL.Children(0) IsNot Nothing
        objL = objL.Children(0)
      End While
      ' Position at this fragments leftemost character...
      objL.NavigateIn(Direction.Left, Caret, False)
    End If

    ' Unexpected means the caret did not move. A successful move reports Unchanged.
    If objStore Is Caret.Fragment AndAlso Caret.CharacterOffset = intStore Then
      Return VerbResult.Unexpected
    End If
    CaretRealculateCoordinates(True)
    Return VerbResult.Unchanged
  End Function

  Private Function GoHome() As VerbResult
    ClearSelection(True)

    ' Find the leftmost leaf...
    Dim objL As EquationFragment = DirectCast(Caret.Fragment, EquationFragment)
    Dim objStore As EquationFragment = DirectCast(Caret.Fragment, EquationFragment)
    Dim intStore As Integer = Caret.CharacterOffset


    ' Climb while the fragment is the first child of its parent, reaching the head of its
    ' sequence.
    While objL.Parent IsNot Nothing AndAlso objL.Parent.IndexOf(objL) = 0
      objL = objL.Parent
    End While

    ' Position at this fragments leftemost character...
    objL.NavigateIn(Direction.Right, Caret, False)

    If Caret.Fragment Is objStore AndAlso Caret.CharacterOffset = intStore AndAlso objL.Parent IsNot Nothing Then
      ' No move, so the root tree fragment was already leftmost, jump to the furthest away leftemost term...
      objL = objL.Parent
      While objL.Children(0) IsNot Nothing
        objL = objL.Children(0)
      End While
      ' Position at this fragments leftemost character...
      objL.NavigateIn(Direction.Right, Caret, False)
    End If

    ' Unexpected means the caret did not move. A successful move reports Unchanged.
    If objStore Is Caret.Fragment AndAlso Caret.CharacterOffset = intStore Then
      Return VerbResult.Unexpected
    End If
    CaretRealculateCoordinates(True)
    Return VerbResult.Unchanged
  End Function

  <Obsolete("Use SetLocation instead within Equation")>
  Protected Overloads Sub SetCaretCharacter(intCharacter As Integer, bolInvalidate As Boolean, bolForceDisplay As Boolean)
    ' Always throws; within an equation the caret is set through SetCaret or SetLocation.
    Throw New InvalidOperationException
  End Sub

  Private Overloads Sub SetCaret(objFragment As Fragment, intCharacterOffset As Integer, bolForceDisplay As Boolean)
    SetCaretLocation(New TextLocation(objFragment, intCharacterOffset, Me), bolForceDisplay)
  End Sub

  Private Overloads Sub SetLocationIndex(objFragment As Fragment, intCharacterOffset As Integer, objLocation As TextLocation)
    ' Keeps the purpose of objLocation but takes the new fragment and offset.
    SetLocation(objLocation.Purpose, (New TextLocation(objFragment, intCharacterOffset, Me)))
  End Sub

  ''' <summary>
  ''' Writes the shared location chosen by purpose. The passed location's purpose is overwritten
  ''' first, Other changes nothing, and any other value throws ArgumentException.
  ''' </summary>
  Private Overloads Shared Sub SetLocation(ePurpose As TextLocation.Purposes, objLocation As TextLocation)
    objLocation.Purpose = ePurpose
    Select Case objLocation.Purpose

      Case TextLocation.Purposes.Caret
        Caret = objLocation
      Case TextLocation.Purposes.Selection
        SelectionLocation = objLocation
      Case TextLocation.Purposes.SelectionRange0
        SelectionRange(0) = objLocation
      Case TextLocation.Purposes.SelectionRange1
        SelectionRange(1) = objLocation
      Case TextLocation.Purposes.Other
        ' Make no changes
      Case Else
        Throw New ArgumentException
    End Select
  End Sub

  Private Sub CollapseSelectionToEnd()
    If HasSelection Then
      ' The caret moves to the range end before the selection is cleared.
      SetLocation(TextLocation.Purposes.Caret, SelectionRange(1))
      ClearSelection(True)
    End If
  End Sub

  Protected Overrides Sub SelectTextTo(ptLocation As TextLocation)
    Dim objSequence(1) As List(Of EquationFragment)
    Dim intIndex, intIndex2 As Integer
    Dim bolRoot(1) As Boolean

    LoseCode()

    g_bolShowSelectionMarker = False

    If SelectionLocation.IsValid Then InvalidateSelection()

    SelectionLocation = ptLocation.SetPurpose(TextLocation.Purposes.Selection)

    ' Typically we get a different root sequence moving into place...
    objSequence(0) = FragmentSequenceFromTop(DirectCast(Caret.Fragment, EquationFragment))
    objSequence(1) = FragmentSequenceFromTop(DirectCast(SelectionLocation.Fragment, EquationFragment))
    intIndex2 = Math.Min(objSequence(0).Count, objSequence(1).Count)
    For intIndex = 0 To intIndex2 - 1
      If objSequence(0)(intIndex) IsNot objSequence(1)(intIndex) Then Exit For
    Next
    ' objRoot is the last fragment the two top-down paths share, the deepest common ancestor.
    ' Example: caret path A,B,C and selection path A,B,D stop the loop at index 2, so objRoot is B
    ' and the trimmed paths become [C] and [D].
    Dim objRoot As EquationFragment = objSequence(0)(intIndex - 1)

    objSequence(0).RemoveRange(0, intIndex)
    objSequence(1).RemoveRange(0, intIndex)

    ' objRoot must be the deepest common parent.  We get this from both directions

    ' Deepest common fragment has to be structural.
    ' It would be nice to think that if we move into a structural direction where there is no linear
    ' ancestor, we can move the selection to point under the cursor.  Rather than
    ' attempting to check for instances where the move to jump rule precludes this, I'll assume that
    ' if there is at least one step remaining at the distal end, and where possible, text is selected,
    ' the object is permitted to be moved over...
    For intIndex = 0 To 1
      If objSequence(intIndex).Count > 0 Then
        ' True when the point lies down objRoot's first child, the sequence that follows objRoot,
        ' rather than inside one of its other arguments. An empty path leaves the flag False.
        bolRoot(intIndex) = (objRoot.IndexOf(objSequence(intIndex)(0)) = 0)
      End If
    Next

    ' The four neighbouring cases...
    If objSequence(0).Count = 0 AndAlso objSequence(1).Count = 0 Then
      ' Mutual direct ancestors selected.  Judge selection direction by the caret location...
      SelectionRange(0) = New TextLocation(objRoot, Math.Min(ptLocation.CharacterOffset, Caret.CharacterOffset), Me)
      SelectionRange(1) = New TextLocation(objRoot, Math.Max(ptLocation.CharacterOffset, Caret.CharacterOffset), Me)
    ElseIf Not bolRoot(0) And Not bolRoot(1) Then
      ' Mutually exclusive and direct sibling...
      SelectionRange(0) = New TextLocation(objRoot, 0, Me)
      ' Neither point runs down objRoot's first child. This also covers one point sitting at
      ' objRoot while the other is in an argument, so the whole of objRoot's own text is selected.
      SelectionRange(1) = New TextLocation(objRoot, objRoot.Text.Length, Me)

    ElseIf bolRoot(0) And bolRoot(1) Then
      ' Selection hierarchy inherited...
      ' If both caret and selection are inherited, then we choose the direction of selection!
      If objSequence(0).Count < objSequence(1).Count OrElse _
          (objSequence(0).Count = objSequence(1).Count AndAlso Caret.CharacterOffset <= SelectionLocation.CharacterOffset) Then
        ' Caret weight less than selection
        SelectionRange(0) = New TextLocation(objRoot, Caret.CharacterOffset, Me)
        SelectionRange(1) = SelectionLocation
      Else
        SelectionRange(0) = New TextLocation(objRoot, SelectionLocation.CharacterOffset, Me)
        SelectionRange(1) = Caret
        ' Reversing keeps objSequence(1) as the path to the range end, which the walk below
        ' depends on.
        Array.Reverse(objSequence)
      End If
    Else
      ' Point selection into progenies...
      ' The rule here is have the root out of the tree, or if we have to choose, let the caret be the one lost
      Dim intOffset As Integer = 0
      ' The start offset is taken from whichever point sits in objRoot itself. When neither does,
      ' it stays 0.
      If objSequence(0).Count = 0 Then
        intOffset = Caret.CharacterOffset
      ElseIf objSequence(1).Count = 0 Then
        intOffset = SelectionLocation.CharacterOffset
      End If
      ' Clamped to 0 .. length - 1. Example: text length 5 and offset 7 give 4. Empty text gives
      ' Max(Min(-1, x), 0) = 0.
      intOffset = Math.Max(Math.Min(objRoot.Text.Length - 1, intOffset), 0)
      SelectionRange(0) = New TextLocation(objRoot, intOffset, Me)
      If bolRoot(0) Then
        SelectionRange(1) = Caret
        Array.Reverse(objSequence)
      Else
        SelectionRange(1) = SelectionLocation
      End If
    End If

    ' Walk the path to the range end below objRoot. At the first step that is not a first child,
    ' the end moves to the trailing location of the last first-child fragment reached. This way a
    ' selection end never stops inside an argument of a structural fragment.
    If (bolRoot(0) Or bolRoot(1)) AndAlso objSequence(1).Count > 0 Then
      Dim objLast As EquationFragment = objRoot
      For intIndex = 0 To objSequence(1).Count - 1
        If objSequence(1)(intIndex) IsNot objLast.Children(0) Then
          SelectionRange(1) = objLast.GetTrailingLocation()
          Exit For
        Else
          objLast = objSequence(1)(intIndex)
        End If
      Next
    End If

    ' Ranges assigned from Caret or SelectionLocation carry those purposes, so both are retagged
    ' here.
    SelectionRange(0).Purpose = TextLocation.Purposes.SelectionRange0
    SelectionRange(1).Purpose = TextLocation.Purposes.SelectionRange1

    InvalidateSelection()

  End Sub

  <DebuggerStepThrough()>
  Private Function SelectionFragment(ByVal intIndex As Integer) As Equation.EquationFragment
    Return DirectCast(SelectionRange(intIndex).Fragment, Equation.EquationFragment)
  End Function

  ''' <summary>
  ''' Index 0 of the result is the top of the tree and the last item is objFragment. Nothing gives
  ''' an empty list.
  ''' </summary>
  Private Function FragmentSequenceFromTop(objFragment As EquationFragment) As List(Of EquationFragment)
    ' Provides a generic list of the fragments from the top of the tree to a specified fragment
    FragmentSequenceFromTop = New List(Of EquationFragment)
    Do While objFragment IsNot Nothing
      ' Add from the bottom...
      FragmentSequenceFromTop.Add(objFragment)
      objFragment = objFragment.Parent
    Loop
    ' Now we have the tail of the tree sequence at position 0, we want it above the head...
    FragmentSequenceFromTop.Reverse()
  End Function

  Protected Overrides Sub InvalidateSelection()
    ' We must invalidate the location of the caret, document sub-invalidates based on the
    ' old selection variable, so setting the locations must be done later...

    Dim rctInvalid As RectangleF
    If HasSelection Then
      rctInvalid = Nothing

      Dim objLoop As EquationFragment = DirectCast(SelectionRange(0).Fragment, EquationFragment)
      ' The invalid area is the union of total bounds along the first-child chain from range start
      ' to range end, mapped to page co-ordinates.
      While objLoop IsNot SelectionRange(1).Fragment AndAlso objLoop IsNot Nothing
        Geometry.Extend(rctInvalid, objLoop.TotalBounds)
        objLoop = objLoop.Children(0)
      End While
      If objLoop IsNot Nothing Then
        Geometry.Extend(rctInvalid, objLoop.TotalBounds)
      End If

      ' The text-to-page transform is built on first use.
      If m_objTextToPageTransform Is Nothing Then SetTextTransforms()
      rctInvalid = Geometry.TransformRectangle(m_objTextToPageTransform, rctInvalid)
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, rctInvalid)
    End If
  End Sub

  Protected Overrides Sub DrawTextSelection(gr As Canvas, objResources As DrawResources)
    ' Essentially this is a modification to simple text fragment draw which covers all
    ' fragments in the selection...  so some subs are shared...
    Dim objLoop As EquationFragment = DirectCast(SelectionRange(0).Fragment, EquationFragment)


    Using objBrush As Fill = objResources.Graphics.CreateFill(Color.LightBlue)
      ' Special case, we start after the first character in a fragment, skip to next...
      If Not SelectionFragment(0) Is SelectionFragment(1) AndAlso SelectionRange(0).CharacterOffset > 0 Then


        ' Draw the selection area for the first fragment
        gr.Rectangle(SelectionBoundsWithinFragment(objLoop.Index), Nothing, objBrush)
        DrawFragmentSelection(objLoop, gr, False, False)

        objLoop = objLoop.Children(0)
      End If
      ' Fragments between the ends are drawn whole, including their arguments.
      While objLoop IsNot SelectionRange(1).Fragment AndAlso objLoop IsNot Nothing
        DrawFragmentSelection(objLoop, gr, True, False)


        objLoop = objLoop.Children(0)
      End While

      ' The first-child chain ran out before reaching the range end.
      If objLoop Is Nothing Then
        ' This will also cause the selection to be cleared
        ClearSelection(True)
        Misc.LogSubError("Equation selection broken - drew to nothing", False, False)
      ElseIf SelectionRange(1).CharacterOffset >= objLoop.Text.Length AndAlso SelectionRange(0).CharacterOffset = 0 Then

        DrawFragmentSelection(objLoop, gr, True, False)

      Else
        ' Draw the selection area for the last fragment
        gr.Rectangle(SelectionBoundsWithinFragment(objLoop.Index), Nothing, objBrush)
      End If
    End Using

    ' The marker shows only after keyboard selection. SelectTextTo clears the flag and
    ' SelectionNavigate sets it again afterwards, so mouse selection leaves it off.
    If g_bolCaretAnimateState AndAlso objResources.ViewIsFocal AndAlso g_bolShowSelectionMarker Then
      Using objBrush As Fill = objResources.Graphics.CreateFill(Color.Blue)
        gr.Rectangle(SelectionLocation.Location.X, SelectionLocation.Location.Y, _
                     CARETWIDTH, SelectionLocation.LineHeight, Nothing, objBrush)
      End Using
    End If
  End Sub

  Private Sub DrawFragmentSelection(objFragment As EquationFragment, gr As Canvas, bolDrawThis As Boolean, bolIncludeLinear As Boolean)
    ' This fairly basic sub recurses through the structural and linear blocks.

    ' This is for all children of this argument, excluding the first child
    ' We don't include the first child as the progression is such that it must have already been
    ' handled either by the calling (structural) fragment, or by the main routine (as we only need
    ' to handle the initial combination on the first pass)

    If bolDrawThis Then
      Using objBrush As Fill = gr.CreateFill(Color.LightBlue)
        gr.Rectangle(objFragment.Bounds, Nothing, objBrush)
      End Using
    End If
    ' Top-level calls pass False, so the first child is left to the caller's own chain walk rather
    ' than being drawn twice. Nested calls pass True so arguments' own sequences are included.
    If bolIncludeLinear AndAlso objFragment.Children.Length > 0 AndAlso objFragment.Children(0) IsNot Nothing Then
      DrawFragmentSelection(objFragment.Children(0), gr, True, True)
    End If
    For intIndex As Integer = 1 To objFragment.Children.Length - 1
      If objFragment.Children(intIndex) IsNot Nothing Then
        DrawFragmentSelection(objFragment.Children(intIndex), gr, True, True)
      End If
    Next

  End Sub

  Private Sub SelectionNavigate(eDirection As Direction)
    If Caret.Fragment Is Nothing Then
      Misc.LogSubError("CaretNavigateFragment: Caret fragment is null", False, False)
      Exit Sub
    ElseIf Not HasSelection Then
      ' With no selection, the selection point starts at the caret.
      SelectionLocation = Caret.SetPurpose(TextLocation.Purposes.Selection)
    End If

    ' Findout where within the fragment the caret moved to...
    DirectCast(SelectionLocation.Fragment, EquationFragment).Navigate(eDirection, SelectionLocation, False)
    ' Extend the selection whether the caret moved or not...

    If SelectionLocation.Equals(Caret) Then
      ClearSelection(True)
    Else
      SelectTextTo(SelectionLocation)

      g_bolShowSelectionMarker = True
      ' Turning the animation state on and invalidating both locations makes the marker appear at
      ' once instead of waiting for the next blink.
      If Not g_bolCaretAnimateState Then
        ' Clear up lagging marker...
        g_bolCaretAnimateState = True

        g_bolCaretSkipAnimate = True
        CaretInvalidate(Caret)
        CaretInvalidate(SelectionLocation)
      End If
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.Diagnostic)
    End If
  End Sub

  Protected Overrides Function CalculateBounds() As RectangleF
    CalculateBounds = CalculateTextBounds()

    ' Now extend for the hash lines and codes text...
    ' Note that even with a blank codes string, will get a reasonable bounds height that's not too
    ' far from what you'd get with the actual string
    If Not g_rctCodesBox.IsEmpty Then CalculateBounds = RectangleF.Union(CalculateBounds, g_rctCodesBox)
    If Not g_rctHashBox.IsEmpty Then CalculateBounds = RectangleF.Union(CalculateBounds, g_rctHashBox)

  End Function
  Public Overrides Function RefreshBounds(Optional ByVal bolWithShadow As Boolean = False) As RectangleF
    ' To return that extended rectangle when doing ShapeExpand...
    RefreshBounds = MyBase.RefreshBounds(bolWithShadow)
    If Not g_rctCodesBox.IsEmpty Then RefreshBounds = RectangleF.Union(RefreshBounds, g_rctCodesBox)
    If Not g_rctHashBox.IsEmpty Then RefreshBounds = RectangleF.Union(RefreshBounds, g_rctHashBox)
    ' Code type Hash lines
    If Not g_rctCodesBox.IsEmpty AndAlso Not g_rctHashBox.IsEmpty Then
      ' The extra pixel on each side applies only when both the codes box and hash box are
      ' present.
      RefreshBounds.Inflate(1, 1)
    End If
  End Function
  Public Overrides Function HitTestDetailed(ptClick As System.Drawing.PointF, sngScale As Single, bolTreatAsFilled As Boolean) As Boolean
    ' While the caret is in the equation, any click counts as a hit...
    If HasCaret Then
      Return True
    End If
    Return TextHitTest(ptClick)
  End Function

  Public Overrides Sub ApplyTransformation(objTransformation As Transformation)
    MyBase.ApplyTransformation(objTransformation)

    objTransformation.TransformPoint(m_ptOrigin)

    ' Reset all the fragments geometry...
    For Each objFragment As EquationFragment In m_colFragments
      objTransformation.TransformRectangle(objFragment.Bounds, New Size(1, 1))
      objTransformation.TransformRectangle(objFragment.TotalBounds, New Size(1, 1))
    Next objFragment
    objTransformation.TransformRectangle(m_rctBounds, New Size(1, 1))

  End Sub
  Public Overrides Function GetGrabSpots(sngScale As Single) As List(Of GrabSpot)
    ' No grab spots, so the shape shows no resize handles.
    Return New List(Of GrabSpot)
  End Function
  Protected Overrides Sub PrepareHighlight(objResources As DrawResources)
    ' Given a font, make the text path and associated pens...
    If HasCaret Then Exit Sub

    MyBase.PrepareHighlight(objResources)

    objResources.TextBoundsPen = objResources.Graphics.CreateStroke(CurrentHighlightColour, 1.1)
    objResources.MainPen = objResources.Graphics.CreateStroke(CurrentHighlightColour, 1.5)
    objResources.MainPen.LineJoin = LineJoin.Round
  End Sub
  Protected Overrides Sub PrepareDraw(objResources As DrawResources)
    MyBase.PrepareDraw(objResources)

    ' The pen takes the edge alpha with the style colour at LINEWIDTH.
    objResources.MainPen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.EdgeAlpha, TextStyle.Colour), LINEWIDTH)
    objResources.MainPen.LineJoin = LineJoin.Round
    If objResources.Buffer = StaticView.InvalidationBuffer.Selection Then
      ' Prepare the hash back brush for selected drawing...
      objResources.CustomBrush = objResources.Graphics.CreateFill(Color.FromArgb(-1118482))
    End If

  End Sub

  Protected Overrides Sub DrawLabel(gr As Canvas, objResources As DrawResources)
    If objResources.TextBrush IsNot Nothing Or objResources.CustomPen IsNot Nothing Then
      If objResources.TextBrush IsNot Nothing Then
        ' Draw any selection behind all the fragments...
        If HasSelection AndAlso objResources.Buffer = StaticView.InvalidationBuffer.Base Then
          DrawTextSelection(gr, objResources)
        End If

        ' Draw fragments
        If m_colFragments IsNot Nothing Then
          For Each X As EquationFragment In m_colFragments
            X.DrawText(gr, objResources)
          Next X
        End If
        ' Draw the caret
        If g_shpCaret Is Me AndAlso g_bolCaretAnimateState AndAlso objResources.ViewIsFocal AndAlso Not InCode Then
          ' The caret is drawn last, on top of the fragments, and not while codes are shown.
          gr.Rectangle(Caret.Location.X, Caret.Location.Y, CARETWIDTH, Caret.LineHeight, Nothing, gr.BlackBrush)
        End If
      End If
      If InCode AndAlso objResources.Buffer = StaticView.InvalidationBuffer.Selection Then
        ' Actually always want to draw...
        DrawCodes(gr, objResources)
      End If
    End If
  End Sub

  Protected Overrides Function TextFragmentFont(objFragment As Fragment, Optional sngSizeReduce As Single = -1) As Font
    ' Get the font and via it, the colour and style data for this fragment...
    ' Should really just be the glyph reduced font, but structural text can be fitted in too.
    Dim intSize As Integer

    ' TextLevel sets the size and the fragment type picks the glyph font. Any other type uses the
    ' standard font.
    intSize = DirectCast(objFragment, EquationFragment).TextLevel
    Select Case DirectCast(objFragment, EquationFragment).FragmentType
      Case EquationFragment.Types.LinearSymbol
        Return GetCachedFont(intSize, GlyphTypes.SymbolFont, sngSizeReduce)
      Case EquationFragment.Types.LinearTimesItalic
        Return GetCachedFont(intSize, GlyphTypes.TimesItalic, sngSizeReduce)
      Case EquationFragment.Types.LinearGlyph
        Return GetCachedFont(intSize, GlyphTypes.Other, sngSizeReduce)
      Case Else
        Return GetCachedFont(intSize, GlyphTypes.Standard, sngSizeReduce)
    End Select

  End Function

End Class
