''' <summary>
''' Edits the settings of a number line (teacher only). The caller keeps the change in a transaction,
''' or cancels it.
''' </summary>
Public Class frmNumberLine
    Inherits System.Windows.Forms.Form

    Private ReadOnly chkAutomatic As CheckBox
    Private ReadOnly nudNumbers As NumericUpDown
    Private ReadOnly nudStart As NumericUpDown
    Private ReadOnly nudMultiply As NumericUpDown
    Private ReadOnly nudStep As NumericUpDown
    Private ReadOnly txtShowOnly As TextBox
    Private ReadOnly txtHighlight As TextBox
    Private ReadOnly chkNoNegative As CheckBox
    Private ReadOnly chkNoScrolling As CheckBox
    Private ReadOnly chkDecimals As CheckBox
    Private ReadOnly chkLabelAlternate As CheckBox
    Private ReadOnly chkShowStart As CheckBox
    Private ReadOnly chkSpeakDelta As CheckBox
    ''' <summary>
    ''' No RowCount is set, so the table starts with zero rows, and each Add helper uses RowCount as
    ''' the index of the row it fills.
    ''' </summary>
    Private ReadOnly m_tbl As TableLayoutPanel

    Public Shared Function Display(ByVal objLine As NumberLine, ByVal objView As EditableView) As DialogResult
        Using frm As New frmNumberLine(objLine)
            ' On Cancel the controls are discarded and the line is untouched; only OK copies the
            ' values and notifies the editor.
            Display = frm.ShowDialog(objView.FindForm)
            If Display = DialogResult.OK Then
                frm.Apply(objLine)
                objLine.NotifyEditorChangedValue()
            End If
        End Using
    End Function

    Private Sub New(ByVal objLine As NumberLine)
        m_tbl = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8), .AutoScroll = True}
        m_tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        m_tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Integer.MinValue numbers means as many as fit the page
        chkAutomatic = AddCheck("[NumberLine_Automatic]", objLine.Numbers = Integer.MinValue)
        ' While Automatic is on, the box shows 10 as a starting value; Apply ignores it and stores
        ' Integer.MinValue.
        nudNumbers = AddNumber("[NumberLine_Numbers]", 1, NumberLine.MAXIMUM, 0, If(objLine.Numbers = Integer.MinValue, 10, objLine.Numbers))
        AddHandler chkAutomatic.CheckedChanged, Sub() nudNumbers.Enabled = Not chkAutomatic.Checked
        ' The handler covers later clicks only, so the enabled state is set once here for the
        ' loaded value.
        nudNumbers.Enabled = Not chkAutomatic.Checked
        ' The start and multiplier are kept in hundredths
        nudStart = AddNumber("[NumberLine_Start]", -10000, 10000, 2, objLine.StartNumbersAt100 / 100)
        ' The minimum of 0.01 corresponds to a stored 1, so a multiplier of 0 cannot be entered.
        nudMultiply = AddNumber("[NumberLine_Multiply]", 0.01D, 10000, 2, objLine.MultiplyDisplay100 / 100)
        nudStep = AddNumber("[NumberLine_Step]", 1, NumberLine.MAXIMUM, 0, objLine.IterateStep)
        ' The list is joined with commas, which is the format ParseList reads back in Apply.
        txtShowOnly = AddText("[NumberLine_ShowOnly]", String.Join(",", objLine.ShowOnly))
        txtHighlight = AddText("[NumberLine_Highlight]", String.Join(",", objLine.Highlight))
        chkNoNegative = AddCheck("[NumberLine_NoNegative]", objLine.NoNegative)
        chkNoScrolling = AddCheck("[NumberLine_NoScrolling]", objLine.NoScrolling)
        chkDecimals = AddCheck("[NumberLine_Decimals]", objLine.Decimals)
        chkLabelAlternate = AddCheck("[NumberLine_LabelAlternate]", objLine.LabelAlternate)
        chkShowStart = AddCheck("[NumberLine_ShowStart]", objLine.ShowStart)
        chkSpeakDelta = AddCheck("[NumberLine_SpeakDelta]", objLine.SpeakDelta)
        LayOutDialog(Me, m_tbl, New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK}, New Size(420, 440), "[NumberLine_Properties]")
    End Sub

    Private Function AddCheck(ByVal strText As String, ByVal bolValue As Boolean) As CheckBox
        Dim chk As New CheckBox With {.Text = strText, .AutoSize = True, .Checked = bolValue}
        ' A check box fills its row across both columns, because it has no separate label.
        m_tbl.Controls.Add(chk, 0, m_tbl.RowCount)
        m_tbl.SetColumnSpan(chk, 2)
        m_tbl.RowCount += 1
        Return chk
    End Function

    Private Function AddNumber(ByVal strText As String, ByVal decMinimum As Decimal, ByVal decMaximum As Decimal, ByVal intDecimals As Integer, ByVal decValue As Decimal) As NumericUpDown
        Dim nud As New NumericUpDown With {.Minimum = decMinimum, .Maximum = decMaximum, .DecimalPlaces = intDecimals, .Width = 100}
        ' A NumericUpDown throws when Value is set outside Minimum to Maximum, so stored values
        ' are clamped first; e.g. a start of 150.00 with maximum 10000 is kept, but one of 20000
        ' shows as 10000.
        nud.Value = Math.Max(decMinimum, Math.Min(decMaximum, decValue))
        AddRow(strText, nud)
        Return nud
    End Function

    Private Function AddText(ByVal strText As String, ByVal strValue As String) As TextBox
        Dim txt As New TextBox With {.Text = strValue, .Dock = DockStyle.Fill}
        AddRow(strText, txt)
        Return txt
    End Function

    ''' <summary>
    ''' The label goes in column 0 and the control in column 1 of the next free row, so the call
    ''' order in New sets the order on screen.
    ''' </summary>
    Private Sub AddRow(ByVal strText As String, ByVal ctr As Control)
        m_tbl.Controls.Add(New Label With {.Text = strText, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, m_tbl.RowCount)
        m_tbl.Controls.Add(ctr, 1, m_tbl.RowCount)
        m_tbl.RowCount += 1
    End Sub

    ''' <summary>
    ''' Whole numbers separated by commas; anything else is left out
    ''' </summary>
    Private Shared Function ParseList(ByVal strList As String) As Integer()
        Dim colValues As New List(Of Integer)
        ' For example, "1, 2,x,,5" gives {1, 2, 5}: spaces are trimmed, and both empty and
        ' non-numeric parts are skipped.
        For Each strPart As String In strList.Split(","c)
            Dim intValue As Integer
            If Integer.TryParse(strPart.Trim, intValue) Then colValues.Add(intValue)
        Next
        Return colValues.ToArray
    End Function

    Private Sub Apply(ByVal objLine As NumberLine)
        objLine.Numbers = If(chkAutomatic.Checked, Integer.MinValue, CInt(nudNumbers.Value))
        ' With two decimal places, Value times 100 is always whole, so CInt does not round; e.g.
        ' -3.25 becomes -325.
        objLine.StartNumbersAt100 = CInt(nudStart.Value * 100)
        objLine.MultiplyDisplay100 = CInt(nudMultiply.Value * 100)
        objLine.IterateStep = CInt(nudStep.Value)
        ' Text the user mistyped is dropped silently rather than rejected, so an entry of only
        ' invalid values saves an empty list.
        objLine.ShowOnly = ParseList(txtShowOnly.Text)
        objLine.Highlight = ParseList(txtHighlight.Text)
        objLine.NoNegative = chkNoNegative.Checked
        objLine.NoScrolling = chkNoScrolling.Checked
        objLine.Decimals = chkDecimals.Checked
        objLine.LabelAlternate = chkLabelAlternate.Checked
        objLine.ShowStart = chkShowStart.Checked
        objLine.SpeakDelta = chkSpeakDelta.Checked
    End Sub

End Class
