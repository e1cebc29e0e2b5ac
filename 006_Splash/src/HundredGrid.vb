' Draws a grid of numbered square cells, ten by ten by default, with an optional zero cell left of
' the first row, and lets the user select cells, colour them and type numbers into them. All
' per-cell state lives in m_cells: index 0 is the zero cell, and cells 1 to Maximum run row by row
' from m_ptOrigin. CellBounds maps an index to a rectangle and HitTest maps a point back to an
' index. Clicks and keys go through ClickExisting, CombinedKey and ChangeSelection to move
' m_intSelected, and Choose colours the selected cell. Painting relies on PrepareDraw creating the
' pens and per-digit-count fonts that InternalDraw and ShrinkFont use and ReleaseDraw disposes.
' Save and Load write and read the same field sequence, with version checks around the later
' fields.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Windows.Forms
Imports Splash.Geometry
Imports Splash.w
Imports Splash.Resources
Imports Splash.Misc
Imports Splash.SharedConstants

Public Class HundredGrid : Inherits w

  ''' <summary>
  ''' Per-cell state; the cells are copied by value, so changes must be written back through the
  ''' m_cells array element.
  ''' </summary>
  Private Structure Cell

    Dim Used As Boolean
    Dim Coloured, StartColoured As Boolean
    ''' <summary>
    ''' Displayed value; -1 means blank and is never drawn or spoken, and any other value is
    ''' replaced by SetNumbers.
    ''' </summary>
    Dim Number As Integer
    ''' <summary>
    ''' Only used for drawing when the grid is multicoloured; otherwise every coloured cell uses
    ''' FillStyle.Colour.
    ''' </summary>
    Dim Colour As Color

    ''' <summary>
    ''' A fresh cell is used, uncoloured and numbered with its own index, so cell 23 shows 23.
    ''' </summary>
    Public Sub New(ByVal intIndex As Integer)

      Number = intIndex
      Used = True
      Coloured = False
      StartColoured = False
      Colour = Color.Empty

    End Sub

  End Structure

#Region "Member Variables"

  ''' <summary>
  ''' Holds indexes 0 to Maximum; elements that are never constructed have Used = False until Start,
  ''' Load or ChangeRowsColumns sets them.
  ''' </summary>
  Private m_cells(100) As Cell
  ''' <summary>
  ''' Top-left corner of cell 1; the zero cell sits one cell width to its left.
  ''' </summary>
  Private m_ptOrigin As PointF
  Private m_sngSizeX As Single
  Private m_sngSizeY As Single
  ''' <summary>
  ''' Index of the selected cell, or -1 for none; cleared on copy and load.
  ''' </summary>
  Private m_intSelected As Integer = -1
  Private m_bolDialog As Boolean = False
  Friend FillStyle As FillStyleC
  Private m_intColumns As Integer = 10
  Private m_intRows As Integer = 10
  Public BlackUnused As Boolean = False
  Public DefaultColour As Color = Color.Empty
  Public SelectColour As Color = Color.Red
  Public UserCanColour As Boolean = True
  Public UserCanType As Boolean = True
  ''' <summary>
  ''' When set, a user's click on a cell both selects and colours it, and selecting the same cell
  ''' again is not ignored.
  ''' </summary>
  Public ClickColours As Boolean = False
  ''' <summary>
  ''' Scales only the drawn text; the stored Number is unchanged.
  ''' </summary>
  Public Multiplier As Integer = 1

#End Region

  Public Sub New()

    FillStyle = New FillStyleC

  End Sub

