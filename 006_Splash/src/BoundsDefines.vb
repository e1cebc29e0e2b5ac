''' <summary>
''' The base of shapes defined by a rectangle (m_rctBounds is the shape itself, not a cache), such
''' as the number grid's cells.
''' </summary>
Public MustInherit Class BoundsDefines
    Inherits Shape

    ''' <summary>
    ''' The rectangle is the shape: it is kept when the cached outline is dropped.
    ''' </summary>
    Protected Overrides Sub DiscardPath()
        If m_objPath IsNot Nothing Then m_objPath.Dispose()
        m_objPath = Nothing
    End Sub

    Protected Overrides Function CalculateBounds() As RectangleF
        Return m_rctBounds
    End Function

    Protected Overrides Sub CreatePath()
        m_objPath = New Drawing2D.GraphicsPath
        If Not m_rctBounds.IsEmpty Then m_objPath.AddRectangle(m_rctBounds)
    End Sub

    ''' <summary>
    ''' Called when the shape is selected or deselected.
    ''' </summary>
    Public Overridable Sub NotifySelectedChanged(ByVal bolSelected As Boolean)
    End Sub

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        Return m_rctBounds.Contains(ptClick)
    End Function

    Public Overrides Function Middle() As PointF
        Return Geometry.Centre(m_rctBounds)
    End Function

    Public Overrides Function GetGrabSpots(ByVal sngScale As Single) As List(Of GrabSpot)
        Return New List(Of GrabSpot)
    End Function

    Public Overrides Sub ApplyTransformation(ByVal objTransformation As Transformation)
        Dim rct As RectangleF = m_rctBounds
        objTransformation.TransformRectangle(rct, New Size(0, 0))
        m_rctBounds = rct
        DiscardPath()
        ClearTextCache()
    End Sub

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        m_rctBounds = reader.ReadRectangleF
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(m_rctBounds)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        m_rctBounds = DirectCast(objOther, BoundsDefines).m_rctBounds
    End Sub

End Class
