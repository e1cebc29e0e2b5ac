''' <summary>
''' The base of measuring tools (the protractor): an origin, an end fixing the baseline, and the
''' value measured; with the formatting of lengths and the test of angles on part of a circle.
''' </summary>
Public MustInherit Class Measure
    Inherits Shape

    Protected m_ptOrigin As PointF
    Protected m_ptEnd As PointF
    Protected m_bolEndFixed As Boolean = False

    ''' <summary>
    ''' Labels are centred on their point.
    ''' </summary>
    Protected Shared ReadOnly TextLayout As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

    ''' <summary>
    ''' The quantity measured (an angle in radians, or a length in page units).
    ''' </summary>
    Public MustOverride ReadOnly Property Value As Single

    ''' <summary>
    ''' The unit lengths are shown in (the Units setting: 0 mm, 1 cm, 2 inch, 3 grid squares) and
    ''' the size of a grid square (page units); the editor sets them from its settings and page.
    ''' </summary>
    Public Shared Units As Integer, GridSquare As Single = Paper.DefaultSpacing

    ''' <summary>
    ''' A length (page units, millimetres) for display, in Units.
    ''' </summary>
    Public Shared Function FormatLength(ByVal sngLength As Single) As String
        Return (sngLength / New Single() {1, 10, 25.4!, GridSquare}(Units)).ToString("0.0") & " " & Strings.Item({"mm", "cm", "inch", "GridSquare_Name"}(Units), False)
    End Function

    Public Overrides ReadOnly Property Allows As AllowedActions
        Get
            Return AllowedActions.None
        End Get
    End Property

    Public Overrides ReadOnly Property LabelMode As LabelModes
        Get
            Return LabelModes.NotSupported
        End Get
    End Property

    ''' <summary>
    ''' The first click is the origin; the end starts there too, until the pointer moves away.
    ''' </summary>
    Public Overrides Function Start(ByVal objPosition As EditableView.ClickPosition) As VerbResult
        m_ptOrigin = objPosition.Snapped
        m_ptEnd = m_ptOrigin
        Return MyBase.Start(objPosition)
    End Function

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        With DirectCast(objOther, Measure)
            m_ptOrigin = .m_ptOrigin
            m_ptEnd = .m_ptEnd
            m_bolEndFixed = .m_bolEndFixed
        End With
    End Sub

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        m_ptOrigin = reader.ReadPointF
        m_ptEnd = reader.ReadPointF
        m_bolEndFixed = reader.ReadBoolean
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(m_ptOrigin)
        writer.Write(m_ptEnd)
        writer.Write(m_bolEndFixed)
    End Sub

    Public Overrides Sub ApplyTransformation(ByVal objTransformation As Transformation)
        MyBase.ApplyTransformation(objTransformation)
        objTransformation.TransformPoint(m_ptOrigin)
        objTransformation.TransformPoint(m_ptEnd)
    End Sub

    ''' <summary>
    ''' Angles on part of a circle.
    ''' </summary>
    Public NotInheritable Class PartCircle
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Whether sngAngle lies on the arc from sngStart to sngEnd going in intDirection (+1
        ''' clockwise, -1 anticlockwise; 0 includes nothing).
        ''' </summary>
        Public Shared Function ArcIncludes(ByVal sngStart As Single, ByVal sngEnd As Single, ByVal intDirection As Integer, ByVal sngAngle As Single) As Boolean
            If intDirection = 0 Then Return False
            If intDirection > 0 Then Return Geometry.AngleBetween(sngStart, sngAngle, False) <= Geometry.AngleBetween(sngStart, sngEnd, False) + 0.0001
            Return Geometry.AngleBetween(sngAngle, sngStart, False) <= Geometry.AngleBetween(sngEnd, sngStart, False) + 0.0001
        End Function
    End Class

End Class
