' A line shape that always carries an arrowhead at its end and none at its start, and reapplies
' those styles after loading from either the current or the legacy format.
Imports Splash.Geometry
Imports Splash.Core

<Serializable()>
Public Class Arrow
  Inherits Line

  Public Overrides ReadOnly Property Shape() As Shapes
    Get
      Return Shapes.Line
    End Get
  End Property

  Public Overrides Function DefaultStylesApplied() As Boolean
    DefaultStylesApplied = True
    EndArrowhead = New ArrowheadC(True)
    EndArrowhead.Style = ArrowheadC.Styles.Version4
    EndArrowhead.Size = 1000
    If StartArrowhead IsNot Nothing Then StartArrowhead.Style = ArrowheadC.Styles.None
    ' Always returns True, because the local result was set to True above.
    Return MyBase.DefaultStylesApplied Or DefaultStylesApplied
  End Function

  Public Overrides Sub LegacyLoad(objFile As LegacyReader)
  Dim objSt As LegacyReader.ShapeStructure = LegacyReader.ShapeStructure.LoadShape(objFile)
    ' Keeps the first two points by dropping the three after them.
    objSt.Points.RemoveRange(2, 3)
    LegacyLoadLineData(objFile, objSt)
    DefaultStylesApplied()
  End Sub

  Public Overrides Sub Load(reader As DataReader)
    MyBase.Load(reader)
    DefaultStylesApplied() ' it's possible that this shape exists on older files that still have classic arrows
  End Sub

End Class