#Region "Properties"

  Public Overrides ReadOnly Property Shape() As Shapes

    Get
      Return Shapes.HundredGrid
    End Get

  End Property

  Public Overrides ReadOnly Property LabelMode() As LabelModes

    Get
      Return LabelModes.NotSupported
    End Get

  End Property

  Public Overrides ReadOnly Property Allows() As AllowedActions

    Get
      Return AllowedActions.TransformMove Or AllowedActions.TransformScale Or _
             AllowedActions.Typing
    End Get

  End Property

  Public Overrides Function AllowVerbWhenComplete(ByVal eVerb As frmMain.Verbs) As Boolean

    Return True

  End Function

  Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes

    Return SnapModes.Off

  End Function

  Public Overrides Function StyleObjectForParameter(ByVal eParameter As Parameters, Optional ByVal bolApplyingDefault As Boolean = False) As StyleBase

    Select Case eParameter

      Case Parameters.FirstStyle

        ' When AM.User equals Users.User, the fill style is offered only for multicoloured grids,
        ' where it picks the next cell colour.
        If AM.User = Users.User And Not m_bolMulticoloured Then Return Nothing
        Return FillStyle

      Case Else
        Return MyBase.StyleObjectForParameter(eParameter, bolApplyingDefault)

    End Select

  End Function

  ''' <summary>
  ''' Light green is the initial fill colour for coloured cells.
  ''' </summary>
  Public Overrides Function DefaultStylesApplied() As Boolean

    FillStyle.Colour = Color.LightGreen
    Return True

  End Function

  Public Overrides Sub NotifyStyleChanged(ByVal eParameter As Parameters, _
                                          ByVal intOldValue As Integer, ByVal intNewValue As Integer)

    MyBase.NotifyStyleChanged(eParameter, intOldValue, intNewValue)

    ' Index 0 is excluded by the "> 0" test, so the zero cell is not recoloured here; only the
    ' selected cell's own colour changes, and only its rectangle is repainted.
    If eParameter = Parameters.FirstStyle AndAlso m_bolMulticoloured AndAlso _
      m_intSelected > 0 AndAlso m_cells(m_intSelected).Coloured Then

      m_cells(m_intSelected).Colour = FillStyle.Colour
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, _
                                  CellBounds(m_intSelected))

    End If

  End Sub

  Public Overrides Property Protect() As w.ProtectOptions

    Get
      Return MyBase.Protect
    End Get

    Set(Value As w.ProtectOptions)

      MyBase.Protect = Value
      ' The base setter may set PointerColourShape, but this shape always clears it.
      m_eProtect = m_eProtect And Not ProtectOptions.PointerColourShape

    End Set

  End Property

  Public Overrides ReadOnly Property Flags() As w.GeneralFlags

    Get
      Return GeneralFlags.AlwaysResetToolAfterCreation Or _
             GeneralFlags.NoCutComplexMessage
    End Get

  End Property

#End Region

#Region "Splash Positions"

  ''' <summary>
  ''' Builds the whole grid from one click: cell size is the paper's unit step and the origin snaps
  ''' down to a multiple of it, e.g. step 10 and a click at (37, 12) give origin (30, 10).
  ''' </summary>
  Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult

    m_sngSizeX = objPosition.Page.Paper.UnitStep
    m_sngSizeY = m_sngSizeX
    m_ptOrigin = New PointF(Floor(objPosition.Exact.X / m_sngSizeX) * m_sngSizeX, _
                            Floor(objPosition.Exact.Y / m_sngSizeY) * m_sngSizeY)

    ' Cells up to the current Maximum are reset, so any earlier numbering or colouring is
    ' discarded.
    For intLoop As Integer = 0 To Maximum
      m_cells(intLoop) = New Cell(intLoop)
    Next

    ' Keyboard creation selects cell 1 so arrow keys work at once; pointer creation leaves nothing
    ' selected.
    If objPosition.Source = EditableView.ClickPosition.Sources.Keyboard Then m_intSelected = 1
    Return VerbResult.Completed

  End Function

  ''' <summary>
  ''' Colours or uncolours the selected cell; returns Unexpected when nothing is selected.
  ''' </summary>
  Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult

    If Not UserCanColour AndAlso AM.User = Users.User Then Return VerbResult.Unchanged

    If m_intSelected >= 0 Then

      With m_cells(m_intSelected)

        If m_bolMulticoloured Then

          ' In multicoloured mode a cell already coloured differently is recoloured, not cleared;
          ' only a second choose with the same colour clears it.
          If Not (.Coloured AndAlso .Colour.Equals(FillStyle.Colour)) Then

            .Coloured = True
            .Colour = FillStyle.Colour

          Else

            .Coloured = False

          End If

        Else

          .Coloured = Not .Coloured

        End If

      End With

      Return VerbResult.Continuing

    Else

      Return VerbResult.Unexpected

    End If

  End Function

  Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult

    Return Choose(objPosition)

  End Function

  ''' <summary>
  ''' With pointer use enabled, a pointer cancel selects the cell under the pointer and then colours
  ''' it, unless ClickExisting has already done the colouring for the user.
  ''' </summary>
  Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult

    If AM.CurrentConfig.Pointer_User AndAlso objPosition.Source = EditableView.ClickPosition.Sources.Pointer Then

      Dim eResult As VerbResult = ClickExisting(objPosition)
      If ClickColours And AM.User = Users.User Then Return eResult
      Return Choose(objPosition)

    Else

      Return VerbResult.Custom

    End If

  End Function

  Public Overrides Function CompleteRetrospective() As VerbResult

    Return VerbResult.Completed

  End Function

  Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult

    Return VerbResult.Unexpected

  End Function

  ''' <summary>
  ''' Arrow keys move the selection; space colours; digits and backspace edit the selected cell's
  ''' number; other keys go to the base class.
  ''' </summary>
  Public Overrides Function CombinedKey(ByVal eKey As Keys, ByVal ch As Char, _
                                        ByVal objPage As Page, ByVal bolSimulated As Boolean, _
                                        ByVal objFromView As EditableView) As VerbResult

    If m_intSelected < 0 Then

      Return VerbResult.Unexpected

    Else

      Select Case eKey

        Case Keys.Left

          ' Left stops at Minimum, so it reaches cell 0 only when ShowZero is on, and it wraps to
          ' the end of the previous row.
          If m_intSelected > Minimum Then ChangeSelection(m_intSelected - 1)
          Return VerbResult.Unchanged

        Case Keys.Right

          If m_intSelected <> Maximum Then ChangeSelection(m_intSelected + 1)
          Return VerbResult.Unchanged

        Case Keys.Up

          ' Cells in the first row (index up to m_intColumns) and the zero cell cannot move up.
          If m_intSelected > m_intColumns Then ChangeSelection(m_intSelected - m_intColumns)
          Return VerbResult.Unchanged

        Case Keys.Down

          ' In a 10 by 10 grid, 90 moves down to 100 but 91 stays, since 91 > 100 - 10; the zero
          ' cell never moves down.
          If m_intSelected <= Maximum - m_intColumns AndAlso m_intSelected <> 0 Then _
             ChangeSelection(m_intSelected + m_intColumns)
          Return VerbResult.Unchanged

      End Select

      Select Case ch

        Case " "c

          Return Choose(Nothing)

        Case "0"c To "9"c

          If Not UserCanType AndAlso AM.User = Users.User Then

            Return VerbResult.Unexpected

          ElseIf m_intSelected >= 0 Then

            ' A blank (-1) or zero value is replaced by the digit; other values gain the digit on
            ' the right only if the result stays within MaxUserValue, so 12 then 3 is refused in a
            ' 10 by 10 grid (123 > 100).
            If m_cells(m_intSelected).Number <= 0 Then

              m_cells(m_intSelected).Number = Val(ch)

            ElseIf m_cells(m_intSelected).Number * 10 + Val(ch) <= MaxUserValue Then

              m_cells(m_intSelected).Number = _
                m_cells(m_intSelected).Number * 10 + Val(ch)

            End If

            Return VerbResult.Continuing

          End If

        Case ControlChars.Back

          If Not UserCanType AndAlso AM.User = Users.User Then

            Return VerbResult.Unexpected

          ElseIf m_intSelected >= 0 Then

            ' Backspace drops the last digit from values above 10; any value from 0 to 10 becomes
            ' blank.
            If m_cells(m_intSelected).Number > 10 Then

              m_cells(m_intSelected).Number = m_cells(m_intSelected).Number \ 10

            ElseIf m_cells(m_intSelected).Number >= 0 Then

              m_cells(m_intSelected).Number = -1

            End If

            Return VerbResult.Continuing

          End If

      End Select

      Return MyBase.CombinedKey(eKey, ch, objPage, bolSimulated, objFromView)

    End If

  End Function

  ''' <summary>
  ''' Ignores unused cells and the zero cell when it is hidden or cell 1 is unused; -1 passes both
  ''' tests, so ChangeSelection(-1) clears the selection.
  ''' </summary>
  Private Sub ChangeSelection(ByVal intNew As Integer)

    If intNew >= 1 AndAlso Not m_cells(intNew).Used OrElse _
       intNew = 0 AndAlso (Not m_cells(1).Used OrElse Not ShowZero) Then

      Return

    End If

    ' Both the old and new cells are repainted including the selection border, so the outline
    ' moves without leaving traces.
    If m_intSelected >= Minimum Then Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, _
                                      CellBoundsIncludingSelectionBorder(m_intSelected))
    m_intSelected = intNew
    If m_intSelected >= Minimum Then Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, _
                                      CellBoundsIncludingSelectionBorder(m_intSelected))
    SpeakNumber()

  End Sub

  ''' <summary>
  ''' A hit on the already selected cell is ignored unless ClickColours is set, in which case the
  ''' user colours it again.
  ''' </summary>
  Public Overrides Function ClickExisting(ByVal objPosition As EditableView.ClickPosition) As VerbResult

    Dim intIndex As Integer = HitTest(objPosition.Exact)

    If intIndex >= 0 AndAlso (intIndex <> m_intSelected OrElse ClickColours) Then

      If m_cells(intIndex).Used Then

        ChangeSelection(intIndex)
        If ClickColours And AM.User = Users.User Then Choose(objPosition)
        Return VerbResult.Continuing

      Else

        Return VerbResult.Unchanged

      End If

    Else

      Return VerbResult.Unchanged

    End If

  End Function

  Public Overrides Function DoubleClickText() As String

    If AM.User = Users.User Then

      Return ""

    Else

      Return Strings.Item("HundredGrid_Title", False)

    End If

  End Function

  ''' <summary>
  ''' Double click opens the grid dialog for everyone except when AM.User equals Users.User.
  ''' </summary>
  Public Overrides Sub DoDoubleClick(ByVal objView As EditableView, ByVal eSource As EditableView.ClickPosition.Sources)

    If AM.User = Users.User Then Return

    ' The selection is cleared first so no selected cell is carried into the dialog.
    ChangeSelection(-1)
    Dim rctOld As RectangleF = FullBounds()
    ' The old area is widened slightly to cover the drawn outline, so it is fully erased if the
    ' grid shrinks.
    rctOld.Inflate(1.1, 1.1)

    If frmHundredGrid.Display(Me, objView) = DialogResult.OK Then

      m_rctBounds = CalculateBounds()
      Dim rctNew As RectangleF = FullBounds()
      rctNew.Inflate(1.1, 1.1)
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded Or _
                                  IShapeParent.ChangeAffects.Bounds Or _
                                  IShapeParent.ChangeAffects.GrabSpots, rctNew)
      ' The old area is repainted separately because the new bounds may not cover it.
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, _
                                  rctOld)

    End If

  End Sub

  ''' <summary>
  ''' Index of the last cell; the array always has one extra element for the zero cell.
  ''' </summary>
  Public ReadOnly Property Maximum() As Integer

    Get
      Return m_intColumns * m_intRows
    End Get

  End Property

  Public ReadOnly Property Minimum As Integer

    Get
      If ShowZero Then Return 0 Else Return 1
    End Get

  End Property

