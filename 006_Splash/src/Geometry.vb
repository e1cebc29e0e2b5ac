Imports System.Runtime.CompilerServices
Imports System.Drawing.Drawing2D

''' <summary>
''' Plane geometry on page coordinates (millimetres, Y downwards). Angles are in radians, measured
''' clockwise on the screen from straight up (0 is up, PI/2 is +X), and normalised to 0 ... 2 PI.
''' </summary>
Public Module Geometry

#Region " Constants "
    Public Const PI As Single = CSng(Math.PI)
    ''' <summary>
    ''' Points closer than this (in page units) are treated as equal.
    ''' </summary>
    Public Const TOLERANCE As Single = 0.01!
    ''' <summary>
    ''' The step to which angles snap: 15 degrees.
    ''' </summary>
    Public Const SNAPANGLE As Single = CSng(Math.PI / 12)
    ''' <summary>
    ''' The step to which angles snap now: SNAPANGLE, or 45 degrees with the Angle_45 setting (which
    ''' the editor's view sets as it reads the settings).
    ''' </summary>
    Public AngleStep As Single = SNAPANGLE
#End Region

#Region " Conversions "
    <Extension()> Public Function ToSng(ByVal intValue As Integer) As Single
        Return CSng(intValue)
    End Function

    <Extension()> Public Function ToSng(ByVal sngValue As Single) As Single
        Return sngValue
    End Function

    <Extension()> Public Function ToSng(ByVal dblValue As Double) As Single
        Return CSng(dblValue)
    End Function

    Public Function ToPoint(ByVal pt As PointF) As Point
        Return New Point(CInt(Math.Round(pt.X)), CInt(Math.Round(pt.Y)))
    End Function

    Public Function ToSizeF(ByVal sz As Size) As SizeF
        Return New SizeF(sz.Width, sz.Height)
    End Function

    Public Function ToSizeF(ByVal sz As SizeF) As SizeF
        Return sz
    End Function

    Public Function ToSizeF(ByVal pt As PointF) As SizeF
        Return New SizeF(pt.X, pt.Y)
    End Function

    Public Function ToRectangleF(ByVal rct As Rectangle) As RectangleF
        Return New RectangleF(rct.X, rct.Y, rct.Width, rct.Height)
    End Function

    ''' <summary>
    ''' The smallest whole rectangle containing rct.
    ''' </summary>
    Public Function ToRectangle(ByVal rct As RectangleF) As Rectangle
        Return Rectangle.FromLTRB(CInt(Math.Floor(rct.Left)), CInt(Math.Floor(rct.Top)), CInt(Math.Ceiling(rct.Right)), CInt(Math.Ceiling(rct.Bottom)))
    End Function

    Public Function Degrees(ByVal sngRadians As Single) As Single
        Return sngRadians * 180.0! / PI
    End Function

    Public Function Radians(ByVal sngDegrees As Single) As Single
        Return sngDegrees * PI / 180.0!
    End Function

    ''' <summary>
    ''' The angle in degrees as GDI+ (AddArc, DrawArc) takes it.
    ''' </summary>
    Public Function DotNetAngle(ByVal sngAngle As Single) As Single
        Return Degrees(sngAngle) - 90
    End Function

    ''' <summary>
    ''' Centimetres as page units (millimetres).
    ''' </summary>
    Public Function CM_ToUnits(ByVal sngCM As Single) As Single
        Return sngCM * 10.0!
    End Function

    ''' <summary>
    ''' An angle for display, in whole degrees.
    ''' </summary>
    Public Function FormatAngle(ByVal sngAngle As Single) As String
        Return Math.Round(Degrees(sngAngle)).ToString & "°"
    End Function
#End Region

#Region " Points and vectors "
    Public Function VectorTo(ByVal ptFrom As PointF, ByVal ptTo As PointF) As SizeF
        Return New SizeF(ptTo.X - ptFrom.X, ptTo.Y - ptFrom.Y)
    End Function

    Public Function VectorTo(ByVal ptFrom As Point, ByVal ptTo As Point) As Size
        Return New Size(ptTo.X - ptFrom.X, ptTo.Y - ptFrom.Y)
    End Function

    Public Function MultiplyBy(ByVal sz As SizeF, ByVal sngFactor As Single) As SizeF
        Return New SizeF(sz.Width * sngFactor, sz.Height * sngFactor)
    End Function

    Public Function Length(ByVal sz As SizeF) As Single
        Return CSng(Math.Sqrt(sz.Width * sz.Width + sz.Height * sz.Height))
    End Function

    ''' <summary>
    ''' The vector in the same direction with the given length (an empty vector stays empty).
    ''' </summary>
    Public Function ChangeLength(ByVal sz As SizeF, ByVal sngLength As Single) As SizeF
        Dim sngCurrent As Single = Length(sz)
        If sngCurrent = 0 Then Return SizeF.Empty
        Return MultiplyBy(sz, sngLength / sngCurrent)
    End Function

    Public Function ScalarToVector(ByVal sngLength As Single, ByVal sngAngle As Single) As SizeF
        Return New SizeF(CSng(sngLength * Math.Sin(sngAngle)), CSng(-sngLength * Math.Cos(sngAngle)))
    End Function

    Public Function VectorAngle(ByVal sz As SizeF) As Single
        If sz.Width = 0 AndAlso sz.Height = 0 Then Return 0
        Return NormaliseAngle(CSng(Math.Atan2(sz.Width, -sz.Height)))
    End Function

    Public Function VectorAngle(ByVal ptFrom As PointF, ByVal ptTo As PointF) As Single
        Return VectorAngle(VectorTo(ptFrom, ptTo))
    End Function

    ''' <summary>
    ''' The length of the projection of sz onto the direction szOnto (negative when it points back).
    ''' </summary>
    Public Function ProjectionScalar(ByVal sz As SizeF, ByVal szOnto As SizeF) As Single
        Dim sngLength As Single = Length(szOnto)
        If sngLength = 0 Then Return 0
        Return (sz.Width * szOnto.Width + sz.Height * szOnto.Height) / sngLength
    End Function

    ''' <summary>
    ''' The vector at right angles to sz, turned clockwise on the screen for a positive direction and
    ''' anticlockwise for a negative one.
    ''' </summary>
    Public Function Perpendicular(ByVal sz As SizeF, Optional ByVal intDirection As Integer = 1) As SizeF
        If intDirection >= 0 Then Return New SizeF(-sz.Height, sz.Width)
        Return New SizeF(sz.Height, -sz.Width)
    End Function

    Public Function Flip(ByVal sz As SizeF) As SizeF
        Return New SizeF(sz.Height, sz.Width)
    End Function

    Public Function Flip(ByVal sz As Size) As Size
        Return New Size(sz.Height, sz.Width)
    End Function

    ' Being in a module, Max hides Math.Max for unqualified calls, so the numeric forms are here too.
    Public Function Max(ByVal sngA As Single, ByVal sngB As Single) As Single
        Return Math.Max(sngA, sngB)
    End Function

    Public Function Max(ByVal dblA As Double, ByVal dblB As Double) As Double
        Return Math.Max(dblA, dblB)
    End Function

    Public Function Max(ByVal intA As Integer, ByVal intB As Integer) As Integer
        Return Math.Max(intA, intB)
    End Function

    Public Function Max(ByVal szA As SizeF, ByVal szB As SizeF) As SizeF
        Return New SizeF(Math.Max(szA.Width, szB.Width), Math.Max(szA.Height, szB.Height))
    End Function

    ''' <summary>
    ''' +1 if the turn from direction A to direction B is clockwise on the screen, -1 if
    ''' anticlockwise, 0 if they are parallel.
    ''' </summary>
    Public Function TurnDirection(ByVal szA As SizeF, ByVal szB As SizeF) As Integer
        Return Math.Sign(szA.Width * szB.Height - szA.Height * szB.Width)
    End Function

    Public Function TurnDirection(ByVal ptA As PointF, ByVal ptB As PointF, ByVal ptC As PointF) As Integer
        Return TurnDirection(VectorTo(ptA, ptB), VectorTo(ptB, ptC))
    End Function

    Public Function DistanceBetween(ByVal ptA As PointF, ByVal ptB As PointF) As Single
        Return Length(VectorTo(ptA, ptB))
    End Function

    Public Function MidPoint(ByVal ptA As PointF, ByVal ptB As PointF) As PointF
        Return New PointF((ptA.X + ptB.X) / 2, (ptA.Y + ptB.Y) / 2)
    End Function

    Public Function ApproxEqual(ByVal ptA As PointF, ByVal ptB As PointF) As Boolean
        Return Math.Abs(ptA.X - ptB.X) < TOLERANCE AndAlso Math.Abs(ptA.Y - ptB.Y) < TOLERANCE
    End Function

    Public Function ApproxEqual(ByVal sngA As Single, ByVal sngB As Single) As Boolean
        Return Math.Abs(sngA - sngB) < TOLERANCE
    End Function

    Public Function ApproxEqual(ByVal szA As SizeF, ByVal szB As SizeF) As Boolean
        Return Math.Abs(szA.Width - szB.Width) < TOLERANCE AndAlso Math.Abs(szA.Height - szB.Height) < TOLERANCE
    End Function

    ''' <summary>
    ''' The distance from pt to the segment ptA-ptB.
    ''' </summary>
    Public Function DistancePointToLine(ByVal ptA As PointF, ByVal ptB As PointF, ByVal pt As PointF) As Single
        Dim szLine As SizeF = VectorTo(ptA, ptB)
        Dim sngLength2 As Single = szLine.Width * szLine.Width + szLine.Height * szLine.Height
        If sngLength2 = 0 Then Return DistanceBetween(ptA, pt)
        Dim sngT As Single = ((pt.X - ptA.X) * szLine.Width + (pt.Y - ptA.Y) * szLine.Height) / sngLength2
        sngT = Math.Max(0, Math.Min(1, sngT))
        Return DistanceBetween(pt, ptA + MultiplyBy(szLine, sngT))
    End Function

    ''' <summary>
    ''' Whether ptC lies (within tolerance) on the infinite line through ptA and ptB.
    ''' </summary>
    Public Function PointApproxOnLine(ByVal ptA As PointF, ByVal ptB As PointF, ByVal ptC As PointF) As Boolean
        Dim szLine As SizeF = VectorTo(ptA, ptB)
        Dim sngLength As Single = Length(szLine)
        If sngLength = 0 Then Return ApproxEqual(ptA, ptC)
        Dim sngCross As Single = szLine.Width * (ptC.Y - ptA.Y) - szLine.Height * (ptC.X - ptA.X)
        Return Math.Abs(sngCross / sngLength) < TOLERANCE * 10
    End Function
#End Region

#Region " Angles "
    Public Function NormaliseAngle(ByVal sngAngle As Single) As Single
        Dim dblAngle As Double = sngAngle Mod (2 * Math.PI)
        If dblAngle < 0 Then dblAngle += 2 * Math.PI
        If dblAngle >= 2 * Math.PI Then dblAngle = 0
        Return CSng(dblAngle)
    End Function

    ''' <summary>
    ''' The angle turned from sngFrom to sngTo: in the positive direction (0 ... 2 PI), or with
    ''' bolSmallest the shorter way round, signed (-PI ... PI).
    ''' </summary>
    Public Function AngleBetween(ByVal sngFrom As Single, ByVal sngTo As Single, ByVal bolSmallest As Boolean) As Single
        Dim sngAngle As Single = NormaliseAngle(sngTo - sngFrom)
        If bolSmallest AndAlso sngAngle > PI Then sngAngle -= 2 * PI
        Return sngAngle
    End Function

    Public Function AbsoluteAngularDifference(ByVal sngA As Single, ByVal sngB As Single) As Single
        Return Math.Abs(AngleBetween(sngA, sngB, True))
    End Function

    Private Function RoundToSnapAngle(ByVal sngAngle As Single) As Single
        Return NormaliseAngle(CSng(Math.Round(sngAngle / AngleStep)) * AngleStep)
    End Function

    ''' <summary>
    ''' pt moved so that the direction from ptBase to it is a multiple of the snap angle. With a
    ''' positive sngLength the point is also put at that distance, otherwise the distance is kept.
    ''' </summary>
    Public Function AngleSnapPoint(ByVal pt As PointF, ByVal ptBase As PointF, ByVal sngLength As Single) As PointF
        If ApproxEqual(pt, ptBase) Then Return pt
        Dim sngAngle As Single = RoundToSnapAngle(VectorAngle(ptBase, pt))
        If sngLength <= 0 Then sngLength = ProjectionScalar(VectorTo(ptBase, pt), ScalarToVector(1, sngAngle))
        Return ptBase + ScalarToVector(sngLength, sngAngle)
    End Function

    ''' <summary>
    ''' pt moved so that the direction from ptCentre is a multiple of the snap angle counted from
    ''' the direction of ptReference.
    ''' </summary>
    Public Function AngleSnapPointRelative(ByVal pt As PointF, ByVal ptCentre As PointF, ByVal ptReference As PointF) As PointF
        If ApproxEqual(pt, ptCentre) Then Return pt
        Dim sngBase As Single = VectorAngle(ptCentre, ptReference)
        Dim sngAngle As Single = sngBase + RoundToSnapAngle(AngleBetween(sngBase, VectorAngle(ptCentre, pt), False))
        Return ptCentre + ScalarToVector(DistanceBetween(ptCentre, pt), sngAngle)
    End Function

    ''' <summary>
    ''' pt snapped between two neighbours ptA and ptB: whichever of the two snapped positions (the
    ''' angle snapped from ptA, or from ptB) lies nearer to pt. bolBoth requires both to hold, which
    ''' is where the two snapped lines cross.
    ''' </summary>
    Public Function AngleSnapFromTwoPoints(ByVal pt As PointF, ByVal ptA As PointF, ByVal ptB As PointF, ByVal bolBoth As Boolean) As PointF
        Dim ptFromA As PointF = AngleSnapPoint(pt, ptA, -1)
        Dim ptFromB As PointF = AngleSnapPoint(pt, ptB, -1)
        If bolBoth Then
            Dim sngParam As Single
            Dim ptX As PointF = Intersection.Line_LineIntersection(ptA, ptFromA, ptB, ptFromB, sngParam)
            If Not Single.IsNaN(ptX.X) Then Return ptX
        End If
        Return If(DistanceBetween(pt, ptFromA) <= DistanceBetween(pt, ptFromB), ptFromA, ptFromB)
    End Function
#End Region

#Region " Rectangles "
    Public Function Centre(ByVal rct As RectangleF) As PointF
        Return New PointF(rct.X + rct.Width / 2, rct.Y + rct.Height / 2)
    End Function

    Public Function Centre(ByVal rct As Rectangle) As Point
        Return New Point(rct.X + rct.Width \ 2, rct.Y + rct.Height \ 2)
    End Function

    Public Function BottomLeft(ByVal rct As RectangleF) As PointF
        Return New PointF(rct.Left, rct.Bottom)
    End Function

    ''' <summary>
    ''' The square of the given half-width around pt.
    ''' </summary>
    Public Function RectangleFromPoint(ByVal pt As PointF, ByVal sngRadius As Single) As RectangleF
        Return New RectangleF(pt.X - sngRadius, pt.Y - sngRadius, sngRadius * 2, sngRadius * 2)
    End Function

    ''' <summary>
    ''' Grows rct to include rctAdd; an empty rectangle takes rctAdd as it is.
    ''' </summary>
    Public Sub Extend(ByRef rct As RectangleF, ByVal rctAdd As RectangleF)
        If rctAdd.IsEmpty AndAlso rctAdd.Location.IsEmpty Then Return
        If rct.IsEmpty AndAlso rct.Location.IsEmpty Then
            rct = rctAdd
        Else
            rct = RectangleF.Union(rct, rctAdd)
        End If
    End Sub

    Public Sub Extend(ByRef rct As RectangleF, ByVal pt As PointF)
        Extend(rct, New RectangleF(pt, SizeF.Empty))
        If rct.Width = 0 AndAlso rct.Height = 0 Then rct.Location = pt
    End Sub

    Public Function UnionRectangles(ByVal colRectangles As IEnumerable(Of RectangleF), Optional ByVal rctStart As RectangleF = Nothing) As RectangleF
        Dim rct As RectangleF = rctStart
        For Each rctItem As RectangleF In colRectangles
            Extend(rct, rctItem)
        Next
        Return rct
    End Function

    ''' <summary>
    ''' Whether rctInner lies within rct, allowing the tolerance at the edges.
    ''' </summary>
    <Extension()> Public Function ContainsApprox(ByVal rct As RectangleF, ByVal rctInner As RectangleF) As Boolean
        Return rctInner.Left >= rct.Left - TOLERANCE AndAlso rctInner.Right <= rct.Right + TOLERANCE AndAlso rctInner.Top >= rct.Top - TOLERANCE AndAlso rctInner.Bottom <= rct.Bottom + TOLERANCE
    End Function

    Public Function Intersects(ByVal rctA As RectangleF, ByVal rctB As RectangleF) As Boolean
        Return rctA.Left <= rctB.Right AndAlso rctB.Left <= rctA.Right AndAlso rctA.Top <= rctB.Bottom AndAlso rctB.Top <= rctA.Bottom
    End Function

    ''' <summary>
    ''' The same rectangle with a positive width and height.
    ''' </summary>
    Public Function Normalise(ByVal rct As RectangleF) As RectangleF
        Return RectangleF.FromLTRB(Math.Min(rct.Left, rct.Right), Math.Min(rct.Top, rct.Bottom), Math.Max(rct.Left, rct.Right), Math.Max(rct.Top, rct.Bottom))
    End Function

    ''' <summary>
    ''' The bounds of the rectangle's corners after the transform.
    ''' </summary>
    Public Function TransformRectangle(ByVal objMatrix As Matrix, ByVal rct As RectangleF) As RectangleF
        If objMatrix Is Nothing Then Return rct
        Dim aPoints() As PointF = {rct.Location, New PointF(rct.Right, rct.Top), New PointF(rct.Right, rct.Bottom), New PointF(rct.Left, rct.Bottom)}
        objMatrix.TransformPoints(aPoints)
        Return BoundsOfPoints(aPoints)
    End Function

    Public Function TransformRectangle(ByVal objTransformation As Transformation, ByVal rct As RectangleF) As RectangleF
        Dim aPoints() As PointF = {rct.Location, New PointF(rct.Right, rct.Top), New PointF(rct.Right, rct.Bottom), New PointF(rct.Left, rct.Bottom)}
        objTransformation.TransformPoints(aPoints)
        Return BoundsOfPoints(aPoints)
    End Function

    Public Function BoundsOfPoints(ByVal colPoints As IEnumerable(Of PointF)) As RectangleF
        If Not colPoints.Any Then Return RectangleF.Empty
        Return RectangleF.FromLTRB(colPoints.Min(Function(pt) pt.X), colPoints.Min(Function(pt) pt.Y), colPoints.Max(Function(pt) pt.X), colPoints.Max(Function(pt) pt.Y))
    End Function
#End Region

End Module
