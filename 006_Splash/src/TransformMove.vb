Imports System.Drawing.Drawing2D

''' <summary>
''' Moves (or copies) the selected shapes by the vector dragged: the first click picks up the
''' selection, the next puts it down. Made with a shape (New(Shape)) it instead places transformed
''' copies of that shape, e.g. for stamping palette shapes.
''' </summary>
Public Class TransformMove
    Inherits Transformation

    ''' <summary>
    ''' The shape placed by a template move (New(Shape)), Nothing for moving the selection.
    ''' </summary>
    Private ReadOnly m_shpTemplate As Shape
    Private m_bolStarted As Boolean = False

    Public Sub New(ByVal eMode As Modes)
        MyBase.New(eMode)
    End Sub

    Public Sub New(ByVal shpTemplate As Shape)
        MyBase.New(Modes.Copy)
        m_shpTemplate = shpTemplate
        m_ptInitial = If(shpTemplate Is Nothing, PointF.Empty, shpTemplate.Middle)
    End Sub

    Public Overrides ReadOnly Property Shape As Shapes
        Get
            Return If(m_eMode = Modes.Copy, Shapes.TransformCopy, Shapes.TransformMove)
        End Get
    End Property

    ''' <summary>
    ''' Limits the vector of a move (e.g. to horizontal or vertical).
    ''' </summary>
    Protected Overridable Sub Constrain(ByRef szTransform As SizeF)
    End Sub

    ''' <summary>
    ''' A copy of the shape at the current position of the move (for template moves this becomes
    ''' the shape placed by the next Choose).
    ''' </summary>
    Public Function Transformed(ByVal objShape As Shape) As Shape
        Dim objNew As Shape = objShape.Clone
        objNew.ApplyTransformation(Me)
        If m_shpTemplate IsNot Nothing Then
            m_colShapes.Clear()
            m_colShapes.Add(objNew)
        End If
        Return objNew
    End Function

    Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes
        ' Angles are snapped from the first point, so only once it is set.
        If eRequested = SnapModes.Angle AndAlso Not m_bolStarted Then Return SnapModes.Off
        Return eRequested
    End Function

    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If m_shpTemplate IsNot Nothing Then Return Float(objPosition)
        m_ptInitial = objPosition.Snapped
        Dim eResult As VerbResult = StartSelection(objPosition.Snapped, objPosition.Page, objPosition.Transaction)
        m_bolStarted = (eResult = VerbResult.Continuing)
        Return eResult
    End Function

    Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Dim sz As SizeF = Geometry.VectorTo(m_ptInitial, objPosition.Snapped)
        Constrain(sz)
        m_objTransformation = New Matrix
        m_objTransformation.Translate(sz.Width, sz.Height)
        If m_shpTemplate IsNot Nothing Then
            For intIndex As Integer = 0 To m_colShapes.Count - 1
                Dim objNew As Shape = m_shpTemplate.Clone
                objNew.ApplyTransformation(Me)
                m_colShapes(intIndex).CopyFrom(objNew, CopyDepth.Transform, Nothing)
            Next
            m_rctBounds = RectangleF.Empty
            Return VerbResult.Continuing
        End If
        If m_bolStarted Then MatrixChanged()
        Return VerbResult.Continuing
    End Function

    Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Float(objPosition)
        If m_shpTemplate IsNot Nothing Then
            If objPosition.Transaction Is Nothing Then objPosition.Transaction = New Transaction
            For Each objShape As Shape In m_colShapes
                objPosition.Page.AddNew(objShape, objPosition.Transaction)
            Next
            m_colShapes.Clear()
            Return VerbResult.Continuing
        End If
        If Not m_bolStarted Then Return Start(objPosition)
        m_bolStarted = False
        Return DoTransform(objPosition, False)
    End Function

    Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Return Choose(objPosition)
    End Function

    Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        m_bolStarted = False
        If m_shpTemplate IsNot Nothing Then
            m_colShapes.Clear()
            Return VerbResult.Destroyed
        End If
        Return MyBase.Cancel(objPosition)
    End Function

    ''' <summary>
    ''' The shift (sizShift) which puts one of the moving points onto a target of another shape of
    ''' the page within a few pixels; False if none is near. sngDistance is how far it was.
    ''' </summary>
    Public Shared Function Snap(ByVal colPoints As List(Of UserSocket), ByVal sngZoom As Single, ByVal objPage As Page, ByVal objMoving As Shape, ByVal ptMiddle As PointF, ByVal bolIncludeGrid As Boolean, ByRef sizShift As SizeF, ByRef sngDistance As Single) As Boolean
        sngDistance = Single.MaxValue
        If objPage Is Nothing OrElse colPoints Is Nothing Then Return False
        Dim sngLimit As Single = Splash.Shape.HITTOLERANCE * 2 / Math.Max(sngZoom, 0.01!)
        For Each objPoint As UserSocket In colPoints
            Dim ptSnapped As PointF = EditableView.ClickPosition.SnapPoint(objPoint.Position, objPage, sngZoom, SnapModes.Shape, objMoving)
            If bolIncludeGrid AndAlso Geometry.ApproxEqual(ptSnapped, objPoint.Position) Then ptSnapped = objPage.SnapToGrid(objPoint.Position)
            Dim sngThis As Single = Geometry.DistanceBetween(ptSnapped, objPoint.Position)
            If sngThis > 0 AndAlso sngThis <= sngLimit AndAlso sngThis < sngDistance Then
                sngDistance = sngThis
                sizShift = Geometry.VectorTo(objPoint.Position, ptSnapped)
            End If
        Next
        Return sngDistance < Single.MaxValue
    End Function

    Public Overrides Function GetPrompts() As List(Of Prompt)
        Dim col As New List(Of Prompt)
        col.Add(New Prompt(ShapeVerbs.Choose Or ShapeVerbs.Complete, If(m_bolStarted, "TransformAny_FinishMove", "TransformMove_Select"), "TransformMove_Choose", ""))
        col.Add(New Prompt(ShapeVerbs.Cancel, "CancelTransformMove", "CancelAll", ""))
        Return col
    End Function

End Class
