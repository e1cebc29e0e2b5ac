Imports System.Drawing.Drawing2D

''' <summary>
''' The base of the transform tools (move, rotate, scale...): they act on the selected shapes of the
''' page through a matrix (m_objTransformation). In Move mode the shapes themselves are changed (each
''' recorded in the transaction first); in Copy mode transformed copies are added. The shapes are
''' kept as they were (m_colOriginals) so that each new matrix is applied to the originals.
''' </summary>
Public MustInherit Class Transformation
    Inherits Shape

    Public Enum Modes
        Move
        Copy
    End Enum

    Protected m_eMode As Modes
    ''' <summary>
    ''' The first point (the focus of focal transformations, the start of a move).
    ''' </summary>
    Protected m_ptInitial As PointF
    Protected m_objTransformation As Matrix
    ''' <summary>
    ''' The shapes being transformed (the selected shapes, or in Copy mode their copies).
    ''' </summary>
    Protected m_colShapes As New List(Of Shape)
    Protected m_colOriginals As New List(Of Shape)
    Protected m_objPage As Page
    Protected m_objTransaction As Transaction

    Protected Sub New(ByVal eMode As Modes)
        m_eMode = eMode
        m_objTransformation = New Matrix
    End Sub

    ''' <summary>
    ''' A move by the vector (for dragging shapes).
    ''' </summary>
    Public Shared Function CreateTranslation(ByVal sz As SizeF) As Transformation
        Dim objMove As New TransformMove(Modes.Move)
        objMove.m_objTransformation = New Matrix
        objMove.m_objTransformation.Translate(sz.Width, sz.Height)
        Return objMove
    End Function

#Region " Requirements "
    ''' <summary>
    ''' What the shapes must allow for this transformation.
    ''' </summary>
    Protected Overridable ReadOnly Property RequiredAllowed As AllowedActions
        Get
            Return AllowedActions.TransformMove
        End Get
    End Property

    Protected Overridable ReadOnly Property RequiredAllowedMessage As String
        Get
            Return Strings.Item("Cannot_Move", False)
        End Get
    End Property

    ''' <summary>
    ''' The protection which forbids this transformation.
    ''' </summary>
    Protected Overridable ReadOnly Property RequiredProtectFlag As ProtectOptions
        Get
            Return ProtectOptions.Protect
        End Get
    End Property

    ''' <summary>
    ''' True while transforming, so that the selection is not changed by clicks.
    ''' </summary>
    Public Overridable Function Active() As Boolean
        Return m_colShapes.Count > 0
    End Function

    ''' <summary>
    ''' True when the next click chooses the shapes to transform.
    ''' </summary>
    Public Overridable Function NextChoosePerformsSelection() As Boolean
        Return False
    End Function

    Public Overrides ReadOnly Property Flags As GeneralFlags
        Get
            Return MyBase.Flags Or GeneralFlags.NonGeometric
        End Get
    End Property

    Public Overrides ReadOnly Property LabelMode As LabelModes
        Get
            Return LabelModes.NotSupported
        End Get
    End Property
#End Region

#Region " The working list "
    ''' <summary>
    ''' Takes the selected shapes of the page as the ones to transform; Rejected if there are none
    ''' or one does not allow it.
    ''' </summary>
    Protected Function StartSelection(ByVal pt As PointF, ByVal objPage As Page, ByVal objTransaction As Transaction) As VerbResult
        DisposeList()
        Dim colSelected As List(Of Shape) = objPage.SelectedShapes
        If colSelected.Count = 0 Then
            Dim objHit As Shape = objPage.HitTest(pt, 1, Page.HitTestMode.StartSelectionFilled)
            If objHit IsNot Nothing Then colSelected.Add(objHit)
        End If
        If colSelected.Count = 0 Then Return VerbResult.Rejected
        For Each objShape As Shape In colSelected
            If (objShape.Allows And RequiredAllowed) = 0 OrElse objShape.IsProtected(RequiredProtectFlag) OrElse objShape.IsProtected(ProtectOptions.Protect) Then
                Misc.LogSubError(RequiredAllowedMessage, False, False)
                Return VerbResult.Rejected
            End If
        Next
        m_objPage = objPage
        m_objTransaction = If(objTransaction, New Transaction)
        For Each objShape As Shape In colSelected
            Dim objOriginal As Shape = DirectCast(Datum.Create(objShape.TypeByte), Shape)
            objOriginal.CopyFrom(objShape, CopyDepth.Undo, Nothing)
            m_colOriginals.Add(objOriginal)
            If m_eMode = Modes.Move Then
                m_objTransaction.Edit(objShape)
                m_colShapes.Add(objShape)
            Else
                m_colShapes.Add(objShape.Clone)
            End If
        Next
        objPage.MovingSelection = (m_eMode = Modes.Move)
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' Applies the current matrix to the originals, giving the working shapes.
    ''' </summary>
    Protected Sub MatrixChanged()
        For intIndex As Integer = 0 To m_colShapes.Count - 1
            Dim objShape As Shape = m_colShapes(intIndex)
            Dim idKeep As Guid = objShape.ID
            Dim objParent As IShapeParent = objShape.Parent
            objShape.CopyFrom(m_colOriginals(intIndex), CopyDepth.Undo, Nothing)
            objShape.ID = idKeep
            objShape.Parent = objParent
            objShape.ApplyTransformation(Me)
        Next
        m_rctBounds = RectangleF.Empty
        If m_objPage IsNot Nothing Then m_objPage.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, RectangleF.Empty)
    End Sub

    ''' <summary>
    ''' Finishes: moved shapes stay (their intersections recalculated); copies are added to the
    ''' page. With bolContinue copying goes on.
    ''' </summary>
    Protected Function DoTransform(ByVal objPosition As EditableView.ClickPosition, ByVal bolContinue As Boolean) As VerbResult
        If m_objPage Is Nothing Then m_objPage = objPosition.Page
        Dim objTransaction As Transaction = If(objPosition.Transaction, m_objTransaction)
        If objTransaction Is Nothing Then objTransaction = New Transaction
        objPosition.Transaction = objTransaction
        If m_eMode = Modes.Copy Then
            For Each objShape As Shape In m_colShapes
                m_objPage.AddNew(objShape, objTransaction)
            Next
            m_objPage.SelectOnly(m_colShapes)
            If bolContinue Then
                Dim colCopies As New List(Of Shape)
                For Each objShape As Shape In m_colShapes
                    colCopies.Add(objShape.Clone)
                Next
                m_colShapes = colCopies
                Return VerbResult.Continuing
            End If
        Else
            For Each objShape As Shape In m_colShapes
                m_objPage.UpdateIntersectionsWith(objShape, True)
            Next
        End If
        m_objPage.MovingSelection = False
        m_colShapes.Clear()
        m_colOriginals.Clear()
        Return VerbResult.TransformationComplete
    End Function

    ''' <summary>
    ''' Forgets the working list (moved shapes are put back as they were).
    ''' </summary>
    Protected Sub DisposeList()
        If m_eMode = Modes.Move Then
            For intIndex As Integer = 0 To m_colShapes.Count - 1
                Dim objShape As Shape = m_colShapes(intIndex)
                Dim objParent As IShapeParent = objShape.Parent
                objShape.CopyFrom(m_colOriginals(intIndex), CopyDepth.Undo, Nothing)
                objShape.Parent = objParent
            Next
        End If
        m_colShapes.Clear()
        m_colOriginals.Clear()
        If m_objPage IsNot Nothing Then
            m_objPage.MovingSelection = False
            m_objPage.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, RectangleF.Empty)
        End If
    End Sub
#End Region

#Region " Applying the matrix "
    ''' <summary>
    ''' Moves the point (in place) through the transformation.
    ''' </summary>
    Public Sub TransformPoint(ByRef pt As PointF)
        Dim aPoints() As PointF = {pt}
        m_objTransformation.TransformPoints(aPoints)
        pt = aPoints(0)
    End Sub

    Public Sub TransformPoints(ByVal aPoints() As PointF)
        If aPoints Is Nothing OrElse aPoints.Length = 0 Then Return
        m_objTransformation.TransformPoints(aPoints)
    End Sub

    ''' <summary>
    ''' Moves the rectangle (in place) to the bounds of its transformed corners, at least szMinimum.
    ''' </summary>
    Public Sub TransformRectangle(ByRef rct As RectangleF, ByVal szMinimum As Size)
        rct = Geometry.TransformRectangle(m_objTransformation, rct)
        If rct.Width < szMinimum.Width Then rct.Width = szMinimum.Width
        If rct.Height < szMinimum.Height Then rct.Height = szMinimum.Height
    End Sub

    ''' <summary>
    ''' A length after the transformation (scaled as the matrix scales).
    ''' </summary>
    Public Overridable Sub TransformScalar(ByRef sngLength As Single)
        Dim aVectors() As PointF = {New PointF(1, 0)}
        m_objTransformation.TransformVectors(aVectors)
        sngLength *= CSng(Math.Sqrt(aVectors(0).X * aVectors(0).X + aVectors(0).Y * aVectors(0).Y))
    End Sub

    ''' <summary>
    ''' An angle after the transformation (turned as the matrix turns).
    ''' </summary>
    Public Overridable Sub TransformAngle(ByRef sngAngle As Single)
        Dim szUnit As SizeF = Geometry.ScalarToVector(1, sngAngle)
        Dim aVectors() As PointF = {New PointF(szUnit.Width, szUnit.Height)}
        m_objTransformation.TransformVectors(aVectors)
        sngAngle = Geometry.VectorAngle(New SizeF(aVectors(0).X, aVectors(0).Y))
    End Sub

    ''' <summary>
    ''' A turning direction (+1 / -1) after the transformation: reversed by a reflection.
    ''' </summary>
    Public Overridable Sub TransformDirection(ByRef intDirection As Integer)
        Dim aElements() As Single = m_objTransformation.Elements
        If aElements(0) * aElements(3) - aElements(1) * aElements(2) < 0 Then intDirection = -intDirection
    End Sub

    ''' <summary>
    ''' Sets the matrix for dragging from ptStart to ptCurrent (grab moves of rotate and scale).
    ''' </summary>
    Public Overridable Sub SetGrabTransform(ByVal ptStart As PointF, ByVal ptCurrent As PointF)
        m_objTransformation = New Matrix
        m_objTransformation.Translate(ptCurrent.X - ptStart.X, ptCurrent.Y - ptStart.Y)
    End Sub

    ''' <summary>
    ''' The point snapped to the angles this transformation offers.
    ''' </summary>
    Public Overridable Function DoSnapAngle(ByVal ptNew As PointF) As PointF
        Return Geometry.AngleSnapPoint(ptNew, m_ptInitial, -1)
    End Function
