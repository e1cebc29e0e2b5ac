Imports System.Drawing.Drawing2D

''' <summary>
''' The view in which the user draws: the current tool's shape is made through its verbs (Start on
''' the first click, Float as the pointer moves, Choose on later clicks, Complete on a double click
''' or Enter, Cancel on Escape); with the selector (no tool) clicks select shapes, drag them or
''' their grab spots, and place the caret in their text. Each finished change is one Transaction,
''' handed on through NewTransaction for undo.
''' </summary>
Public Class EditableView
    Inherits StaticView
    Implements IKeyControl

#Region " ClickPosition "
    ''' <summary>
    ''' Where a verb happens: the exact page point, the point after snapping, the page, the zoom,
    ''' the snapping in force, the transaction of the change and what caused it.
    ''' </summary>
    Public Class ClickPosition
        Public Enum Sources
            Pointer
            Keyboard
            Pad
            VerbButton
            FromRecording
            Irrelevant
        End Enum

        Public Exact As PointF
        Public Snapped As PointF
        Public ReadOnly Page As Page
        Public ReadOnly Zoom As Single
        Public ReadOnly RequestedSnap As Shape.SnapModes
        Public SnapMode As Shape.SnapModes
        Public Transaction As Transaction
        Public ReadOnly View As EditableView
        Public ReadOnly Source As Sources

        ''' <summary>
        ''' eRequested is the snapping the user asked for, eSnapMode what the shape allows
        ''' (Shape.SnapNext); the point is snapped accordingly.
        ''' </summary>
        Public Sub New(ByVal ptExact As PointF, ByVal objPage As Page, ByVal sngZoom As Single, ByVal eRequested As Shape.SnapModes, ByVal eSnapMode As Shape.SnapModes, ByVal objView As EditableView, ByVal eSource As Sources)
            Exact = ptExact
            Page = objPage
            Zoom = sngZoom
            RequestedSnap = eRequested
            SnapMode = eSnapMode
            View = objView
            Source = eSource
            Snapped = SnapPoint(ptExact, objPage, sngZoom, eSnapMode, Nothing)
        End Sub

        ''' <summary>
        ''' The point snapped to the grid, or to the nearest vertex or line of another shape within
        ''' a few pixels (excluding objIgnore).
        ''' </summary>
        Public Shared Function SnapPoint(ByVal pt As PointF, ByVal objPage As Page, ByVal sngZoom As Single, ByVal eMode As Shape.SnapModes, ByVal objIgnore As Shape) As PointF
            If objPage Is Nothing Then Return pt
            Select Case eMode
                Case Shape.SnapModes.Grid
                    Return objPage.SnapToGrid(pt)
                Case Shape.SnapModes.Shape, Shape.SnapModes.Socket
                    Dim objFloat As UserSocket = UserSocket.CreateForPoint(pt)
                    Dim sngLimit As Single = Shape.HITTOLERANCE * 2 / Math.Max(sngZoom, 0.01!)
                    Dim objBest As Target = Nothing
                    For Each objShape As Shape In objPage.Shapes
                        If objShape Is objIgnore Then Continue For
                        Dim rct As RectangleF = objShape.Bounds
                        rct.Inflate(sngLimit, sngLimit)
                        If Not rct.Contains(pt) Then Continue For
                        Dim colTargets As List(Of Target) = objShape.GenerateTargets(objFloat)
                        If colTargets Is Nothing Then Continue For
                        For Each objTarget As Target In colTargets
                            If objTarget.Distance > sngLimit Then Continue For
                            If objBest Is Nothing OrElse objTarget.Priority > objBest.Priority OrElse (objTarget.Priority = objBest.Priority AndAlso objTarget.Distance < objBest.Distance) Then objBest = objTarget
                        Next
                    Next
                    If objBest IsNot Nothing Then Return objBest.Position
            End Select
            Return pt
        End Function
    End Class
#End Region

#Region " Fields and events "
    ''' <summary>
    ''' The tool: the kind of shape the next click makes (Selector to select).
    ''' </summary>
    Public Tool As Shape.Shapes = Shape.Shapes.Selector
    ''' <summary>
    ''' The snapping asked for (from the document or the snap button).
    ''' </summary>
    Public SnapMode As Shape.SnapModes = Shape.SnapModes.Off
    ''' <summary>
    ''' Whether the last action came from the keyboard (the pointer is then not followed).
    ''' </summary>
    Public ActionUsingKeyboard As Boolean = False

    Private m_shpCurrent As Shape
    Private m_objTransaction As Transaction
    Private m_objGrab As Shape.GrabMovement
    Private m_colMoving As List(Of Shape)
    Private m_ptMoveStart As PointF
    Private m_ptMoveLast As PointF
    Private m_bolMoved As Boolean
    ''' <summary>
    ''' Where the left button went down (until it comes up), for placing a point by dragging.
    ''' </summary>
    Private m_ptPressed As PointF?

    ''' <summary>
    ''' A change is finished: its transaction is ready to store for undo.
    ''' </summary>
    Public Event NewTransaction(ByVal objTransaction As Transaction)
    ''' <summary>
    ''' The shape being made, the selection, or what is under the pointer changed (prompts and verb
    ''' buttons may need updating).
    ''' </summary>
    Public Event StateChanged()
    ''' <summary>
    ''' A shape was selected (strSetting Speak_Selected) or right-clicked (Describe_Right_Click;
    ''' objShape is Nothing where there is none), to be said with speech on.
    ''' </summary>
    Public Event ShapeIndicated(ByVal objShape As Shape, ByVal strSetting As String)
#End Region

    Public Sub New()
        AddHandler Engine.SettingsChanged, AddressOf ReadSettings
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler Engine.SettingsChanged, AddressOf ReadSettings
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Takes the settings applied to the user and the shown worksheet from the editor, and the
    ''' angle snapping step they give.
    ''' </summary>
    Private Sub ReadSettings()
        Settings = DirectCast(FindForm(), frmMain).AppliedSettings()
        Geometry.AngleStep = If(Settings.ReadBoolean(Config.Angle_45), Geometry.PI / 4, Geometry.SNAPANGLE)
        Invalidate()
    End Sub

#Region " Properties "
    ''' <summary>
    ''' The shape being made, if any.
    ''' </summary>
    Public ReadOnly Property CurrentShape As Shape
        Get
            Return m_shpCurrent
        End Get
    End Property

    ''' <summary>
    ''' The pointer's position in the control.
    ''' </summary>
    Public ReadOnly Property CursorPositionLocalAction As Point
        Get
            If ActionUsingKeyboard AndAlso m_shpCurrent IsNot Nothing AndAlso m_shpCurrent.Vertices.Count > 0 Then Return Geometry.ToPoint(DataToClient(m_shpCurrent.Vertices.Last))
            Return PointToClient(Cursor.Position)
        End Get
    End Property

    ''' <summary>
    ''' Moves the pointer (to a screen point); bolClick also clicks there.
    ''' </summary>
    Public Sub MoveCursor(ByVal ptScreen As Point, ByVal bolClick As Boolean)
        Cursor.Position = ptScreen
        If bolClick Then OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, PointToClient(ptScreen).X, PointToClient(ptScreen).Y, 0))
    End Sub

    ''' <summary>
    ''' A position for a verb at a page point, snapped as the current shape allows.
    ''' </summary>
    Public Function CreatePosition(ByVal pt As PointF, ByVal eSource As ClickPosition.Sources) As ClickPosition
        Dim eSnap As Shape.SnapModes = SnapMode
        If m_shpCurrent IsNot Nothing Then eSnap = m_shpCurrent.SnapNext(SnapMode)
        Dim objPosition As New ClickPosition(pt, CurrentPage, Zoom, SnapMode, eSnap, Me, eSource)
        If eSnap <> Shape.SnapModes.Grid AndAlso m_shpCurrent IsNot Nothing Then objPosition.Snapped = ClickPosition.SnapPoint(pt, CurrentPage, Zoom, eSnap, m_shpCurrent)
        If eSnap = Shape.SnapModes.Angle AndAlso TypeOf m_shpCurrent Is Transformation Then objPosition.Snapped = DirectCast(m_shpCurrent, Transformation).DoSnapAngle(pt)
        objPosition.Transaction = m_objTransaction
        Return objPosition
    End Function
#End Region

#Region " Making shapes "
    ''' <summary>
    ''' Starts making a shape at the position (as a click of its tool would).
    ''' </summary>
    Public Sub StartNewShape(ByVal objShape As Shape, ByVal objPosition As ClickPosition)
        ConcludeOngoing(True)
        m_shpCurrent = objShape
        m_objTransaction = If(objPosition.Transaction, New Transaction)
        objPosition.Transaction = m_objTransaction
        HandleResult(objShape.Start(objPosition), objPosition)
    End Sub

    ''' <summary>
    ''' Finishes (bolComplete) or abandons whatever is being made or dragged.
    ''' </summary>
    Public Sub ConcludeOngoing(ByVal bolComplete As Boolean)
        If m_objGrab IsNot Nothing Then EndGrab()
        If m_colMoving IsNot Nothing Then EndMove()
        If m_shpCurrent Is Nothing Then Return
        If bolComplete Then
            HandleResult(m_shpCurrent.CompleteRetrospective(), Nothing)
        Else
            HandleResult(Shape.VerbResult.Destroyed, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Passes a verb to the shape being made (Choose, Complete, Cancel, or another verb).
    ''' </summary>
    Public Function PerformShapeVerb(ByVal eVerb As frmMain.Verbs, ByVal objPosition As ClickPosition) As Boolean
        If m_shpCurrent Is Nothing Then Return False
        If objPosition Is Nothing Then objPosition = CreatePosition(MouseToData(CursorPositionLocalAction), ClickPosition.Sources.VerbButton)
        Dim eResult As Shape.VerbResult
        Select Case eVerb
            Case frmMain.Verbs.Choose : eResult = m_shpCurrent.Choose(objPosition)
            Case frmMain.Verbs.Complete : eResult = m_shpCurrent.Complete(objPosition)
            Case frmMain.Verbs.Cancel : eResult = m_shpCurrent.Cancel(objPosition)
            Case Else : eResult = m_shpCurrent.OtherVerb(objPosition, eVerb)
        End Select
        HandleResult(eResult, objPosition)
        Return eResult <> Shape.VerbResult.Unexpected
    End Function

    ''' <summary>
    ''' Acts on the answer of a verb of the shape being made.
    ''' </summary>
    Private Sub HandleResult(ByVal eResult As Shape.VerbResult, ByVal objPosition As ClickPosition)
        Dim objShape As Shape = m_shpCurrent
        If objShape Is Nothing Then Return
        Select Case eResult
            Case Shape.VerbResult.Completed, Shape.VerbResult.Spawn, Shape.VerbResult.TransformationComplete
                ConcludeShape(objShape)
                m_shpCurrent = Nothing
                If eResult = Shape.VerbResult.Spawn Then
                    Dim objNext As Shape = objShape.Spawn
                    If objNext IsNot Nothing Then
                        m_shpCurrent = objNext
                        m_objTransaction = New Transaction
                    End If
                End If
            Case Shape.VerbResult.Substitute
                FinishTransaction()
                m_shpCurrent = Nothing
            Case Shape.VerbResult.Destroyed
                If (objShape.Flags And Shape.GeneralFlags.StoreIfAbandoned) <> 0 AndAlso Not objShape.Degenerate Then
                    ConcludeShape(objShape)
                ElseIf m_objTransaction IsNot Nothing AndAlso Not m_objTransaction.Empty Then
                    FinishTransaction()
                End If
                If objShape.HasCaret Then objShape.CaretLose()
                m_shpCurrent = Nothing
                m_objTransaction = Nothing
            Case Shape.VerbResult.Custom
                ' A splatter in an area already filled gives that shape its colour instead.
                Dim objFill As Shape = If(TypeOf objShape Is Splatter, DirectCast(objShape, Splatter).FillShape, Nothing)
                If objFill IsNot Nothing Then
                    m_objTransaction.Edit(objFill.OuterShape)
                    objFill.SetStyleValue(Parameters.FillColour, objShape.FillStyle.Colour.ToArgb)
                    FinishTransaction()
                    m_shpCurrent = Nothing
                End If
        End Select
        RaiseEvent StateChanged()
        Invalidate()
    End Sub

    ''' <summary>
    ''' A finished shape goes onto the page (unless a container or transformation handles it) in
    ''' the change's transaction, which is then stored.
    ''' </summary>
    Private Sub ConcludeShape(ByVal objShape As Shape)
        If m_objTransaction Is Nothing Then m_objTransaction = New Transaction
        objShape.Status = Shape.StatusValues.Complete
        If Not TypeOf objShape Is Transformation AndAlso (objShape.Parent Is Nothing OrElse TypeOf objShape.Parent Is Page) Then
            If Not CurrentPage.Shapes.Contains(objShape) Then
                If objShape.Degenerate Then
                    m_objTransaction = Nothing
                    Return
                End If
                CurrentPage.AddNew(objShape, m_objTransaction)
            End If
            If (objShape.Flags And Shape.GeneralFlags.NoSelectAfterCreate) = 0 Then CurrentPage.SelectOnly(objShape)
        End If
        objShape.OnConclude(m_objTransaction)
        FinishTransaction()
    End Sub

    Private Sub FinishTransaction()
        Dim objTransaction As Transaction = m_objTransaction
        m_objTransaction = Nothing
        If objTransaction IsNot Nothing AndAlso Not objTransaction.Empty Then RaiseEvent NewTransaction(objTransaction)
    End Sub
#End Region

#Region " Pointer "
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        If CurrentPage Is Nothing Then Return
        ActionUsingKeyboard = False
        Dim pt As PointF = MouseToData(e.Location)
        If e.Button = MouseButtons.Right Then
            RaiseEvent ShapeIndicated(CurrentPage.HitTest(pt, Zoom, Page.HitTestMode.StartSelectionFilled), Config.Describe_Right_Click)
            PerformShapeVerb(frmMain.Verbs.Cancel, CreatePosition(pt, ClickPosition.Sources.Pointer))
            Return
        End If
        If e.Button <> MouseButtons.Left Then Return
        m_ptPressed = pt
        ClickAt(pt, ClickPosition.Sources.Pointer, (ModifierKeys And Keys.Shift) <> 0, e.Clicks > 1)
    End Sub

    ''' <summary>
    ''' A click at a page point: the verb of the shape being made, else a new shape of the tool,
    ''' else selecting (bolExtend adds to the selection).
    ''' </summary>
    Public Sub ClickAt(ByVal pt As PointF, ByVal eSource As ClickPosition.Sources, ByVal bolExtend As Boolean, ByVal bolDouble As Boolean)
        If m_objGrab IsNot Nothing Then EndGrab()
        If m_colMoving IsNot Nothing Then EndMove()
        If m_shpCurrent IsNot Nothing Then
            Dim objPosition As ClickPosition = CreatePosition(pt, eSource)
            HandleResult(If(bolDouble, m_shpCurrent.Complete(objPosition), m_shpCurrent.Choose(objPosition)), objPosition)
            Return
        End If
        If Tool <> Shape.Shapes.Selector AndAlso Tool <> Shape.Shapes.Undefined Then
            ' A click on a selected shape of the tool's kind goes to that shape (e.g. stepping a
            ' number line on).
            Dim objExisting As Shape = CurrentPage.HitTest(pt, Zoom, Page.HitTestMode.StartSelectionFilled)
            If objExisting IsNot Nothing AndAlso objExisting.Shape = Tool AndAlso CurrentPage.IsShapeSelected(objExisting) Then
                Dim objTransaction As New Transaction
                objTransaction.Edit(objExisting.OuterShape)
                Dim objPosition As ClickPosition = CreatePosition(pt, eSource)
                objPosition.Transaction = objTransaction
                Dim eResult As Shape.VerbResult = objExisting.ClickExisting(objPosition)
                If eResult <> Shape.VerbResult.Unexpected AndAlso eResult <> Shape.VerbResult.Rejected Then
                    If Not objTransaction.Empty Then RaiseEvent NewTransaction(objTransaction)
                    Invalidate()
                    Return
                End If
                objTransaction.Cancel()
            End If
            Dim objShape As Shape = Shape.CreateShape(Tool, If(Settings.ReadBoolean(Config.Transform_Copy), Transformation.Modes.Copy, Transformation.Modes.Move))
            If objShape IsNot Nothing Then
                Engine.ApplyChosenValues(objShape)
                objShape.DefaultStylesApplied()
                objShape.Parent = CurrentPage
                m_shpCurrent = objShape
                m_objTransaction = New Transaction
                Dim objPosition As ClickPosition = CreatePosition(pt, eSource)
                Dim eResult As Shape.VerbResult = objShape.Start(objPosition)
                ' A start refused (a stamp with no image) leaves nothing being made
                If eResult = Shape.VerbResult.Rejected Then m_shpCurrent = Nothing : m_objTransaction = Nothing
                HandleResult(eResult, objPosition)
                Return
            End If
        End If
        SelectAt(pt, bolExtend, bolDouble)
    End Sub

    ''' <summary>
    ''' The selector's click: a grab spot of a selected shape starts dragging it; a shape is
    ''' selected (and dragging it moves the selection); text takes the caret; elsewhere the
    ''' selection is cleared.
    ''' </summary>
    Private Sub SelectAt(ByVal pt As PointF, ByVal bolExtend As Boolean, ByVal bolDouble As Boolean)
        Dim objPage As Page = CurrentPage
        For Each objSelected As Shape In objPage.SelectedShapes
            If objSelected.IsProtected(Shape.ProtectOptions.Points) Then Continue For
            For Each objSpot As Shape.GrabSpot In objSelected.GetGrabSpots(Zoom)
                If objSpot.HitTest(pt, Zoom) Then
                    StartGrab(objSpot, pt)
                    Return
                End If
            Next
        Next
        Dim objHit As Shape = objPage.HitTest(pt, Zoom, Page.HitTestMode.StartSelectionFilled)
        If objHit Is Nothing Then
            Shape.CaretDestroy()
            If Not bolExtend Then objPage.ClearSelection()
            RaiseEvent StateChanged()
            Return
        End If
        If Not objPage.IsShapeSelected(objHit) Then RaiseEvent ShapeIndicated(objHit, Config.Speak_Selected)
        If bolExtend Then
            If objPage.IsShapeSelected(objHit) Then objPage.RemoveFromSelection(objHit) Else objPage.AddToSelection(objHit)
        ElseIf Not objPage.IsShapeSelected(objHit) Then
            objPage.SelectOnly(objHit)
        End If
        If bolDouble Then
            objHit.DoDoubleClick(Me, ClickPosition.Sources.Pointer)
        ElseIf objHit.TextHitTest(pt) AndAlso Not objHit.IsProtected(Shape.ProtectOptions.Text) Then
            objHit.ClickText(pt, False)
        ElseIf Not objHit.IsProtected(Shape.ProtectOptions.Protect) AndAlso (objHit.Allows And Datum.AllowedActions.TransformMove) <> 0 Then
            m_colMoving = objPage.SelectedShapes
            m_ptMoveStart = pt
            m_ptMoveLast = pt
            m_bolMoved = False
        End If
        RaiseEvent StateChanged()
    End Sub

    Private Sub StartGrab(ByVal objSpot As Shape.GrabSpot, ByVal pt As PointF)
        m_objTransaction = New Transaction
        Dim objPosition As ClickPosition = CreatePosition(pt, ClickPosition.Sources.Pointer)
        objPosition.Transaction = m_objTransaction
        m_objTransaction.Edit(objSpot.Shape.OuterShape)
        m_objGrab = New Shape.GrabMovement(objSpot, objPosition)
        If Not objSpot.Shape.StartGrabMove(m_objGrab) Then
            m_objGrab = Nothing
            m_objTransaction = Nothing
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If CurrentPage Is Nothing Then Return
        FloatAt(MouseToData(e.Location), ClickPosition.Sources.Pointer)
    End Sub

    ''' <summary>
    ''' The pointer moved to a page point.
    ''' </summary>
    Public Sub FloatAt(ByVal pt As PointF, ByVal eSource As ClickPosition.Sources)
        If m_objGrab IsNot Nothing Then
            m_objGrab.Current = CreatePosition(pt, eSource)
            m_objGrab.Current.Snapped = ClickPosition.SnapPoint(pt, CurrentPage, Zoom, SnapMode, m_objGrab.Shape)
            m_objGrab.Shape.GrabMove(m_objGrab)
            Invalidate()
        ElseIf m_colMoving IsNot Nothing Then
            If Not m_bolMoved AndAlso Shape.DirtyDistance(pt, m_ptMoveStart) * Zoom < 3 Then Return
            If Not m_bolMoved Then
                m_bolMoved = True
                m_objTransaction = New Transaction
                For Each objShape As Shape In m_colMoving
                    m_objTransaction.Edit(objShape.OuterShape)
                Next
            End If
            Dim objMove As Transformation = Transformation.CreateTranslation(Geometry.VectorTo(m_ptMoveLast, pt))
            For Each objShape As Shape In m_colMoving
                objShape.ApplyTransformation(objMove)
            Next
            m_ptMoveLast = pt
            Invalidate()
        ElseIf m_shpCurrent IsNot Nothing Then
            m_shpCurrent.Float(CreatePosition(pt, eSource))
            Invalidate()
        End If
        RaiseEvent StateChanged()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If m_objGrab IsNot Nothing Then EndGrab()
        If m_colMoving IsNot Nothing Then EndMove()
        ' With Allow_Drag_Placement, a press dragged away places the next point where it is
        ' released, as a second click would (a press released where it was is one click).
        Dim pt As PointF = MouseToData(e.Location)
        If e.Button = MouseButtons.Left AndAlso m_shpCurrent IsNot Nothing AndAlso m_ptPressed.HasValue AndAlso Shape.DirtyDistance(pt, m_ptPressed.Value) * Zoom >= 3 AndAlso Settings.ReadBoolean(Config.Allow_Drag_Placement, True) Then ClickAt(pt, ClickPosition.Sources.Pointer, False, False)
        m_ptPressed = Nothing
    End Sub

    Private Sub EndGrab()
        Dim objShape As Shape = m_objGrab.Shape
        m_objGrab = Nothing
        objShape.Status = Shape.StatusValues.Complete
        CurrentPage.UpdateIntersectionsWith(objShape, True)
        FinishTransaction()
        Invalidate()
    End Sub

    Private Sub EndMove()
        If m_bolMoved Then
            For Each objShape As Shape In m_colMoving
                CurrentPage.UpdateIntersectionsWith(objShape, True)
            Next
            FinishTransaction()
        End If
        m_colMoving = Nothing
        Invalidate()
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
    End Sub
#End Region

#Region " Keys "
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The key held down whose character (KeyPress) is still to come; the shapes are given the key
    ''' and its character together (CombinedKey), as NumberLine's digits and NumberArc's typing expect.
    ''' </summary>
    Private m_eKeyPending As Keys = Keys.None

    ''' <summary>
    ''' Whether the key gives a character (KeyPress follows): letters, digits, space and the
    ''' punctuation keys, without Control or Alt.
    ''' </summary>
    Private Shared Function KeyGivesCharacter(ByVal eKey As Keys) As Boolean
        If (eKey And (Keys.Control Or Keys.Alt)) <> 0 Then Return False
        Select Case eKey And Keys.KeyCode
            Case Keys.A To Keys.Z, Keys.D0 To Keys.D9, Keys.NumPad0 To Keys.NumPad9, Keys.Space, Keys.Multiply, Keys.Add, Keys.Subtract, Keys.Decimal, Keys.Divide, Keys.OemSemicolon To Keys.Oem102
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The control character of a key which gives one (Backspace, Tab, Enter, Escape), else 0.
    ''' </summary>
    Private Shared Function ControlCharacter(ByVal eKey As Keys) As Char
        If (eKey And (Keys.Control Or Keys.Alt)) <> 0 Then Return ChrW(0)
        Select Case eKey And Keys.KeyCode
            Case Keys.Back : Return ChrW(8)
            Case Keys.Tab : Return ChrW(9)
            Case Keys.Enter : Return ChrW(13)
            Case Keys.Escape : Return ChrW(27)
        End Select
        Return ChrW(0)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If CurrentPage Is Nothing Then Return
        Dim objEvent As New CombinedKeyEvent(e)
        If KeyGivesCharacter(objEvent.KeyData) Then
            ' Given to the shapes with its character, in OnKeyPress.
            m_eKeyPending = objEvent.KeyData
            Return
        End If
        m_eKeyPending = Keys.None
        objEvent.Character = ControlCharacter(objEvent.KeyData)
        CombinedKeyDown(objEvent)
        e.Handled = objEvent.Handled
        ' The control character has been given with the key; its KeyPress is not wanted.
        If objEvent.Character <> ChrW(0) Then e.SuppressKeyPress = True
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If CurrentPage Is Nothing OrElse Char.IsControl(e.KeyChar) Then Return
        Dim objEvent As New CombinedKeyEvent(m_eKeyPending) With {.Character = e.KeyChar}
        m_eKeyPending = Keys.None
        CombinedKeyDown(objEvent)
        e.Handled = objEvent.Handled
    End Sub

    ''' <summary>
    ''' A key with its character (if any), from the keyboard or simulated (a recording, the pad).
    ''' </summary>
    Public Sub CombinedKeyDown(ByVal e As CombinedKeyEvent) Implements IKeyControl.CombinedKeyDown
        e.Handled = KeyPressed(e.KeyData, e.Character, e.Simulated)
    End Sub

    Public Sub CombinedKeyUp(ByVal e As CombinedKeyEvent) Implements IKeyControl.CombinedKeyUp
    End Sub

    ''' <summary>
    ''' A key: given to the shape with the caret, the shape being made or the selected shape; else
    ''' Escape cancels, Enter completes and Delete deletes the selection.
    ''' </summary>
    Public Function KeyPressed(ByVal eKey As Keys, ByVal chCharacter As Char, ByVal bolSimulated As Boolean) As Boolean
        Dim objTarget As Shape = If(Shape.CaretShape, m_shpCurrent)
        If objTarget Is Nothing AndAlso CurrentPage.SelectedCount = 1 Then objTarget = CurrentPage.SelectedShapes(0)
        If objTarget IsNot Nothing AndAlso (chCharacter <> ChrW(0) OrElse objTarget.IsKeyApplicable(eKey) OrElse objTarget.HasCaret) Then
            If objTarget.HasCaret AndAlso m_objTransaction Is Nothing AndAlso objTarget IsNot m_shpCurrent Then
                m_objTransaction = New Transaction
                m_objTransaction.Edit(objTarget.OuterShape)
            End If
            Dim eResult As Shape.VerbResult = objTarget.CombinedKey(eKey, chCharacter, CurrentPage, bolSimulated, Me)
            If eResult <> Shape.VerbResult.Unexpected Then
                If objTarget Is m_shpCurrent Then
                    HandleResult(eResult, Nothing)
                ElseIf m_objTransaction IsNot Nothing AndAlso Not objTarget.HasCaret Then
                    FinishTransaction()
                End If
                Invalidate()
                Return True
            End If
        End If
        Select Case eKey And Keys.KeyCode
            Case Keys.Escape
                If Shape.CaretShape IsNot Nothing Then
                    Shape.CaretDestroy()
                    FinishTransaction()
                    Invalidate()
                    Return True
                End If
                Return PerformShapeVerb(frmMain.Verbs.Cancel, Nothing)
            Case Keys.Enter
                Return PerformShapeVerb(frmMain.Verbs.Complete, Nothing)
            Case Keys.Delete
                If m_shpCurrent Is Nothing AndAlso Shape.CaretShape Is Nothing Then
                    DeleteSelection()
                    Return True
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Deletes the selected shapes (those not protected) in one transaction.
    ''' </summary>
    Public Sub DeleteSelection()
        Dim objTransaction As New Transaction
        For Each objShape As Shape In CurrentPage.SelectedShapes
            If objShape.IsProtected(Shape.ProtectOptions.Protect) Then Continue For
            CurrentPage.Delete(objShape, objTransaction)
        Next
        If Not objTransaction.Empty Then RaiseEvent NewTransaction(objTransaction)
        RaiseEvent StateChanged()
        Invalidate()
    End Sub
#End Region

#Region " Drawing "
    Protected Overrides Sub DrawOverlay(ByVal gr As Canvas)
        Dim objPage As Page = CurrentPage
        For Each objShape As Shape In objPage.SelectedShapes
            If objPage.MovingSelection Then objShape.Draw(gr, Zoom, gr.DpiX / 25.4!, Me, InvalidationBuffer.Selection)
            objShape.DrawHighlight(gr, Zoom, gr.DpiX / 25.4!)
            Using objFill As Fill = gr.CreateFill(Color.White), objStroke As Stroke = gr.CreateStroke(Color.Black, 1 / Zoom)
                For Each objSpot As Shape.GrabSpot In objShape.GetGrabSpots(Zoom)
                    If objSpot.GrabType = Shape.GrabTypes.Invisible Then Continue For
                    Dim rct As RectangleF = Geometry.RectangleFromPoint(objSpot.Position, Shape.GrabSpot.SIZE / 2 / Zoom)
                    gr.Rectangle(rct, objStroke, objFill)
                Next
            End Using
        Next
        If objPage.SelectedCount > 0 AndAlso Settings.ReadBoolean(Config.Selection_Bounds) Then
            Using objStroke As Stroke = gr.CreateStroke(Shape.HIGHLIGHTCOLOUR, 2 / Zoom)
                gr.Rectangle(Geometry.UnionRectangles(objPage.SelectedShapes.Select(Function(X) X.Bounds)), objStroke)
            End Using
        End If
        If m_shpCurrent IsNot Nothing AndAlso Not objPage.Shapes.Contains(m_shpCurrent) Then m_shpCurrent.Draw(gr, Zoom, gr.DpiX / 25.4!, Me, InvalidationBuffer.Current)
    End Sub
#End Region

End Class
