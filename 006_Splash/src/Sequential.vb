''' <summary>
''' Abstract base for line shapes whose vertices are placed one click at a time, covering drawing,
''' measuring, snapping and copying. Choose places vertices. Complete runs Choose on the final click
''' and then CompleteRetrospective. Cancel steps back one vertex, while Float moves the vertex that
''' follows the pointer. A cached drawing path built by CreatePath from Vertices is shared state, so
''' every method that changes vertices calls DiscardPath first or afterwards. The m_bolAcceptable
''' flag decides whether Choose and CompleteRetrospective may end drawing once the vertex list
''' reaches FixedVerticesLength.
''' </summary>
<Serializable()>
Public MustInherit Class Sequential
    Inherits Lined

#Region "Declarations"
    ''' <summary>
    ''' When False, Choose and CompleteRetrospective reject completion even though the vertex list
    ''' is full.
    ''' </summary>
    Protected m_bolAcceptable As Boolean = False
#End Region

    'from IDraw
    Public Overrides Function Cancel(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        ' A finished shape ignores cancel, and with one or no defined vertex there is nothing left
        ' to keep, so the shape is destroyed.
        If Me.Status = StatusValues.Complete Then
            Return VerbResult.Unchanged
        ElseIf m_intDefinedVertices <= 1 Then
            Return VerbResult.Destroyed
        Else
            ' Steps back one vertex and keeps one floating vertex after the defined ones. For
            ' example, 3 defined of 4 becomes 2 defined with a list of length 3.
            m_intDefinedVertices -= 1
            Me.SetLength(m_intDefinedVertices + 1)
            Return VerbResult.Continuing
        End If
    End Function

    Public Overrides Function CompleteRetrospective() As VerbResult
        ' Only a vertex list already at its fixed length can complete, and only if accepted.
        ' Otherwise the verb is rejected.
        If Me.Vertices.Count = FixedVerticesLength() Then
            If Not m_bolAcceptable Then
                Return VerbResult.Rejected
            Else
                ' Every vertex now counts as defined, so StatusInformation's ongoing branch
                ' returns an empty string.
                m_intDefinedVertices = Me.FixedVerticesLength
                Me.DiscardPath()
                Return VerbResult.Completed
            End If
        Else
            Return VerbResult.Rejected
        End If
    End Function

    'from IDraw
    Public Overrides Function Complete(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        ' Applies the final click as a normal Choose first so its point is in Vertices before the
        ' completion checks run.
        Me.Choose(objPosition) 'make sure last vertex has been defined
        Return Me.CompleteRetrospective()
    End Function

    Public Overrides Function Choose(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        Dim pt As PointF = objPosition.Snapped

        ' A click on the last defined point is rejected, which prevents zero-length segments.
        If Geometry.ApproxEqual(pt, Me.LastDefined) Then
            Return VerbResult.Rejected
        Else

            ' Vertices are about to change, so the cached path is dropped.
            Me.DiscardPath()
            ' Shapes that do not use a baseline simply fix the floating vertex on each click and
            ' keep going.
            If Not Me.UseBaseline() Then

                'just adding new vertex
                Me.FixVertex()
                Return VerbResult.Continuing

            ElseIf m_intDefinedVertices = 1 Then

                'first real point
                Me.Vertices(1) = pt
                ' With a baseline, the second click sets vertex 1 and the list grows straight to
                ' its fixed length. Float then positions the remaining vertices rather than one
                ' click per vertex.
                Me.SetLength(Me.FixedVerticesLength())
                m_intDefinedVertices = 2
                Me.Float(objPosition) 'so we can draw rubber band
                Return VerbResult.Continuing
            ElseIf m_bolAcceptable Then
                ' After the baseline, any accepted click finishes the shape.
                Me.Float(objPosition) 'discards path so we can draw rubber band
                m_intDefinedVertices = Me.FixedVerticesLength
                Return VerbResult.Completed
            Else
                Return VerbResult.Rejected
            End If
        End If

    End Function

    Public Overrides Function Float(ByVal pt As EditableView.ClickPosition) As VerbResult
        Me.DiscardPath()
        Return MyBase.Float(pt)
    End Function

    Protected Overridable Function UseBaseline() As Boolean
        Return True
    End Function

    'from IDraw
    Public Overrides Function StatusInformation(ByVal bolOngoing As Boolean) As String

        If bolOngoing Then
            ' If no floating vertex exists there is no current section to measure. Otherwise the
            ' section runs from the last defined vertex to the floating one.
            If m_intDefinedVertices >= Me.Vertices.Count Then
                Return ""
            Else
                'this shape has commenced, so show the length of the current section
                Return Strings.Item("Info_Length", False) & ": " & Measure.FormatLength(Geometry.DistanceBetween(Me.Vertices(m_intDefinedVertices - 1), Me.Vertices(m_intDefinedVertices)))
            End If
        Else
            'sum the length of each segment

            Dim intSum As Single = 0.0!
            ' Adds each consecutive segment, then the closing segment for closed shapes. A closed
            ' square of side 10 gives 3 segments (30) plus the closing side (10), a perimeter of
            ' 40.
            For intI As Integer = 0 To Me.Vertices.Count - 2
                intSum += Geometry.DistanceBetween(Me.Vertices(intI), Me.Vertices(intI + 1))
            Next
            If Me.Closed Then
                intSum += Geometry.DistanceBetween(Me.Vertices(Me.Vertices.Count - 1), Me.Vertices(0))
            End If

            If Me.Closed Then
                Return Strings.Item("Info_Perimeter", False) & ": " & Measure.FormatLength(intSum)
            Else
                Return Strings.Item("Info_TotalLength", False) & ": " & Measure.FormatLength(intSum)
            End If
        End If

    End Function

    Public Overrides ReadOnly Property Allows() As Datum.AllowedActions
        Get
            ' Arrowheads are offered only for open shapes, and InternalDraw draws them only when
            ' this property allows them.
            If Not Me.Closed Then
                Return MyBase.Allows Or AllowedActions.Arrowheads Or AllowedActions.Tidy
            Else
                Return MyBase.Allows Or AllowedActions.Tidy
            End If
        End Get
    End Property

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
        Me.InternalDrawFromPath(gr, objResources)
        Me.DrawCentre(gr, objResources)
        If (Me.Allows And AllowedActions.Arrowheads) > 0 Then Me.DrawArrowheads(objResources)
    End Sub

    Protected Overrides Sub CreatePath()
        ' The path is rebuilt from the current vertices, so it must be discarded whenever they
        ' change.
        m_objPath = Lined.GetLinearPath(Me.Vertices, Me.Closed)
    End Sub

    Public Overrides Function GenerateTargets(ByVal objFloat As UserSocket) As List(Of Target)
        Return Me.GenerateTargetsDefault(objFloat, Me.Closed)
    End Function

    Public Overrides Function GetRelevantAngles() As Single()
        ' Shapes with more than 8 vertices return Nothing instead of an angle list.
        If Me.Vertices.Count > 8 Then
            Return Nothing
        Else
            'set up array with pre-calculated angles of lines
            Dim sngAngles(Me.Vertices.Count - If(Me.Closed, 1, 2)) As Single
            ' An open shape has Count-1 segments and a closed one has Count. Mod wraps the last
            ' closed segment back to vertex 0, so a closed triangle's third angle runs from vertex
            ' 2 to vertex 0.
            For intI As Integer = 0 To UBound(sngAngles)
                sngAngles(intI) = Geometry.VectorAngle(Me.Vertices(intI), Me.Vertices((intI + 1) Mod Me.Vertices.Count))
            Next
            Return sngAngles
        End If
    End Function

    Public Overrides Sub DoGrabAngleSnap(ByVal objMove As GrabMovement)

        If objMove.GrabType = GrabTypes.SingleVertex Then

            ' Interior vertices, and every vertex of a closed shape, snap against both neighbours.
            ' For index 0 of a closed shape, the previous neighbour wraps to the last vertex.
            If Me.Closed OrElse ((objMove.ShapeIndex > 0) AndAlso (objMove.ShapeIndex < Me.Vertices.Count - 1)) Then
                'other than for open end vertices, use neighbour vertices to calculate snap angles

                Dim intLast As Integer = If(objMove.ShapeIndex > 0, objMove.ShapeIndex - 1, Me.Vertices.Count - 1)
                Dim intNext As Integer = (objMove.ShapeIndex + 1) Mod Me.Vertices.Count

                'method within Geometry to calculate prevailing angles
                'and snap to one of them.
                objMove.Current.Snapped = Geometry.AngleSnapFromTwoPoints(objMove.Current.Exact, _
                                                                          Me.Vertices(intLast), Me.Vertices(intNext), False)

            Else

                'open end vertices: snap in line with other end vertex
                If objMove.ShapeIndex = 0 Then
                    'first vertex
                    objMove.Current.Snapped = Geometry.AngleSnapPoint(objMove.Current.Exact, Me.Vertices(1), -1.0!)
                Else ' last vertex
                    ' An open end vertex has one neighbour, so it snaps only relative to that
                    ' neighbour.
                    objMove.Current.Snapped = Geometry.AngleSnapPoint(objMove.Current.Exact, Me.Vertices(Me.Vertices.Count - 2), -1.0!)
                End If

            End If
        Else
            'default behaviour for moving whole shape
            MyBase.DoGrabAngleSnap(objMove)
        End If

    End Sub

    Protected Overrides Sub SetLength(ByVal intLength As Integer)
        'tell all about length change
        MyBase.SetLength(intLength)
        ' The vertex count changed, so the cached path no longer matches.
        DiscardPath()
    End Sub

    Protected Overrides Function TidyVertices(ByVal eMode As SnapModes, ByVal objPage As Page, ByVal intLast As Integer) As Boolean
        ' Tidying may move vertices, so the path is dropped before the base class adjusts them.
        Me.DiscardPath()
        Return MyBase.TidyVertices(eMode, objPage, intLast)
    End Function

    Public Overrides Sub NotifyStyleChanged(ByVal eParameter As Parameters, ByVal intOldValue As Integer, ByVal intNewValue As Integer)

        Select Case eParameter
            Case Parameters.LineWidth
                ' A wider or narrower line changes the drawn extent, so the cached bounds are
                ' cleared.
                m_rctBounds = Nothing
        End Select

        MyBase.NotifyStyleChanged(eParameter, intOldValue, intNewValue)

    End Sub

    Public Overrides Function GetSockets() As List(Of Socket)
        Return Me.DefaultGetSockets(Me.Closed, False)
    End Function

    'return true if the three points are arranged so that the
    'line through the first two is indistinguishably straight
    Protected Function VerticesFormLine(ByVal intFirstIndex As Integer) As Boolean
        ' Requires intFirstIndex+2 to be a valid vertex index.
        Return Geometry.PointApproxOnLine(Me.Vertices(intFirstIndex), Me.Vertices(intFirstIndex + 1), Me.Vertices(intFirstIndex + 2))
    End Function

    ''' <summary>
    ''' Requires at least three vertices, since indices 0 to 2 are read.
    ''' </summary>
    Protected Function TurnDirection() As Integer
        'return the cardinal direction in which line turns
        'at first vertex, with respect to the following two.

        Return Geometry.TurnDirection(Me.Vertices(0), Me.Vertices(1), Me.Vertices(2))
    End Function

    Public Overrides Sub LegacyLoad(ByVal objFile As LegacyReader)

        'fill style and line details
        Dim objStruct As LegacyReader.ShapeStructure = LegacyReader.ShapeStructure.LoadShape(objFile)
        ' The shape structure must be read before fill style and line data, because both take it
        ' and read from the same reader in sequence.
        Me.FillStyle = FillStyleC.LegacyLoad(objFile, objStruct)
        Me.LegacyLoadLineData(objFile, objStruct)

    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As Datum.CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        ' Copied vertices make any existing path stale.
        Me.DiscardPath()
    End Sub

End Class
