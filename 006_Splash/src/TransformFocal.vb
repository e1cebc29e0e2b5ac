Public MustInherit Class TransformFocal
    Inherits Transformation

' derived from Transformation.
' Base class for transformations requiring a starting focus point, so
' that first click sets a focus point, second click starts the transformation
' and all later clicks define the transformation, just like TransformMove
' does. Differences from TransformMove are:
' - TransformMove is for movement operations, and thus supports a move mode
'   for Grab moves. TransformFocal doesn't support Grab moves, and so
'   doesn't need this as it is concerned with operations only.
' - TransformMove provides a definition of cancel, whereby the first click 
'   in a move can be undone with a Cancel, hence this operation doesn't
'   cancel the currently active shape. However, for operations we haven't yet
'   defined undo first clicks, and Cancel means cancel everything here. This
'   class contains this logic completely.

#Region "Variables"

    ''' <summary>
    ''' Follows the snapped mouse until the start is fixed. Choose floats before calling
    ''' StartSelection, so this freezes at the click that began the change and then acts as the
    ''' reference point measured from the focus m_ptInitial.
    ''' </summary>
    Protected m_ptStart As New PointF            ' where the focal point starts
    Protected m_bolStartFixed As Boolean = False ' to show that focus point is set

    ''' <summary>
    ''' Half-width of the cross drawn at the focus. RefreshBounds adds 1 to this so the stroke
    ''' edge stays inside the invalidated area.
    ''' </summary>
    Friend Const FOCUSSIZE As Integer = 3       ' maximum size of the focal point symbol

#End Region

#Region "Virtuals"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Floats the current selection when everything is defined, ready for another
    ''' left click to complete the operation.
    ''' </summary>
    ''' <param name="pt">The mouse position in drawing coordinates</param>
    ''' <returns>A result for the shape system</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------- 
    Protected MustOverride Function FloatFinal(ByVal pt As PointF) As VerbResult

#End Region

#Region "Construction"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor, to be used before start of transformation steps.
    ''' </summary>
    ''' <param name="eMode">
    ''' Whether to transform existing shapes in xforms list (Mode.Move) 
    ''' or to create new shapes from originals (Mode.Copy)</param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------- 
    Protected Sub New(ByVal eMode As Modes)
        MyBase.New(eMode)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Every focal transformation, rotate included, checks the Resize protection flag.
    ''' </summary>
    Protected Overrides ReadOnly Property RequiredProtectFlag() As ProtectOptions
        Get
            Return ProtectOptions.Resize
        End Get
    End Property

#End Region