#End Region

#Region "General Public Methods"

  Public Sub ChangeRowsColumns(ByVal intColumns As Integer, ByVal intRows As Integer)

    ' Set up the size and new array.

    ReDim Preserve m_cells(intColumns * intRows)

    ' If the new maximum is bigger, assign any new cells.

    If intColumns * intRows > Maximum Then

      ' The comparison above runs before the column and row fields change, so Maximum is still the
      ' old count; e.g. growing 10 by 10 to 12 by 10 creates cells 101 to 120.
      For intLoop As Integer = Maximum + 1 To intColumns * intRows
        m_cells(intLoop) = New Cell(intLoop)
      Next

    End If

    ' Update the limits.

    m_intColumns = intColumns
    ' The new fields must be set before SetNumbers and FullBounds, which read them.
    m_intRows = intRows

    ' Set up the numbers, and update the rest.

    SetNumbers()
    ' FullBounds ignores unused cells, unlike CalculateBounds.
    m_rctBounds = FullBounds()

  End Sub

  ''' <summary>
  ''' Renumbers cells 1 onwards; cell 0 keeps its number.
  ''' </summary>
  Private Sub SetNumbers()

    ' Update the numbers in the cells after a change in the limits.

    For intLoop As Integer = 1 To UBound(m_cells)

      ' Blank cells stay blank.
      If m_cells(intLoop).Number = -1 Then Continue For

      If Not m_bolMultiplication Then

        m_cells(intLoop).Number = intLoop

      Else

        ' Multiplication table value of column times row: in 10 columns, cell 23 is column 3, row
        ' 3, so it shows 9.
        m_cells(intLoop).Number = (1 + (intLoop - 1) Mod m_intColumns) * (1 + (intLoop - 1) \ m_intColumns)

      End If

    Next

  End Sub

  Public ReadOnly Property Columns As Integer
    Get
      Return m_intColumns
    End Get
  End Property

  Public ReadOnly Property Rows As Integer
    Get
      Return m_intRows
    End Get
  End Property

  ''' <summary>
  ''' Largest number a user may type: the cell count, but at least 100, so a 5 by 5 grid still
  ''' accepts 100.
  ''' </summary>
  Private ReadOnly Property MaxUserValue() As Integer

    Get
      Return Max(Maximum, 100)
    End Get

  End Property

  ''' <summary>
  ''' Read from the current configuration each time, so changing the setting moves the grid's left
  ''' edge and bounds.
  ''' </summary>
  Public Shared ReadOnly Property ShowZero() As Boolean

    Get
      If AM.CurrentConfig Is Nothing Then Return False
      Return AM.CurrentConfig.ReadBoolean("HundredGrid_Zero", False)
    End Get

  End Property

  ''' <summary>
  ''' Speaks the selected number when speech is enabled in the configuration; blank cells are
  ''' silent.
  ''' </summary>
  Private Sub SpeakNumber()

    If m_intSelected < 0 OrElse Not AM.CurrentConfig.ReadBoolean("Use_Speech", False) Then Return

    Dim intNumber As Integer = m_cells(m_intSelected).Number
    If intNumber >= 0 Then AM.Speech.Speak(intNumber.ToString)

  End Sub


#End Region

#Region "Dialogue Window Use"

  ''' <summary>
  ''' Fits the grid into a dialog panel, allowing one extra column for the zero cell: a 330 by 200
  ''' panel with 10 by 10 cells gives min(30, 20) = 20, times the DPI factor.
  ''' </summary>
  Public Sub SetDialogCoords(ByVal szControl As Size)

    ' Obtain a grid that fits the panel defined by size szControl.

    Dim sngScaleX As Single = szControl.Width / (m_intColumns + 1)
    Dim sngScaleY As Single = szControl.Height / m_intRows

    m_sngSizeX = Min(sngScaleX, sngScaleY) * GUIUtilities.SystemDPIRelative
    m_sngSizeY = m_sngSizeX
    ' The origin is placed so the bottom row ends at y = 0.
    m_ptOrigin = New PointF(0, -m_sngSizeX * m_intRows)
    m_bolDialog = True
    m_rctBounds = CalculateBounds()

  End Sub

  ''' <summary>
  ''' Sets a cell from the dialog; StartColoured records the baseline that RemoveUserHighlighting
  ''' restores.
  ''' </summary>
  Public Sub SetCellState(ByVal intIndex As Integer, ByVal bolUsed As Boolean, ByVal bolColoured As Boolean, ByVal bolHasNumber As Boolean)

    m_cells(intIndex).Coloured = bolColoured
    m_cells(intIndex).StartColoured = bolColoured
    m_cells(intIndex).Used = bolUsed
    ' A cell with a number gets its own index; SetNumbers can later change it, but a blank stays
    ' -1.
    m_cells(intIndex).Number = If(bolHasNumber, intIndex, -1)
    ' Cell 0 is always used exactly when cell 1 is used.
    If intIndex = 1 Then m_cells(0).Used = m_cells(1).Used
    ' Bounds are emptied because a change in Used can change what CalculateBounds returns.
    m_rctBounds = RectangleF.Empty

  End Sub

  Public Property Multiplication As Boolean
    Get
      Return m_bolMultiplication
    End Get
    Set(value As Boolean)
      m_bolMultiplication = value
      SetNumbers()
    End Set
  End Property

  ''' <summary>
  ''' Switching the mode on gives each coloured cell without its own colour the current fill colour,
  ''' so its look does not change.
  ''' </summary>
  Public Property Multicoloured As Boolean
    Get
      Return m_bolMulticoloured
    End Get

    Set(Value As Boolean)

      If m_bolMulticoloured = Value Then Return
      m_bolMulticoloured = Value

      If Value Then

        For intIndex As Integer = 0 To Maximum
          If m_cells(intIndex).Coloured AndAlso m_cells(intIndex).Colour.IsEmpty Then m_cells(intIndex).Colour = FillStyle.Colour
        Next

      End If

    End Set
  End Property

  ''' <summary>
  ''' Blanks every shown cell so the grid is for colouring only.
  ''' </summary>
  Public Sub SetForColouration()

    For intLoop As Integer = Minimum To Maximum
      m_cells(intLoop).Number = -1
    Next

  End Sub

  ''' <summary>
  ''' Number is set to 1, not -1, so SetNumbers does not skip the cell and then gives it its real
  ''' value.
  ''' </summary>
  Public Sub ResetCells()

    ' Set all cells to being uncoloured.

    For intLoop As Integer = Minimum To Maximum
      m_cells(intLoop).Used = True
      m_cells(intLoop).Coloured = False
      m_cells(intLoop).Number = 1
    Next
    SetNumbers()

  End Sub

  ''' <summary>
  ''' Restores each cell's Coloured flag to StartColoured and repaints once only if something
  ''' changed.
  ''' </summary>
  Public Sub RemoveUserHighlighting()

    ' Remove any colouration done by the user.

    Dim bolChange As Boolean = False

    For intLoop As Integer = 0 To Maximum

      If m_cells(intLoop).Coloured <> m_cells(intLoop).StartColoured Then

        m_cells(intLoop).Coloured = m_cells(intLoop).StartColoured
        bolChange = True

      End If

    Next

    If bolChange Then Parent.NotifyIndirectChange(Me, _
      IShapeParent.ChangeAffects.RepaintNeeded)

  End Sub

