Imports System.Drawing.Drawing2D

''' <summary>
''' One element of a GraphicsPath: the start of a figure (one point), a line (two points) or a
''' Bézier (four points), with its index among the elements.
''' </summary>
Public Class PathElement

    Public ReadOnly Type As Integer
    Public ReadOnly Points() As PointF
    Public ReadOnly Index As Integer
    ''' <summary>
    ''' True for the last element of a closed figure.
    ''' </summary>
    Public ReadOnly CloseFigure As Boolean

    Private Sub New(ByVal intType As Integer, ByVal aPoints() As PointF, ByVal intIndex As Integer, ByVal bolClose As Boolean)
        Type = intType
        Points = aPoints
        Index = intIndex
        CloseFigure = bolClose
    End Sub

    Public ReadOnly Property IsStart As Boolean
        Get
            Return Type = PathPointType.Start
        End Get
    End Property

    Public ReadOnly Property IsLine As Boolean
        Get
            Return Type = PathPointType.Line
        End Get
    End Property

    Public ReadOnly Property IsBezier As Boolean
        Get
            Return Type = PathPointType.Bezier
        End Get
    End Property

    ''' <summary>
    ''' The elements of the path. bolSkipStarts leaves out the figure starts (so only lines and
    ''' curves, each with its start point, remain); bolCloseAsLine adds the line closing each closed
    ''' figure.
    ''' </summary>
    Public Shared Function WithinPath(ByVal objPath As GraphicsPath, ByVal bolSkipStarts As Boolean, ByVal bolCloseAsLine As Boolean) As List(Of PathElement)
        Dim col As New List(Of PathElement)
        If objPath Is Nothing OrElse objPath.PointCount = 0 Then Return col
        Dim aPoints() As PointF = objPath.PathPoints
        Dim aTypes() As Byte = objPath.PathTypes
        Dim intFigureStart As Integer = 0
        Dim intIndex As Integer = 0
        Dim intPoint As Integer = 0
        While intPoint < aPoints.Length
            Dim eType As Integer = aTypes(intPoint) And PathPointType.PathTypeMask
            Select Case eType
                Case PathPointType.Start
                    intFigureStart = intPoint
                    If Not bolSkipStarts Then col.Add(New PathElement(PathPointType.Start, {aPoints(intPoint)}, intIndex, False))
                    intPoint += 1
                    Continue While
                Case PathPointType.Line
                    col.Add(New PathElement(PathPointType.Line, {aPoints(intPoint - 1), aPoints(intPoint)}, intIndex, (aTypes(intPoint) And PathPointType.CloseSubpath) <> 0))
                    intIndex += 1
                Case PathPointType.Bezier
                    If intPoint + 2 >= aPoints.Length Then Exit While
                    col.Add(New PathElement(PathPointType.Bezier, {aPoints(intPoint - 1), aPoints(intPoint), aPoints(intPoint + 1), aPoints(intPoint + 2)}, intIndex, (aTypes(intPoint + 2) And PathPointType.CloseSubpath) <> 0))
                    intIndex += 1
                    intPoint += 2
            End Select
            Dim intLast As Integer = intPoint
            If bolCloseAsLine AndAlso (aTypes(intLast) And PathPointType.CloseSubpath) <> 0 AndAlso Not Geometry.ApproxEqual(aPoints(intLast), aPoints(intFigureStart)) Then
                col.Add(New PathElement(PathPointType.Line, {aPoints(intLast), aPoints(intFigureStart)}, intIndex, True))
                intIndex += 1
            End If
            intPoint += 1
        End While
        Return col
    End Function

End Class
