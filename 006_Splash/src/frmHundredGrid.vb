''' <summary>
''' Edits the settings of a hundred grid (teacher only). Nothing changes unless OK is pressed.
''' </summary>
Public Class frmHundredGrid
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three numeric fields come from AddNumber, so each accepts only whole values from 1 to
    ''' 20; Apply reads them back with CInt.
    ''' </summary>
    Private ReadOnly nudColumns As NumericUpDown
    Private ReadOnly nudRows As NumericUpDown
    Private ReadOnly nudMultiplier As NumericUpDown
    Private ReadOnly chkMultiplication As CheckBox
    Private ReadOnly chkMulticoloured As CheckBox
    Private ReadOnly chkBlackUnused As CheckBox
    Private ReadOnly chkUserCanColour As CheckBox
    Private ReadOnly chkUserCanType As CheckBox
    Private ReadOnly chkClickColours As CheckBox
    ''' <summary>
    ''' Supplies SelectColour; transparency is not offered, so the grid is always given an opaque
    ''' colour.
    ''' </summary>
    Private ReadOnly ctrSelectColour As ColourPicker
    Private ReadOnly rdoKeep As RadioButton
    Private ReadOnly rdoReset As RadioButton
    Private ReadOnly rdoColouring As RadioButton
    ''' <summary>
    ''' AddNumber, AddCheck and AddRow each place their controls at row RowCount and then raise it,
    ''' so the rows appear in the order the constructor creates them.
    ''' </summary>
    Private ReadOnly m_tbl As TableLayoutPanel

    ''' <summary>
    ''' Fills the dialog from objGrid's current values and shows it owned by the form holding
    ''' objView. Apply runs only on OK, and inside the Using block, so it reads the controls before
    ''' they are disposed. The dialog result is returned either way.
    ''' </summary>
    Public Shared Function Display(ByVal objGrid As HundredGrid, ByVal objView As EditableView) As DialogResult
        Using frm As New frmHundredGrid(objGrid)
            Display = frm.ShowDialog(objView.FindForm)
            If Display = DialogResult.OK Then frm.Apply(objGrid)
        End Using
    End Function

    ''' <summary>
    ''' m_tbl must exist before any Add helper runs, since they all place controls into it.
    ''' </summary>
    Private Sub New(ByVal objGrid As HundredGrid)
        m_tbl = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
        m_tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        m_tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        nudColumns = AddNumber("[HundredGrid_Columns]", objGrid.Columns)
        nudRows = AddNumber("[HundredGrid_Rows]", objGrid.Rows)
        nudMultiplier = AddNumber("[HundredGrid_Multiplier]", objGrid.Multiplier)
        ctrSelectColour = New ColourPicker With {.CurrentColour = objGrid.SelectColour, .AllowTransparent = False, .Size = New Size(40, 24)}
        AddRow("[HundredGrid_SelectColour]", ctrSelectColour)
        chkMultiplication = AddCheck("[HundredGrid_Multiplication]", objGrid.Multiplication)
        chkMulticoloured = AddCheck("[HundredGrid_Multicoloured]", objGrid.Multicoloured)
        chkBlackUnused = AddCheck("[HundredGrid_BlackUnused]", objGrid.BlackUnused)
        chkUserCanColour = AddCheck("[HundredGrid_UserCanColour]", objGrid.UserCanColour)
        chkUserCanType = AddCheck("[HundredGrid_UserCanType]", objGrid.UserCanType)
        chkClickColours = AddCheck("[HundredGrid_ClickColours]", objGrid.ClickColours)
        ' What happens to the cells: kept, all reset to numbered and uncoloured, or cleared of numbers
        ' for colouring in
        rdoKeep = New RadioButton With {.Text = "[HundredGrid_KeepCells]", .AutoSize = True, .Checked = True}
        rdoReset = New RadioButton With {.Text = "[HundredGrid_ResetCells]", .AutoSize = True}
        rdoColouring = New RadioButton With {.Text = "[HundredGrid_Colouring]", .AutoSize = True}
        Dim pnlCells As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown}
        pnlCells.Controls.AddRange({rdoKeep, rdoReset, rdoColouring})
        ' Radio buttons in one container exclude each other, so the panel lets only one cell
        ' action be chosen; the panel spans both columns of its own row.
        m_tbl.Controls.Add(pnlCells, 0, m_tbl.RowCount)
        m_tbl.SetColumnSpan(pnlCells, 2)
        m_tbl.RowCount += 1
        LayOutDialog(Me, m_tbl, New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK}, New Size(400, 430), "[HundredGrid_Properties]")
    End Sub

    ''' <summary>
    ''' Adds a check box spanning both columns of a new row, ticked as bolValue.
    ''' </summary>
    Private Function AddCheck(ByVal strText As String, ByVal bolValue As Boolean) As CheckBox
        Dim chk As New CheckBox With {.Text = strText, .AutoSize = True, .Checked = bolValue}
        m_tbl.Controls.Add(chk, 0, m_tbl.RowCount)
        m_tbl.SetColumnSpan(chk, 2)
        m_tbl.RowCount += 1
        Return chk
    End Function

    ''' <summary>
    ''' Values are clamped before being set because NumericUpDown throws on a Value outside Minimum
    ''' to Maximum: a grid of 25 columns shows 20, and 0 shows 1.
    ''' </summary>
    Private Function AddNumber(ByVal strText As String, ByVal intValue As Integer) As NumericUpDown
        Dim nud As New NumericUpDown With {.Minimum = 1, .Maximum = 20, .Width = 80}
        nud.Value = Math.Max(1, Math.Min(20, intValue))
        AddRow(strText, nud)
        Return nud
    End Function

    ''' <summary>
    ''' The label goes in the first, auto-sized column and the control in the second, which takes
    ''' the remaining width.
    ''' </summary>
    Private Sub AddRow(ByVal strText As String, ByVal ctr As Control)
        m_tbl.Controls.Add(New Label With {.Text = strText, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, m_tbl.RowCount)
        m_tbl.Controls.Add(ctr, 1, m_tbl.RowCount)
        m_tbl.RowCount += 1
    End Sub

    ''' <summary>
    ''' ChangeRowsColumns is called only when a count differs, so an unchanged size leaves the cells
    ''' alone. The cell action runs last, after the size and the other settings are set. At most one
    ''' action runs, and with Keep neither does.
    ''' </summary>
    Private Sub Apply(ByVal objGrid As HundredGrid)
        If nudColumns.Value <> objGrid.Columns OrElse nudRows.Value <> objGrid.Rows Then objGrid.ChangeRowsColumns(CInt(nudColumns.Value), CInt(nudRows.Value))
        objGrid.Multiplier = CInt(nudMultiplier.Value)
        objGrid.SelectColour = ctrSelectColour.CurrentColour
        objGrid.Multiplication = chkMultiplication.Checked
        objGrid.Multicoloured = chkMulticoloured.Checked
        objGrid.BlackUnused = chkBlackUnused.Checked
        objGrid.UserCanColour = chkUserCanColour.Checked
        objGrid.UserCanType = chkUserCanType.Checked
        objGrid.ClickColours = chkClickColours.Checked
        If rdoReset.Checked Then objGrid.ResetCells()
        If rdoColouring.Checked Then objGrid.SetForColouration()
    End Sub

End Class
