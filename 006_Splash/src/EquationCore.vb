Imports System.Drawing.Drawing2D

' The core of the equation shape which the other Equation files build on: its construction, the
' tree of fragments (m_colFragments holds every fragment, the top of the tree first; each
' fragment's Children(0) is the one following it on the line), layout, making the shape with a
' click, and its keys and verbs.
Partial Public Class Equation

  Public Sub New()
    m_colFonts = New Dictionary(Of Integer, Font)
  End Sub

  Public Overrides ReadOnly Property Shape As Shapes
    Get
      Return Shapes.Equation
    End Get
  End Property

  Public Overrides ReadOnly Property Allows As AllowedActions
    Get
      Return AllowedActions.TransformMove Or AllowedActions.Typing
    End Get
  End Property

  Public Overrides ReadOnly Property LabelMode As LabelModes
    Get
      Return LabelModes.IntrinsicOnly
    End Get
  End Property

#Region " The tree of fragments "
  ''' <summary>
  ''' The top of the tree (the first fragment of the first line).
  ''' </summary>
  Private ReadOnly Property Root As EquationFragment
    Get
      If m_colFragments Is Nothing OrElse m_colFragments.Count = 0 Then Return Nothing
      Return DirectCast(m_colFragments(0), EquationFragment)
    End Get
  End Property

  ''' <summary>
  ''' The fragment holding the caret.
  ''' </summary>
  Private Shared ReadOnly Property CaretEquationFragment As EquationFragment
    Get
      Return TryCast(Caret.Fragment, EquationFragment)
    End Get
  End Property

  Private Function GetFragment(ByVal intIndex As Integer) As EquationFragment
    If intIndex < 0 OrElse m_colFragments Is Nothing OrElse intIndex >= m_colFragments.Count Then Return Nothing
    Return DirectCast(m_colFragments(intIndex), EquationFragment)
  End Function

  ''' <summary>
  ''' Adds the fragment and everything beneath it to the list.
  ''' </summary>
  Private Sub AddTreeToList(ByVal objFragment As EquationFragment)
    If objFragment Is Nothing Then Return
    If Not m_colFragments.Contains(objFragment) Then AddFragment(objFragment)
    For Each objChild As EquationFragment In objFragment.Children
      AddTreeToList(objChild)
    Next
    ReindexFragments()
  End Sub

  ''' <summary>
  ''' Takes a fragment (and with bolDescendants everything beneath it) out of the list.
  ''' </summary>
  Private Overloads Sub RemoveFragment(ByVal objFragment As EquationFragment, ByVal bolDescendants As Boolean)
    If objFragment Is Nothing Then Return
    m_colFragments.Remove(objFragment)
    If bolDescendants Then
      For Each objChild As EquationFragment In objFragment.Children
        If objChild IsNot Nothing AndAlso objChild.Parent Is objFragment Then RemoveFragment(objChild, True)
      Next
    End If
    ReindexFragments()
  End Sub

  ''' <summary>
  ''' Takes objOld out of the tree, objNew (one of its children) taking its place.
  ''' </summary>
  Private Sub ReplaceFragment(ByVal objOld As EquationFragment, ByVal objNew As EquationFragment)
    Dim objParent As EquationFragment = objOld.Parent
    If objParent IsNot Nothing Then
      objParent.Children(objParent.IndexOf(objOld)) = objNew
    ElseIf m_colFragments.IndexOf(objOld) = 0 Then
      m_colFragments.Remove(objNew)
      m_colFragments.Insert(0, objNew)
    End If
    If objNew IsNot Nothing Then
      objNew.Parent = objParent
      Dim intIndex As Integer = objOld.IndexOf(objNew)
      If intIndex >= 0 Then objOld.Children(intIndex) = Nothing
    End If
    RemoveFragment(objOld, False)
  End Sub

  Partial Private MustInherit Class EquationFragment
    ''' <summary>
    ''' Whether the fragment has no text and no content in its slots (bolIgnoreContinuation: the
    ''' fragment following it on the line, slot 0, is not counted).
    ''' </summary>
    Public ReadOnly Property IsEmpty(ByVal bolIgnoreContinuation As Boolean) As Boolean
      Get
        If Text <> "" Then Return False
        For intIndex As Integer = If(bolIgnoreContinuation, 1, 0) To UBound(Children)
          If Children(intIndex) IsNot Nothing AndAlso Not Children(intIndex).IsEmpty Then Return False
        Next
        Return True
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Puts objNew in the place of objExisting (which then follows it: objNew's continuation).
  ''' </summary>
  Private Sub InsertFragment(ByVal objNew As EquationFragment, ByVal objExisting As EquationFragment)
    Dim objParent As EquationFragment = objExisting.Parent
    If objParent IsNot Nothing Then
      objParent.Children(objParent.IndexOf(objExisting)) = objNew
    ElseIf m_colFragments.IndexOf(objExisting) = 0 Then
      m_colFragments.Remove(objNew)
      m_colFragments.Insert(0, objNew)
    End If
    objNew.Parent = objParent
    If objNew.Children(0) IsNot objExisting Then
      If objNew.Children(0) Is Nothing Then objNew.Children(0) = objExisting
    End If
    objExisting.Parent = objNew
    If Not m_colFragments.Contains(objNew) Then AddFragment(objNew)
    ReindexFragments()
  End Sub

  ''' <summary>
  ''' Inserts a fragment in the line at the caret: after the caret's fragment, splitting its text
  ''' when the caret is within it.
  ''' </summary>
  Private Sub InsertFragmentAtCaret(ByVal objNew As EquationFragment)
    Dim objCaret As EquationFragment = CaretEquationFragment
    If objCaret Is Nothing Then Return
    If Caret.CharacterOffset = 0 AndAlso objCaret.Text.Length > 0 Then
      objNew.Children(0) = Nothing
      InsertFragment(objNew, objCaret)
    Else
      If Caret.CharacterOffset < objCaret.Text.Length AndAlso TypeOf objCaret Is LinearFragment Then
        Dim objTail As New LinearFragment(objCaret, Me, GlyphTypes.Standard) With {.Text = objCaret.Text.Substring(Caret.CharacterOffset), .TextLevel = objCaret.TextLevel}
        objCaret.Text = objCaret.Text.Substring(0, Caret.CharacterOffset)
        objTail.Children(0) = objCaret.Children(0)
        If objTail.Children(0) IsNot Nothing Then objTail.Children(0).Parent = objTail
        objCaret.Children(0) = objTail
        AddFragment(objTail)
      End If
      Dim objFollowing As EquationFragment = objCaret.Children(0)
      objCaret.Children(0) = objNew
      objNew.Parent = objCaret
      If objFollowing IsNot Nothing AndAlso objNew.Children.Length > 0 Then
        objNew.GetLastContinuationFragment.Children(0) = objFollowing
        objFollowing.Parent = objNew.GetLastContinuationFragment
      End If
      If Not m_colFragments.Contains(objNew) Then AddFragment(objNew)
    End If
    ReindexFragments()
  End Sub

  ''' <summary>
  ''' The character of fragment intIndex nearest to X (within the fragment); X is moved to the
  ''' character's position. -1 if the fragment has no characters.
  ''' </summary>
  Private Function FindCharacterWithinFragment(ByVal intIndex As Integer, ByRef X As Single) As Integer
    Dim objFragment As EquationFragment = GetFragment(intIndex)
    If objFragment Is Nothing Then Return -1
    Dim fnt As Font = TextFragmentFont(objFragment)
    Dim gr As Graphics = NetCanvas.MeasurementInstance.Underlying
    Dim intBest As Integer = 0
    Dim sngBest As Single = 0
    For intCharacter As Integer = 0 To objFragment.Text.Length
      Dim sngX As Single = If(intCharacter = 0, 0, gr.MeasureString(objFragment.Text.Substring(0, intCharacter), fnt, 10000, GUIUtilities.StringFormatFindCharacter).Width)
      If intCharacter = 0 OrElse Math.Abs(sngX - X) < Math.Abs(sngBest - X) Then
        intBest = intCharacter
        sngBest = sngX
      End If
    Next
    X = sngBest
    Return intBest
  End Function

  ''' <summary>
  ''' The caret is in an empty fragment between others: the empty fragment goes, and the caret
  ''' moves on in the direction of the delete.
  ''' </summary>
  Private Function RequestDeleteEmpty(ByVal objFragment As EquationFragment, ByVal intDirection As Integer) As VerbResult
    Dim objParent As EquationFragment = objFragment.Parent
    If objParent Is Nothing OrElse objParent.ChildRequired(objParent.IndexOf(objFragment)) Then Return VerbResult.Unchanged
    Dim intIndex As Integer = objParent.IndexOf(objFragment)
    Dim objFollowing As EquationFragment = objFragment.Children(0)
    objParent.Children(intIndex) = objFollowing
    If objFollowing IsNot Nothing Then objFollowing.Parent = objParent
    objFragment.Children(0) = Nothing
    RemoveFragment(objFragment, True)
    FormatText(0)
    If intDirection < 0 Then
      objParent.NavigateIn(Direction.Left, Caret, False)
    ElseIf objFollowing IsNot Nothing Then
      objFollowing.NavigateIn(Direction.Right, Caret, False)
    Else
      objParent.NavigateIn(Direction.Left, Caret, False)
    End If
    FixCaretFragmentIndices()
    CaretRealculateCoordinates(True)
    Return VerbResult.Continuing
  End Function

  ''' <summary>
  ''' Moves the caret a step through the tree.
  ''' </summary>
  Private Overloads Sub CaretNavigate(ByVal eDirection As Direction)
    Dim objFragment As EquationFragment = CaretEquationFragment
    If objFragment Is Nothing Then Return
    CaretInvalidate(Caret)
    objFragment.Navigate(eDirection, Caret, False)
    FixCaretFragmentIndices()
    CaretRealculateCoordinates(True)
  End Sub
#End Region

#Region " Layout "
  ''' <summary>
  ''' Lays out the whole tree from the top, with the top left of the equation at m_ptOrigin.
  ''' </summary>
  Protected Overrides Sub FormatText(Optional ByVal intFromFragment As Integer = 0)
    If m_colFragments Is Nothing OrElse m_colFragments.Count = 0 Then Return
    ReindexFragments()
    Dim objRoot As EquationFragment = Root
    objRoot.Measure(NetCanvas.MeasurementInstance.Underlying)
    objRoot.TotalBounds.Location = m_ptOrigin
    objRoot.Place()
    ReleaseDraw()
    m_rctBounds = RectangleF.Empty
  End Sub

