''' <summary>
''' An arrowhead at one end of a line: its style and its size (per cent of the standard size,
''' which scales with the line width).
''' </summary>
Public Class ArrowheadC
    Inherits StyleBase

    Public Enum Styles
        None
        Classic
        Version4
        Open
    End Enum

    ''' <summary>
    ''' Per cent of the standard size, so 100 is standard.
    ''' </summary>
    Public Style As Styles = Styles.None
    Public Size As Integer = 100
    Public ReadOnly IsEnd As Boolean

    Public Sub New(ByVal bolEnd As Boolean)
        IsEnd = bolEnd
    End Sub

    ''' <summary>
    ''' IsEnd chooses which pair of parameters this instance answers to, so the start and end
    ''' arrowheads are read and set separately through the same parameter list.
    ''' </summary>
    Private ReadOnly Property TypeParameter As Parameters
        Get
            Return If(IsEnd, Parameters.ArrowheadEndType, Parameters.ArrowheadStartType)
        End Get
    End Property

    Private ReadOnly Property SizeParameter As Parameters
        Get
            Return If(IsEnd, Parameters.ArrowheadEndSize, Parameters.ArrowheadStartSize)
        End Get
    End Property

    Default Public Overrides ReadOnly Property ParameterValue(ByVal eParameter As Parameters) As Integer
        Get
            If eParameter = TypeParameter Then Return CInt(Style)
            If eParameter = SizeParameter Then Return Size
            ' Parameters of the other end, or unrelated ones, read as 0.
            Return 0
        End Get
    End Property

    Public Overrides Sub SetParameterValue(ByVal value As Integer, ByVal eParameter As Parameters, ByVal eReason As Reason)
        If eParameter = TypeParameter Then Style = CType(value, Styles)
        If eParameter = SizeParameter Then Size = value
    End Sub

    Public Overrides Function ApplicableParameters() As Parameters()
        Return {TypeParameter, SizeParameter}
    End Function

    ''' <summary>
    ''' The outline of the arrowhead at ptTip, pointing from ptFrom, for a line of the given width;
    ''' Nothing for no arrowhead.
    ''' </summary>
    Public Function GetPoints(ByVal ptTip As PointF, ByVal ptFrom As PointF, ByVal sngLineWidth As Single) As PointF()
        ' When the tip and the point behind it coincide there is no direction to point in.
        If Style = Styles.None OrElse Geometry.ApproxEqual(ptTip, ptFrom) Then Return Nothing
        ' For example, a line width of 2 at size 100 gives (2 + 6) × 1 = 8; at size 50 it gives 4.
        Dim sngLength As Single = (2 + sngLineWidth * 3) * Size / 100.0!
        ' szBack runs from the tip back towards ptFrom, and the sides reach half that length
        ' either way at the base.
        Dim szBack As SizeF = Geometry.ChangeLength(Geometry.VectorTo(ptTip, ptFrom), sngLength)
        Dim szSide As SizeF = Geometry.MultiplyBy(Geometry.Perpendicular(szBack), 0.5!)
        Dim ptBase As PointF = ptTip + szBack
        ' Open is a V of three points, drawn as lines rather than filled.
        If Style = Styles.Open Then Return {ptBase + szSide, ptTip, ptBase - szSide}
        ' The filled shape has a notch at 0.7 of the length back from the tip, between the two
        ' base corners.
        Return {ptTip, ptBase + szSide, ptTip + Geometry.MultiplyBy(szBack, 0.7!), ptBase - szSide}
    End Function

    Public Sub Draw(ByVal gr As Canvas, ByVal ptTip As PointF, ByVal ptFrom As PointF, ByVal objStroke As Stroke, ByVal sngLineWidth As Single)
        Dim aPoints() As PointF = GetPoints(ptTip, ptFrom, sngLineWidth)
        If aPoints Is Nothing OrElse objStroke Is Nothing Then Return
        If Style = Styles.Open Then
            gr.DrawLines(aPoints, objStroke)
        Else
            Using objFill As Fill = gr.CreateFill(objStroke.Color)
                gr.Polygon(aPoints, Nothing, objFill)
            End Using
        End If
    End Sub

    Public Shared Function Read(ByVal reader As DataReader, ByVal bolEnd As Boolean) As ArrowheadC
        ' Style is read before Size, the order Write uses.
        Return New ArrowheadC(bolEnd) With {.Style = CType(reader.ReadInt32, Styles), .Size = reader.ReadInt32}
    End Function

    Public Sub Write(ByVal writer As DataWriter)
        writer.Write(CInt(Style))
        writer.Write(Size)
    End Sub

    Public Function Clone() As ArrowheadC
        ' The fields declared here are value types, so a shallow copy is enough for them.
        Return DirectCast(MemberwiseClone(), ArrowheadC)
    End Function

End Class
