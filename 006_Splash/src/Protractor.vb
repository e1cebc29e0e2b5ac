Imports Splash.EditableView
''' <summary>
''' Three-point measure: m_ptOrigin is the centre, m_ptEnd fixes the baseline, and m_ptThird gives
''' the measured direction.
''' </summary>
<Serializable()> Public Class Protractor
  Inherits Measure

  Private Const MINIMUMRADIUS As Single = 50
  Private Const SMALLTICK As Single = 3
  Private Const BIGTICK As Single = 8

  Private m_ptThird As PointF = PointF.Empty
  Private m_sngAngle As Single
  ''' <summary>
  ''' Once decided, this stays fixed until FloatAll sees an angle near zero, so a sweep past half a
  ''' turn keeps its side.
  ''' </summary>
  Private m_intDirection As Integer = 0 '  0 = haven't decided, 1 = clockwise, -1 = anticlockwise
  Private m_sngRadius As Single
  Private m_sngBaseAngle As Single
  Private m_ptOtherEnd As PointF
  Private m_bolCompleted As Boolean = False

  Public Overrides ReadOnly Property Shape() As Shapes
    Get
      Return Shapes.Protractor
    End Get
  End Property

  Public Overrides ReadOnly Property Value() As Single
    Get
      ' Anticlockwise angles are stored negative, so the reported value drops the sign.
      Return Math.Abs(m_sngAngle)
    End Get
  End Property

  Public Overrides Function StatusInformation(bolOngoing As Boolean) As String
    If Not m_bolEndFixed Then
      Return ""
    Else
      Return FormatAngle(Value)
    End If
  End Function

  Private ReadOnly Property Is360() As Boolean
    Get
      ' With a direction chosen, a magnitude over PI means the whole circle is drawn and ticked to
      ' 360.
      If m_intDirection = 0 Then Return False Else Return Math.Abs(m_sngAngle) > PI
    End Get
  End Property

  Public Overrides ReadOnly Property Flags As GeneralFlags
    Get
      ' Keyboard users keep the protractor once the baseline is fixed, even if the tool is
      ' abandoned.
      If AM.CurrentConfig.Keyboard_User AndAlso m_bolEndFixed Then
        Return MyBase.Flags Or GeneralFlags.StoreIfAbandoned
      Else
        Return MyBase.Flags
      End If
    End Get
  End Property

  Public Overrides Function GetPrompts() As List(Of Prompt)
    Dim lst As New List(Of Prompt)
    If Not m_bolEndFixed Then
      lst.Add(New Prompt(ShapeVerbs.Choose, "Protractor_Choose", "Protractor_Choose", ""))
      lst.Add(New Prompt(ShapeVerbs.Cancel, "Protractor_Cancel1", "Protractor_Cancel1", ""))
    Else
      lst.Add(New Prompt(ShapeVerbs.Choose, "Protractor_Complete", "Protractor_Complete", ""))
      lst.Add(New Prompt(ShapeVerbs.Cancel, "Protractor_Cancel2", "Protractor_Cancel2", ""))
      lst.Add(New Prompt(ShapeVerbs.Info, "Prompts_Protractor_360", "Prompts_Protractor_360", ""))
    End If
    Return lst
  End Function

  Public Overrides Function SnapNext(eRequested As SnapModes) As SnapModes
    If eRequested = SnapModes.Socket Or eRequested = SnapModes.Angle Then
      Return SnapModes.Off
    Else
      Return eRequested
    End If
  End Function

  Public Overrides ReadOnly Property Allows As AllowedActions
    Get
      Return MyBase.Allows Or AllowedActions.TransformMove
    End Get
  End Property

  Public Overrides Function Middle() As System.Drawing.PointF
    Return m_ptOrigin
  End Function

  ''' <summary>
  ''' Each Cancel undoes one stage: first a Complete, then the third point and baseline fix, and
  ''' only then destroys the shape.
  ''' </summary>
  Public Overrides Function Cancel(objPosition As ClickPosition) As VerbResult
    If m_bolCompleted Then
      m_bolCompleted = False
      'Just cancelling the last Complete action.. put back the protractor and wait for another Choose1
      Return VerbResult.Continuing
    ElseIf Not m_ptThird.IsEmpty Then
      m_ptThird = PointF.Empty
      m_bolEndFixed = False
      Return VerbResult.Continuing
    Else
      'Escape
      Return VerbResult.Destroyed
    End If
  End Function

  Public Overrides Function Choose(objPosition As ClickPosition) As VerbResult

    Float(objPosition)

    If Not m_bolEndFixed Then
      ' The baseline must be at least 0.05 long to give a usable base angle; shorter clicks are
      ' refused.
      If DirtyDistance(m_ptOrigin, m_ptEnd) < 0.05F Then
        Return VerbResult.Rejected
      Else
        m_bolEndFixed = True

        '  Reset the direction so it can head the other way now.
        m_intDirection = 0
        Return VerbResult.Continuing
      End If

    Else
      '  Use Complete
      Return CompleteRetrospective()

    End If

  End Function

  Public Overrides Function Complete(objPosition As ClickPosition) As VerbResult
    Float(objPosition)
    Return CompleteRetrospective()
  End Function

  Public Overrides Function CompleteRetrospective() As VerbResult
    ' A completion needs a third point, a non-zero angle and a chosen direction.
    If m_ptThird.IsEmpty Then
      Return VerbResult.Rejected
    ElseIf Math.Abs(m_sngAngle) < 0.0005F Or m_intDirection = 0 Then
      Return VerbResult.Rejected
    Else
      '  Indicate Cancel pops next object, and Choose1 should call Complete (repositions protractor)
      m_bolCompleted = True
      Return VerbResult.Completed
    End If

  End Function

  Public Overrides Function Float(objPosition As ClickPosition) As VerbResult

    Dim objClick As PointF

    ' Bounds are cleared here so they are recalculated after any point moves.
    m_rctBounds = RectangleF.Empty

    objClick = objPosition.Snapped

    If Not m_bolEndFixed Then
      If DirtyDistance(m_ptOrigin, objClick) > 0.05F Then
        m_ptEnd = objClick
        m_sngBaseAngle = VectorAngle(VectorTo(m_ptOrigin, objClick))
      Else
        Return VerbResult.Unchanged
      End If
    Else
      ' The third point is ignored near the centre because its direction from the origin is
      ' undefined there.
      If DirtyDistance(m_ptOrigin, objClick) < 0.05F Then
        '  Close to the origin - floating the 3rd point at the origin will not work
        Return VerbResult.Unchanged
      Else
        m_ptThird = objClick
        FloatAll()
      End If
    End If

    Return VerbResult.Continuing

  End Function

  Private Sub FloatAll()

    Dim sizVector As SizeF

    sizVector = VectorTo(m_ptOrigin, m_ptThird)

    '  We need the base radius to be a minimum size - otherwise we will have problems
    '  finding the 3rd point (needs origin, base radius and angle to get this).. if we
    '  want the radius to be larger than it is, we want to push the origin~third line out
    '  without changing its angle.

    m_sngRadius = Length(sizVector)
    If m_sngRadius < MINIMUMRADIUS Then
      ' Scales the vector out along the same direction, e.g. a third point 25 away is pushed to 50
      ' (factor 2), keeping the angle.
      m_ptThird = m_ptOrigin + MultiplyBy(sizVector, MINIMUMRADIUS / m_sngRadius)
      m_sngRadius = MINIMUMRADIUS
      sizVector = VectorTo(m_ptOrigin, m_ptThird)
    End If

    '  Get the angle between origin~base and origin~third
    m_sngAngle = NormaliseAngle(VectorAngle(sizVector) - m_sngBaseAngle)

    '  Decide which way we're going - from now on the sign of this angle will determine
    '  the direction in which the shape is drawn.
    If m_intDirection = 0 Then
      ' The first side the user moves to wins: a normalised angle of 3*PI/2 sets direction -1.
      m_intDirection = If(m_sngAngle > Math.PI, -1, 1)
    End If

    '  If we're trying to go AntiClockwise, fix the angle so it is negative to indicate this.
    If m_intDirection < 0 Then m_sngAngle -= (2 * PI)

    ' Near zero the direction is released so the next move may pick either side; the end points
    ' are left as they were.
    If Math.Abs(m_sngAngle) < 0.01F Then
      m_intDirection = 0
      Return
    End If

    ' The baseline end is re-placed at the radius, and m_ptOtherEnd diametrically opposite, so the
    ' baseline always spans the circle.
    sizVector = ScalarToVector(m_sngRadius, m_sngBaseAngle)
    m_ptEnd = PointF.Add(m_ptOrigin, sizVector)
    m_ptOtherEnd = PointF.Subtract(m_ptOrigin, sizVector)

  End Sub

  Protected Overrides Function CalculateBounds() As RectangleF
    If Not m_bolEndFixed Then
      '  Line New
      '  Start by adding each vertex separately.
      Dim rct As New RectangleF(m_ptOrigin.X, m_ptOrigin.Y, 1, 1)
      Extend(rct, m_ptEnd)
      Return rct

    ElseIf Is360 Then
      '  From origin, the circle's radius reaches this much further
      Return RectangleFromPoint(m_ptOrigin, m_sngRadius)

    Else
      '  Get the two lines
      Dim rct As RectangleF
      ' Starts from the two diameter ends; the half disc can only bulge further at its compass
      ' extremes.
      rct = New RectangleF(m_ptEnd, New SizeF(1, 1))
      Extend(rct, m_ptOtherEnd)

      '  to the circle's edge if they're in the arc (within an arc pi each way)
      If m_intDirection <> 0 Then
        ' The offsets show angle 0 is straight up (negative Y) and PI/2 is +X; each extreme counts
        ' only if it lies in the half arc.
        If PartCircle.ArcIncludes(m_sngBaseAngle, m_sngBaseAngle + (m_intDirection * Math.PI), m_intDirection, 0) Then
          Extend(rct, PointF.Add(m_ptOrigin, New SizeF(0, -m_sngRadius)))
        End If
        If PartCircle.ArcIncludes(m_sngBaseAngle, m_sngBaseAngle + (m_intDirection * Math.PI), m_intDirection, PI / 2) Then
          Extend(rct, PointF.Add(m_ptOrigin, New SizeF(m_sngRadius, 0)))
        End If
        If PartCircle.ArcIncludes(m_sngBaseAngle, m_sngBaseAngle + (m_intDirection * Math.PI), m_intDirection, PI) Then
          Extend(rct, PointF.Add(m_ptOrigin, New SizeF(0, m_sngRadius)))
        End If
        If PartCircle.ArcIncludes(m_sngBaseAngle, m_sngBaseAngle + (m_intDirection * Math.PI), m_intDirection, 3 * PI / 2) Then
          Extend(rct, PointF.Add(m_ptOrigin, New SizeF(-m_sngRadius, 0)))
        End If
      End If

      Return rct

    End If

  End Function

  Public Overrides Function HitTestDetailed(ptClick As PointF, sngScale As Single, bolTreatAsFilled As Boolean) As Boolean

    Dim sngAngle As Single
    Dim sngHitAngle As Single

    '  Clearly if the click is outside the rectangle's radius, we can ignore.

    sngAngle = DistanceBetween(ptClick, m_ptOrigin)
    ' sngAngle holds a distance here, not an angle.
    If sngAngle > m_sngRadius Then
      Return False
    ElseIf sngAngle < 0.05F Then
      Return True
    End If

    '  Make sure that the clicked angle is within the sector

    sngHitAngle = VectorAngle(m_ptOrigin, ptClick)
    ' When the full circle is drawn any angle counts; otherwise only the half disc from the
    ' baseline through PI in m_intDirection counts as a hit.
    If Not Is360 AndAlso Not PartCircle.ArcIncludes(m_sngBaseAngle, m_sngBaseAngle + (m_intDirection * Math.PI), m_intDirection, sngHitAngle) Then
      Return False
    Else
      Return True
    End If

  End Function

  Public Overrides Function GetGrabSpots(sngScale As Single) As List(Of GrabSpot)
    Dim objResult As New List(Of GrabSpot)
    objResult.Add(New GrabSpot(Me, GrabTypes.Invisible, m_ptEnd, 1))
    objResult.Add(New GrabSpot(Me, GrabTypes.Invisible, m_ptThird, 2))
    Return objResult
  End Function

  Public Overrides Function StartGrabMove(objGrab As GrabMovement) As Boolean
    MyBase.StartGrabMove(objGrab)
    ' Grab moves keep only shape snapping; every other mode is turned off.
    If objGrab.SnapMode <> SnapModes.Shape Then objGrab.SnapMode = SnapModes.Off
    Return True
  End Function

  Protected Overrides Sub DoGrabMove(objMove As GrabMovement)
    Select Case objMove.GrabType

      Case GrabTypes.Move
        ' All points are transformed, then FloatAll rebuilds the radius, angle and diameter ends
        ' from the moved third point.
        objMove.Transform.TransformPoint(m_ptOrigin)
        objMove.Transform.TransformPoint(m_ptEnd)
        objMove.Transform.TransformPoint(m_ptOtherEnd)
        objMove.Transform.TransformPoint(m_ptThird)
        FloatAll()

      Case GrabTypes.Invisible
        Select Case objMove.ShapeIndex
          Case 0 : m_ptOrigin = objMove.Current.Snapped
          ' Moving the end also turns the baseline; FloatAll then pulls m_ptEnd back to the radius
          ' along the new base angle.
          Case 1 : m_ptEnd = objMove.Current.Snapped : m_sngBaseAngle = VectorAngle(VectorTo(m_ptOrigin, m_ptEnd))
          Case 2 : m_ptThird = objMove.Current.Snapped
        End Select
        FloatAll()

    End Select

  End Sub

  Protected Overrides Sub PrepareDraw(objResources As DrawResources)
    MyBase.PrepareDraw(objResources)
    objResources.CentrePen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.FillAlpha, Color.Black), 11 / 25)
    objResources.CustomPen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.FillAlpha, Color.FromArgb(AM.CurrentConfig.ReadInteger(Config.Measure_Indicator_Colour, Config.Measure_Indicator_Default))), 11 / 25)
  End Sub

  Protected Overrides Sub PrepareHighlight(objResources As DrawResources)
    MyBase.PrepareHighlight(objResources)
    objResources.CentrePen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.FillAlpha, Color.Black), 9 / 25)
  End Sub

  Protected Overrides Sub InternalDraw(gr As Canvas, objResources As DrawResources)

    Dim rctDrawn As RectangleF

    ' Before the baseline is fixed, or while no side is chosen, only the baseline is shown.
    If Not m_bolEndFixed Or m_intDirection = 0 Then

      If Not objResources.MainPen Is Nothing Then
        gr.DrawLine(m_ptOrigin, m_ptEnd, objResources.MainPen)
      End If

    Else
      '  Get a rectangle describing the arc of the protractor
      rctDrawn = New RectangleF(m_ptOrigin.X - m_sngRadius, m_ptOrigin.Y - m_sngRadius, m_sngRadius * 2, m_sngRadius * 2)

      If Not objResources.MainBrush Is Nothing Then
        '  Filled version is just a half circle

        If Is360 Then
          gr.Ellipse(rctDrawn, Nothing, objResources.MainBrush)
        Else
          ' The sweep of 180 takes the sign of the direction, so the half disc lies on the
          ' measured side.
          gr.FillPie(New RectangleF(rctDrawn.X, rctDrawn.Y, rctDrawn.Width, rctDrawn.Height), Degrees(m_sngBaseAngle - (Math.PI / 2)), 180 * m_intDirection, objResources.MainBrush)
        End If
      End If

      If Not objResources.MainPen Is Nothing Then
        Dim bolOnlyMajor As Boolean
        Dim intActual As Integer
        Dim intRough As Integer
        Dim intEnd As Integer
        Dim sngTickAngle As Single
        Dim sngTickRadius As Single
        Dim ptTickStart As PointF
        Dim ptTickEnd As PointF
        Dim sngTextRadius As Single
        Dim ptTick As PointF
        Dim strNumber As String
        Dim rctCentre As RectangleF

        bolOnlyMajor = AM.CurrentConfig.ReadBoolean("Measure_Large_Text", False)
        ' Large-text thinning of labels applies only to protractors with a radius of 65 or less.
        If m_sngRadius > 65 Then bolOnlyMajor = False

        ' Tick spacing follows on-screen radius: over 80 gives 10 \ 10 = 1 degree, under 25 gives
        ' 10 degrees, otherwise 2 degrees.
        Select Case m_sngRadius * objResources.Scale
          Case Is > 80 : intRough = 10
          Case Is < 25 : intRough = 1
          Case Else : intRough = 5
        End Select

        intEnd = If(Is360, 360, 180)

        For intActual = 0 To intEnd Step 10 \ intRough

          sngTickAngle = m_sngBaseAngle + (Radians(intActual) * m_intDirection)
          ptTickEnd = m_ptOrigin + ScalarToVector(m_sngRadius, sngTickAngle)

          ' Every 10 degrees a long tick is drawn; the rest are short.
          sngTickRadius = If(intActual Mod 10 = 0, BIGTICK, SMALLTICK)

          ptTickStart = m_ptOrigin + ScalarToVector(m_sngRadius - sngTickRadius, sngTickAngle)
          gr.DrawLine(ptTickStart, ptTickEnd, objResources.MainPen)

          ' Labels go only on 10-degree marks, skipping 0, 180 and 360.
          If intActual Mod 10 = 0 And intActual Mod 180 > 0 Then

            ' AndAlso binds tighter than OrElse: past 180, or with bolOnlyMajor, only multiples of
            ' 20 are labelled, e.g. 200 and 220 but not 190.
            If bolOnlyMajor = False AndAlso intActual <= 180 OrElse intActual Mod 20 = 0 Then
              ' Labels sit 1.5 tick lengths in, e.g. 12 inside the rim for a long tick of 8.
              sngTextRadius = m_sngRadius - (sngTickRadius * 1.5)
              ptTick = m_ptOrigin + ScalarToVector(sngTextRadius, sngTickAngle)
              strNumber = intActual.ToString("")
              ' A 14 by 14 box centred on the label point.
              rctCentre = New RectangleF(ptTick.X - 7, ptTick.Y - 7, 14, 14)

              gr.DrawString(strNumber, objResources.Font, objResources.TextBrush, rctCentre, TextLayout)

            End If

          End If

        Next

        '  Draws the line down the middle
        If Not objResources.CentrePen Is Nothing Then
          gr.DrawLine(m_ptEnd, m_ptOtherEnd, objResources.CentrePen)
          ' The second centre line marks the 90-degree mark, a quarter turn from the baseline
          ' toward the measured side.
          gr.DrawLine(m_ptOrigin, m_ptOrigin + ScalarToVector(m_sngRadius, m_sngBaseAngle + (m_intDirection * Math.PI / 2)), objResources.CentrePen)
        End If

        If Not objResources.CustomPen Is Nothing Then
          '  Draws the line down the measure
          Dim ptPoint2 As PointF
          ' m_sngAngle is signed, so this line falls on the measured side either way.
          ptPoint2 = m_ptOrigin + ScalarToVector(m_sngRadius, m_sngBaseAngle + m_sngAngle)
          gr.DrawLine(m_ptOrigin, ptPoint2, objResources.CustomPen)
        End If

      End If

    End If

  End Sub

  Public Overrides Sub CopyFrom(objOther As Datum, eDepth As CopyDepth, mapID As Mapping)
    MyBase.CopyFrom(objOther, eDepth, mapID)

    With CType(objOther, Protractor)
      m_ptThird = .m_ptThird
      m_sngAngle = .m_sngAngle
      m_intDirection = .m_intDirection
      m_sngRadius = .m_sngRadius
      m_sngBaseAngle = .m_sngBaseAngle
      m_ptOtherEnd = .m_ptOtherEnd
      ' Bounds are cleared rather than copied so they are recalculated for this instance.
      m_rctBounds = RectangleF.Empty
      m_bolCompleted = .m_bolCompleted
    End With

  End Sub

  ''' <summary>
  ''' The protractor's own state after Measure's origin, end and fixed baseline: the third point,
  ''' the angle and its direction, the radius, the baseline's angle and far end, and completion.
  ''' </summary>
  Public Overrides Sub Load(reader As DataReader)
    MyBase.Load(reader)
    m_ptThird = reader.ReadPointF
    m_sngAngle = reader.ReadSingle
    m_intDirection = reader.ReadInt32
    m_sngRadius = reader.ReadSingle
    m_sngBaseAngle = reader.ReadSingle
    m_ptOtherEnd = reader.ReadPointF
    m_bolCompleted = reader.ReadBoolean
    m_rctBounds = RectangleF.Empty
  End Sub

  Public Overrides Sub Save(writer As DataWriter)
    MyBase.Save(writer)
    writer.Write(m_ptThird)
    writer.Write(m_sngAngle)
    writer.Write(m_intDirection)
    writer.Write(m_sngRadius)
    writer.Write(m_sngBaseAngle)
    writer.Write(m_ptOtherEnd)
    writer.Write(m_bolCompleted)
  End Sub

End Class
