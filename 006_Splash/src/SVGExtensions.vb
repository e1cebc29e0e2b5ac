Imports System.Text

Module SVGExtensions
    ''' <summary>
    ''' Convert a colour to an SVG colour string with opacity, appended to the supplied context.
    ''' </summary>
    ''' <param name="sb">The string to append to</param>
    ''' <param name="col">The colour to use</param>
    ''' <param name="strContext">The context.</param>
    ''' <returns>The string builder.</returns>
    Public Function AppendSVGColour(sb As StringBuilder, col As Color, strContext As String) As StringBuilder
        sb.Append(strContext).Append(": ")
        ' Only Color.Empty gives none; Color.Transparent is not empty and is written as a
        ' colour with opacity 0.
        If col.IsEmpty Then
            sb.Append("none; ")
        Else
            ' Masking drops alpha, and lower-case hex has no leading zeros, so pad to six:
            ' ARGB FF0000FF gives "0000ff".
            sb.Append("#").Append((col.ToArgb() And &HFFFFFF).ToString("x").PadLeft(6, "0"c)).Append("; ")
            If col.A < 255 Then
                ' Opacity is written only for partly transparent colours; A = 128 gives
                ' 128/255 ≈ 0.502, formatted as "0.5".
                sb.Append(strContext).Append("-opacity: ").Append((col.A / 255).ToString("0.##")).Append("; ")
            End If
        End If
        Return sb
    End Function

    ''' <summary>
    ''' Convert a colour to a six-digit hexadecimal colour number, for use in a web page.
    ''' </summary>
    ''' <returns>The string.</returns>
    Public Function ToWebNumber(col As Color) As String
        Return (col.ToArgb() And &HFFFFFF).ToString("x").PadLeft(6, "0"c)
    End Function

    ''' <summary>
    ''' Convert a colour to an SVG colour string with opacity, appended to the supplied context.
    ''' </summary>
    ''' <param name="col">The colour to use</param>
    ''' <param name="strContext">The context.</param>
    ''' <returns>The string.</returns>
    Public Function ToSVGWithA(col As Color, strContext As String) As String
        Dim sb = New StringBuilder()
        sb.Append(strContext).Append(": ")
        If col.IsEmpty Then
            sb.Append("none; ")
        Else
            sb.Append("#").Append((col.ToArgb() And &HFFFFFF).ToString("x").PadLeft(6, "0"c)).Append("; ")
            If col.A < 255 Then
                ' Unlike AppendSVGColour, "-color" is stripped here, so "stop-color" yields
                ' "stop-opacity".
                sb.Append(strContext.Replace("-color", "")).Append("-opacity: ").Append((col.A / 255).ToString("0.##")).Append("; ")
            End If
        End If
        Return sb.ToString()
    End Function
End Module
