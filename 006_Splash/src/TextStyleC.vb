''' <summary>
''' How a shape's text is drawn: font face, size (points), style, colour and alignment.
''' </summary>
Public Class TextStyleC
    Inherits StyleBase

    Public Const DEFAULTFACE As String = "Arial"
    Public Const DEFAULTSIZE As Single = 14

    Public Colour As Color = Color.Black
    Public Face As String = DEFAULTFACE
    Public Size As Single = DEFAULTSIZE
    Public Style As FontStyle = FontStyle.Regular
    Public Alignment As StringAlignment = StringAlignment.Near
    Public VerticalAlignment As StringAlignment = StringAlignment.Near

    Public Sub SetDefaults()
        Colour = Color.Black
        Face = DEFAULTFACE
        Size = DEFAULTSIZE
        Style = FontStyle.Regular
        Alignment = StringAlignment.Near
        VerticalAlignment = StringAlignment.Near
    End Sub

    ''' <summary>
    ''' The font for drawing on pages, where a unit is a millimetre: the size in points is divided
    ''' by DPI / 25.4, so that drawn in pixel units scaled to millimetres it has its size in points.
    ''' </summary>
    Public Function CreateFont() As Font
        Dim sngSize As Single = Math.Max(0.5!, Size) / (GUIUtilities.SystemDPI / 25.4!)
        Try
            Return New Font(Face, sngSize, Style)
        Catch ex As ArgumentException
            Return New Font(FontFamily.GenericSansSerif, sngSize, Style)
        End Try
    End Function

    ''' <summary>
    ''' Makes fnt the font of this style unless it already is. sngCoordScale is accepted for the
    ''' callers' drawing scale; the font is in points either way.
    ''' </summary>
    Public Sub EnsureFont(ByRef fnt As Font, ByVal sngCoordScale As Single)
        If fnt IsNot Nothing AndAlso fnt.Name = Face AndAlso Math.Abs(fnt.SizeInPoints * GUIUtilities.SystemDPI / 25.4! - Size) < 0.01 AndAlso fnt.Style = Style Then Return
        fnt = CreateFont()
    End Sub

    ''' <summary>
    ''' Black or white, whichever shows better on the background colour.
    ''' </summary>
    Public Shared Function DefaultTextColourOn(ByVal colBackground As Color) As Color
        If colBackground.A < 128 Then Return Color.Black
        Dim intLuminance As Integer = (colBackground.R * 299 + colBackground.G * 587 + colBackground.B * 114) \ 1000
        Return If(intLuminance < 128, Color.White, Color.Black)
    End Function

    Default Public Overrides ReadOnly Property ParameterValue(ByVal eParameter As Parameters) As Integer
        Get
            Select Case eParameter
                Case Parameters.TextColour : Return Colour.ToArgb
                Case Parameters.FontSize : Return CInt(Size * 100)
                Case Parameters.FontStyle : Return CInt(Style)
                Case Parameters.TextAlignment : Return CInt(Alignment)
                Case Parameters.TextVerticalAlignment : Return CInt(VerticalAlignment)
                Case Parameters.FontFace : Return Face.GetHashCode
            End Select
            Return 0
        End Get
    End Property

    Public Overrides Sub SetParameterValue(ByVal value As Integer, ByVal eParameter As Parameters, ByVal eReason As Reason)
        Select Case eParameter
            Case Parameters.TextColour : Colour = Color.FromArgb(value)
            Case Parameters.FontSize : Size = value / 100.0!
            Case Parameters.FontStyle : Style = CType(value, FontStyle)
            Case Parameters.TextAlignment : Alignment = CType(value, StringAlignment)
            Case Parameters.TextVerticalAlignment : VerticalAlignment = CType(value, StringAlignment)
        End Select
    End Sub

    Public Overrides Function ApplicableParameters() As Parameters()
        Return {Parameters.TextColour, Parameters.FontSize, Parameters.FontStyle, Parameters.TextAlignment, Parameters.TextVerticalAlignment}
    End Function

    Public Overrides Sub CopyFrom(ByVal objOther As StyleBase)
        MyBase.CopyFrom(objOther)
        If TypeOf objOther Is TextStyleC Then Face = DirectCast(objOther, TextStyleC).Face
    End Sub

    Public Overrides Function IdenticalTo(ByVal objOther As StyleBase) As Boolean
        Return MyBase.IdenticalTo(objOther) AndAlso DirectCast(objOther, TextStyleC).Face = Face
    End Function

    Public Shared Function Read(ByVal reader As DataReader) As TextStyleC
        Return New TextStyleC With {.Colour = reader.ReadColour, .Face = reader.ReadString, .Size = reader.ReadSingle, .Style = CType(reader.ReadInt32, FontStyle),
            .Alignment = CType(reader.ReadInt32, StringAlignment), .VerticalAlignment = CType(reader.ReadInt32, StringAlignment)}
    End Function

    Public Sub Write(ByVal writer As DataWriter)
        writer.Write(Colour)
        writer.Write(Face)
        writer.Write(Size)
        writer.Write(CInt(Style))
        writer.Write(CInt(Alignment))
        writer.Write(CInt(VerticalAlignment))
    End Sub

    Public Function Clone() As TextStyleC
        Return DirectCast(MemberwiseClone(), TextStyleC)
    End Function

End Class
