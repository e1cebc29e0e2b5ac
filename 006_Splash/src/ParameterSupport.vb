Imports System.Drawing.Drawing2D

''' <summary>
''' Describing and drawing style parameters and keys for palettes, buttons and prompts.
''' </summary>
Public Module ParameterSupport

    ''' <summary>
    ''' The line widths offered (hundredths of a millimetre).
    ''' </summary>
    Public ReadOnly StandardLineWidths() As Integer = {25, 50, 100, 150, 200, 300}

    ''' <summary>
    ''' A key as shown to the user, e.g. "Ctrl+Z".
    ''' </summary>
    Public Function KeyDescription(ByVal eKey As Keys) As String
        Return New KeysConverter().ConvertToString(eKey)
    End Function

    ''' <summary>
    ''' A key in as few characters as possible (shown on jump targets).
    ''' </summary>
    Public Function KeyShortDescription(ByVal eKey As Keys) As String
        Dim eCode As Keys = eKey And Keys.KeyCode
        Select Case eCode
            Case Keys.D0 To Keys.D9 : Return ChrW(AscW("0"c) + eCode - Keys.D0).ToString
            Case Keys.NumPad0 To Keys.NumPad9 : Return ChrW(AscW("0"c) + eCode - Keys.NumPad0).ToString
            Case Keys.A To Keys.Z : Return ChrW(eCode).ToString
            Case Else : Return KeyDescription(eKey)
        End Select
    End Function

    ''' <summary>
    ''' The name of a parameter (a Strings key, translated).
    ''' </summary>
    Public Function GetParameterTypeName(ByVal eParameter As Parameters) As String
        Return Strings.Item("Parameter_" & eParameter.ToString, False)
    End Function

    ''' <summary>
    ''' A parameter's value as text: colours as RGB, widths and sizes as numbers, enumerations by
    ''' name.
    ''' </summary>
    Public Function GetParameterValueName(ByVal eParameter As Parameters, ByVal intValue As Integer) As String
        Select Case eParameter
            Case Parameters.FillColour, Parameters.LineColour, Parameters.TextColour
                Dim col As Color = Color.FromArgb(intValue)
                If col.A = 0 Then Return Strings.Item("Colour_Transparent", False)
                Return col.R.ToString & "," & col.G.ToString & "," & col.B.ToString
            Case Parameters.LineWidth, Parameters.FontSize
                Return (intValue / 100.0).ToString("0.##")
            Case Parameters.LinePattern : Return CType(intValue, DashStyle).ToString
            Case Parameters.FillPattern : Return CType(intValue, Shape.FillStyleC.Patterns).ToString
            Case Parameters.MarkerType : Return CType(CByte(intValue And 255), Shape.MarkerStyleC.Types).ToString
            Case Parameters.TextAlignment, Parameters.TextVerticalAlignment : Return CType(intValue, StringAlignment).ToString
            Case Parameters.FontStyle : Return CType(intValue, FontStyle).ToString
            Case Parameters.ArrowheadEndType, Parameters.ArrowheadStartType : Return CType(intValue, ArrowheadC.Styles).ToString
            Case Parameters.Tool : Return CType(intValue, Shape.Shapes).ToString
        End Select
        Return intValue.ToString
    End Function

    ''' <summary>
    ''' A 32 pixel image showing a parameter value (a colour swatch, a line of the width, a
    ''' character...).
    ''' </summary>
    Public Function CreateParameterSampleImage(ByVal eParameter As Parameters, ByVal intValue As Integer) As Image
        Const SIZE As Integer = 32
        Dim bmp As New Bitmap(SIZE, SIZE)
        Using gr As Graphics = Graphics.FromImage(bmp)
            gr.SmoothingMode = SmoothingMode.AntiAlias
            Dim rct As New Rectangle(4, 4, SIZE - 8, SIZE - 8)
            Select Case eParameter
                Case Parameters.FillColour, Parameters.LineColour, Parameters.TextColour
                    Using br As New SolidBrush(Color.FromArgb(intValue))
                        gr.FillRectangle(br, rct)
                    End Using
                    gr.DrawRectangle(Pens.Gray, rct)
                Case Parameters.LineWidth
                    Using pn As New Pen(Color.Black, Math.Max(1, intValue / 100.0! * 3.78!))
                        gr.DrawLine(pn, 4, SIZE \ 2, SIZE - 4, SIZE \ 2)
                    End Using
                Case Parameters.LinePattern
                    Using pn As New Pen(Color.Black, 2) With {.DashStyle = CType(intValue, DashStyle)}
                        gr.DrawLine(pn, 4, SIZE \ 2, SIZE - 4, SIZE \ 2)
                    End Using
                Case Parameters.Action_Character, Parameters.Action_Glyph, Parameters.Action_Symbol, Parameters.Action_TimesItalic
                    Dim strFont As String = If(eParameter = Parameters.Action_Symbol, "Symbol", If(eParameter = Parameters.Action_TimesItalic, "Times New Roman", "Arial"))
                    Using fnt As New Font(strFont, 16, If(eParameter = Parameters.Action_TimesItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Pixel)
                        gr.DrawString(ChrW(intValue).ToString, fnt, Brushes.Black, New RectangleF(0, 0, SIZE, SIZE), GUIUtilities.StringFormatCentreCentre)
                    End Using
                Case Else
                    Using fnt As New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular, GraphicsUnit.Pixel)
                        gr.DrawString(GetParameterValueName(eParameter, intValue), fnt, Brushes.Black, New RectangleF(0, 0, SIZE, SIZE), GUIUtilities.StringFormatCentreCentre)
                    End Using
            End Select
        End Using
        Return bmp
    End Function

End Module
