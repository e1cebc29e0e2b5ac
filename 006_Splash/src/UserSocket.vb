''' <summary>
''' A point of a shape being made or moved, which snaps to targets on other shapes; Options say to
''' what it may snap.
''' </summary>
Public Class UserSocket

    <Flags()> Public Enum OptionsEnum
        None = 0
        ''' <summary>Snaps to the vertices and lines of shapes.</summary>
        ShapeSnap = 1
        ''' <summary>Snaps only where explicitly allowed (not to the grid).</summary>
        Explicit = 2
        ''' <summary>Snaps to the edges of the page.</summary>
        EdgeSnap = 4
        EdgeSnapOpposite = 8
    End Enum

    Public Position As PointF
    Public Options As OptionsEnum = OptionsEnum.ShapeSnap
    ''' <summary>
    ''' What the point is on its shape (free text for the snapping rules).
    ''' </summary>
    Public Classification As String = ""

    Public Shared Function CreateForPoint(ByVal pt As PointF) As UserSocket
        Return New UserSocket With {.Position = pt}
    End Function

End Class
