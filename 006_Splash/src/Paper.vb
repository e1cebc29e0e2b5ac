''' <summary>
''' The background of a page: plain, ruled, squared, graph or isometric paper. X and Y are the
''' spacing of the lines (page units); points snap to the grid through SnapPoint.
''' </summary>
Public Class Paper
    Inherits Datum

    Public Enum Papers
        Plain
        Ruled
        Square
        Graph
        Isometric
        IsometricH
    End Enum

    Public Shared ReadOnly DEFAULTGRIDCOLOUR As Color = Color.FromArgb(160, 120, 160, 220)
    Public Const DefaultSpacing As Single = 10
    ''' <summary>
    ''' The size of grid dots in device pixels.
    ''' </summary>
    Protected Const DotSize As Single = 3

    Protected m_eType As Papers
    Public X As Single = DefaultSpacing
    Public Y As Single = DefaultSpacing
    Public GridColour As Color = DEFAULTGRIDCOLOUR
    Protected m_bolDotted As Boolean = False
    ''' <summary>
    ''' On graph paper, every how many lines a major line is drawn.
    ''' </summary>
    Protected m_intGraphMultiple As Integer = 5
    Protected m_pnMinor As Stroke
    Protected m_pnMajor As Stroke

    Protected Sub New()
        Me.New(Papers.Plain)
    End Sub

    Protected Sub New(ByVal eType As Papers)
        m_eType = eType
    End Sub

    ''' <summary>
    ''' A paper of the type, keeping the spacing and colour of objOld if given.
    ''' </summary>
    Public Shared Function CreateNew(ByVal eType As Papers, ByVal objOld As Paper) As Paper
        Dim objNew As Paper
        Select Case eType
            Case Papers.Graph : objNew = New GraphPaper
            Case Papers.Isometric, Papers.IsometricH : objNew = New IsometricPaper(eType)
            Case Else : objNew = New Paper(eType)
        End Select
        If objOld IsNot Nothing Then
            objNew.X = objOld.X
            objNew.Y = objOld.Y
            objNew.GridColour = objOld.GridColour
            objNew.m_bolDotted = objOld.m_bolDotted
        End If
        objNew.CheckProperties()
        Return objNew
    End Function

    Public ReadOnly Property PaperType As Papers
        Get
            Return m_eType
        End Get
    End Property

    Public Property Dotted As Boolean
        Get
            Return m_bolDotted
        End Get
        Set(ByVal value As Boolean)
            m_bolDotted = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the spacing (and, for graph paper, the major line multiple if positive).
    ''' </summary>
    Public Sub SetIntervals(ByVal sngX As Single, ByVal sngY As Single, ByVal intMultiple As Integer)
        X = sngX
        Y = sngY
        If intMultiple > 0 Then m_intGraphMultiple = intMultiple
        CheckProperties()
    End Sub

    ''' <summary>
    ''' Makes the properties consistent for the type of paper.
    ''' </summary>
    Protected Overridable Sub CheckProperties()
        If X < 1 Then X = DefaultSpacing
        If Y < 1 Then Y = X
        If m_eType = Papers.Square Then Y = X
        If GridColour.IsEmpty Then GridColour = DEFAULTGRIDCOLOUR
    End Sub

    ''' <summary>
    ''' The distance a unit of measure (e.g. a number line interval) takes on this paper.
    ''' </summary>
    Public ReadOnly Property UnitStep As Single
        Get
            If m_eType = Papers.Plain Then Return DefaultSpacing
            Return X
        End Get
    End Property

    ''' <summary>
    ''' The snapping step along a direction.
    ''' </summary>
    Public Function ScalarSnapStep(ByVal sngAngle As Single, ByVal bolMinor As Boolean) As Single
        If m_eType = Papers.Plain Then Return DefaultSpacing
        Dim sngCos As Single = CSng(Math.Abs(Math.Cos(sngAngle)))
        Return If(sngCos > 0.5, X, Y)
    End Function

    ''' <summary>
    ''' The nearest point of the grid.
    ''' </summary>
    Public Overridable Function SnapPoint2(ByVal pt As PointF) As PointF
        Select Case m_eType
            Case Papers.Plain
                Return New PointF(CSng(Math.Round(pt.X / DefaultSpacing)) * DefaultSpacing, CSng(Math.Round(pt.Y / DefaultSpacing)) * DefaultSpacing)
            Case Papers.Ruled
                Return New PointF(pt.X, CSng(Math.Round(pt.Y / Y)) * Y)
            Case Else
                Return New PointF(CSng(Math.Round(pt.X / X)) * X, CSng(Math.Round(pt.Y / Y)) * Y)
        End Select
    End Function

    Public Function SnapPoint(ByVal pt As PointF) As PointF
        Return SnapPoint2(pt)
    End Function

    ''' <summary>
    ''' The directions of the grid lines (bolFirst90: those below 90 degrees only).
    ''' </summary>
    Public Overridable Function GetRelevantAngles(ByVal bolFirst90 As Boolean) As Single()
        If bolFirst90 Then Return {0, PI / 2}
        Return {0, PI / 2, PI, 3 * PI / 2}
    End Function

#Region " Drawing "
    ''' <summary>
    ''' Draws the paper of the page (sngZoom: pixels per page unit).
    ''' </summary>
    Public Sub Draw(ByVal gr As Canvas, ByVal objPage As Page, ByVal sngZoom As Single)
        If m_eType = Papers.Plain Then Return
        CheckProperties()
        PreparePens(gr, sngZoom)
        Try
            DrawInternal(gr, objPage, sngZoom)
        Finally
            If m_pnMinor IsNot Nothing Then m_pnMinor.Dispose()
            If m_pnMajor IsNot Nothing Then m_pnMajor.Dispose()
            m_pnMinor = Nothing
            m_pnMajor = Nothing
        End Try
    End Sub

    Protected Overridable Sub PreparePens(ByVal gr As Canvas, ByVal sngZoom As Single)
        m_pnMinor = gr.CreateStroke(Color.FromArgb(100, GridColour), 0.2)
        m_pnMajor = gr.CreateStroke(GridColour, If(m_bolDotted, DotSize * 25.4F / gr.DpiX / CSng(Math.Sqrt(sngZoom)), 0.3!))
    End Sub

    ''' <summary>
    ''' Draws the lines (page Y runs from 0 down to -height).
    ''' </summary>
    Protected Overridable Sub DrawInternal(ByVal gr As Canvas, ByVal objPage As Page, ByVal sngZoom As Single)
        Dim szPage As SizeF = objPage.Size
        Dim sngY As Single = -Y
        While sngY > -szPage.Height
            If m_bolDotted Then
                Dim sngX As Single = X
                While sngX < szPage.Width
                    gr.DrawLine(sngX, sngY, sngX, sngY - 0.01!, m_pnMajor)
                    sngX += X
                End While
            Else
                gr.DrawLine(0, sngY, szPage.Width, sngY, If(m_eType = Papers.Graph AndAlso CInt(-sngY / Y) Mod m_intGraphMultiple <> 0, m_pnMinor, m_pnMajor))
            End If
            sngY -= Y
        End While
        If m_eType = Papers.Ruled OrElse m_bolDotted Then Return
        Dim sngColumn As Single = X
        While sngColumn < szPage.Width
            gr.DrawLine(sngColumn, 0, sngColumn, -szPage.Height, If(m_eType = Papers.Graph AndAlso CInt(sngColumn / X) Mod m_intGraphMultiple <> 0, m_pnMinor, m_pnMajor))
            sngColumn += X
        End While
    End Sub
#End Region

#Region " Datum "
    Public Overrides ReadOnly Property TypeByte As Byte
        Get
            Return FileMarkers.Paper
        End Get
    End Property

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        m_eType = CType(reader.ReadInt32, Papers)
        X = reader.ReadSingle
        Y = reader.ReadSingle
        GridColour = reader.ReadColour
        m_bolDotted = reader.ReadBoolean
        m_intGraphMultiple = reader.ReadInt32
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(CInt(m_eType))
        writer.Write(X)
        writer.Write(Y)
        writer.Write(GridColour)
        writer.Write(m_bolDotted)
        writer.Write(m_intGraphMultiple)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        With DirectCast(objOther, Paper)
            m_eType = .m_eType
            X = .X
            Y = .Y
            GridColour = .GridColour
            m_bolDotted = .m_bolDotted
            m_intGraphMultiple = .m_intGraphMultiple
        End With
    End Sub

    Public Overrides Function IdenticalTo(ByVal objOther As Datum) As Boolean
        If Not MyBase.IdenticalTo(objOther) Then Return False
        With DirectCast(objOther, Paper)
            Return m_eType = .m_eType AndAlso X = .X AndAlso Y = .Y AndAlso GridColour.ToArgb = .GridColour.ToArgb AndAlso m_bolDotted = .m_bolDotted AndAlso m_intGraphMultiple = .m_intGraphMultiple
        End With
    End Function
#End Region

End Class