#End Region

#Region "Paint"

  Private m_bolMulticoloured As Boolean
  Private m_bolMultiplication As Boolean
  ''' <summary>
  ''' Width of the selected-cell outline; CellBoundsIncludingSelectionBorder inflates by the same
  ''' amount.
  ''' </summary>
  Private Const SELECTIONBORDERWIDTH As Single = 1.8000001F
  ''' <summary>
  ''' Used as the grid pen width and as the lowest drawing scale at which numbers are drawn.
  ''' </summary>
  Private Const TEXTSCALEMINIMUM As Single = 0.2F
  Private m_sngFontSize As Single
  ''' <summary>
  ''' Font for each digit count: index 0 is empty, indexes 1 and 2 share the base font, and
  ''' ShrinkFont adds smaller fonts for longer numbers.
  ''' </summary>
  Private m_colFonts As New List(Of Font)

  Protected Overrides Sub PrepareDraw(ByVal objResources As w.DrawResources)

    MyBase.PrepareDraw(objResources)

    ' Grid lines share the edge transparency, so a faded grid is drawn faded.
    objResources.MainPen = objResources.Graphics.CreateStroke( _
      Color.FromArgb(objResources.EdgeAlpha, Color.Black), TEXTSCALEMINIMUM)

    ' The selection outline, fonts and fill brushes are made only at full opacity; otherwise
    ' InternalDraw draws lines only.
    If objResources.EdgeAlpha = 255 Then

      If CType(Parent, Page).IsShapeSelected(Me) AndAlso m_intSelected >= 0 Then

        objResources.TextBoundsPen = objResources.Graphics.CreateStroke( _
          SelectColour, SELECTIONBORDERWIDTH)
        objResources.TextBoundsPen.LineJoin = LineJoin.Round

      End If

      If objResources.Scale >= TEXTSCALEMINIMUM Then

        Dim sngSize As Single = Min(m_sngSizeX, m_sngSizeY)
        m_sngFontSize = sngSize / 2
        ' The font size is half the cell, corrected for DPI: a 20-unit cell at 144 DPI gives 10 /
        ' 1.5, about 6.7.
        m_sngFontSize /= objResources.Graphics.DpiX / 96

        Dim objFont As New Font(FontFamily.GenericSansSerif, m_sngFontSize, _
                                FontStyle.Regular)

        m_colFonts.Add(Nothing)
        m_colFonts.Add(objFont)
        m_colFonts.Add(objFont)

      End If

      ' The brush for uncoloured cells is created only when DefaultColour is not fully
      ' transparent, so uncoloured cells are otherwise left unfilled.
      If DefaultColour.A > 0 Then objResources.MainBrush = objResources.Graphics.CreateFill(DefaultColour)
      ' Single colour mode shares one brush; multicoloured mode creates a fill per cell in
      ' InternalDraw.
      If Not m_bolMulticoloured Then objResources.CustomBrush = _
         objResources.Graphics.CreateFill(FillStyle.Colour)

    End If

  End Sub

  Private Function CellEffectiveColour(ByVal intIndex As Integer) As Color

    If m_bolMulticoloured Then Return m_cells(intIndex).Colour Else Return FillStyle.Colour

  End Function

  ''' <summary>
  ''' Adds fonts until m_colFonts(intDigits) exists, each checked by measuring a string of nines of
  ''' that length against one cell.
  ''' </summary>
  Private Sub ShrinkFont(ByVal objResources As w.DrawResources, ByVal intDigits As Integer)

    ' Each step reduces the size by an eighth of the base font size, e.g. 1.25 for a base size of
    ' 10.
    Dim sngSizeDecrement As Single = m_colFonts(1).Size / 8
    Dim objFont As Font
    Dim szDraw As SizeF

    Do While m_colFonts.Count - 1 < intDigits

      Dim strDigits As New String("9"c, intDigits)

      objFont = m_colFonts(m_colFonts.Count - 1)
      szDraw = objResources.Graphics.MeasureString(strDigits, objFont, 1000, Nothing)

      Do While szDraw.Width > m_sngSizeX Or szDraw.Height > m_sngSizeY

        ' Trial fonts that turned out too big are disposed, but never the list's last font, which
        ' is still in use.
        If objFont IsNot m_colFonts(m_colFonts.Count - 1) Then objFont.Dispose()
        ' m_sngFontSize persists between digit counts, so fonts for longer numbers never grow.
        m_sngFontSize -= sngSizeDecrement
        objFont = New Font(FontFamily.GenericSansSerif, m_sngFontSize, FontStyle.Regular)
        szDraw = objResources.Graphics.MeasureString(strDigits, objFont, 1000, Nothing)

      Loop

      m_colFonts.Add(objFont)

    Loop

  End Sub

  Protected Overrides Sub PrepareHighlight(ByVal objResources As w.DrawResources)

    MyBase.PrepareHighlight(objResources)
    objResources.CustomPen = objResources.Graphics.CreateStroke(CurrentHighlightColour, 1.3000001F)

  End Sub

  Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As w.DrawResources)

    ' We always draw the grid lines, even transparent, if we can.

    If objResources.MainPen IsNot Nothing Or m_colFonts.Count > 0 Then

      ' The first rectangle is the zero cell; it moves one column right when the zero cell is
      ' hidden, so cell 1 always starts at the origin.
      Dim rctCell As New RectangleF(m_ptOrigin.X - m_sngSizeX, m_ptOrigin.Y, m_sngSizeX, m_sngSizeY)
      If Not ShowZero Then rctCell.X += m_sngSizeX
      Dim fillText As Fill

      ' Number text uses a configured colour when text colour change is on; otherwise black.
      If AM.CurrentConfig.ReadBoolean("VI_ChangeText", False) Then

        fillText = gr.CreateFill(Color.FromArgb(AM.CurrentConfig.ReadInteger("VI_TextColour", Config.VI_Text_Default)))

      Else

        fillText = gr.CreateFill(Color.Black)

      End If

      For intIndex As Integer = Minimum To Maximum

        Dim brs As Fill = Nothing
        Dim clrCell As Color

        If m_cells(intIndex).Used Then

          clrCell = CellEffectiveColour(intIndex)

          If m_cells(intIndex).Coloured Then

            ' Coloured cells are filled only at full opacity; otherwise they get only their
            ' outline.
            If objResources.EdgeAlpha = 255 Then If m_bolMulticoloured Then brs = gr.CreateFill(clrCell) Else brs = objResources.CustomBrush

          Else

            ' Uncoloured cells use MainBrush, which may be Nothing, leaving only the outline.
            brs = objResources.MainBrush

          End If

          If brs IsNot Nothing Or objResources.MainPen IsNot Nothing Then gr.Rectangle(rctCell, objResources.MainPen, brs)

          ' Numbers are skipped in highlight passes, when fonts were not made, and for
          ' non-positive values except in the zero cell.
          If Not objResources.Highlight AndAlso m_colFonts.Count > 0 AndAlso _
             (intIndex = 0 OrElse m_cells(intIndex).Number > 0) Then

            ' The Multiplier applies only here, so the typed and saved value stays unscaled.
            Dim intNumber As Integer = m_cells(intIndex).Number * Multiplier

            Dim strNumber As String = intNumber.ToString

            ' Grows the font list when this digit count has no font yet.
            If strNumber.Length >= m_colFonts.Count Then ShrinkFont(objResources, strNumber.Length)
            If m_cells(intIndex).Number >= 0 Then

              ' White text is used on coloured cells when DefaultTextColourOn for the cell colour
              ' has a blue component of 255.
              If m_cells(intIndex).Coloured AndAlso _
                 TextStyleC.DefaultTextColourOn(clrCell).B = 255 Then

                gr.DrawString(strNumber, m_colFonts(strNumber.Length), _
                              gr.WhiteBrush, rctCell, GUIUtilities.StringFormatCentreRight)

              Else

                gr.DrawString(strNumber, m_colFonts(strNumber.Length), _
                              fillText, rctCell, GUIUtilities.StringFormatCentreRight)

              End If

            End If

          End If

        ElseIf BlackUnused AndAlso Bounds.ContainsApprox(rctCell) Then

          ' Unused cells are blacked out only when BlackUnused is set and the cell lies within the
          ' current bounds.
          gr.Rectangle(rctCell, Nothing, gr.BlackBrush)

        End If

        rctCell.X += m_sngSizeX

        ' After each multiple of the column count the rectangle wraps to the first column of the
        ' next row; the zero cell never triggers a wrap.
        If intIndex > 0 And intIndex Mod m_intColumns = 0 Then

          rctCell.X -= m_sngSizeX * m_intColumns
          rctCell.Y += m_sngSizeY

        End If

      Next

      fillText.Dispose()

    End If

    ' TextBoundsPen exists only when the shape is selected and a cell was selected in PrepareDraw.
    If objResources.TextBoundsPen IsNot Nothing AndAlso m_intSelected >= 0 Then

      gr.Rectangle(CellBounds(m_intSelected), objResources.TextBoundsPen, Nothing)

    End If

    ' Highlight the shape's bounds if required.

    If objResources.CustomPen IsNot Nothing Then

      ' When the zero cell shows, the outline leaves out the zero column by starting at the origin
      ' and dropping one cell width.
      If ShowZero AndAlso m_cells(1).Used Then

        EnsureBounds()
        gr.Rectangle(New RectangleF(m_ptOrigin.X, m_rctBounds.Y, m_rctBounds.Width - m_sngSizeX, m_rctBounds.Height), objResources.CustomPen, Nothing)

      Else

        gr.Rectangle(Bounds, objResources.CustomPen, Nothing)

      End If

    End If

  End Sub

  Protected Overrides Sub ReleaseDraw()

    ' Release our fonts.

    MyBase.ReleaseDraw()

    ' Index 1 is skipped because it holds the same font object as index 2; clearing the list makes
    ' the next PrepareDraw build fresh fonts.
    For intLoop As Integer = 2 To m_colFonts.Count - 1
      m_colFonts(intLoop).Dispose()
    Next
    m_colFonts.Clear()

  End Sub

#End Region

#Region "Data handling"

  ''' <summary>
  ''' Copies position and size unless the depth is Custom, and the layout, cells and styles only for
  ''' depths above Custom.
  ''' </summary>
  Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)

    MyBase.CopyFrom(objOther, eDepth, mapID)

    With CType(objOther, HundredGrid)

      If eDepth <> CopyDepth.Custom Then

        m_ptOrigin = .m_ptOrigin
        m_sngSizeX = .m_sngSizeX
        m_sngSizeY = .m_sngSizeY

      End If

      If eDepth > CopyDepth.Custom Then

        m_intColumns = .m_intColumns
        m_intRows = .m_intRows
        ' Resizes the array before copying so every index up to the copied Maximum exists.
        If Maximum <> UBound(m_cells) Then ReDim Preserve m_cells(Maximum)

        For intIndex As Integer = 0 To Maximum
          ' Cell is a structure, so each assignment copies values and the two grids share no cell
          ' state.
          m_cells(intIndex) = .m_cells(intIndex)
        Next

        FillStyle.CopyFrom(.FillStyle)
        DefaultColour = .DefaultColour
        BlackUnused = .BlackUnused
        UserCanColour = .UserCanColour
        UserCanType = .UserCanType
        ClickColours = .ClickColours
        Multiplier = .Multiplier
        m_rctBounds = .m_rctBounds
        SelectColour = .SelectColour
        m_bolMulticoloured = .m_bolMulticoloured
        m_bolMultiplication = .m_bolMultiplication

      Else

        ' If we are not copying the size, then we calculate the bounds
        ' in the non-dialog Splash way.

        m_rctBounds = CalculateBounds()

      End If

    End With

    ' A copy never has a selection.
    m_intSelected = -1

  End Sub

  ''' <summary>
  ''' Reads the fields in the same order Save writes them; later fields are read only for newer file
  ''' versions.
  ''' </summary>
  Public Overrides Sub Load(ByVal reader As DataReader)

    MyBase.Load(reader)

    With reader

      m_ptOrigin = .ReadPointF
      m_sngSizeX = .ReadSingle
      m_sngSizeY = .ReadSingle
      m_intColumns = .ReadInt32
      m_intRows = .ReadInt32
      ' Rejects non-positive dimensions, and products that would overflow, before allocating the
      ' array; the product is taken as a Long so the test itself cannot overflow.
      If m_intColumns < 1 OrElse m_intRows < 1 OrElse _
         CLng(m_intColumns) * m_intRows >= Integer.MaxValue Then
        Throw New Global.System.IO.InvalidDataException()
      End If
      ' Allocation clears any old cells.
      ReDim m_cells(Maximum)

      BlackUnused = .ReadBoolean
      UserCanColour = .ReadBoolean
      UserCanType = .ReadBoolean
      DefaultColour = .ReadColour
      Multiplier = .ReadInt32

      For intIndex As Integer = 0 To Maximum

        m_cells(intIndex).Number = .ReadInt32
        m_cells(intIndex).Coloured = .ReadBoolean
        m_cells(intIndex).StartColoured = .ReadBoolean
        m_cells(intIndex).Used = .ReadBoolean
        ' Per-cell colours exist only from version 87; older files leave Color.Empty.
        If .Version >= 87 Then m_cells(intIndex).Colour = .ReadColour

      Next

      ' Reapplies the rule that the zero cell is used exactly when cell 1 is.
      m_cells(0).Used = m_cells(1).Used
      FillStyle = FillStyleC.Read(reader)
      SelectColour = .ReadColour
      If .Version >= 87 Then m_bolMulticoloured = .ReadBoolean : m_bolMultiplication = .ReadBoolean
      If .Version >= 95 Then ClickColours = .ReadBoolean

      m_intSelected = -1
      ' Clears SizeNoMove on the protection options after loading.
      m_eProtect = m_eProtect And Not ProtectOptions.SizeNoMove

    End With

  End Sub

  ''' <summary>
  ''' Every field written here must be read back in the same order by Load.
  ''' </summary>
  Public Overrides Sub Save(ByVal writer As DataWriter)

    MyBase.Save(writer)

    With writer

      .Write(m_ptOrigin)
      .Write(m_sngSizeX)
      .Write(m_sngSizeY)
      .Write(m_intColumns)
      .Write(m_intRows)
      .Write(BlackUnused)
      .Write(UserCanColour)
      .Write(UserCanType)
      .Write(DefaultColour)
      .Write(Multiplier)

      For intLoop As Integer = 0 To Maximum
        .Write(m_cells(intLoop).Number)
        .Write(m_cells(intLoop).Coloured)
        .Write(m_cells(intLoop).StartColoured)
        .Write(m_cells(intLoop).Used)
        If .Version >= 87 Then .Write(m_cells(intLoop).Colour)
      Next

      FillStyle.Write(writer)
      .Write(SelectColour)
      If .Version >= 87 Then .Write(m_bolMulticoloured) : .Write(m_bolMultiplication)
      If .Version >= 95 Then .Write(ClickColours)

    End With

  End Sub


