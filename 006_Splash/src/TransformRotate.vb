''' <summary>
''' Rotates the selection about the focus m_ptInitial by the angle swept from m_ptStart to the
''' current point.
''' </summary>
Public Class TransformRotate
    Inherits TransformFocal

#Region "Variables"

    ''' <summary>
    ''' Radians, anticlockwise; converted to degrees whenever a Matrix is built, since
    ''' Matrix.RotateAt takes degrees.
    ''' </summary>
    Private m_sngAngle As Single = 0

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
    ''' Called by Xlate to create a rotation which will give a final geometry as if a shape had been
    ''' drawn residing on this focus and angle.
    ''' </summary>
    ''' <param name="ptFocus">The focus about which to rotate</param>
    ''' <param name="sngAngle">The rotation angle in radians anticlockwise</param>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------------------------
    Public Sub New(ByVal ptFocus As PointF, ByVal sngAngle As Single)

        ' Unlike the scale constructors, m_bolStartFixed is left False here, so Active returns
        ' False for an object built this way.
        MyBase.New(Modes.Move)

        m_sngAngle = sngAngle
        m_ptInitial = ptFocus
        m_objTransformation = New Drawing2D.Matrix()
        m_objTransformation.RotateAt(Geometry.Degrees(m_sngAngle), m_ptInitial)

    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property Shape() As Shapes
        Get
            Return Shapes.TransformRotate
        End Get
    End Property

    Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes

        ' we never offer positional snapping here, and we can only convert
        ' an angle snap if we are on the second point (meaning we have defined
        ' the focus and want to snap the angle)
        If (eRequested = SnapModes.Angle Or eRequested = SnapModes.Grid) And Me.m_bolStartFixed Then
            Return SnapModes.Angle
        Else
            Return SnapModes.Off
        End If

    End Function

    Public Overrides Function DoSnapAngle(ByVal ptNew As System.Drawing.PointF) As System.Drawing.PointF
        ' the focus (m_ptStart) lies on the angle grid defined by m_ptInitial
        Return Geometry.AngleSnapPointRelative(ptNew, m_ptInitial, m_ptStart)
    End Function

    Protected Overrides ReadOnly Property RequiredAllowed() As AllowedActions
        Get
            Return AllowedActions.TransformRotate
        End Get
    End Property

    Protected Overrides ReadOnly Property RequiredAllowedMessage() As String
        Get
            Return Strings.Item("Cannot_Rotate", False)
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
    ''' <returns>A result for the shape system</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------- 
    Protected Overrides Function FloatFinal(ByVal pt As PointF) As VerbResult
        ' m_ptStart is the reference ray, so the rotation is zero whenever the mouse lies on
        ' the line from the focus through the start click.
        SetGrabTransform(m_ptStart, pt)
        MatrixChanged()
        Return VerbResult.Continuing
    End Function

#End Region

#Region "Grab move"

    ''' <summary>
    ''' Builds the rotation already in its final stage, with focus and start set and Active
    ''' true, so a grab drag goes straight to SetGrabTransform.
    ''' </summary>
    Public Shared Function CreateForGrabMove(ByVal ptCentre As PointF, ByVal ptStart As PointF) As TransformRotate

        ' note confusion over what is the focus
        ' for transformation rotate operations, the centre of the rotation is the FOCUS and m_ptInitial!!!
        ' For start, ptCentre is the rubber grab centre and is in fact the start point
        Dim objXform As New TransformRotate(Transformation.Modes.Move)
        objXform.m_ptInitial = ptCentre
        objXform.m_ptStart = ptStart
        objXform.m_bolStartFixed = True

        Return objXform

    End Function

    Public Overrides Sub SetGrabTransform(ByVal ptStart As PointF, ByVal ptCurrent As PointF)

        ' find the start and current angles
        Dim sngAngle0 As Single = Geometry.VectorAngle(m_ptInitial, ptStart)
        Dim sngAngle1 As Single = Geometry.VectorAngle(m_ptInitial, ptCurrent)

        ' then find the rotation from angle0 to angle 1
        m_sngAngle = Geometry.AngleBetween(sngAngle0, sngAngle1, False)

        ' A fresh matrix on each call keeps rotations from accumulating across mouse moves;
        ' each call gives the total rotation from the start.
        m_objTransformation = New Drawing2D.Matrix()
        m_objTransformation.RotateAt(Geometry.Degrees(m_sngAngle), m_ptInitial)

    End Sub

#End Region

    ''' <summary>
    ''' Exposes prompts to the system for display
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GetPrompts() As List(Of Prompt)

        Dim lstPrompts As New List(Of Prompt)

        ' Choose and Complete share one prompt until the start is fixed. In Copy mode they
        ' separate afterwards, Choose making another copy and Complete finishing.
        If Not m_bolStartFixed Then
            ' still choosing the focus
            lstPrompts.Add(New Prompt(ShapeVerbs.Choose Or ShapeVerbs.Complete, "TransformRotate_Select", "TransformRotate_Focus", ""))
            lstPrompts.Add(New Prompt(ShapeVerbs.Cancel, "CancelTransformMove", "CancelAll", ""))
        Else
            ' chosen focus and rotation shown
            If Me.m_eMode = Modes.Copy Then
                lstPrompts.Add(New Prompt(ShapeVerbs.Choose, "TransformAny_ChooseCopy", "TransformRotate_Choose", ""))
                lstPrompts.Add(New Prompt(ShapeVerbs.Complete, "TransformAny_FinishCopy", "TransformRotate_FinishCopy", ""))
                lstPrompts.Add(New Prompt(ShapeVerbs.Cancel, "CancelTransformCopy", "CancelAll", ""))
            Else
                lstPrompts.Add(New Prompt(ShapeVerbs.Choose Or ShapeVerbs.Complete, "TransformAny_FinishMove", "TransformRotate_FinishMove", ""))
                lstPrompts.Add(New Prompt(ShapeVerbs.Cancel, "CancelTransformMove", "CancelAll", ""))
            End If
        End If

        Return lstPrompts

    End Function

    Public Overrides Sub TransformAngle(ByRef sngAngle As Single)
        ' Stored angles turn with the shape. Direction and length are unaffected by a
        ' rotation.
        sngAngle += m_sngAngle
    End Sub

    Public Overrides Sub TransformDirection(ByRef intDirection As Integer)
        ' no change
    End Sub

    Public Overrides Sub TransformScalar(ByRef sngLength As Single)
        ' no change
    End Sub

#End Region

End Class
