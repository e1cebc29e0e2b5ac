''' <summary>
''' The base of shapes showing an image (the stamp): vertices 0-3 are the corners of the image,
''' clockwise from the top left, so the image turns and stretches with them. The image is shared
''' through the document (m_objData, by ID m_idData).
''' </summary>
Public MustInherit Class ImportedImage
    Inherits Shape

    ''' <summary>
    ''' The shared image drawn by this shape. It is looked up from m_idData once the whole document
    ''' has loaded, and it stays Nothing until then.
    ''' </summary>
    Protected m_objData As SharedImage
    ''' <summary>
    ''' The ID read from the file. Save falls back to it while m_objData is Nothing.
    ''' </summary>
    Protected m_idData As Guid = Guid.Empty
    Protected m_objImage As Image

    ''' <summary>
    ''' Whether the image's edges and centre are offered as snapping targets.
    ''' </summary>
    Protected Overridable ReadOnly Property AutoTargets As Boolean
        Get
            ' With False, GenerateTargets returns an empty list. A subclass must override this to
            ' offer snapping targets.
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Allows As AllowedActions
        Get
            ' Only whole-shape transforms are allowed. GetGrabSpots returns no spots, so the
            ' corners cannot be dragged one at a time.
            Return AllowedActions.TransformMove Or AllowedActions.TransformRotate Or AllowedActions.TransformScale Or AllowedActions.ResetBounds
        End Get
    End Property

    Public Overrides ReadOnly Property LabelMode As LabelModes
        Get
            Return LabelModes.NotSupported
        End Get
    End Property

    ''' <summary>
    ''' The size (page units) of the image: its pixels at 96 DPI, scaled down to fit 50 mm, with
    ''' sngRatio applied to the width.
    ''' </summary>
    Protected Sub SetDefaultSize(ByVal sngRatio As Single)
        ' 25 x 25 mm is used when there is no image or its size is zero.
        Dim sz As SizeF = New SizeF(25, 25)
        If m_objData IsNot Nothing Then
            Dim szImage As Size = m_objData.Size
            ' Each pixel is 25.4/96 mm. For example, 192 px becomes 50.8 mm.
            If szImage.Width > 0 AndAlso szImage.Height > 0 Then sz = New SizeF(szImage.Width * 25.4! / 96, szImage.Height * 25.4! / 96)
        End If
        ' The size is only ever shrunk. For example, 400 x 200 px gives 105.8 x 52.9 mm, scale
        ' 50/105.8 ≈ 0.47, so 50 x 25 mm; a sngRatio of 2 then makes it 100 x 25.
        Dim sngScale As Single = Math.Min(1, 50 / Math.Max(sz.Width, sz.Height))
        m_szDefault = New SizeF(sz.Width * sngScale * sngRatio, sz.Height * sngScale)
    End Sub

    Private m_szDefault As New SizeF(25, 25)

    Protected Function GetSize() As SizeF
        Return m_szDefault
    End Function

    ''' <summary>
    ''' Places the image upright in the rectangle.
    ''' </summary>
    Protected Sub SetRectangle(ByVal rct As RectangleF)
        ' The bounds and path are cleared afterwards so they are rebuilt from the new corners.
        Vertices = New List(Of PointF) From {rct.Location, New PointF(rct.Right, rct.Top), New PointF(rct.Right, rct.Bottom), New PointF(rct.Left, rct.Bottom)}
        m_intDefinedVertices = 4
        m_rctBounds = RectangleF.Empty
        DiscardPath()
    End Sub

    Protected Overrides Sub CreatePath()
        ' The closed outline through the corners is also what HitTestDetailed tests against.
        m_objPath = Lined.GetLinearPath(Vertices, True)
    End Sub

    Protected Overrides Function CalculateBounds() As RectangleF
        ' With no vertices the bounds are small but not empty.
        If Vertices.Count = 0 Then Return New RectangleF(0, 0, 0.1!, 0.1!)
        Return Geometry.BoundsOfPoints(Vertices)
    End Function

    Public Overrides Function HitTestDetailed(ByVal ptClick As PointF, ByVal sngScale As Single, ByVal bolTreatAsFilled As Boolean) As Boolean
        ' Any click inside the outline counts as a hit, whatever the scale or bolTreatAsFilled.
        Return Path.IsVisible(ptClick)
    End Function

    Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
        If m_objData Is Nothing OrElse Vertices.Count < 4 Then Return
        ' Only the top-left, top-right and bottom-left corners are passed. Vertex 2 plays no part
        ' in drawing.
        Dim aPoints() As PointF = {Vertices(0), Vertices(1), Vertices(3)}
        ' Image attributes are built only when the fill is partly transparent.
        Dim objAttributes As Imaging.ImageAttributes = If(objResources.FillAlpha < 255, GUIUtilities.GetImageAttrForAlpha(objResources.FillAlpha), Nothing)
        If m_objData.IsLightweight Then
            ' Lightweight images are drawn by resource name; the others are drawn from the image
            ' held in memory.
            gr.DrawImage(m_objData.ResourceName, 256, aPoints, RectangleF.Empty, objAttributes)
        Else
            gr.DrawImage(m_objData.MemoryImage, aPoints, RectangleF.Empty, objAttributes)
        End If
    End Sub

    Public Overrides Function GetGrabSpots(ByVal sngScale As Single) As List(Of GrabSpot)
        Return New List(Of GrabSpot)
    End Function

    Public Overrides Function GenerateTargets(ByVal objFloat As UserSocket) As List(Of Target)
        If Not AutoTargets Then Return New List(Of Target)
        Return MyBase.GenerateTargets(objFloat)
    End Function

    Public Overrides Function OtherVerb(ByVal objPosition As EditableView.ClickPosition, ByVal eVerb As frmMain.Verbs) As VerbResult
        Return VerbResult.Unexpected
    End Function

    Public Overrides Function SnapNext(ByVal eRequested As SnapModes) As SnapModes
        Return eRequested
    End Function

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        ' Only the ID is read here. The object is resolved in UpdateReferencesObjectsCreated, once
        ' every object exists.
        m_idData = reader.ReadGuid
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        ' An unresolved image keeps its loaded ID when the shape is saved again.
        writer.Write(If(m_objData Is Nothing, m_idData, m_objData.ID))
    End Sub

    Public Overrides Sub UpdateReferencesObjectsCreated(ByVal objDocument As Document, ByVal reader As DataReader)
        MyBase.UpdateReferencesObjectsCreated(objDocument, reader)
        ' If no image is found, this stays Nothing and InternalDraw draws nothing.
        m_objData = objDocument.FindSharedImage(m_idData)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        With DirectCast(objOther, ImportedImage)
            ' The copy refers to the same SharedImage object as the original.
            m_objData = .m_objData
            m_idData = .m_idData
            m_objImage = .m_objImage
            m_szDefault = .m_szDefault
        End With
    End Sub

End Class
