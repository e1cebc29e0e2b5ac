''' <summary>
''' A point on a shape to which a floating point (a UserSocket) may snap: a vertex, centre or the
''' nearest point on a line, with a priority among targets equally near.
''' </summary>
Public Class Target

    Public Enum Types
        Vertex
        Centre
        Line
        Socket
    End Enum

    Public Enum Priorities
        Standard = 0
        Vertex = 1
    End Enum

    Public ReadOnly Shape As Shape
    Public ReadOnly Position As PointF
    Public ReadOnly Type As Types
    Public ReadOnly Float As UserSocket
    Public ReadOnly Priority As Priorities
    ''' <summary>
    ''' The direction of the line at the target (for lines), in radians.
    ''' </summary>
    Public ReadOnly Angle As Single
    Public ReadOnly ShapeIndex As Integer

    Public Sub New(ByVal objShape As Shape, ByVal ptPosition As PointF, ByVal eType As Types, ByVal objFloat As UserSocket, ByVal ePriority As Priorities, ByVal sngAngle As Single, ByVal intShapeIndex As Integer)
        Shape = objShape
        Position = ptPosition
        Type = eType
        Float = objFloat
        Priority = ePriority
        Angle = sngAngle
        ShapeIndex = intShapeIndex
    End Sub

    ''' <summary>
    ''' How far the floating point is from the target.
    ''' </summary>
    Public ReadOnly Property Distance As Single
        Get
            If Float Is Nothing Then Return Single.MaxValue
            Return Geometry.DistanceBetween(Float.Position, Position)
        End Get
    End Property

End Class
