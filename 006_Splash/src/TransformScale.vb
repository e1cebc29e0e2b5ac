''' <summary>
''' Scales the selection uniformly about the focus m_ptInitial by the ratio of the current
''' distance to the start distance, both measured along the focus-to-start line.
''' </summary>
Public Class TransformScale
    Inherits TransformFocal

#Region "Variables"

    ''' <summary>
    ''' Negative when the mouse passes to the far side of the focus, which mirrors the shapes
    ''' through the focus.
    ''' </summary>
    Private m_sngScale As Single = 0
    ''' <summary>
    ''' A projected length below base/100 is refused, e.g. with a base of 200 any length under
    ''' 2.
    ''' </summary>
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
    Public Sub New(ByVal ptFocus As PointF, ByVal sngScale As Single)

        MyBase.New(Modes.Move)

        m_ptInitial = ptFocus
        ' Built ready-fixed, so Active is true at once, unlike the matching rotate
        ' constructor.
        m_bolStartFixed = True
        m_sngScale = sngScale
        m_objTransformation = New Drawing2D.Matrix()
        ' Matrix operations prepend by default, so the scale is applied first and then the
        ' translate: p' = s*p + f*(1 - s). This keeps the focus f fixed, e.g. f.X = 10, s = 2
        ' gives 20 - 10 = 10.
        m_objTransformation.Translate(m_ptInitial.X * (1 - m_sngScale), m_ptInitial.Y * (1 - m_sngScale))
        m_objTransformation.Scale(m_sngScale, m_sngScale)

    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property Shape() As Shapes
        Get
            Return Shapes.TransformScale
        End Get
    End Property

    Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes

        ' no snapping
        Return SnapModes.Off

    End Function

    Protected Overrides ReadOnly Property RequiredAllowed() As AllowedActions
        Get
            Return AllowedActions.TransformScale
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

        ' Only the component of the mouse vector along the focus-to-start line counts, so
        ' sideways motion leaves the scale unchanged.
        Dim szScale As SizeF = Geometry.VectorTo(m_ptInitial, m_ptStart)
        Dim sngBaseLength As Single = Geometry.Length(szScale)
        Dim sngLength As Single = Geometry.ProjectionScalar(Geometry.VectorTo(m_ptInitial, pt), szScale)

        ' A refused position leaves the previous matrix in place, so the last acceptable scale
        ' stays on screen.
        If sngLength = 0.0F Or Math.Abs(sngLength) < sngBaseLength / MAXIMUMSHRINKAGE Then
            ' Avoid nasty accidents such as zooming to infinite magnification
            Return VerbResult.Rejected
        Else
            ' Example: a base of 50 and a projected length of 75 give a scale of 1.5.
            m_sngScale = sngLength / sngBaseLength

            ' apply it
            m_objTransformation = New Drawing2D.Matrix()
            m_objTransformation.Translate(m_ptInitial.X * (1 - m_sngScale), m_ptInitial.Y * (1 - m_sngScale))
            m_objTransformation.Scale(m_sngScale, m_sngScale)

            MatrixChanged()
            Return VerbResult.Continuing
        End If

    End Function

    ''' <summary>
    ''' The base vector comes from the stored m_ptStart, and the ptStart argument is not read.
    ''' Too small a length resets to the identity matrix with scale 1, where FloatFinal refuses
    ''' and keeps the previous matrix.
    ''' </summary>
    Public Overrides Sub SetGrabTransform(ByVal ptStart As PointF, ByVal ptCurrent As PointF)

        ' find the base vector and length
        Dim szScale As SizeF = Geometry.VectorTo(m_ptInitial, m_ptStart)
        Dim sngBaseLength As Single = Geometry.DistanceBetween(m_ptInitial, m_ptStart)

        ' work out the current scale factor being the projection of this length on to the base vector
        Dim sngLength As Single = Geometry.ProjectionScalar(Geometry.VectorTo(m_ptInitial, ptCurrent), szScale)

        ' apply it
        m_objTransformation = New Drawing2D.Matrix()

        If sngLength = 0.0F Or Math.Abs(sngLength) < sngBaseLength / MAXIMUMSHRINKAGE Then
            m_sngScale = 1
        Else
            m_sngScale = sngLength / sngBaseLength
            m_objTransformation.Translate(m_ptInitial.X * (1 - m_sngScale), m_ptInitial.Y * (1 - m_sngScale))
            m_objTransformation.Scale(m_sngScale, m_sngScale)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' m_ptInitial is the scaling focus, and ptStart sets the base length that corresponds to a
    ''' scale of 1.
    ''' </summary>
    Public Shared Function CreateForGrabMove(ByVal ptCentre As PointF, ByVal ptStart As PointF) As TransformScale

        ' note confusion over what is the focus
        ' for transformation rotate operations, the centre of the rotation is the FOCUS and m_ptInitial!!!
        ' For start, ptCentre is the rubber grab centre and is in fact the start point
        Dim objXform As New TransformScale(Transformation.Modes.Move)
        objXform.m_ptInitial = ptCentre
        objXform.m_ptStart = ptStart
        objXform.m_bolStartFixed = True

        Return objXform

    End Function

    ''' <summary>
    ''' Exposes prompts to the system for display
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GetPrompts() As List(Of Prompt)

        Dim lstPrompts As New List(Of Prompt)

        If Not m_bolStartFixed Then
            ' still choosing the focus
            lstPrompts.Add(New Prompt(ShapeVerbs.Choose Or ShapeVerbs.Complete, "TransformScale_Select", "TransformScale_Focus", ""))
            lstPrompts.Add(New Prompt(ShapeVerbs.Cancel, "CancelTransformMove", "CancelAll", ""))
        Else
            ' moving with selections
            If Me.m_eMode = Modes.Copy Then
                lstPrompts.Add(New Prompt(ShapeVerbs.Choose, "TransformAny_ChooseCopy", "TransformScale_Choose", ""))
                lstPrompts.Add(New Prompt(ShapeVerbs.Complete, "TransformAny_FinishCopy", "TransformScale_FinishCopy", ""))
                lstPrompts.Add(New Prompt(ShapeVerbs.Cancel, "CancelTransformCopy", "CancelAll", ""))
            Else
                lstPrompts.Add(New Prompt(ShapeVerbs.Choose Or ShapeVerbs.Complete, "TransformAny_FinishMove", "TransformScale_FinishMove", ""))
                lstPrompts.Add(New Prompt(ShapeVerbs.Cancel, "CancelTransformMove", "CancelAll", ""))
            End If

        End If

        Return lstPrompts

    End Function

    Public Overrides Sub TransformAngle(ByRef sngAngle As Single)
        ' no change
    End Sub

    Public Overrides Sub TransformDirection(ByRef intDirection As Integer)
        ' no change
    End Sub

    Public Overrides Sub TransformScalar(ByRef sngLength As Single)
        ' The magnitude is used so lengths stay positive when a negative scale mirrors the
        ' shapes.
        sngLength *= Math.Abs(m_sngScale)
    End Sub

#End Region

End Class
