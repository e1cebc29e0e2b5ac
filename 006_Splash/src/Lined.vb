Imports System.Drawing.Drawing2D

''' <summary>
''' The base of shapes drawn as straight lines between their vertices (lines, polygons) and of the
''' flat (closed) shapes: vertex lists of fixed or growing length, arrowheads, sockets and targets
''' along the lines.
''' </summary>
Public MustInherit Class Lined
    Inherits Shape

    Public StartArrowhead As New ArrowheadC(False)
    Public EndArrowhead As New ArrowheadC(True)

    ''' <summary>
    ''' How the lines join when drawn and tidied: Standard (vertex to vertex) or Custom (the shape
    ''' works it out).
    ''' </summary>
    Protected Overridable ReadOnly Property LineLogic As LineLogics
        Get
            Return LineLogics.Standard
        End Get
    End Property

    ''' <summary>
    ''' Whether the last vertex joins back to the first.
    ''' </summary>
    Public Overridable ReadOnly Property Closed As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The number of vertices of the finished shape (0 for any number).
    ''' </summary>
    Protected Overridable Function FixedVerticesLength() As Integer
        Return 2
    End Function

    ''' <summary>
    ''' Sets the number of vertices, new ones copying the last.
    ''' </summary>
    Protected Overridable Sub SetLength(ByVal intLength As Integer)
        While Vertices.Count > intLength AndAlso Vertices.Count > 0
            Vertices.RemoveAt(Vertices.Count - 1)
        End While
        While Vertices.Count < intLength
            Vertices.Add(If(Vertices.Count = 0, PointF.Empty, Vertices(Vertices.Count - 1)))
        End While
        m_rctBounds = RectangleF.Empty
    End Sub

    ''' <summary>
    ''' The last vertex which has been placed.
    ''' </summary>
    Protected Function LastDefined() As PointF
        If m_intDefinedVertices = 0 OrElse Vertices.Count = 0 Then Return PointF.Empty
        Return Vertices(Math.Min(m_intDefinedVertices, Vertices.Count) - 1)
    End Function

    ''' <summary>
    ''' Fixes the floating vertex and adds a new one floating after it.
    ''' </summary>
    Protected Sub FixVertex()
        m_intDefinedVertices = Vertices.Count
        Vertices.Add(Vertices(Vertices.Count - 1))
    End Sub

    Public Overrides Function Float(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        If Vertices.Count = 0 Then Return VerbResult.Unexpected
        If m_intDefinedVertices < Vertices.Count Then Vertices(Math.Max(m_intDefinedVertices, 0)) = objPosition.Snapped
        DiscardPath()
        Return VerbResult.Continuing
    End Function

    ''' <summary>
    ''' Tidies the vertices up to intLast (snapping them to the grid); False if the shape became
    ''' degenerate.
    ''' </summary>
    Protected Overridable Function TidyVertices(ByVal eMode As SnapModes, ByVal objPage As Page, ByVal intLast As Integer) As Boolean
        If eMode = SnapModes.Grid AndAlso objPage IsNot Nothing Then
            For intIndex As Integer = 0 To Math.Min(intLast, Vertices.Count - 1)
                Vertices(intIndex) = objPage.SnapToGrid(Vertices(intIndex))
            Next
        End If
        DiscardPath()
        For intIndex As Integer = 1 To Math.Min(intLast, Vertices.Count - 1)
            If Not Geometry.ApproxEqual(Vertices(intIndex), Vertices(0)) Then Return True
        Next
        Return Vertices.Count < 2
    End Function

    Public Overrides Function Tidy(ByVal eMode As SnapModes, ByVal objPage As Page) As Boolean
        Return TidyVertices(eMode, objPage, Vertices.Count - 1)
    End Function

    Public Overrides ReadOnly Property Allows As AllowedActions
        Get
            Return MyBase.Allows Or AllowedActions.Edit Or AllowedActions.DoubleWidth
        End Get
    End Property

    ''' <summary>
    ''' A path of straight lines through the points.
    ''' </summary>
    Public Shared Function GetLinearPath(ByVal colPoints As List(Of PointF), ByVal bolClosed As Boolean) As GraphicsPath
        Dim objPath As New GraphicsPath
        If colPoints.Count > 1 Then objPath.AddLines(colPoints.ToArray)
        If bolClosed Then objPath.CloseFigure()
        Return objPath
    End Function

    Protected Overrides Sub CreatePath()
        m_objPath = GetLinearPath(Vertices, Closed)
    End Sub

    ''' <summary>
    ''' Shapes are drawn as outlines only (a display setting).
    ''' </summary>
    Public Shared WireFrame As Boolean = False

    Protected Sub DrawArrowheads(ByVal objResources As DrawResources)
        If objResources.MainPen Is Nothing OrElse Vertices.Count < 2 Then Return
        Dim sngWidth As Single = LineStyle.Width
        If EndArrowhead IsNot Nothing Then EndArrowhead.Draw(objResources.Graphics, Vertices(Vertices.Count - 1), Vertices(Vertices.Count - 2), objResources.MainPen, sngWidth)
        If StartArrowhead IsNot Nothing Then StartArrowhead.Draw(objResources.Graphics, Vertices(0), Vertices(1), objResources.MainPen, sngWidth)
    End Sub

    ''' <summary>
    ''' Marks the centre of the shape, ptCentre if given, else Middle (with the centre pen, if
    ''' prepared).
    ''' </summary>
    Protected Sub DrawCentre(ByVal gr As Canvas, ByVal objResources As DrawResources, Optional ByVal ptCentre As PointF? = Nothing)
        If objResources.CentrePen Is Nothing Then Return
        Dim pt As PointF = If(ptCentre, Middle())
        gr.DrawLine(pt.X - 1, pt.Y, pt.X + 1, pt.Y, objResources.CentrePen)
        gr.DrawLine(pt.X, pt.Y - 1, pt.X, pt.Y + 1, objResources.CentrePen)
    End Sub

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
        InternalDrawFromPath(gr, objResources)
        DrawArrowheads(objResources)
    End Sub

    ''' <summary>
    ''' Sockets at each vertex and the middle of each line.
    ''' </summary>
    Protected Function DefaultGetSockets(ByVal bolClosed As Boolean, ByVal bolIncludeMiddles As Boolean) As List(Of Socket)
        Dim col As New List(Of Socket)
        For intIndex As Integer = 0 To Vertices.Count - 1
            col.Add(New Socket(Me, intIndex * 2, Vertices(intIndex)))
            If bolIncludeMiddles AndAlso (intIndex < Vertices.Count - 1 OrElse bolClosed) Then
                col.Add(New Socket(Me, intIndex * 2 + 1, Geometry.MidPoint(Vertices(intIndex), Vertices((intIndex + 1) Mod Vertices.Count))))
            End If
        Next
        Return col
    End Function

    Public Overrides Function GetSockets() As List(Of Socket)
        Return DefaultGetSockets(Closed, True)
    End Function

    ''' <summary>
    ''' Targets at the vertices and the nearest points on the lines.
    ''' </summary>
    Protected Function GenerateTargetsDefault(ByVal objFloat As UserSocket, ByVal bolClosed As Boolean) As List(Of Target)
        Dim col As New List(Of Target)
        For intIndex As Integer = 0 To Vertices.Count - 1
            col.Add(New Target(Me, Vertices(intIndex), Target.Types.Vertex, objFloat, Target.Priorities.Vertex, 0, intIndex))
        Next
        For intIndex As Integer = 0 To Vertices.Count - 1
            If intIndex < Vertices.Count - 1 OrElse (bolClosed AndAlso Vertices.Count > 2) Then
                Dim objTarget As Target = GenerateTargetOnOneLine(Me, objFloat, Vertices(intIndex), Vertices((intIndex + 1) Mod Vertices.Count), col, intIndex)
                If objTarget IsNot Nothing Then col.Add(objTarget)
            End If
        Next
        Return col
    End Function

    Public Overrides Function GenerateTargets(ByVal objFloat As UserSocket) As List(Of Target)
        Return GenerateTargetsDefault(objFloat, Closed)
    End Function

    Public Overrides Sub DrawLineTarget(ByVal objTarget As Target, ByVal gr As Graphics, ByVal pn As Pen, ByVal intActivePhase As Integer)
        Dim intIndex As Integer = objTarget.ShapeIndex
        If objTarget.Type <> Target.Types.Line OrElse intIndex < 0 OrElse intIndex >= Vertices.Count Then Return
        DrawLineTargetGivenPoints(gr, pn, intActivePhase, objTarget.Position, Vertices(intIndex), Vertices((intIndex + 1) Mod Vertices.Count))
    End Sub

    ''' <summary>
    ''' The points on which a label of the line is placed.
    ''' </summary>
    Protected Overridable Function LineLabelGetPoints() As PointF()
        Return Vertices.ToArray
    End Function

    Public Overrides Function Middle() As PointF
        Dim aPoints() As PointF = LineLabelGetPoints()
        If aPoints Is Nothing OrElse aPoints.Length = 0 Then Return MyBase.Middle
        If aPoints.Length = 2 Then Return Geometry.MidPoint(aPoints(0), aPoints(1))
        Return Geometry.Centre(Geometry.BoundsOfPoints(aPoints))
    End Function

    ''' <summary>
    ''' Line style and points of a shape in the old file format.
    ''' </summary>
    Protected Sub LegacyLoadLineData(ByVal objFile As LegacyReader, ByVal objStructure As LegacyReader.ShapeStructure)
        Vertices = New List(Of PointF)(objStructure.Points)
        m_intDefinedVertices = Vertices.Count
        LineStyle.Colour = objStructure.lopnColor
        LineStyle.Width = Math.Max(0.1!, objStructure.lopnWidth / 10.0!)
        Status = StatusValues.Complete
        DiscardPath()
    End Sub

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        StartArrowhead = ArrowheadC.Read(reader, False)
        EndArrowhead = ArrowheadC.Read(reader, True)
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        StartArrowhead.Write(writer)
        EndArrowhead.Write(writer)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Dim objLined As Lined = DirectCast(objOther, Lined)
        StartArrowhead = objLined.StartArrowhead.Clone
        EndArrowhead = objLined.EndArrowhead.Clone
    End Sub

    Public Overrides Function StyleObjectForParameter(ByVal eParameter As Parameters, Optional ByVal bolForSetting As Boolean = False) As StyleBase
        Select Case eParameter
            Case Parameters.ArrowheadEndSize, Parameters.ArrowheadEndType : Return EndArrowhead
            Case Parameters.ArrowheadStartSize, Parameters.ArrowheadStartType : Return StartArrowhead
        End Select
        Return MyBase.StyleObjectForParameter(eParameter, bolForSetting)
    End Function

    Public Overrides Function GetRelevantAngles() As Single()
        If Vertices.Count < 2 Then Return Nothing
        Return {Geometry.VectorAngle(Vertices(0), Vertices(1))}
    End Function

End Class
