''' <summary>
''' Repairs invalid graph-paper settings and builds the pens for its grid. In CheckProperties, a Y
''' spacing below 1 falls back to DefaultSpacing, an X below 1 copies Y, a multiple of 1 or less
''' becomes 5, and an empty colour gets the default. PreparePens gives dotted grids a minor stroke
''' as long as a dot, scaled by DPI and zoom, and gives solid grids a translucent 0.2 minor line and
''' a 0.4 major line.
''' </summary>
Public Class GraphPaper
    Inherits Paper

    Public Sub New()
        MyBase.New(Papers.Graph)
    End Sub

    Protected Overrides Sub CheckProperties()

        If Y < 1 Then
            Y = DefaultSpacing
        End If
        If X < 1 Then
            X = Y
        End If

        If m_intGraphMultiple <= 1 Then
            m_intGraphMultiple = 5
        End If

        If GridColour.IsEmpty() Then
            GridColour = DEFAULTGRIDCOLOUR
        End If
    End Sub

    Protected Overrides Sub PreparePens(ByVal gr As Canvas, ByVal sngZoom As Single)

        Dim sngLength As Single = DotSize * 25.4F / gr.DpiX / Math.Sqrt(sngZoom)

        If m_bolDotted Then
            m_pnMinor = gr.CreateStroke(GridColour, sngLength)
            m_pnMajor = gr.CreateStroke(GridColour, 0.2)

        Else
            m_pnMinor = gr.CreateStroke(Color.FromArgb(100, GridColour), 0.2)
            m_pnMajor = gr.CreateStroke(GridColour, 0.4)
        End If


    End Sub

    Public Overrides ReadOnly Property TypeByte() As Byte
        Get
            Return 233
        End Get
    End Property
End Class
