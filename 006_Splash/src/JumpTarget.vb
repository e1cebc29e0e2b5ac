' Models a labelled marker on screen that the user can jump to with a key, pointing at a grab
' spot, socket, target, shape or arbitrary point. Each instance stores its world position, the
' view scale and its distance from the mouse. A caller builds a set of these and calls Initialise
' on each with an index, which assigns the key label and measures it using a font shared by all
' instances. RefreshBounds and Draw then use that measured size. CompareTo orders the list so that
' entries made by CreateForSelectIterate come last and the rest are sorted nearest first.
' Direction and DirectionValid are separate helpers that classify a vector as horizontal or
' vertical.
Imports Splash.Geometry

Public Class JumpTarget
    Implements IComparable(Of JumpTarget)

    Public Enum Destinations
        GrabSpot
        Socket
        Target

        Shape

        ArbitraryPoint

        ''' <summary>
        ''' These two members are aliases: _MaxNormal has the same value as Shape, and _LastPriority
        ''' the same as Socket.
        ''' </summary>
        _MaxNormal = Shape
        _LastPriority = Socket
    End Enum

    Public Const MAXIMUMNUMBER As Integer = 8
    Public Const REGENERATEDISTANCETHRESHOLD As Single = 8.0F
    Public Const MINIMUMDISTANCE As Single = 4.0F           ' Less than this and it doesn't count (blip/beep)
    ''' <summary>
    ''' This works out to 8.0, twice MINIMUMDISTANCE.
    ''' </summary>
    Public Const MINIMUMSEPARATION As Single = 2.0F * MINIMUMDISTANCE

    Public Position As PointF
    Private m_sngScale As Single
    Public Destination As Destinations
    Public TargetObject As Object
    Public Distance As Single
    ''' <summary>
    ''' An Index of -1 marks an entry from CreateForSelectIterate. Initialise leaves such an entry
    ''' unchanged, and CompareTo sorts it last.
    ''' </summary>
    Private Index As Integer = 0
    Private m_szText As SizeF = SizeF.Empty
    ''' <summary>
    ''' The label stays "?" until Initialise or CreateForSelectIterate assigns a key description.
    ''' </summary>
    Private m_strKey As String = "?"

    Private Const FONTSIZE As Single = 3.5
    Private Shared g_Font As Font = Nothing
    ''' <summary>
    ''' The starting value of -1 makes the first EnsureFont call build the font for any positive
    ''' view scale.
    ''' </summary>
    Private Shared g_sngFontScale As Single = -1.0F

    Public Sub New(ByVal ptPosition As PointF,
                   ByVal sngViewScale As Single,
                   ByVal eDestination As Destinations,
                   ByVal objTarget As Object,
                   ByVal ptMouse As PointF)
        Position = ptPosition
        m_sngScale = sngViewScale
        Destination = eDestination
        TargetObject = objTarget
        ' Distance from the mouse is the sort key used by CompareTo.
        Distance = DistanceBetween(ptMouse, ptPosition)
    End Sub

    Public Sub New(ByVal objGrabspot As w.GrabSpot, ByVal sngViewScale As Single, ByVal ptMouse As PointF)
        Position = objGrabspot.Position
        m_sngScale = sngViewScale
        Destination = Destinations.GrabSpot
        TargetObject = objGrabspot
        Distance = DistanceBetween(ptMouse, Position)
    End Sub

    Public Sub New(ByVal objSocket As w.Socket, ByVal sngViewScale As Single, ByVal ptMouse As PointF)
        Position = objSocket.Position
        m_sngScale = sngViewScale
        Destination = Destinations.Socket
        TargetObject = objSocket
        Distance = DistanceBetween(ptMouse, Position)
    End Sub

    Public Sub New(ByVal objTarget As Target, ByVal sngViewScale As Single, ByVal ptMouse As PointF)
        Position = objTarget.Position
        m_sngScale = sngViewScale
        Destination = Destinations.Target
        TargetObject = objTarget
        Distance = DistanceBetween(ptMouse, Position)
    End Sub

    Private Sub New()
        ' Empty constructor, for use by CreateForSelectIterate()
    End Sub

    Public Shared Function CreateForSelectIterate(ByVal objShape As w,
                                                  ByVal ptMouse As PointF,
                                                  ByVal sngScale As Single,
                                                  ByVal eKey As Keys) As JumpTarget
        Dim objJT As New JumpTarget

        objJT.Index = -1        ' Make it always sort to the end of the list (lowest priority)
        objJT.TargetObject = objShape
        objJT.Position = objShape.Middle
        objJT.m_sngScale = sngScale
        objJT.Destination = Destinations.Shape
        objJT.Distance = DistanceBetween(ptMouse, objJT.Position)
        objJT.m_strKey = ParameterSupport.KeyShortDescription(eKey)

        Return objJT
    End Function

    Private Sub EnsureFont()
        ' The font is rebuilt whenever the scale changes. Its size is FONTSIZE divided by the
        ' scale, which keeps the label the same size on screen; for example, at scale 2 the font
        ' is 1.75 world units.
        If (JumpTarget.g_Font Is Nothing OrElse JumpTarget.g_sngFontScale <> m_sngScale) Then
            If JumpTarget.g_Font IsNot Nothing Then JumpTarget.g_Font.Dispose()
            JumpTarget.g_Font = New Font(FontFamily.GenericSansSerif, JumpTarget.FONTSIZE / m_sngScale, FontStyle.Regular)
            JumpTarget.g_sngFontScale = m_sngScale
        End If
    End Sub

    Public Sub Initialise(ByVal intIndex As Integer, ByVal gr As Graphics)
        ' Entries with a non-negative index get the first key bound to the verb at
        ' SelectJumpTarget1 plus the index; for example, index 2 uses the verb two values after
        ' it.
        If Index >= 0 Then
            Index = intIndex
            Dim eKey As Keys = Misc.AM.CurrentConfig.GetFirstKeyForAction(New Config.Action(CType(frmMain.Verbs.SelectJumpTarget1 + Index, frmMain.Verbs)))
            m_strKey = ParameterSupport.KeyShortDescription(eKey)
        End If

        EnsureFont()

        Using fmt As New StringFormat
            fmt.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            fmt.LineAlignment = StringAlignment.Near
            fmt.Alignment = StringAlignment.Center
            fmt.SetMeasurableCharacterRanges(New CharacterRange() {New CharacterRange(0, m_strKey.Length)})

            ' The layout box is only a generous measuring area, and because a single character
            ' range was set, rgns(0) is the whole label.
            Dim rgns As Region() = gr.MeasureCharacterRanges(m_strKey, JumpTarget.g_Font,
                                                             New RectangleF(0, 0, 1000, 1000),
                                                             fmt)
            m_szText = rgns(0).GetBounds(gr).Size
            For Each rgn As Region In rgns
                rgn.Dispose()
            Next
        End Using

        ' The margin is 2 screen units, converted to world units by dividing by the scale.
        m_szText.Width += 2.0F / m_sngScale     ' Add some margin
    End Sub

    Public Function RefreshBounds() As RectangleF
        ' The bounds of the jump target, in world coordinates
        RefreshBounds = RectangleFromPoint(Position, 3.0F / m_sngScale)     ' Narrow bounds of the pointer (triangle)
        ' The bounds extend right by the label width and up by twice the text height. This covers
        ' both the stem and the label box drawn above it, plus 1 unit.
        Extend(RefreshBounds, New PointF(Position.X + m_szText.Width + 1, Position.Y - m_szText.Height * 2.0F - 1))
    End Function

    Public Sub Draw(ByVal gr As Graphics)
        Dim c As Color = Color.Purple
        ' Select-iterate entries are drawn in orange to tell them apart from numbered entries.
        If Index < 0 Then c = Color.DarkOrange
        Using p As New Pen(c, 0.4F / m_sngScale)
            Using b As New SolidBrush(c)
                Dim pt As New PointF(Position.X,
                                     Position.Y)
                ' The stem rises one text height from Position, and the filled label box sits
                ' directly above it.
                gr.DrawLine(p, Position.X, Position.Y, Position.X, Position.Y - m_szText.Height)
                Dim r As New RectangleF(Position.X, Position.Y - m_szText.Height * 2.0F, m_szText.Width, m_szText.Height)
                gr.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
                gr.FillRectangle(b, r)
                gr.DrawString(m_strKey, JumpTarget.g_Font, Brushes.White, r, GUIUtilities.StringFormatTopCentre)

                Select Case Destination
                    Case Destinations.GrabSpot, Destinations.Socket
                        ' Do nothing; we've already drawn the location.

                    Case Destinations.Shape
                        ' Shapes are marked with a small circle drawn around their middle point.
                        gr.DrawEllipse(p, RectangleFromPoint(pt, 2.0F / m_sngScale))

                    ' The triangle's apex is at the point itself. Its base lies 2.5/scale above
                    ' the point and is 3/scale wide.
                    Case Destinations.Target, Destinations.ArbitraryPoint
                        ' Draw a triangle pointing at this spot.
                        gr.FillPolygon(b, {pt,
                                           New PointF(CSng(pt.X - 1.5 / m_sngScale), CSng(pt.Y - 2.5 / m_sngScale)),
                                           New PointF(CSng(pt.X + 1.5 / m_sngScale), CSng(pt.Y - 2.5 / m_sngScale))})
                End Select
            End Using
        End Using
    End Sub

    Public Shared Function Direction(ByVal szVector As SizeF) As Size
        ' Given a direction vector, determine if it is predominantly horizontal ([1,0] or [-1,0])
        ' or predominantly vertical ([0,1] or [0,-1]) or neither ([0,0])
        If szVector.IsEmpty Then Return Size.Empty
        ' A tie counts as horizontal: (3,3) gives (1,0), while (-2,5) gives (0,1).
        If Math.Abs(szVector.Width) >= Math.Abs(szVector.Height) Then
            Return New Size(Math.Sign(szVector.Width), 0)
        Else
            Return New Size(0, Math.Sign(szVector.Height))
        End If
    End Function

    Public Shared Function DirectionValid(ByVal szVector As SizeF, ByVal szDirectionWanted As Size) As Boolean
        ' Given a desired direction vector (the output of the Direction() function), decide
        ' if the given vector is compatible with the desired direction. (the desired direction may be empty, 
        ' in which case all vectors [even empty vectors] are valid).
        If szDirectionWanted.IsEmpty Then Return True
        ' An empty vector has no direction, so it cannot match a non-empty wanted direction.
        If szVector.IsEmpty Then Return False
        Return Direction(szVector).Equals(szDirectionWanted)
    End Function

    Public Function CompareTo(ByVal other As JumpTarget) As Integer Implements IComparable(Of JumpTarget).CompareTo
        ' This links into Sort() [actually, Array.Sort()] to sort a list of jump targets.
        If (Index < 0) Xor (other.Index < 0) Then
            If Index < 0 Then Return +1 Else Return -1
        End If
        ' When both entries are of the same kind, they are ordered by ascending distance from the
        ' mouse.
        Return Distance.CompareTo(other.Distance)
    End Function
End Class