#End Region

#Region "Geometry"

  ''' <summary>
  ''' When the first and last cells are used the full rectangle is returned; otherwise the bounds
  ''' are built up from each used cell's rectangle.
  ''' </summary>
  Protected Overrides Function CalculateBounds() As RectangleF

    ' Take into account the possibility that some of the cells may be turned off.

    If m_cells(1).Used AndAlso m_cells(Maximum).Used Then

      Return FullBounds()

    Else

      Dim rctBounds As RectangleF = RectangleF.Empty

      For intIndex As Integer = Minimum To Maximum

        If m_cells(intIndex).Used Then Extend(rctBounds, CellBounds(intIndex))

      Next

      Return rctBounds

    End If

  End Function

  Public Overrides Sub NotifyEnvironmentChanged(ByVal eChange As EnvironmentChanges)

    ' A settings change can switch ShowZero, which moves the left edge, so bounds are
    ' recalculated.
    If eChange And EnvironmentChanges.Settings Then m_rctBounds = CalculateBounds()
    MyBase.NotifyEnvironmentChanged(eChange)

  End Sub

  Private Function FullBounds() As RectangleF

    If ShowZero Then

      ' With the zero cell the rectangle starts one column left and is one column wider: origin
      ' (30, 10), size 5 and 10 by 10 give (25, 10, 55, 50).
      Return New RectangleF(m_ptOrigin.X - m_sngSizeX, m_ptOrigin.Y, m_sngSizeX * (m_intColumns + 1), m_sngSizeY * m_intRows)

    Else

      Return New RectangleF(m_ptOrigin.X, m_ptOrigin.Y, m_sngSizeX * m_intColumns, m_sngSizeY * m_intRows)

    End If

  End Function

  ''' <summary>
  ''' Cell 0 sits left of cell 1; other cells go row by row.
  ''' </summary>
  Friend Function CellBounds(ByVal intIndex As Integer) As RectangleF

    Dim sngX, sngY As Single

    If intIndex = 0 Then

      sngX = m_ptOrigin.X - m_sngSizeX
      sngY = m_ptOrigin.Y
      Return New RectangleF(sngX, sngY, m_sngSizeX, m_sngSizeY)

    Else

      ' Indexes become zero based: in 10 columns, cell 23 becomes 22, giving column 2 and row 2
      ' from the origin.
      intIndex -= 1
      sngX = m_ptOrigin.X + (intIndex Mod m_intColumns) * m_sngSizeX
      sngY = m_ptOrigin.Y + (intIndex \ m_intColumns) * m_sngSizeY
      Return New RectangleF(sngX, sngY, m_sngSizeX, m_sngSizeY)

    End If

  End Function

  Private Function CellBoundsIncludingSelectionBorder(ByVal intIndex As Integer) As RectangleF

    Dim rctCell As RectangleF = CellBounds(intIndex)
    ' Wider by the border width on both sides so repainting erases the whole selection outline.
    If Not rctCell.IsEmpty Then rctCell.Inflate(SELECTIONBORDERWIDTH, 2.1000001F)

    Return rctCell

  End Function

  Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, _
                                            ByVal bolTreatAsFilled As Boolean) As Boolean

    Return HitTest(ptClick) >= 0

  End Function

  Friend Function HitTest(ByVal ptClick As PointF) As Integer

    ' Column 0 is the zero-cell column and columns 1 to m_intColumns are the grid; rows count down
    ' from the origin.
    Dim sngColumn As Single = (ptClick.X + m_sngSizeX - m_ptOrigin.X) / m_sngSizeX
    Dim sngRow As Single = (ptClick.Y - m_ptOrigin.Y) / m_sngSizeY

    ' Points in the zero column below the first row are not on any cell.
    If sngColumn < 1 And sngRow >= 1 Then Return -1

    ' Points past the right or bottom edge are clamped to the last column or row; e.g. column 3,
    ' row 2 in 10 columns gives cell 23.
    Return CInt(Min(Floor(sngColumn), m_intColumns) + Min(Floor(sngRow), _
                                                          m_intRows - 1) * m_intColumns)

  End Function

  ''' <summary>
  ''' The origin and both cell sizes are moved with the shape, so moving and scaling change the grid
  ''' without changing its layout.
  ''' </summary>
  Public Overrides Sub ApplyTransformation(ByVal objTransformation As Transformation)

    MyBase.ApplyTransformation(objTransformation)
    objTransformation.TransformPoint(m_ptOrigin)
    objTransformation.TransformScalar(m_sngSizeX)
    objTransformation.TransformScalar(m_sngSizeY)

  End Sub

#End Region

#Region "Grab Spots"

  ''' <summary>
  ''' The only grab spot is the bottom-right corner of the bounds, with the top-left corner passed
  ''' as its second point.
  ''' </summary>
  Public Overrides Function GetGrabSpots(ByVal sngScale As Single) As System.Collections.Generic.List(Of GrabSpot)

    Dim colGrabSpots As New List(Of GrabSpot)

    EnsureBounds()
    colGrabSpots.Add(New GrabSpot(Me, GrabTypes.SingleVertex, _
      New PointF(m_rctBounds.Right, m_rctBounds.Bottom), New PointF(m_rctBounds.Left, m_rctBounds.Top)))

    Return colGrabSpots

  End Function

  Protected Overrides Sub DoGrabMove(ByVal objMove As GrabMovement)

    Select Case objMove.GrabType

      Case GrabTypes.SingleVertex

        Dim sngX As Single = objMove.Current.Exact.X - objMove.Position.X
        Dim sngY As Single = objMove.Current.Exact.Y - objMove.Position.Y

        ' The drag distance is shared between the columns and rows, e.g. a 30-unit drag over 10
        ' columns of size 10 gives size 13.
        sngX = sngX / m_intColumns + m_sngSizeX
        sngY = sngY / m_intRows + m_sngSizeY
        ' Resizes that would make cells smaller than 5 are ignored.
        If Not (sngX < 5 Or sngY < 5) Then

          ' Sizes within 2 of each other are averaged so the cells stay square; the origin is
          ' unchanged, so the grid grows from its top-left.
          If Abs(sngX - sngY) < 2 Then sngX = (sngX + sngY) / 2 : sngY = sngX
          m_sngSizeX = sngX
          m_sngSizeY = sngY
          m_rctBounds = CalculateBounds()

        End If

      Case Else

        MyBase.DoGrabMove(objMove)

    End Select

  End Sub

#End Region

End Class
