''' <summary>
''' Names and sample images for the parameters that actions and palette buttons set (colours,
''' widths, characters ...), and for the keys that actions are assigned to.
''' </summary>
Public Module ParameterSupport

    ''' <summary>
    ''' The line widths offered, in hundredths (as LineWidth values are held), thinnest first.
    ''' </summary>
    Public ReadOnly StandardLineWidths() As Integer = {100, 200, 400, 800, 1600}

#Region " Keys "
    ''' <summary>
    ''' The key with its modifiers, e.g. "Ctrl+F5".
    ''' </summary>
    Public Function KeyDescription(ByVal eKey As Keys) As String
        Dim strText As String = KeyShortDescription(eKey And Keys.KeyCode)
        If (eKey And Keys.Alt) = Keys.Alt Then strText = "Alt+" & strText
        If (eKey And Keys.Shift) = Keys.Shift Then strText = "Shift+" & strText
        If (eKey And Keys.Control) = Keys.Control Then strText = "Ctrl+" & strText
        Return strText
    End Function

    ''' <summary>
    ''' The key alone, as short as it can be shown on a button: digits and letters as themselves.
    ''' </summary>
    Public Function KeyShortDescription(ByVal eKey As Keys) As String
        eKey = eKey And Keys.KeyCode
        Select Case eKey
            Case Keys.D0 To Keys.D9 : Return ChrW(AscW("0"c) + (eKey - Keys.D0))
            Case Keys.NumPad0 To Keys.NumPad9 : Return ChrW(AscW("0"c) + (eKey - Keys.NumPad0))
            Case Keys.A To Keys.Z : Return ChrW(eKey)
            Case Keys.Add : Return "+"
            Case Keys.Subtract : Return "-"
            Case Keys.Multiply : Return "*"
            Case Keys.Divide : Return "/"
            Case Keys.Decimal : Return "."
            Case Keys.Space : Return Strings.Item("Key_Space", False)
            Case Keys.Return : Return Strings.Item("Key_Enter", False)
            Case Else : Return eKey.ToString
        End Select
    End Function
#End Region

#Region " Parameters "
    Public Function GetParameterTypeName(ByVal eParameter As Parameters) As String
        Return Strings.Item("Parameter_" & eParameter.ToString, False)
    End Function

    Public Function IsColour(ByVal eParameter As Parameters) As Boolean
        Return eParameter = Parameters.FillColour OrElse eParameter = Parameters.LineColour OrElse eParameter = Parameters.TextColour OrElse eParameter = Parameters.TextLineColour
    End Function

    ''' <summary>
    ''' A value as text: colours by name or as hexadecimal, widths in units, others as the number.
    ''' </summary>
    Public Function GetParameterValueName(ByVal eParameter As Parameters, ByVal intValue As Integer) As String
        If IsColour(eParameter) Then
            Dim col As Color = Color.FromArgb(intValue)
            If col.A = 0 Then Return Strings.Item("Colour_Transparent", False)
            Dim objKnown As KnownColor = [Enum].GetValues(GetType(KnownColor)).Cast(Of KnownColor).FirstOrDefault(Function(X) Not Color.FromKnownColor(X).IsSystemColor AndAlso Color.FromKnownColor(X).ToArgb = intValue)
            If objKnown <> 0 Then Return Color.FromKnownColor(objKnown).Name
            Return "#" & (intValue And &HFFFFFF).ToString("X6")
        End If
        If eParameter = Parameters.LineWidth Then Return (intValue / 100).ToString("0.##")
        Return intValue.ToString
    End Function

    ''' <summary>
    ''' A square image showing the value: a swatch of a colour, a line of a width, or the character
    ''' (for the character, symbol and glyph actions, whose value is the character code). Line
    ''' patterns, arrowheads, fill patterns and text sizes are drawn by the shapes' own style objects:
    ''' a line in the dash style or ending in the arrowhead, a swatch in the pattern (on the default
    ''' fill colour), a letter at the size (as a page shows it at 100%).
    ''' </summary>
    Public Function CreateParameterSampleImage(ByVal eParameter As Parameters, ByVal intValue As Integer, Optional ByVal intSize As Integer = 32) As Bitmap
        Dim bmp As New Bitmap(intSize, intSize, Imaging.PixelFormat.Format32bppArgb)
        Using gr As Graphics = Graphics.FromImage(bmp)
            gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim rct As New Rectangle(2, 2, intSize - 5, intSize - 5)
            Dim objCanvas As New NetCanvas(gr, False)
            If IsColour(eParameter) Then
                Using br As New SolidBrush(Color.FromArgb(intValue))
                    gr.FillRectangle(br, rct)
                End Using
                gr.DrawRectangle(Pens.Gray, rct)
            ElseIf eParameter = Parameters.LineWidth Then
                Using objPen As New Pen(Color.Black, Math.Max(1, Math.Min(intSize \ 2, intValue \ 100)))
                    gr.DrawLine(objPen, 2, intSize \ 2, intSize - 3, intSize \ 2)
                End Using
            ElseIf eParameter = Parameters.LinePattern OrElse eParameter = Parameters.ArrowheadEndType OrElse eParameter = Parameters.ArrowheadStartType Then
                Dim objLine As New Shape.LineStyleC With {.Width = intSize / 12.0!}
                objLine.SetParameterValue(intValue, eParameter, StyleBase.Reason.Defaults)
                Dim objArrowhead As New ArrowheadC(eParameter <> Parameters.ArrowheadStartType)
                objArrowhead.SetParameterValue(intValue, eParameter, StyleBase.Reason.Defaults)
                Using objStroke As Stroke = objLine.CreateStroke(objCanvas)
                    objCanvas.DrawLine(2, intSize \ 2, intSize - 3, intSize \ 2, objStroke)
                    objArrowhead.Draw(objCanvas, New PointF(intSize - 3, intSize \ 2), New PointF(2, intSize \ 2), objStroke, objLine.Width)
                End Using
            ElseIf eParameter = Parameters.FillPattern Then
                Dim objFill As New Shape.FillStyleC With {.Colour = Shape.FillStyleC.DEFAULTCOLOUR}
                objFill.SetParameterValue(intValue, eParameter, StyleBase.Reason.Defaults)
                Using objBrush As Fill = objFill.CreateFill(objCanvas)
                    objCanvas.Rectangle(rct, Nothing, objBrush)
                End Using
                gr.DrawRectangle(Pens.Gray, rct)
            ElseIf eParameter = Parameters.FontSize Then
                Dim objText As New TextStyleC
                objText.SetParameterValue(intValue, eParameter, StyleBase.Reason.Defaults)
                ' Page units are millimetres, drawn at DPI / 25.4 pixels each at 100%.
                Dim sngScale As Single = GUIUtilities.SystemDPI / 25.4!
                gr.ScaleTransform(sngScale, sngScale)
                Using fnt As Font = objText.CreateFont
                    gr.DrawString("A", fnt, Brushes.Black, New RectangleF(0, 0, intSize / sngScale, intSize / sngScale), GUIUtilities.StringFormatCentreCentre)
                End Using
            Else
                Dim strText As String
                Select Case eParameter
                    Case Parameters.Action_Character, Parameters.Action_Symbol, Parameters.Action_Glyph, Parameters.Action_TimesItalic
                        strText = ChrW(intValue)
                    Case Else
                        strText = GetParameterValueName(eParameter, intValue)
                End Select
                Dim eStyle As FontStyle = If(eParameter = Parameters.Action_TimesItalic, FontStyle.Italic, FontStyle.Regular)
                Using fnt As New Font(If(eParameter = Parameters.Action_TimesItalic, "Times New Roman", SystemFonts.DefaultFont.FontFamily.Name), intSize * 0.45F, eStyle, GraphicsUnit.Pixel)
                    gr.DrawString(strText, fnt, Brushes.Black, New RectangleF(0, 0, intSize, intSize), GUIUtilities.StringFormatCentreCentre)
                End Using
            End If
        End Using
        Return bmp
    End Function
#End Region

End Module