#End Region

#Region " Making and editing "
  ''' <summary>
  ''' A click places the equation there, empty, with the caret in it.
  ''' </summary>
  Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
    m_ptOrigin = objPosition.Snapped
    Vertices = New List(Of PointF) From {m_ptOrigin}
    m_intDefinedVertices = 1
    m_colFragments = New List(Of Fragment)
    AddFragment(New LinearFragment(Nothing, Me, GlyphTypes.Standard))
    FormatText(0)
    Status = StatusValues.Complete
    CaretGain()
    Return VerbResult.Completed
  End Function

  Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
    Return VerbResult.Unchanged
  End Function

  Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
    Return VerbResult.Completed
  End Function

  Public Overrides Function CompleteRetrospective() As VerbResult
    Return VerbResult.Completed
  End Function

  Public Overrides Sub CaretGain()
    If g_shpCaret Is Me Then Return
    CaretDestroy()
    If m_colFragments Is Nothing OrElse m_colFragments.Count = 0 Then
      m_colFragments = New List(Of Fragment)
      AddFragment(New LinearFragment(Nothing, Me, GlyphTypes.Standard))
      FormatText(0)
    End If
    g_shpCaret = Me
    Dim objLast As EquationFragment = Root.GetLastContinuationFragment
    SetCaretLocation(objLast.GetTrailingLocation, True)
    If Not Caret.IsValid OrElse Caret.CharacterOffset > objLast.Text.Length Then SetCaretLocation(New TextLocation(objLast, objLast.Text.Length, Me), True)
  End Sub

  Public Overrides Function IsKeyApplicable(ByVal eKey As Keys) As Boolean
    Select Case eKey And Keys.KeyCode
      Case Keys.Back, Keys.Delete, Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Home, Keys.End
        Return HasCaret
    End Select
    Return False
  End Function

  ''' <summary>
  ''' Keys while the equation has the caret: deleting, moving the caret (with Shift, selecting),
  ''' and typed characters.
  ''' </summary>
  Public Overrides Function CombinedKey(ByVal eKey As Keys, ByVal chCharacter As Char, ByVal objPage As Page, ByVal bolSimulated As Boolean, ByVal pnlView As EditableView) As VerbResult
    If Not HasCaret Then Return VerbResult.Unexpected
    Dim bolShift As Boolean = (eKey And Keys.Shift) <> 0
    Select Case eKey And Keys.KeyCode
      Case Keys.Back : Return EquationTextDelete(-1)
      Case Keys.Delete : Return EquationTextDelete(1)
      Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
        Dim eDirection As Direction
        Select Case eKey And Keys.KeyCode
          Case Keys.Left : eDirection = Direction.Left
          Case Keys.Right : eDirection = Direction.Right
          Case Keys.Up : eDirection = Direction.Up
          Case Else : eDirection = Direction.Down
        End Select
        If bolShift Then
          SelectionNavigate(eDirection)
        Else
          ClearSelection(True)
          CaretNavigate(eDirection)
        End If
        Return VerbResult.Continuing
      Case Keys.Home : Return GoHome()
      Case Keys.End : Return GoEnd()
    End Select
    If chCharacter <> ChrW(0) AndAlso Not Char.IsControl(chCharacter) Then Return TextType(chCharacter.ToString)
    Return VerbResult.Unexpected
  End Function

  Public Overrides Function AllowVerbWhenComplete(ByVal eVerb As frmMain.Verbs) As Boolean
    Return HasCaret AndAlso eVerb >= frmMain.Verbs.EquationRoot AndAlso eVerb < frmMain.Verbs.EquationRoot + 100
  End Function

  ''' <summary>
  ''' The equation verbs insert the structure of that type (a fraction, a root, brackets...) at the
  ''' caret, with the caret in its first slot.
  ''' </summary>
  Public Overrides Function OtherVerb(ByVal objPosition As EditableView.ClickPosition, ByVal eVerb As frmMain.Verbs) As VerbResult
    If Not HasCaret OrElse eVerb < frmMain.Verbs.EquationRoot OrElse eVerb >= frmMain.Verbs.EquationRoot + 100 Then Return VerbResult.Unexpected
    Dim eType As EquationFragment.Types = CType(eVerb, EquationFragment.Types)
    If Not [Enum].IsDefined(GetType(EquationFragment.Types), eType) Then Return VerbResult.Unexpected
    ClearSelection(True)
    Dim objNew As EquationFragment = EquationFragment.Create(eType, CaretEquationFragment, Me, True)
    objNew.TextLevel = CaretEquationFragment.TextLevel
    InsertFragmentAtCaret(objNew)
    FormatText(0)
    objNew.NavigateIn(Direction.Right, Caret, False)
    FixCaretFragmentIndices()
    CaretRealculateCoordinates(True)
    Return VerbResult.Continuing
  End Function
#End Region

  ''' <summary>
  ''' The button image for a matrix action: a grid of the action's rows and columns.
  ''' </summary>
  Public Shared Function GetMatrixSampleImage(ByVal objAction As Config.Action, ByVal intSize As Integer) As Image
    Dim aParts() As String = objAction.TextValue.Split("/"c)
    Dim intRows As Integer = 2, intColumns As Integer = 2
    If aParts.Length >= 2 Then
      Integer.TryParse(aParts(0), intRows)
      Integer.TryParse(aParts(1), intColumns)
    End If
    Dim bmp As New Bitmap(intSize, intSize)
    Using gr As Graphics = Graphics.FromImage(bmp)
      Dim sngCell As Single = (intSize - 8) / Math.Max(1, Math.Max(intRows, intColumns))
      For intRow As Integer = 0 To intRows - 1
        For intColumn As Integer = 0 To intColumns - 1
          gr.DrawRectangle(Pens.Black, 4 + intColumn * sngCell + 1, 4 + intRow * sngCell + 1, sngCell - 2, sngCell - 2)
        Next
      Next
    End Using
    Return bmp
  End Function

End Class
