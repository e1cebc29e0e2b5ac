''' <summary>
''' A straight line from the first click to the second (with optional arrowheads); the base of the
''' arrow, the infinite line and the scissors.
''' </summary>
<Serializable()>
Public Class Line
    Inherits Lined

    Public Overrides ReadOnly Property Shape As Shapes
        Get
            Return Shapes.Line
        End Get
    End Property

    Public Overrides ReadOnly Property Allows As AllowedActions
        Get
            ' Adds line arrows, arrowheads and tidying to whatever Lined allows, which already
            ' includes editing and double width.
            Return MyBase.Allows Or AllowedActions.LineArrows Or AllowedActions.Arrowheads Or AllowedActions.Tidy
        End Get
    End Property

    Public Overrides Function StatusInformation(ByVal bolOngoing As Boolean) As String
        ' The length shows only once both ends exist. For example, vertices (0,0) and (30,40) are
        ' 50 apart, which FormatLength shows as "5.0 cm" when Units is 1.
        If Vertices.Count < 2 Then Return ""
        Return Strings.Item("Info_Length", False) & ": " & Measure.FormatLength(Geometry.DistanceBetween(Vertices(0), Vertices(1)))
    End Function

    Public Overrides Sub LegacyLoad(ByVal objFile As LegacyReader)
        LegacyLoadLineData(objFile, LegacyReader.ShapeStructure.LoadShape(objFile))
    End Sub

    Public Overrides Function Cut(ByVal objScissors As Scissors, ByVal objTransaction As Transaction) As List(Of Shape)
        ' Only a two-vertex line can be cut; returning Nothing means the line is left uncut.
        If Vertices.Count <> 2 Then Return Nothing
        Dim sngParam As Single
        Dim ptX As PointF = Intersection.Line_LineIntersection(Vertices(0), Vertices(1), objScissors.CutStart, objScissors.CutEnd, sngParam)
        ' A missing intersection gives NaN, and a parameter at or beyond 0 or 1 means the crossing
        ' is not strictly inside the line, so no cut is made.
        If Single.IsNaN(ptX.X) OrElse sngParam <= 0 OrElse sngParam >= 1 Then Return Nothing
        Dim col As New List(Of Shape)
        For intIndex As Integer = 0 To 1
            Dim objNew As Line = DirectCast(Datum.Create(TypeByte), Line)
            objTransaction.Create(objNew)
            objNew.CopyFrom(Me, CopyDepth.Duplicate, Mapping.Ignore)
            ' With intIndex 0 the end vertex moves to the cut point, giving the first half; with
            ' intIndex 1 the start vertex moves, giving the second half.
            objNew.Vertices(1 - intIndex) = ptX
            ' A vertex has moved, so the cached bounds are cleared and recalculated on next use.
            objNew.m_rctBounds = RectangleF.Empty
            col.Add(objNew)
        Next
        Return col
    End Function

End Class
