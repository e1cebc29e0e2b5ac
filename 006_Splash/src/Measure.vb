''' <summary>
''' The base of measuring tools (the protractor): an origin, an end fixing the baseline, and the
''' measured value.
''' </summary>
Public MustInherit Class Measure
    Inherits Shape

    Protected m_ptOrigin As PointF
    Protected m_ptEnd As PointF
    Protected m_bolEndFixed As Boolean = False

    ''' <summary>
    ''' The quantity measured (an angle in radians, or a length in page units).
    ''' </summary>
    Public MustOverride ReadOnly Property Value As Single
End Class
