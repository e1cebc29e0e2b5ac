''' <summary>
''' Provides a horizontal number-line shape that a user steps along. A current value moves in steps,
''' a start marker sits on a stored origin, dots or squares mark the ground covered, and a
''' translucent arrow shows the direction. Choose, Complete, OtherVerb, ClickExisting and
''' CombinedKey all end up changing m_intValue, m_intStored and m_intDirection. ScrollIntoView and
''' the TailAnimation proxy then animate the scroll offset and the trailing arc through
''' AnimationLinear. PrepareDraw builds per-draw brushes that InternalDraw and DrawLabel use and
''' ReleaseDraw disposes, and ValueAt and IntervalLocation share one mapping from value to X. Load,
''' Save and CopyFrom carry the settings fields in a fixed order.
''' </summary>
<Serializable()> _
Public Class NumberLine
	Inherits BaseLine
	Implements ILinearAnimated

	' Class to store properties of a number line

	' Internal variables
	Private m_intTypedNumber As Integer = 0 ' Number currently being typed
	Private Const DEFAULTLINEWIDTH As Single = 1.1				' Inches
	''' <summary>
	''' Ticks extend this far both above and below the line, so each tick is 4 points tall.
	''' </summary>
	Private Const TICKHEIGHT As Single = 2							' Points
	Private Const TICKWIDTH As Single = 0.4							' Points
	Public LabelAlternate As Boolean = False ' Whether to label alternate numbers, for clarity
	''' <summary>
	''' Held in value units, not coordinates; TailAnimation moves it toward m_intValue, and arcs are
	''' drawn only for steps between it and the value.
	''' </summary>
	Private m_sngTailStart As Single = 0 ' Where to start the rotation tail
	Public ShowStart As Boolean = True ' Whether to display a mark at the start loc'n
	''' <summary>
	''' These four are rebuilt in PrepareDraw and disposed in ReleaseDraw, so they never need to
	''' survive serialisation.
	''' </summary>
	<NonSerialized()> Protected m_brStroke As Drawing2D.LinearGradientBrush
	<NonSerialized()> Protected m_pnStroke As Stroke
	<NonSerialized()> Protected m_brHighlight As Fill
	<NonSerialized()> Protected m_brArrow As Fill
	''' <summary>
	''' Created on first use by EnsureTailProxy.
	''' </summary>
	Private m_objTailProxy As TailAnimation = Nothing

	''' <summary>
	''' Passes Me so the style's FirstStyle parameter can read the current direction.
	''' </summary>
	Private Style As NumberLineStyle = New NumberLineStyle(Me)
	Public Overrides ReadOnly Property Shape() As Shapes
		Get
			Return Shapes.NumberLine
		End Get
	End Property
	Public Overrides ReadOnly Property LabelMode() As LabelModes
		Get
			Return LabelModes.IntrinsicOnly
		End Get
	End Property
	''' <summary>
	''' Rejects a font-size increase when "99" no longer fits in 0.95 of an interval (1.9 with
	''' alternate labelling, since only every other number is drawn). For example, with an interval
	''' of 10, a width of 12 exceeds 9.5 and the increase is undone. A decrease is always accepted.
	''' </summary>
	Public Overrides Sub NotifyStyleChanged(ByVal eParameter As Parameters, ByVal intOldValue As Integer, ByVal intNewValue As Integer)
		MyBase.NotifyStyleChanged(eParameter, intOldValue, intNewValue)
		' Check for changes in font size - adjust to keep numbers on one line
		If eParameter = Parameters.FontSize Then
			TextStyle.EnsureFont(m_objFont, -1)
			Dim sizTest As SizeF = NetCanvas.MeasurementInstance.MeasureString("99", m_objFont, 100000, GUIUtilities.StringFormatTopCentre)
			If sizTest.Width > m_sngIntervalWidth * If(LabelAlternate, 1.9, 0.95) AndAlso intOldValue < intNewValue Then
				' Too large - go back
				TextStyle.Size = intOldValue / 100
				' Notifies the base again with old and new swapped, so it sees the reverted
				' change.
				MyBase.NotifyStyleChanged(eParameter, intNewValue, intOldValue)
				TextStyle.EnsureFont(m_objFont, -1)
			Else
				' Stores the height without the 1-point margin that Draw adds, and clears cached
				' bounds so they reflect the new text height.
				m_sngTextHeight = sizTest.Height
				m_rctBounds = Nothing
			End If
		End If
	End Sub
	''' <summary>
	''' 1000 marks "not yet measured"; Draw measures and replaces it when the value is 1000 or more.
	''' </summary>
	Private m_sngTextHeight As Single = 1000
	Public Overrides Function GetPrompts() As List(Of Prompt)
		Return New List(Of Prompt) From {New Prompt(ShapeVerbs.Complete, "NumberLine_Finish", "NumberLine_Finish", ""), New Prompt(ShapeVerbs.Cancel, "CancelAll", "CancelAll", "")}
	End Function
	Public Overrides ReadOnly Property Allows() As AllowedActions
		Get
			' Strips vertex, curve, mirror, rotate, rubber and node editing, and adds Typing.
			Return (MyBase.Allows And Not (AllowedActions.AddVertext Or AllowedActions.CornerCurve Or AllowedActions.Mirror Or AllowedActions.Rotate Or AllowedActions.Rubber Or AllowedActions.AddNode)) _
				Or AllowedActions.Typing
		End Get
	End Property
	Public Overrides Function AllowVerbWhenComplete(ByVal eVerb As frmMain.Verbs) As Boolean
		Return True ' We want some verbs applied to the line for operations
	End Function
	Public Overrides ReadOnly Property Flags() As GeneralFlags
		Get
			Return MyBase.Flags Or GeneralFlags.Activity
		End Get
	End Property
	''' <summary>
	''' Every point counts as a hit, so clicks anywhere in the bounds reach the shape.
	''' </summary>
	Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
		' We override normal hit testing as is a filled shape
		Return True
	End Function
	Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes
		' Cannot snap to shape
		Return If(eRequested = SnapModes.Shape, SnapModes.Off, eRequested)
	End Function
	Public Overrides Property Protect() As ProtectOptions
		Get
			Return MyBase.Protect
		End Get
		Set(ByVal eOptions As ProtectOptions)
			MyBase.Protect = eOptions
			' Points protection is always cleared after the base stores the options, so endpoints
			' stay adjustable; Load does the same.
			m_eProtect = m_eProtect And Not ProtectOptions.Points
		End Set
	End Property

	Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
		' Once both vertices exist the line is placed, so a choose steps the value by IterateStep
		' in the current direction instead of defining a vertex.
		If m_intDefinedVertices = 2 Then
			If objPosition.Transaction IsNot Nothing Then objPosition.Transaction.Edit(Me)
			Dim sngOld As Single = m_intValue
			' ChangeValueTo may clamp, so the sound only plays when the value actually moved.
			Me.ChangeValueTo(m_intValue + m_intDirection * IterateStep)
			If sngOld <> m_intValue Then IterateSound()
			Return VerbResult.Continuing
		Else
			Return MyBase.Choose(objPosition)
		End If
	End Function
	Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
		If m_intDefinedVertices = 2 Then
			' After placement Complete behaves as another step.
			Return Choose(objPosition)
		Else
			Return MyBase.Complete(objPosition)
		End If
	End Function
	Public Overrides Function DoubleClickText() As String
		' Only the teacher gets a double-click action.
		If AM.User <> Users.Teacher Then Return ""
		Return Strings.Item("NumberLine_Properties", False)
	End Function
	Public Overrides Sub DoDoubleClick(ByVal objView As EditableView, ByVal eSource As EditableView.ClickPosition.Sources)
		If AM.User = Users.Teacher Then
			' Store current transaction
			Dim objTrans As New Transaction
			' The transaction records the shape before Reset, so cancelling the dialog undoes both
			' the reset and any edits.
			objTrans.Edit(Me)
			Reset()
			Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
			' Show dialog
			If frmNumberLine.Display(Me, objView) = Windows.Forms.DialogResult.OK Then
				Status = StatusValues.Moved
				AM.StoreNewTransaction(objTrans, False)
			Else
				' Cancelling restores the earlier state, which needs another repaint.
				objTrans.Cancel()
				Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
			End If
		End If
	End Sub
	''' <summary>
	''' Clamping is applied in order. With NoScrolling the value is held within 0 to
	''' HighestDisplayed, then within 0 or -MAXIMUM up to MAXIMUM. For example, with step 2 from 998
	''' upward, 1000 becomes 999. The view then scrolls, the tail animates, pending typed digits are
	''' dropped and the number is spoken.
	''' </summary>
	Private Sub ChangeValueTo(ByVal intValue As Integer)
		m_intValue = intValue
		If NoScrolling Then m_intValue = Math.Min(Math.Max(m_intValue, 0), HighestDisplayed)
		m_intValue = Math.Min(Math.Max(m_intValue, If(NoNegative, 0, -MAXIMUM)), MAXIMUM)
		ScrollIntoView(m_intValue)
		EnsureTailProxy.AnimateTo(m_intValue)
		m_intTypedNumber = 0
		SpeakNumber()
	End Sub
	Protected Overrides Function Reset() As VerbResult
		' Integer.MinValue in InitialStep means no start number, so the value starts at 0.
		m_intValue = If(InitialStep > Integer.MinValue, InitialStep, 0)
		m_intStored = m_intValue
		m_intDirection = StartDirection
		m_sngTailStart = 0
		' Only scrolls when not already at offset 0, so no zero-length scroll animation is
		' started.
		If m_sngScrollOffset <> 0 Then ScrollToOffset(0)
		If InitialStep > Integer.MinValue Then ScrollIntoView(InitialStep)
		m_intTypedNumber = 0
		Return VerbResult.Continuing
	End Function
	Public Overrides Function OtherVerb(ByVal objPosition As EditableView.ClickPosition, ByVal eVerb As frmMain.Verbs) As VerbResult
		If objPosition.Transaction IsNot Nothing Then objPosition.Transaction.Edit(Me)
		' Increment and Decrement only set the direction and restart counting from the current
		' value; CountUpOne and CountDownOne move the value.
		Select Case eVerb
			Case frmMain.Verbs.Increment, frmMain.Verbs.Decrement
				' Reverse ticks but not the number itself
				Dim intD As Integer = If(eVerb = frmMain.Verbs.Increment, 1, -1)
				m_intDirection = intD
				' Making the current value the new start and tail start clears the previously
				' covered markers and arcs.
				m_intStored = m_intValue
				m_sngTailStart = m_intStored
				Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.Bounds Or IShapeParent.ChangeAffects.UpdateVerbButtonApplicability)
				Return VerbResult.Continuing
			Case frmMain.Verbs.CountUpOne, frmMain.Verbs.CountDownOne
				Dim sngOld As Single = m_intValue
				' Iterate number
				Dim intD As Integer = If(eVerb = frmMain.Verbs.CountUpOne, 1, -1)
				ChangeValueTo(m_intValue + intD * IterateStep)
				' Direction follows the net movement from the start. For example, with stored 5
				' and direction +1, two steps down to 3 give direction -1; back at the start it is
				' kept.
				If m_intValue <> m_intStored Then m_intDirection = Math.Sign(m_intValue - m_intStored)
				If sngOld <> m_intValue Then IterateSound()
				Return VerbResult.Continuing
			Case Else
				Return VerbResult.Rejected
		End Select
	End Function
	''' <summary>
	''' Jumps straight to the clicked tick and makes it the new start.
	''' </summary>
	Public Overrides Function ClickExisting(ByVal objPosition As EditableView.ClickPosition) As VerbResult
		If objPosition.Transaction IsNot Nothing Then objPosition.Transaction.Edit(Me)
		' The tail is stopped first so the jump draws no arc.
		RemoveTail()
		Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
		' ValueAt gives a fractional value that Math.Round takes to the nearest tick; halves go to
		' the even tick, so 2.5 gives 2.
		m_intValue = Math.Round(ValueAt(objPosition.Exact.X))
		m_intStored = m_intValue
		m_rctBounds = CalculateBounds()
		SpeakNumber()
		m_intTypedNumber = 0
		Return VerbResult.Continuing
	End Function
	''' <summary>
	''' Speaks the displayed number, (value × MultiplyDisplay100 + StartNumbersAt100) / 100. For
	''' example, value 3, multiply 50 and start 100 give 2.5. In delta mode it speaks the scaled
	''' distance from the start, and a zero distance is silent.
	''' </summary>
	Private Sub SpeakNumber()
		If AM.CurrentConfig.ReadBoolean("Use_Speech", False) Then
			Dim sngNumber As Single
			If SpeakDelta Then
				sngNumber = Math.Abs(m_intValue - m_intStored) * MultiplyDisplay100 / 100
			Else
				sngNumber = (m_intValue * MultiplyDisplay100 + StartNumbersAt100) / 100
			End If
			If Not SpeakDelta OrElse sngNumber <> 0 Then AM.Speech.Speak(sngNumber.ToString)
		End If
	End Sub
	Public Overrides Function CombinedKey(ByVal eKey As System.Windows.Forms.Keys, ByVal ch As Char, ByVal objPage As Page, ByVal bolSimulated As Boolean, ByVal objFromView As EditableView) As VerbResult
		Select Case eKey
			' Alt+Left and Alt+Right shift start and value together by one, regardless of
			' IterateStep, so the line origin is nudged without counting a step.
			Case Keys.Alt Or Keys.Left
				Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
				m_intStored -= 1
				m_intValue = m_intStored
				m_intTypedNumber = 0
				Return VerbResult.Continuing
			Case Keys.Alt Or Keys.Right
				Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
				m_intStored += 1
				m_intValue = m_intStored
				m_intTypedNumber = 0
				Return VerbResult.Continuing
			Case Keys.D0 To Keys.D9 ' Typing direct
				' Digits build a decimal number, e.g. 1 then 2 gives 12. Once the typed number
				' reaches 100, further digits are ignored.
				If m_intTypedNumber >= 100 Then
					Return VerbResult.Unchanged
				Else
					' Asc(ch) - 48 turns the digit character into its value. Since 99 is the last
					' number below 100, the largest reachable is 999, matching MAXIMUM.
					m_intTypedNumber = m_intTypedNumber * 10 + Asc(ch) - 48
					TypedNumberChanged()
					Return VerbResult.Continuing
				End If
			Case Keys.Space
				' With fewer than two vertices Space falls through to the backspace test and then
				' the base handler.
				If m_intDefinedVertices >= 2 Then Return Choose(New EditableView.ClickPosition(PointF.Empty, objPage, objFromView.Zoom, SnapModes.Off, SnapModes.Off, objFromView, EditableView.ClickPosition.Sources.Irrelevant))
		End Select
		' Backspace first removes the last typed digit (12 becomes 1). With nothing typed it steps
		' the value one back toward the start along the current direction, never past it.
		If ch = ChrW(8) Then ' Backspace
			If m_intTypedNumber > 0 Then
				m_intTypedNumber \= 10
				TypedNumberChanged()
				Return VerbResult.Continuing
			ElseIf m_intDirection < 0 Then
				If m_intValue < m_intStored Then m_intValue += 1
				m_intTypedNumber = 0
				Return VerbResult.Continuing
			Else
				If m_intValue > m_intStored Then m_intValue -= 1
				m_intTypedNumber = 0
				Return VerbResult.Continuing
			End If
		End If
		Return MyBase.CombinedKey(eKey, ch, objPage, bolSimulated, objFromView)
	End Function
	''' <summary>
	''' The typed number becomes both value and start, so the start marker moves with it; no
	''' clamping or tail animation is applied here.
	''' </summary>
	Private Sub TypedNumberChanged()
		m_intValue = m_intTypedNumber
		m_intStored = m_intValue
		m_rctBounds = CalculateBounds()
		ScrollIntoView(m_intValue)
		SpeakNumber()
	End Sub
	Private Sub IterateSound()
		If AM.CurrentConfig.ReadBoolean("NumberLine_Sound", False) Then
			' Stopping first restarts the click, so rapid steps each sound.
			AM.Sound.Stop()
			AM.Sound.Stream = My.Resources.AM.TYPEKEY
			AM.Sound.Play()
		End If
	End Sub
	Public Overrides Sub Draw(ByVal gr As Canvas, ByVal sngScale As Single, ByVal sngCoordScale As Single, ByVal pnlView As StaticView, ByVal eBuffer As StaticView.InvalidationBuffer, Optional ByVal intFillAlpha As Integer = 255, Optional ByVal intEdgeAlpha As Integer = 255)
		gr.StartGroup()
		TextStyle.EnsureFont(m_objFont, sngCoordScale)
		' Measured once and cached, with a 1 point margin; the bounds, made with the unmeasured
		' height, are then made again.
		If m_sngTextHeight >= 1000 Then m_sngTextHeight = gr.MeasureString("9,9", m_objFont, 10000, GUIUtilities.StringFormatTopCentre).Height + 1 : m_rctBounds = Nothing
		MyBase.Draw(gr, sngScale, sngCoordScale, pnlView, eBuffer, intFillAlpha, intEdgeAlpha)
		gr.EndGroup()
	End Sub
	Private m_intDirection As Integer = 1 ' Arrow direction
	Private m_intStored As Integer = 0 ' Initial offset
	''' <summary>
	''' Colours follow direction: the main brush marks the new steps, the custom brush marks the
	''' start dot and the custom pen draws ticks. Each takes the draw's alpha when below 255.
	''' </summary>
	Protected Overrides Sub PrepareDraw(ByVal objResources As DrawResources)
		MyBase.PrepareDraw(objResources)
		' Create brushes, also store stroke for DrawTick function to use
		Dim col As Color = If(m_intDirection > 0, Style.PositiveColour, Style.NegativeColour)
		If objResources.EdgeAlpha = 255 Then
			objResources.CustomPen = objResources.Graphics.CreateStroke(LineStyle.Colour, TICKWIDTH)
		Else
			objResources.CustomPen = objResources.Graphics.CreateStroke(Color.FromArgb(objResources.EdgeAlpha, LineStyle.Colour), TICKWIDTH)
		End If
		If objResources.FillAlpha = 255 Then
			objResources.MainBrush = objResources.Graphics.CreateFill(col)
			objResources.CustomBrush = objResources.Graphics.CreateFill(Style.ExistingColour)
		Else
			objResources.MainBrush = objResources.Graphics.CreateFill(Color.FromArgb(objResources.FillAlpha, col))
			objResources.CustomBrush = objResources.Graphics.CreateFill(Color.FromArgb(objResources.FillAlpha, Style.ExistingColour))
		End If

		' The highlight brush exists only when Highlight has entries; DrawLabel tests it for
		' Nothing.
		If Highlight.Length > 0 Then m_brHighlight = objResources.Graphics.CreateFill(Color.FromArgb(objResources.FillAlpha, Color.Cyan))
		' Arrow
		If m_intDirection >= 0 Then
			' The arrow gradient is fainter at the tail end; forward runs faint-left to
			' strong-right and reverse the opposite way.
			m_brArrow = objResources.Graphics.CreateLinearGradientFill(Vertices(0), Vertices(1), Color.FromArgb(10, Color.LightGreen), Color.FromArgb(100, Color.LightGreen))
		Else
			m_brArrow = objResources.Graphics.CreateLinearGradientFill(Vertices(0), Vertices(1), Color.FromArgb(100, Color.Salmon), Color.FromArgb(10, Color.Salmon))
		End If
		' Tail to show line of movement
		If AM.CurrentConfig.ReadBoolean("NumberLine_Tail", False) AndAlso TypeOf objResources.Graphics Is NetCanvas AndAlso Math.Abs(m_sngTailStart - m_intValue) > 0.1 Then
			Dim ptLeading As New PointF(IntervalLocation(m_intValue), Vertices(0).Y)
			' The trailing point sits one further step behind the tail start, against the
			' direction, so the fade starts before the first arc.
			Dim ptTrailing As New PointF(IntervalLocation(m_sngTailStart) - m_sngIntervalWidth * m_intDirection * IterateStep, Vertices(0).Y)
			If Math.Abs(ptLeading.X - ptTrailing.X) > 0.1 Then ' Disable for very small tails
				' Adjust brush so starts transparent at trailing edge
				m_brStroke = New Drawing2D.LinearGradientBrush(ptTrailing, ptLeading, Color.FromArgb(0, Style.ArcColour), Style.ArcColour)
				Dim ctWanted As New Drawing2D.ColorBlend(3)
				ctWanted.Colors(0) = Color.FromArgb(0, Style.ArcColour)
				ctWanted.Colors(1) = Color.FromArgb(0, Style.ArcColour)
				ctWanted.Colors(2) = Style.ArcColour
				ctWanted.Positions(0) = 0
				' The first 1/(1+n) of the gradient stays transparent, where n is the
				' tail-to-value distance. For example, tail 2 and value 5 give 1/4 clear, then a
				' ramp to full colour.
				ctWanted.Positions(1) = 1 / (1 + Math.Abs(m_sngTailStart - m_intValue))
				ctWanted.Positions(2) = 1
				m_brStroke.InterpolationColors = ctWanted
				m_pnStroke = CType(objResources.Graphics, NetCanvas).CreateStroke(m_brStroke, 1)
			End If
		End If
	End Sub
	Protected Overrides Sub ReleaseDraw()
		MyBase.ReleaseDraw()
		' Each is disposed and set to Nothing so the next PrepareDraw starts fresh and a stale
		' highlight or tail is not reused.
		If m_brStroke IsNot Nothing Then m_brStroke.Dispose()
		m_brStroke = Nothing
		If m_pnStroke IsNot Nothing Then m_pnStroke.Dispose()
		m_pnStroke = Nothing
		If m_brHighlight IsNot Nothing Then m_brHighlight.Dispose()
		m_brHighlight = Nothing
		If m_brArrow IsNot Nothing Then m_brArrow.Dispose()
		m_brArrow = Nothing
	End Sub
	Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
		' Draws a number line
		If objResources.MainPen IsNot Nothing Then gr.DrawLine(Vertices(0), Vertices(1), objResources.MainPen)
		' Draw tick marks
		Dim intA As Integer = 22 - 2 * IterateStep
		Dim intSweep As Integer = 180 - intA * 2
		If objResources.CustomPen IsNot Nothing Then
			' Draw tick marks
			Dim intStart As Integer = CInt(Math.Ceiling(ValueAt(Vertices(0).X)))
			Dim intEnd As Integer = CInt(Math.Floor(ValueAt(Vertices(1).X)))
			For i As Integer = intStart To intEnd
				Dim sngX As Single = IntervalLocation(i)
				gr.DrawLine(sngX, Vertices(0).Y + TICKHEIGHT, sngX, Vertices(0).Y - TICKHEIGHT, objResources.CustomPen)
				' Calculate tick bounds
				Dim rctTick As New RectangleF(sngX - m_sngIntervalWidth / 4, Vertices(0).Y - TICKHEIGHT - m_sngIntervalWidth / 2, m_sngIntervalWidth / 2, m_sngIntervalWidth / 2)
				' Spans the IterateStep intervals ending at this tick, so each arc hops from the
				' previous step's tick to this one.
				Dim rctBounds As New Rectangle(CInt(sngX - m_sngIntervalWidth * IterateStep), Vertices(0).Y - m_sngIntervalWidth * 1.1, CInt(m_sngIntervalWidth * IterateStep), CInt(m_sngIntervalWidth))
				' Draw circle if it coincides with stored value (since last movement)
				If i Mod IterateStep = m_intStored Mod IterateStep Then
					' Forward: the start tick gets the existing-colour dot; later ticks up to the
					' value get main-colour dots, with arcs at or beyond the tail start.
					If m_intDirection > 0 And i >= m_intStored Then
						If i <= m_intStored Then
							' Normal
							gr.Ellipse(rctTick, Nothing, objResources.CustomBrush)
						ElseIf i <= m_intValue Then
							' Active area has bolder rectangle
							gr.Ellipse(rctTick, Nothing, objResources.MainBrush)
							If m_pnStroke IsNot Nothing AndAlso i >= m_sngTailStart Then gr.DrawArc(rctBounds, 0 - intA, 0 - intSweep, m_pnStroke)
						End If
					ElseIf m_intDirection < 0 And i < m_intStored AndAlso Not i < m_intValue Then
						If i <= m_intStored And i >= m_intValue Then
							' The marker is shrunk only when intervals are wider than 4, so it
							' never collapses.
							If m_sngIntervalWidth > 4 Then rctTick.Inflate(-1, -1) ' Slightly smaller
							gr.Rectangle(rctTick, Nothing, objResources.MainBrush) ' as only arrowed direction counts
							If m_pnStroke IsNot Nothing AndAlso i < m_sngTailStart + 1 Then gr.DrawArc(rctBounds, 0 - intA, 0 - intSweep, m_pnStroke)
						End If
					End If
				End If
				' Show marker for start position
				If ShowStart AndAlso i = m_intStored AndAlso Not objResources.Highlight AndAlso objResources.EdgeAlpha = 255 AndAlso m_sngTextHeight > 0 Then
					gr.DrawImage("NumberLineStart_64", 64, StartMarkerBounds())
				End If
			Next
		End If
		' The arrow is painted last, over the ticks and markers.
		If m_brArrow IsNot Nothing Then DrawArrow(gr)
	End Sub
	''' <summary>
	''' Arrow outline in unit coordinates. X runs along the line from 0 to 1; Y is a fraction of the
	''' height measured up from the bottom. The shaft spans 0.3 to 0.7 and the head runs from 0.8 to
	''' a tip at 0.98.
	''' </summary>
	Private Shared g_aArrowPoints() As PointF = {New PointF(0.02, 0.3), New PointF(0.8, 0.3), New PointF(0.8, 0.1), _
	 New PointF(0.98, 0.5), New PointF(0.8, 0.9), New PointF(0.8, 0.7), New PointF(0.02, 0.7)}
	Private Sub DrawArrow(ByVal gr As Canvas)
		' Draws the arrow part of the shape
		Dim aptPoints(g_aArrowPoints.Length - 1) As PointF
		Dim sngWidth As Single = Vertices(1).X - Vertices(0).X
		Dim sngHeight As Single = Bounds.Height / 2
		Dim sngLeft As Single = Vertices(0).X
		' For reverse direction the width is negated and anchored at the right end, mirroring the
		' arrow. For example, with ends at 100 and 300 the tip lands at 300 + 0.98 × -200 = 104.
		If m_intDirection < 0 Then
			sngWidth = -sngWidth
			sngLeft = Vertices(1).X
		End If
		For i As Integer = 0 To g_aArrowPoints.Length - 1
			' Y is measured upward from the cached bounds' bottom over half the bounds height.
			aptPoints(i) = New PointF(g_aArrowPoints(i).X * sngWidth + sngLeft, m_rctBounds.Bottom - g_aArrowPoints(i).Y * sngHeight)
		Next
		gr.Polygon(aptPoints, Nothing, m_brArrow)
	End Sub
	Protected Overrides Sub DrawLabel(ByVal gr As Canvas, ByVal objResources As DrawResources)
		' Draw numbers underneath line
		If objResources.TextBrush Is Nothing Then Exit Sub
		Dim intStart As Integer = CInt(Math.Ceiling(ValueAt(Vertices(0).X)))
		' The label box is four intervals wide and centred on the first tick; it shifts one
		' interval per number.
		Dim rctBox As New RectangleF(IntervalLocation(intStart) - m_sngIntervalWidth * 2, Vertices(0).Y + 2, m_sngIntervalWidth * 4, m_sngTextHeight)
		Dim intEnd As Integer = CInt(Math.Floor(ValueAt(Vertices(1).X)))
		For i As Integer = intStart To intEnd ' Work from left because of clipping
			' The label uses the same formula as SpeakNumber: value 4, start 50 and multiply 100
			' show 4.5.
			Dim sngNumber As Single = (i * MultiplyDisplay100 + StartNumbersAt100) / 100
			Dim st As String = sngNumber.ToString
			If DisplayNumber(sngNumber) Then
				' A nonzero i Mod 2 means an odd index; alternate labelling is ignored when
				' ShowOnly lists numbers.
				If LabelAlternate AndAlso i Mod 2 AndAlso ShowOnly.Length = 0 Then
					' Just draw tick
				Else
					If i = m_intStored Then
						' Create bounds for 'start' circle & contract to be just inside
						Dim rctStart As RectangleF = StartMarkerBounds()
						' The text box is lowered by 24/128 of the marker's height, so a diameter
						' of 16 drops it by 3.
						Dim sngContract As Single = rctStart.Height * 24 / 128
						rctStart.Height = rctStart.Height - sngContract
						rctStart.Y = rctStart.Y + sngContract
						rctStart.Inflate(2, -0.1)
						gr.DrawString(st, m_objFont, objResources.TextBrush, rctStart, GUIUtilities.StringFormatCentreCentre)
					Else
						' Draw highlighted background if required
						If m_brHighlight IsNot Nothing AndAlso HighlightNumber(sngNumber) Then
							' The exact text extent, grown by 1 point, becomes the highlight
							' background behind the label.
							Dim rct As RectangleF = gr.MeasureTextExact(st, m_objFont, rctBox, GUIUtilities.StringFormatTopCentre, Integer.MaxValue)
							rct.Inflate(1, 1)
							gr.Rectangle(rct, Nothing, m_brHighlight)
						End If
						gr.DrawString(st, m_objFont, objResources.TextBrush, rctBox, GUIUtilities.StringFormatTopCentre)
					End If
				End If
			End If
			rctBox.X += m_sngIntervalWidth
		Next
	End Sub
	''' <summary>
	''' Creates the proxy on first need, so a loaded or copied line gets one lazily.
	''' </summary>
	Private Function EnsureTailProxy() As TailAnimation
		If m_objTailProxy Is Nothing Then m_objTailProxy = New TailAnimation(Me)
		Return m_objTailProxy
	End Function
	''' <summary>
	''' Stops the tail's animation and moves the tail start onto the value, so no tail is drawn.
	''' </summary>
	Private Sub RemoveTail()
		AnimationController.EnsureNoAnimation(EnsureTailProxy(), False)
		m_sngTailStart = m_intValue
	End Sub
	Public Overrides Function StyleObjectForParameter(ByVal eParameter As Parameters, Optional ByVal bolApplyingDefault As Boolean = False) As StyleBase
		' Return an appropriate style object for the given parameter
		Select Case eParameter
			' FirstStyle maps to the number-line colours; the text alignments return Nothing.
			Case Parameters.FirstStyle
				Return Style
			Case Parameters.TextVerticalAlignment, Parameters.TextAlignment
				Return Nothing
		End Select
		Return MyBase.StyleObjectForParameter(eParameter, bolApplyingDefault)
	End Function
	Public Overrides Function DefaultStylesApplied() As Boolean
		' Set defaults
		LineStyle.Colour = Color.Black
		LineStyle.Width = DEFAULTLINEWIDTH
		LineStyle.Pattern = Drawing2D.DashStyle.Solid
		TextStyle.Colour = Color.Black
		TextStyle.Size = 14
		TextStyle.Style = FontStyle.Regular
		' Colours come from the shared defaults, which SetParameterValue updates when the user
		' picks colours.
		Style.PositiveColour = NumberLineStyle.DefaultPositive
		Style.NegativeColour = NumberLineStyle.DefaultNegative
		MyBase.DefaultStylesApplied()
		Return True
	End Function
	Protected Overrides Function CalculateBounds() As System.Drawing.RectangleF
		' Calculate bounds of shape mathematically (does not include shadow or bevel)
		' Work out shape bounds
		Dim sngHeight As Single = 2 + (m_sngIntervalWidth * 0.9) + 1 ' Major ticks above line, plus selection width
		' Above the line: 3 points plus 0.9 interval; below: text plus 2, then the same total
		' again for the arrow, which DrawArrow draws up from the bottom over half the height. For
		' example, interval 10 and text 12 give 12 + 14 + 26 = 52.
		Dim sngTextBounds As Single = m_sngTextHeight + 2
		Dim sngHalf As Single = sngHeight + sngTextBounds
		Dim rctShape As New RectangleF(Vertices(0).X - 1, Vertices(0).Y - sngHeight, Vertices(1).X - Vertices(0).X + 2, sngHeight + sngTextBounds + sngHalf)
		' A nonzero start adds the start marker to the bounds.
		If m_intStored <> 0 Then Geometry.Extend(rctShape, StartMarkerBounds())
		Return rctShape
	End Function
	Public Overrides Function RefreshBounds(Optional ByVal bolWithShadow As Boolean = False) As System.Drawing.RectangleF
		Dim rctBase As RectangleF = RefreshBoundsFromBounds(False)
		' Widened by one interval on each side, and the marker is always added.
		rctBase.Inflate(m_sngIntervalWidth, 0)
		Geometry.Extend(rctBase, StartMarkerBounds) ' To ensure always shows current start
		Return rctBase
	End Function
	''' <summary>
	''' ValueAt and IntervalLocation are inverses. For example, with X0 100, interval 10 and offset
	''' 30, value 5 sits at 120, and ValueAt(120) gives 5.
	''' </summary>
	Private Function ValueAt(ByVal X As Single) As Single
		' The value displayed at a given coordinate
		X -= Vertices(0).X - m_sngScrollOffset
		Return X / m_sngIntervalWidth
	End Function
	Private Function IntervalLocation(ByVal sngValue As Single) As Single
		' The location of a given value
		IntervalLocation = (sngValue * m_sngIntervalWidth) + Vertices(0).X - m_sngScrollOffset
	End Function
	Public Overrides Sub ApplyTransformation(ByVal objTransformation As Transformation)
		' Vertex 0 stays leftmost, the line stays level at vertex 0's Y, and it is at least 20
		' long.
		MyBase.ApplyTransformation(objTransformation)
		' Ensure still left to right
		If Vertices(0).X > Vertices(1).X Then Misc.SwapList(Vertices, 0, 1)
		' Ensure horizontal
		Vertices(1) = New PointF(Math.Max(Vertices(0).X + 20, Vertices(1).X), Vertices(0).Y)
	End Sub
	Public Overrides Function GetGrabSpots(ByVal sngScale As Single) As System.Collections.Generic.List(Of GrabSpot)
		Dim col As New List(Of GrabSpot)
		' The single grab spot is the right end, turning about the left end.
		Dim gs As New GrabSpot(Me, GrabTypes.Radius, Vertices(1), 1)
		gs.Focus = Vertices(0)
		col.Add(gs)
		Return col
	End Function
	Protected Overrides Sub DoGrabMove(ByVal objMove As GrabMovement)
		If objMove.GrabType = GrabTypes.Radius Then
			' Resizing resets the count, and SetIntervalWidth re-spaces the ticks for the new
			' length.
			Reset()
			' Only allow horizontal
			Vertices(1) = New PointF(Math.Max(Vertices(0).X + 20, objMove.Current.Snapped.X), Vertices(0).Y)
			SetIntervalWidth()
		Else
			MyBase.DoGrabMove(objMove)
		End If
	End Sub
	Private Function PhysicalWidth() As Single
		Return Vertices(1).X - Vertices(0).X
	End Function
	''' <summary>
	''' An offset of k × interval puts value k at the left edge. When the index nears an edge, the
	''' view scrolls to leave intScrollFactor intervals of context beyond it.
	''' </summary>
	Private Sub ScrollIntoView(ByVal intIndex As Integer)
		' Ensures that the given integer is in an interval wholly contained within the view
		Dim sngLoc As Single = IntervalLocation(intIndex)
		Dim sngNewOffset As Single
		Dim intScrollFactor As Integer = 1
		Dim sngThreshold As Single = m_sngIntervalWidth
		' Fewer than 5 intervals visible leaves no margin.
		If PhysicalWidth() / m_sngIntervalWidth < 5 Then
			' Only two numbers, just display one after another
			intScrollFactor = 1
			sngThreshold = 0
		End If
		' Full display for zero
		If intIndex = -StartNumbersAt100 \ MultiplyDisplay100 Then sngThreshold = 0
		' No intervals to left of zero if min = 0
		If intIndex - intScrollFactor < 0 AndAlso NoNegative Then intScrollFactor = 0
		If sngLoc < Vertices(0).X + sngThreshold Then
			' Too far to left, so move left
			sngNewOffset = (intIndex - intScrollFactor) * m_sngIntervalWidth
		ElseIf sngLoc > Vertices(1).X - sngThreshold Then
			' Too far to right, so move right (±s to keep number as 1 left of number at right)
			sngNewOffset = (intIndex - ActualNumbers + intScrollFactor) * m_sngIntervalWidth
		Else
			' No change
			Exit Sub
		End If
		' With NoScrolling the view always returns to offset 0.
		If NoScrolling Then sngNewOffset = 0
		ScrollToOffset(sngNewOffset)
	End Sub
	Private Sub ScrollToOffset(ByVal sngNewOffset As Single)
		' Move to the given offset, animating if requested
		Dim intTime As Integer = CInt(100 * (sngNewOffset - m_sngScrollOffset) / 10)
		' A running scroll animation is retargeted rather than replaced.
		If AnimationController.HasAnimation(Me) Then
			AnimationController.Item(Me).ChangeMaximumValue(CInt(sngNewOffset * 100), intTime)
		Else
			AnimationLinear.CreateStart(Me, CInt(sngNewOffset * 100), intTime)
		End If
	End Sub
	Public Property VariableValue() As Integer Implements ILinearAnimated.VariableValue
		Get
			' The animation drives the scroll offset in hundredths as an integer; setting it
			' repaints.
			Return CInt(m_sngScrollOffset * 100)
		End Get
		Set(value As Integer)
			m_sngScrollOffset = value / 100
			Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
		End Set
	End Property
	Private Function StartMarkerBounds() As RectangleF
		' The diameter is the larger of an interval and 1.3 text heights + 0.3, giving a square
		' hanging below the line at the start tick.
		Dim sngDiameter As Single = Math.Max(m_sngIntervalWidth, m_sngTextHeight * 1.3 + 0.3)
		Return New RectangleF(IntervalLocation(m_intStored) - sngDiameter / 2, Vertices(0).Y, sngDiameter, sngDiameter)
	End Function
	Public Overrides Function ContainsSegment(ByVal objSegment As Segment) As Boolean
		Return False
	End Function
	Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
		' Copys the contents of another line shape onto this one.
		MyBase.CopyFrom(objOther, eDepth, mapID)
		' Requires the other datum to be a NumberLine.
		Dim objLine As NumberLine = objOther
		If eDepth >= CopyDepth.Minimal Then
			m_intNumbers = objLine.m_intNumbers
			StartNumbersAt100 = objLine.StartNumbersAt100
			MultiplyDisplay100 = objLine.MultiplyDisplay100
			IterateStep = objLine.IterateStep
			LabelAlternate = objLine.LabelAlternate
			NoNegative = objLine.NoNegative
			NoScrolling = objLine.NoScrolling
			m_sngTextHeight = objLine.m_sngTextHeight
			InitialStep = objLine.InitialStep
			' Cloning keeps the copies from sharing the ShowOnly and Highlight arrays.
			ShowOnly = DirectCast(objLine.ShowOnly.Clone, Integer())
			Highlight = DirectCast(objLine.Highlight.Clone, Integer())
			ShowStart = objLine.ShowStart
			StartDirection = objLine.StartDirection
			SpeakDelta = objLine.SpeakDelta
			Decimals = objLine.Decimals
			' Copies into the existing style, which keeps its back-reference to this line.
			Style.CopyFrom(objLine.Style)
			m_intValue = objLine.m_intValue
			m_intDirection = objLine.m_intDirection
			m_intStored = objLine.m_intStored
			m_sngScrollOffset = objLine.m_sngScrollOffset
			m_intTypedNumber = objLine.m_intTypedNumber
		End If
		' Clear references
		objLine = Nothing
	End Sub
	Public Overrides Sub Load(ByVal reader As DataReader)
		MyBase.Load(reader)
		' Fields are read in exactly the order Save writes them.
		m_intNumbers = reader.ReadInt32
		If reader.Version < 107 Then
			' Before format 107 these held whole numbers, so they are scaled to hundredths.
			StartNumbersAt100 = reader.ReadInt32 * 100
			MultiplyDisplay100 = reader.ReadInt32 * 100
		Else
			StartNumbersAt100 = reader.ReadInt32
			MultiplyDisplay100 = reader.ReadInt32
		End If
		IterateStep = reader.ReadInt32
		LabelAlternate = reader.ReadBoolean
		NoNegative = reader.ReadBoolean
		m_sngTextHeight = reader.ReadSingle
		InitialStep = reader.ReadInt32
		m_sngIntervalWidth = reader.ReadSingle
		Highlight = reader.ReadListInteger.ToArray
		ShowOnly = reader.ReadListInteger.ToArray
		ShowStart = reader.ReadBoolean
		Style = NumberLineStyle.Read(reader, Me)
		' Fields added in later formats are read only when present; otherwise the field defaults
		' stay.
		If reader.Version >= 68 Then StartDirection = reader.ReadInt32
		If reader.Version >= 69 Then NoScrolling = reader.ReadBoolean
		If reader.Version >= 85 Then SpeakDelta = reader.ReadBoolean
		If reader.Version >= 107 Then Decimals = reader.ReadBoolean
		' The value itself is not stored, so Reset rebuilds it from InitialStep.
		Reset()
		m_eProtect = m_eProtect And Not ProtectOptions.Points ' Allow curve adjustment
	End Sub
	Public Overrides Sub Save(ByVal writer As DataWriter)
		' The label is made non-null before the base writes it.
		If m_strLabel Is Nothing Then m_strLabel = ""
		MyBase.Save(writer)
		writer.Write(m_intNumbers)
		If writer.Version < 107 Then
			' Older formats lose fractions; 250 is written as 2.
			writer.Write(StartNumbersAt100 \ 100)
			writer.Write(MultiplyDisplay100 \ 100)
		Else
			writer.Write(StartNumbersAt100)
			writer.Write(MultiplyDisplay100)
		End If
		writer.Write(IterateStep)
		writer.Write(LabelAlternate)
		writer.Write(NoNegative)
		writer.Write(m_sngTextHeight)
		writer.Write(InitialStep)
		writer.Write(m_sngIntervalWidth)
		writer.Write(Highlight)
		writer.Write(ShowOnly)
		writer.Write(ShowStart)
		Style.Write(writer)
		If writer.Version >= 68 Then writer.Write(StartDirection)
		If writer.Version >= 69 Then writer.Write(NoScrolling)
		If writer.Version >= 85 Then writer.Write(SpeakDelta)
		If writer.Version >= 107 Then writer.Write(Decimals)
	End Sub
	''' <summary>
	''' Integer.MinValue means no fixed count; the interval then comes from the page snap step.
	''' </summary>
	Private m_intNumbers As Integer = Integer.MinValue
	Public ReadOnly Property ActualNumbers() As Integer
		Get
			Dim i As Integer
			If m_intNumbers = Integer.MinValue Then
				' A5 or below. Finds the smallest number of intervals that can be fully displayed
				i = Math.Max((PhysicalWidth() - m_sngIntervalWidth / 2 + 0.05) / m_sngIntervalWidth, 2)
			Else
				i = m_intNumbers
			End If
			Return i
		End Get
	End Property
	Public Property Numbers() As Integer
		Get
			Return m_intNumbers
		End Get
		Set(ByVal intNumbers As Integer)
			m_intNumbers = intNumbers
			' Setting the count respaces the ticks at once.
			SetIntervalWidth()
		End Set
	End Property
	Protected Overrides Sub SetIntervalWidth()
		If m_intNumbers = Integer.MinValue Then
			' A5 or below
			m_sngIntervalWidth = 0
			' Uses the page's snap step when available, 10 otherwise, doubled until at least 3;
			' for example, 1.2 becomes 4.8.
			If FindPage IsNot Nothing Then m_sngIntervalWidth = FindPage.Paper.ScalarSnapStep(Math.PI / 2, False)
			If m_sngIntervalWidth = 0 Then m_sngIntervalWidth = 10
			' Now ensure >= 3
			Do While m_sngIntervalWidth < 3
				m_sngIntervalWidth *= 2
			Loop
		Else
			' A5+
			m_sngIntervalWidth = PhysicalWidth() / (0.5 + m_intNumbers)
		End If
		' Any new spacing returns the view to offset 0.
		m_sngScrollOffset = 0
		m_rctBounds = Nothing
	End Sub
	Public Overrides Sub NotifyEnvironmentChanged(ByVal eChange As EnvironmentChanges)
		MyBase.NotifyEnvironmentChanged(eChange)
		' Ensure data sources are correct (if in A5 now, reset)
		If (eChange And EnvironmentChanges.ChangeLevel) > 0 AndAlso m_intNumbers = Integer.MinValue Then SetIntervalWidth()
	End Sub
	Public Sub NotifyEditorChangedValue()
		Reset()
		Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded)
	End Sub
	Public StartNumbersAt100 As Integer = 0 ' Value to be displayed at initial tick
	Public StartDirection As Integer = 1
	Public MultiplyDisplay100 As Integer = 100 ' What to multiply the numbers by for display purposes
	Public NoNegative As Boolean = False ' Whether zero is minimum
	Public NoScrolling As Boolean = False ' Whether scrolling is allowed
	Public IterateStep As Integer = 1 ' How much integer changes when arrow pressed
	Public Const MAXIMUM As Integer = 999
	Public InitialStep As Integer = Integer.MinValue ' Whether to start by displaying certain number
	Public Decimals As Boolean = False ' Whether to permit decimal points
	Public ShowOnly() As Integer = New Integer() {} ' Whether to selectively display
	Public Highlight() As Integer = New Integer() {} ' Whether to highlight specific numbers
	Public SpeakDelta As Boolean = False
	''' <summary>
	''' Adapter exposing the tail start, in thousandths, as an animated value. As its own object it
	''' gets an AnimationController entry separate from the scroll animation keyed on the
	''' NumberLine.
	''' </summary>
	Private Class TailAnimation
		Implements ILinearAnimated

		Private m_objNumberLine As NumberLine

		Public Sub New(objNumberLine As NumberLine)
			m_objNumberLine = objNumberLine
		End Sub
		Public Property VariableValue() As Integer Implements ILinearAnimated.VariableValue
			Get
				Return CInt(m_objNumberLine.m_sngTailStart * 1000)
			End Get
			Set(value As Integer)
				m_objNumberLine.m_sngTailStart = value / 1000
				m_objNumberLine.Parent.NotifyIndirectChange(m_objNumberLine, IShapeParent.ChangeAffects.RepaintNeeded)
			End Set
		End Property
		Public Const STEPS As Integer = 75
		Public Sub AnimateTo(sngValue As Single)
			' The increment is the thousandths distance over STEPS; tail 0 to 3 gives 40. A result
			' that rounds to 0 stops any running tail animation instead.
			Dim intGo As Integer = CInt(1000 * (sngValue - m_objNumberLine.m_sngTailStart) / TailAnimation.STEPS)
			If intGo = 0 Then
				AnimationController.EnsureNoAnimation(Me)
			ElseIf AnimationController.HasAnimation(Me) Then
				AnimationController.Item(Me).ChangeMaximumValue(CInt(sngValue * 1000), intGo)
			Else
				AnimationLinear.CreateStart(Me, CInt(sngValue * 1000), intGo)
			End If
		End Sub
	End Class
	Private m_sngIntervalWidth As Single = 10
	' Variables used to store data stream display
	Private m_sngScrollOffset As Single = 0
	Private m_intValue As Single = 0 ' Value recorded
	''' <summary>
	''' With ShowOnly empty and intervals under 8 wide, only every nth number is labelled, n =
	''' CInt(10 / width). A width of 5 gives 2; a width of 3 gives 3, which is raised to 5.
	''' </summary>
	Private Function DisplayNumber(ByVal intNumber As Integer) As Boolean
		If ShowOnly.Length = 0 Then
			If m_sngIntervalWidth < 8 Then
				Dim intDeduced As Integer = CInt(10 / m_sngIntervalWidth)
				If intDeduced = 3 Or intDeduced = 4 Then intDeduced = 5 ' Make 4 and 5 type 5
				Return intNumber Mod intDeduced = 0
			Else
				Return True
			End If
		Else
			Return Array.IndexOf(ShowOnly, intNumber) >= 0
		End If
	End Function
	Private Function HighlightNumber(ByVal intNumber As Integer) As Boolean
		Return Array.IndexOf(Highlight, intNumber) >= 0
	End Function
	Private Function HighestDisplayed() As Integer
		' The last whole value at or before the right end.
		Return Math.Floor(ValueAt(Vertices(1).X))
	End Function
	Public ReadOnly Property Direction() As Integer
		Get
			Return m_intDirection
		End Get
	End Property
#Region "Nested class - StyleInfo"
	Public Class NumberLineStyle
		Inherits StyleBase

		Public PositiveColour As Color = DefaultPositive
		Public ExistingColour As Color = Color.Black
		Public NegativeColour As Color = DefaultNegative
		Public ArcColour As Color = Color.Yellow
		' Style object
		Public Shared DefaultPositive As Color = Color.Lime
		Public Shared DefaultNegative As Color = Color.Red
		Private m_Line As NumberLine
		Public Sub New(objShape As NumberLine)
			m_Line = objShape
		End Sub
		Public Overrides Sub CopyFrom(ByVal objOther As StyleBase)
			' A plain fill style supplies only the positive colour.
			If TypeOf objOther Is FillStyleC Then
				PositiveColour = DirectCast(objOther, FillStyleC).Colour
			Else
				Dim objStyle As NumberLineStyle = objOther
				PositiveColour = objStyle.PositiveColour
				ExistingColour = objStyle.ExistingColour
				NegativeColour = objStyle.NegativeColour
				ArcColour = objStyle.ArcColour
				objStyle = Nothing
			End If
		End Sub
		Default Public Overrides ReadOnly Property ParameterValue(ByVal eParameter As Parameters) As Integer
			Get
				Select Case eParameter
					Case Parameters.FirstStyle
						' FirstStyle reports the colour for the current direction.
						Return If(m_Line.m_intDirection < 0, NegativeColour.ToArgb, PositiveColour.ToArgb)
					Case Else
						Return 0 ' None applicable
				End Select
			End Get
		End Property
		Public Overrides Sub SetParameterValue(ByVal value As Integer, ByVal eParameter As Parameters, ByVal reason As StyleBase.Reason)
			Select Case eParameter
				Case Parameters.FirstStyle
					' Writes the colour for the current direction; user changes also update the
					' shared default used by DefaultStylesApplied.
					If m_Line.m_intDirection < 0 Then
						NegativeColour = Color.FromArgb(value)
						If reason = StyleBase.Reason.UserChanged Then DefaultNegative = NegativeColour
					Else
						PositiveColour = Color.FromArgb(value)
						If reason = StyleBase.Reason.UserChanged Then DefaultPositive = PositiveColour
					End If
			End Select
		End Sub

		Public Shared Function Read(reader As DataReader, objLine As NumberLine) As NumberLineStyle
			' Return instance read from the given stream
			Dim objStyle As NumberLineStyle = New NumberLineStyle(objLine)
			' Four colours, in the same order Write uses.
			objStyle.PositiveColour = reader.ReadColour
			objStyle.ExistingColour = reader.ReadColour
			objStyle.NegativeColour = reader.ReadColour
			objStyle.ArcColour = reader.ReadColour
			Return objStyle
		End Function
		Public Sub Write(writer As DataWriter)
			' Output
			writer.Write(PositiveColour)
			writer.Write(ExistingColour)
			writer.Write(NegativeColour)
			writer.Write(ArcColour)
		End Sub
		Private Shared ReadOnly Applicable() As Parameters = New Parameters() {Parameters.FirstStyle}
		Public Overrides Function ApplicableParameters() As Parameters()
			Return Applicable
		End Function
		Public Overrides Function IdenticalTo(objOther As StyleBase) As Boolean
			Dim objStyle As NumberLineStyle = objOther
			' All four colours must match.
			If Not PositiveColour.Equals(objStyle.PositiveColour) Then
				Return False
			ElseIf Not ExistingColour.Equals(objStyle.ExistingColour) Then
				Return False
			ElseIf Not NegativeColour.Equals(objStyle.NegativeColour) Then
				Return False
			ElseIf Not ArcColour.Equals(objStyle.ArcColour) Then
				Return False
			Else
				objStyle = Nothing
				Return True
			End If
		End Function
	End Class
#End Region
End Class