#End Region

#Region " Verbs and drawing "
    Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        DisposeList()
        Return VerbResult.Destroyed
    End Function

    Public Overrides Function CompleteRetrospective() As VerbResult
        If m_colShapes.Count = 0 Then Return VerbResult.Destroyed
        Return VerbResult.TransformationComplete
    End Function

    Protected Overrides Function CalculateBounds() As RectangleF
        Dim rct As RectangleF = RectangleF.Empty
        For Each objShape As Shape In m_colShapes
            Geometry.Extend(rct, objShape.Bounds)
        Next
        If rct.IsEmpty Then rct = New RectangleF(m_ptInitial, New SizeF(0.1!, 0.1!))
        Return rct
    End Function

    Public Overrides Function RefreshBounds(Optional ByVal bolWithShadow As Boolean = False) As RectangleF
        m_rctBounds = CalculateBounds()
        Return m_rctBounds
    End Function

    Public Overrides Sub Draw(ByVal gr As Canvas, ByVal sngScale As Single, ByVal sngCoordScale As Single, ByVal pnlView As StaticView, ByVal eBuffer As StaticView.InvalidationBuffer, Optional ByVal intFillAlpha As Integer = 255, Optional ByVal intEdgeAlpha As Integer = 255)
        For Each objShape As Shape In m_colShapes
            objShape.Draw(gr, sngScale, sngCoordScale, pnlView, eBuffer, intFillAlpha \ 2 + 64, intEdgeAlpha \ 2 + 64)
        Next
    End Sub

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
    End Sub

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        Return False
    End Function

    Public Overrides Sub Load(ByVal reader As DataReader)
        Throw New InvalidOperationException("Transformations are not saved")
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        Throw New InvalidOperationException("Transformations are not saved")
    End Sub
#End Region

End Class
