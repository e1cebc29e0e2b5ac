#Region " --- RevisionHistory --- "
' --- RevisionHistory ---
' 8Jul09   don't GridMajor if dotted option is true
' 17Jul09  GridMajor deprecation
#End Region

Public Class IsometricPaper
    Inherits Paper

    ''' <summary>
    ''' Sine of 60 degrees, about 0.866. It is the gap between parallel grid lines whose points sit
    ''' X apart, so it is the column spacing in vertical mode and the row spacing in horizontal
    ''' mode.
    ''' </summary>
    Private Shared ReadOnly XRatio As Single = Math.Sin(Math.PI / 3)
    ''' <summary>
    ''' Tangent of 30 degrees, about 0.577, the rise per unit run of the sloping lines: across a 100
    ''' mm page they climb about 57.7 mm.
    ''' </summary>
    Private Shared ReadOnly Slope As Single = Math.Tan(Math.PI / 6)
    ''' <summary>
    ''' True for the IsometricH type. It selects DrawHorizontal, the second snapping branch and the
    ''' 30 degree angle offset, and it is persisted from file version 92.
    ''' </summary>
    Private m_bolHorizontal As Boolean

    Private Sub New()
        Me.New(Papers.Isometric)
    End Sub

    Public Sub New(ByVal eType As Papers)

        MyBase.New(eType)

        m_bolHorizontal = eType = Papers.IsometricH
    End Sub


    Protected Overrides Sub CheckProperties()

        If X < 1 Then
            X = DefaultSpacing
        End If
        ' A triangular grid has a single spacing, so Y is always overwritten with X.
        Y = X

        If GridColour.IsEmpty() Then
            GridColour = DEFAULTGRIDCOLOUR
        End If

        If m_bolDotted AndAlso GridColour.A < 255 Then
            GridColour = Color.FromArgb(255, GridColour)        ' make fully opaque
        End If
    End Sub

    ''' <summary>
    ''' In vertical mode the column index is pt.X divided by X*XRatio, rounded by the implicit
    ''' Single-to-Integer conversion, and positive odd columns shift Y by X/2. With X = 10 and pt =
    ''' (26, 12): 26 / 8.66 gives column 3, which is odd, so Y becomes CInt(7 / 10) * 10 + 5 = 15
    ''' and X becomes 25.98.
    ''' </summary>
    Public Overrides Function SnapPoint2(ByVal pt As PointF) As PointF

        If Not m_bolHorizontal Then
            Dim sngX As Single = X * XRatio
            Dim intGridX As Integer = pt.X / sngX
            Dim sngX2 As Single = intGridX * sngX

            Dim sngExtra As Single = 0
            If intGridX Mod 2 = 1 Then
                sngExtra = X / 2
            End If

            Dim sngY As Single = pt.Y - sngExtra
            sngY = CInt(sngY / Y) * Y + sngExtra

            Return New PointF(sngX2, sngY)

        Else

            Dim sngY As Single = X * XRatio
            Dim intGridY As Integer = pt.Y / sngY
            Dim sngY2 As Single = intGridY * sngY

            Dim sngExtra As Single = 0
            ' Rows lie at negative Y, and VB Mod keeps the sign of the dividend, so the index is
            ' negated before the test to let odd rows below the origin match 1.
            If -intGridY Mod 2 = 1 Then
                sngExtra = X / 2
            End If

            Dim sngX As Single = pt.X - sngExtra
            sngX = CInt(sngX / X) * X + sngExtra

            Return New PointF(sngX, sngY2)
        End If

    End Function

    ' --- --- ---

    Protected Overrides Sub DrawInternal(ByVal gr As Canvas, ByVal objPage As Page, ByVal sngZoom As Single)

        If m_bolHorizontal Then
            DrawHorizontal(gr, objPage, sngZoom)
            Exit Sub
        End If

        Dim sngX As Single = 0
        Dim sngY As Single = 0

        ' Dot length in millimetres: DotSize pixels times 25.4 over DpiX, divided by the square
        ' root of zoom so that dots grow more slowly than the page when zoomed in.
        Dim sngLength As Single = DotSize * 25.4F / gr.DpiX / Math.Sqrt(sngZoom)

        ' draw bottom-left vertical lines
        While sngX < objPage.Size.Width
            If m_bolDotted Then             ' draw dots
                Dim sngY2 As Single = -sngY
                While sngY2 < objPage.Size.Height + sngY
                    ' Each dot is a short stroke running downward into negative page Y, with one
                    ' every X.
                    gr.DrawLine(sngX, -sngY2, sngX, -sngY2 - sngLength, m_pnMajor)
                    sngY2 += X
                End While
                ' Toggles between 0 and X/2, so alternate columns are staggered by half a step; it
                ' also stretches the loop bound.
                sngY = X / 2 - sngY          ' offset by 1/2

            Else                            ' draw solid line
                gr.DrawLine(sngX, sngY, sngX, -objPage.Size.Height - sngY, m_pnMajor)
            End If

            sngX += X * XRatio
        End While

        ' draw bottom-right lines
        If Not m_bolDotted Then
            ' How far a 30 degree line rises across the full page width.
            Dim sngWidth As Single = objPage.Size.Width * Slope

            ' Starting at the multiple of X at or below -sngWidth keeps the lines aligned with the
            ' grid while still covering the top corner. Each pass draws a falling line and a
            ' rising line from the left-edge point at -sngX, and the falling one is skipped once
            ' that point lies below the page.
            sngX = -Math.Ceiling(sngWidth / X) * X
            While sngX < objPage.Size.Height + sngWidth
                If sngX < objPage.Size.Height Then
                    gr.DrawLine(0, -sngX, objPage.Size.Width, -sngX - sngWidth, m_pnMajor)
                End If
                gr.DrawLine(0, -sngX, objPage.Size.Width, -sngX + sngWidth, m_pnMajor)

                sngX += X
            End While
        End If

    End Sub
    ''' <summary>
    ''' Same construction as the vertical case with the axes swapped: rows every X*XRatio going
    ''' downward, dots staggered by X/2 per row, then 30 degree lines from top-edge points spaced X
    ''' apart.
    ''' </summary>
    Private Sub DrawHorizontal(ByVal gr As Canvas, ByVal objPage As Page, ByVal sngZoom As Single)

        Dim sngY As Single = 0
        Dim sngX As Single = 0

        ' draw horizontal lines
        Dim sngLength As Single = DotSize * 25.4F / gr.DpiX / Math.Sqrt(sngZoom)
        While sngY > -objPage.Size.Height
            If m_bolDotted Then             ' draw dots
                Dim sngX2 As Single = sngX
                While sngX2 < objPage.Size.Width + sngX
                    gr.DrawLine(sngX2, sngY, sngX2 - sngLength, sngY, m_pnMajor)
                    sngX2 += X
                End While
                sngX = X / 2 - sngX          ' offset by 1/2

            Else                            ' draw solid line
                gr.DrawLine(sngX, sngY, objPage.Size.Width + sngX, sngY, m_pnMajor)
            End If

            sngY -= X * XRatio
        End While

        If Not m_bolDotted Then
            ' draw sloping lines
            Dim sngHeight As Single = objPage.Size.Height * Slope

            sngY = -Math.Ceiling(sngHeight / X) * X
            While sngY < objPage.Size.Width + sngHeight
                If sngY < objPage.Size.Width Then
                    gr.DrawLine(sngY, 0, sngY + sngHeight, -objPage.Size.Height, m_pnMajor)
                End If
                gr.DrawLine(sngY, 0, sngY - sngHeight, -objPage.Size.Height, m_pnMajor)

                sngY += X
            End While
        End If


    End Sub


    Public Overrides ReadOnly Property TypeByte() As Byte
        Get
            Return 232
        End Get
    End Property
    ''' <summary>
    ''' Angles are in radians. With bolFirst90 only the grid directions in the first quadrant are
    ''' returned; otherwise all six directions 60 degrees apart are returned, for example 30, 90 and
    ''' so on up to 330 degrees for horizontal paper. The loop variable X hides the X property
    ''' inside the loop.
    ''' </summary>
    Public Overrides Function GetRelevantAngles(ByVal bolFirst90 As Boolean) As Single()

        If bolFirst90 Then
            If m_bolHorizontal Then
                Return New Single() {Math.PI / 6, Math.PI / 2}
            Else
                Return New Single() {0, Math.PI / 3}
            End If
        Else
            Dim arr(5) As Single
            For X As Integer = 0 To 5
                arr(X) = X * Math.PI / 3 + If(m_bolHorizontal, Math.PI / 6, 0)
            Next
            Return arr
        End If

    End Function


    ''' <summary>
    ''' Files older than version 92 carry no flag, so the value set by the constructor is kept. The
    ''' read stays after MyBase.Load to mirror the order in Save.
    ''' </summary>
    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)

        If reader.Version >= 92 Then
            m_bolHorizontal = reader.ReadBoolean
        End If
    End Sub
    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)

        If writer.Version >= 92 Then
            writer.Write(m_bolHorizontal)
        End If
    End Sub

    ''' <summary>
    ''' DirectCast throws InvalidCastException unless objOther is an IsometricPaper.
    ''' </summary>
    Public Overrides Function IdenticalTo(ByVal objOther As Datum) As Boolean

        With DirectCast(objOther, IsometricPaper)
            If m_bolHorizontal <> .m_bolHorizontal Then Return False
        End With

        Return MyBase.IdenticalTo(objOther)
    End Function

End Class
