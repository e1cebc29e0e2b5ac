''' <summary>
''' A TransformScale variant that stretches along the X axis or the Y axis only, about the
''' focus.
''' </summary>
Public Class TransformLinearScale
Inherits TransformFocal

' similar to TransformScale, but performs the scaling in one axis only (horizontal or vertical)

#Region "Variables"

Private m_sngScale As Single = 0
Private m_bolHorizontal As Boolean    ' whether stretch occurs in X axis only
Private Const MAXIMUMSHRINKAGE As Single = 100   ' we won't shrink more than 1/100th of the original size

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
Public Sub New(ByVal eMode As Modes)
MyBase.New(eMode)
End Sub

''' ----------------------------------------------------------------------------------------------------
''' <summary>
''' Called by Xlate to create a scale which will give a final scale as if a shape had been
''' drawn residing on this focus but with a rubber band line scale sngScale*1.
''' </summary>
''' <param name="ptFocus">The focus about which to scale</param>
''' <param name="sngScale"></param>
''' <remarks></remarks>
''' ---------------------------------------------------------------------------------------------------
Public Sub New(ByVal ptFocus As PointF, ByVal sngScale As Single, ByVal bolHorizontal As Boolean)

MyBase.New(Modes.Move)

m_ptInitial = ptFocus
m_bolStartFixed = True
m_sngScale = sngScale
m_bolHorizontal = bolHorizontal
' m_bolHorizontal must be set before this call, since it chooses the axis.
SetTransformation()

End Sub

#End Region

#Region "Properties"

Public Overrides ReadOnly Property Shape() As Shapes
Get
Return Shapes.TransformLinearScale
End Get
End Property

Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes

' no snapping
Return SnapModes.Off

End Function

Protected Overrides ReadOnly Property RequiredAllowed() As AllowedActions
Get
Return AllowedActions.TransformLinearStretch
End Get
End Property

Protected Overrides ReadOnly Property RequiredAllowedMessage() As String
Get
Return Strings.Item("Cannot_Resize", False)
End Get
End Property

#End Region

#Region "Methods"

#Region "Float"

''' -----------------------------------------------------------------------------
''' <summary>
''' Floats the current selection when everything is defined, ready for another
''' left click to complete the operation.
''' </summary>
''' <param name="pt">The mouse position in drawing coordinates</param>
''' <remarks></remarks>
''' ----------------------------------------------------------------------------- 
Protected Overrides Function FloatFinal(ByVal pt As PointF) As VerbResult
Return VerbResult.Rejected
End Function

Public Overrides Sub SetGrabTransform(ByVal ptStart As PointF, ByVal ptCurrent As PointF)

' find the base vector and length
Dim szScale As SizeF = Geometry.VectorTo(m_ptInitial, m_ptStart)
Dim sngBaseLength As Single = Geometry.DistanceBetween(m_ptInitial, m_ptStart)

' work out the current scale factor being the projection of this length on to the base vector
Dim sngLength As Single = Geometry.ProjectionScalar(Geometry.VectorTo(m_ptInitial, ptCurrent), szScale)

' apply it
If sngLength = 0.0F Or Math.Abs(sngLength) < sngBaseLength / MAXIMUMSHRINKAGE Then
m_objTransformation = New Drawing2D.Matrix()
m_sngScale = 1
Else
m_sngScale = sngLength / sngBaseLength
SetTransformation()
End If

End Sub

#End Region

Private Sub SetTransformation()

' set the transformation
m_objTransformation = New Drawing2D.Matrix()

If m_bolHorizontal Then
' Same fixed-focus formula on one axis: x' = s*x + fX*(1 - s), e.g. fX = 10, s = 3
' gives x' = 3x - 20, and 10 maps to 10.
m_objTransformation.Translate(m_ptInitial.X * (1 - m_sngScale), 0)
m_objTransformation.Scale(m_sngScale, 1)
Else
m_objTransformation.Translate(0, m_ptInitial.Y * (1 - m_sngScale))
m_objTransformation.Scale(1, m_sngScale)
End If

End Sub

Public Shared Function CreateForGrabMove(ByVal ptCentre As PointF, ByVal ptStart As PointF) As TransformLinearScale

' note confusion over what is the focus
' for transformation rotate operations, the centre of the rotation is the FOCUS and m_ptInitial!!!
' For start, ptCentre is the rubber grab centre and is in fact the start point
Dim objXform As New TransformLinearScale(Transformation.Modes.Move)

objXform.m_ptInitial = ptCentre
objXform.m_ptStart = ptStart
' Horizontal only when the start and the centre share Y to within 0.05; any other
' drag, diagonal included, stretches vertically.
objXform.m_bolHorizontal = Math.Abs(ptCentre.Y - ptStart.Y) < 0.05F		' horizontal movement
objXform.m_bolStartFixed = True

Return objXform

End Function

Public Overrides Sub TransformAngle(ByRef sngAngle As Single)
' no change
End Sub

Public Overrides Sub TransformDirection(ByRef intDirection As Integer)
' no change
End Sub

Public Overrides Sub TransformScalar(ByRef sngLength As Single)
' no change
End Sub

#End Region

End Class