#Region "Methods"

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns true if the transformation is active, so that selection won't change when
    ''' user interactions are in progress.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------------------------
    Public Overrides Function Active() As Boolean
        ' True only from the click that fixes the start until the transformation ends, so
        ' selection can still change while only the focus is chosen.
        Return m_bolStartFixed
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initial step for a transformation, which allows the initial state to be
    ''' set before calling Choose to begin the action.
    ''' </summary>
    ''' <param name="objPosition">The mouse position in drawing coordinates</param>
    ''' <returns>A result for the shape system</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------- 
    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        ' Records the focus only. m_bolStartFixed stays False, so the next Choose fixes the
        ' start rather than finishing.
        m_ptInitial = objPosition.Snapped
        Return VerbResult.Continuing
    End Function

    Public Overrides Function Cancel(ByVal objPosition As splash.EditableView.ClickPosition) As VerbResult

        ' Once the start is fixed, the first Cancel drops back to the focus-chosen state: the
        ' working list is disposed and the page no longer shows a moving selection, while the
        ' focus is kept. A further Cancel reaches the base class and ends the transformation.
        If m_bolStartFixed Then
            ' cancel the initial point (not currently undoable)
            m_bolStartFixed = False
            objPosition.Page.MovingSelection = False
            Me.DisposeList()
            Return VerbResult.Continuing
        Else
            ' cancel the operation
            Return MyBase.Cancel(objPosition)
        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Clicking the left mouse button.
    ''' </summary>
    ''' <param name="objPosition">A position object containing x, y coordinates 
    ''' and possibly object under cursor (within document window view).</param>
    ''' <returns>
    ''' True if the Choose completes the transformation</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------- 
    Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        ' Must run before the state test. In the first stage it sets m_ptStart to this click
        ' before StartSelection uses it; in the second it rebuilds the matrix from this click
        ' before DoTransform applies it.
        Float(objPosition)              ' finally float as usual

        If Not m_bolStartFixed Then

            ' start stage: nowhere - set the initial point
            If objPosition.Snapped.Equals(m_ptInitial) Then
                Return VerbResult.Rejected
            Else
                Dim eResult As VerbResult = MyBase.StartSelection(objPosition.Snapped, objPosition.Page, objPosition.Transaction)

                ' Only a Continuing result advances the state; any other result is passed back
                ' with the class still waiting for a start click.
                If eResult = VerbResult.Continuing Then
                    m_bolStartFixed = True
                End If

                Return eResult
            End If

        Else

            ' everything selected, so this completes the move
            If m_colShapes.Count = 0 Then
                Misc.LogSubError("No shapes in xform list", False, False)
                Return VerbResult.Destroyed
            Else
                Return DoTransform(objPosition, False)
            End If

        End If

    End Function

    Public Overrides Function Complete(ByVal objPosition As splash.EditableView.ClickPosition) As VerbResult

        ' Completing before the start is fixed is refused; after that it behaves exactly like
        ' a final Choose.
        If Not m_bolStartFixed Then Return VerbResult.Rejected

        Return Choose(objPosition)

    End Function

    Public Overrides Function CompleteRetrospective() As VerbResult

        ' No new position is available here, so the matrix left by the last Float is the one
        ' that completes.
        If Not m_bolStartFixed Then
            Return VerbResult.Rejected
        ElseIf m_colShapes.Count = 0 Then
            Misc.LogSubError("No shapes in xform list", False, False)
            Return VerbResult.Destroyed
        Else
            Return VerbResult.TransformationComplete
        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles the intermediate motion of the transformation.
    ''' </summary>
    ''' <param name="objPosition">The mouse position in drawing coordinates</param>
    ''' <returns>A result for the shape system</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------- 
    Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        ' Before the start is fixed nothing is transformed, so moving the mouse only updates
        ' m_ptStart.
        If Not m_bolStartFixed Then
            ' all we can do in this state is to record the mouse movement ready to
            ' start defining the vector
            m_ptStart = objPosition.Snapped
            Return VerbResult.Continuing
        Else
            ' we are transforming
            Return FloatFinal(objPosition.Snapped)
        End If
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Draws the shape
    ''' </summary>
    ''' <param name="gr">The graphics object (in user coords)</param>
    ''' <param name="sngScale"></param>
    ''' <param name="pnlView">The StaticView object to be drawn in</param>
    ''' <param name="eBuffer">The buffer to draw to</param>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------------------------
    Public Overrides Sub Draw(gr As Canvas, sngScale As Single, sngCoordScale As Single, pnlView As StaticView, eBuffer As StaticView.InvalidationBuffer, Optional intFillAlpha As Integer = 255, Optional intEdgeAlpha As Integer = 255)

        ' The focus cross is drawn after the base drawing so it sits on top, and it is drawn
        ' in every stage, including before the start is fixed.
        MyBase.Draw(gr, sngScale, sngCoordScale, pnlView, eBuffer, intFillAlpha, intEdgeAlpha)

        Using gdsFocus As Stroke = gr.CreateStroke(Color.FromArgb(150, Color.Orange), 0.8F)
            gr.DrawLine(m_ptInitial.X - FOCUSSIZE, m_ptInitial.Y - FOCUSSIZE, m_ptInitial.X + FOCUSSIZE, m_ptInitial.Y + FOCUSSIZE, gdsFocus)
            gr.DrawLine(m_ptInitial.X + FOCUSSIZE, m_ptInitial.Y - FOCUSSIZE, m_ptInitial.X - FOCUSSIZE, m_ptInitial.Y + FOCUSSIZE, gdsFocus)
        End Using

    End Sub

    Public Overrides Function RefreshBounds(Optional bolWithShadow As Boolean = False) As System.Drawing.RectangleF
        ' add the focal point and any other constant handles that are to be displayed
        Dim rctNew As RectangleF = MyBase.RefreshBounds(bolWithShadow)
        ' Without this the focus cross could lie outside the selection bounds and would not be
        ' repainted or erased.
        Geometry.Extend(rctNew, Geometry.RectangleFromPoint(m_ptInitial, FOCUSSIZE + 1))
        Return rctNew
    End Function ' RefreshBounds

    Public Overrides Function NextChoosePerformsSelection() As Boolean

        ' True only when a focus has been set and the start is not yet fixed, since that next
        ' click chooses what gets transformed.
        If MyBase.m_ptInitial.IsEmpty Then Return False  ' use initial default snap
        If Me.m_bolStartFixed Then Return False ' should be the finishing click
        Return True ' selecting objects to be transformed

    End Function

#End Region

End Class
