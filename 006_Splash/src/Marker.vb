''' <summary>
''' A point marked by a small symbol (cross, dot, circle, square or plus) of MarkerStyle.Size.
''' </summary>
Public Class Marker
    Inherits Shape

    Public MarkerStyle As New MarkerStyleC

    Public Overrides ReadOnly Property Shape As Shapes
        Get
            Return Shapes.Marker
        End Get
    End Property

    ''' <summary>
    ''' Places the marker for drawing as a sample on a 32 pixel button.
    ''' </summary>
    Public Sub InitialiseGUISample()
        ' The single point is the centre of the 32 pixel button.
        Vertices = New List(Of PointF) From {New PointF(16, 16)}
        m_intDefinedVertices = 1
        Status = StatusValues.Complete
        LineStyle.Colour = Color.Black
    End Sub

    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        ' One click both places and finishes the marker. Returning Completed means no floating
        ' vertex follows, unlike Lined shapes.
        Vertices = New List(Of PointF) From {objPosition.Snapped}
        m_intDefinedVertices = 1
        Return VerbResult.Completed
    End Function

    Protected Overrides Function CalculateBounds() As RectangleF
        If Vertices.Count = 0 Then Return RectangleF.Empty
        ' The bounds reach Size / 2 plus the pen width from the point, so the stroke stays inside.
        ' For example, Size 10 and width 1 give 6 each way.
        Return Geometry.RectangleFromPoint(Vertices(0), MarkerStyle.Size / 2.0! + LineStyle.Width)
    End Function

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        ' The hit test measures a circular distance. The tolerance is divided by the scale so it
        ' stays the same on screen, and the scale is floored at 0.01 to avoid dividing by zero.
        Return Vertices.Count > 0 AndAlso Geometry.DistanceBetween(ptClick, Vertices(0)) <= MarkerStyle.Size / 2.0! + HITTOLERANCE / Math.Max(sngScale, 0.01!)
    End Function

    Public Overrides Function StyleObjectForParameter(ByVal eParameter As Parameters, Optional ByVal bolForSetting As Boolean = False) As StyleBase
        ' Marker type and size belong to MarkerStyle; every other parameter goes to the base
        ' class.
        If eParameter = Parameters.MarkerType OrElse eParameter = Parameters.MarkerSize Then Return MarkerStyle
        Return MyBase.StyleObjectForParameter(eParameter, bolForSetting)
    End Function

    Public Overrides Sub NotifyStyleChanged(ByVal eParameter As Parameters, ByVal intOldValue As Integer, ByVal intNewValue As Integer)
        MyBase.NotifyStyleChanged(eParameter, intOldValue, intNewValue)
        ' A size or width change alters CalculateBounds, so the cached bounds are emptied to force
        ' recalculation.
        m_rctBounds = RectangleF.Empty
    End Sub

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
        ' Nothing is drawn without a vertex or without a main pen.
        If Vertices.Count = 0 OrElse objResources.MainPen Is Nothing Then Return
        Dim pt As PointF = Vertices(0)
        ' Each symbol fills a square of side Size centred on the point.
        Dim sngHalf As Single = MarkerStyle.Size / 2.0!
        Dim rct As RectangleF = Geometry.RectangleFromPoint(pt, sngHalf)
        Select Case MarkerStyle.MarkerType
            Case MarkerStyleC.Types.Cross
                gr.DrawLine(rct.Left, rct.Top, rct.Right, rct.Bottom, objResources.MainPen)
                gr.DrawLine(rct.Left, rct.Bottom, rct.Right, rct.Top, objResources.MainPen)
            Case MarkerStyleC.Types.Plus
                gr.DrawLine(rct.Left, pt.Y, rct.Right, pt.Y, objResources.MainPen)
                gr.DrawLine(pt.X, rct.Top, pt.X, rct.Bottom, objResources.MainPen)
            Case MarkerStyleC.Types.Dot
                ' The dot is filled in the pen colour with no outline, and the fill is disposed by
                ' Using.
                Using objFill As Fill = gr.CreateFill(objResources.MainPen.Color)
                    gr.Ellipse(rct, Nothing, objFill)
                End Using
            Case MarkerStyleC.Types.Circle
                gr.Ellipse(rct, objResources.MainPen, Nothing)
            Case MarkerStyleC.Types.Square
                gr.Rectangle(rct, objResources.MainPen, Nothing)
        End Select
    End Sub

    Public Overrides Sub LegacyLoad(ByVal objFile As LegacyReader)
        Dim objStructure As LegacyReader.ShapeStructure = LegacyReader.ShapeStructure.LoadPoint(objFile)
        Vertices = New List(Of PointF) From {objStructure.SinglePoint}
        m_intDefinedVertices = 1
        ' Mod 5 keeps the old style number within the five marker types.
        MarkerStyle.MarkerType = CType(CByte(objStructure.wStyle Mod 5), MarkerStyleC.Types)
        ' Integer division by 10, then clamping to 1–255, fits the size into a byte. For example,
        ' wSize 35 gives 3, 5 gives 0 raised to 1, and 5000 gives 500 cut to 255.
        MarkerStyle.Size = CByte(Math.Max(1, Math.Min(255, objStructure.wSize \ 10)))
        LineStyle.Colour = objStructure.dwColour
        Status = StatusValues.Complete
    End Sub

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        ' The type and then the size are read in the order Save writes them after the base data,
        ' so both methods must change together.
        MarkerStyle.MarkerType = CType(reader.ReadByte, MarkerStyleC.Types)
        MarkerStyle.Size = reader.ReadByte
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(CByte(MarkerStyle.MarkerType))
        writer.Write(MarkerStyle.Size)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        ' The style values are copied into this marker's own MarkerStyle instead of sharing the
        ' other's object.
        With DirectCast(objOther, Marker).MarkerStyle
            MarkerStyle.MarkerType = .MarkerType
            MarkerStyle.Size = .Size
        End With
    End Sub

End Class
