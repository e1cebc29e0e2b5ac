''' <summary>
''' The palettes the user designed at this level (advanced mode): make one, change its name and
''' purpose, edit its buttons, or delete it
''' </summary>
Public Class cfgCustomPalettes
    Inherits ConfigPage

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to them; all but lstPalettes and
    ''' btnNew start disabled until a palette is selected.
    ''' </summary>
    Private WithEvents lstPalettes As ListBox
    Private WithEvents txtName As TextBox
    Private WithEvents cmbPurpose As ComboBox
    Private WithEvents btnNew As Button
    Private WithEvents btnEdit As Button
    Private WithEvents btnDelete As Button
    ''' <summary>
    ''' The purposes listed in cmbPurpose, in order: Custom (a palette of its own) first
    ''' </summary>
    Private ReadOnly m_colPurposes As New List(Of Palette.Purpose)

    ''' <summary>
    ''' Two equal columns: the palette list on the left spans all five rows, and the name, purpose
    ''' and buttons are stacked down the right column.
    ''' </summary>
    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 5}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        lstPalettes = New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        tbl.Controls.Add(lstPalettes, 0, 0)
        tbl.SetRowSpan(lstPalettes, 5)
        tbl.Controls.Add(New Label With {.Text = "[Config_Palette_Name]", .AutoSize = True}, 1, 0)
        txtName = New TextBox With {.Dock = DockStyle.Top, .Enabled = False}
        tbl.Controls.Add(txtName, 1, 1)
        tbl.Controls.Add(New Label With {.Text = "[Config_Palette_Purpose]", .AutoSize = True}, 1, 2)
        cmbPurpose = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top, .Enabled = False}
        ' Custom goes first so that combo index 0 means Custom. cmbPurpose gets its names in this
        ' same order in OnDisplay, and a combo index is used directly as an index into this list.
        m_colPurposes.Add(Palette.Purpose.Custom)
        m_colPurposes.AddRange(Palette.Purpose.PossiblePurposes)
        tbl.Controls.Add(cmbPurpose, 1, 3)
        Dim pnlButtons As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        btnNew = New Button With {.Text = "[Config_Palette_New]", .AutoSize = True}
        btnEdit = New Button With {.Text = "[Config_Palette_Edit]", .AutoSize = True, .Enabled = False}
        btnDelete = New Button With {.Text = "[Config_Palette_Delete]", .AutoSize = True, .Enabled = False}
        pnlButtons.Controls.AddRange({btnNew, btnEdit, btnDelete})
        tbl.Controls.Add(pnlButtons, 1, 4)
        Controls.Add(tbl)
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()
        m_bolFilling = True
        Try
            ' The purpose names are added only on the first display, since m_colPurposes does not
            ' change after New.
            If cmbPurpose.Items.Count = 0 Then
                For Each objPurpose As Palette.Purpose In m_colPurposes
                    cmbPurpose.Items.Add(objPurpose.Name)
                Next
            End If
            lstPalettes.Items.Clear()
            lstPalettes.DisplayMember = "PaletteEditingFullDescription"
            ' The palettes are read afresh from this level's settings on every display, so
            ' palettes added or deleted since the last display are reflected.
            For Each objPalette As Document In m_objConfig.CustomPalettes.Values
                lstPalettes.Items.Add(objPalette)
            Next
        Finally
            m_bolFilling = False
        End Try
        ' Called directly after refilling: the list was just cleared and has no selection, so this
        ' blanks the name and purpose and disables the editing controls.
        lstPalettes_SelectedIndexChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Nothing when no palette is selected; the handlers below test this before writing.
    ''' </summary>
    Private ReadOnly Property Selected As Document
        Get
            Return TryCast(lstPalettes.SelectedItem, Document)
        End Get
    End Property

    Private Sub lstPalettes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPalettes.SelectedIndexChanged
        Dim objPalette As Document = Selected
        ' While set, txtName_TextChanged and cmbPurpose_SelectedIndexChanged do not write these
        ' displayed values back into the palette.
        m_bolFilling = True
        txtName.Text = If(objPalette Is Nothing, "", objPalette.PaletteDescription)
        ' A palette with no purpose shows Custom. So does one whose purpose is not in
        ' m_colPurposes, because IndexOf gives -1 and Math.Max turns that into 0. With no
        ' selection the index is -1, which leaves the combo blank.
        cmbPurpose.SelectedIndex = If(objPalette Is Nothing, -1, Math.Max(0, m_colPurposes.IndexOf(If(objPalette.PalettePurpose, Palette.Purpose.Custom))))
        m_bolFilling = False
        txtName.Enabled = objPalette IsNot Nothing
        cmbPurpose.Enabled = objPalette IsNot Nothing
        btnEdit.Enabled = objPalette IsNot Nothing
        btnDelete.Enabled = objPalette IsNot Nothing
    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged
        If m_bolFilling OrElse Selected Is Nothing Then Exit Sub
        ' The typed name becomes both the description and the filename.
        Selected.PaletteDescription = txtName.Text
        Selected.Filename = txtName.Text
        ' The list shows the new name
        lstPalettes.Items(lstPalettes.SelectedIndex) = Selected
        WrittenToCurrent()
    End Sub

    Private Sub cmbPurpose_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPurpose.SelectedIndexChanged
        If m_bolFilling OrElse Selected Is Nothing OrElse cmbPurpose.SelectedIndex < 0 Then Exit Sub
        ' The combo index maps straight into m_colPurposes; for example, index 0 stores Custom.
        Selected.PalettePurpose = m_colPurposes(cmbPurpose.SelectedIndex)
        ' The registered palettes take the new purpose once the settings are saved
        Form.m_bolPalettePurposeChanged = True
        WrittenToCurrent()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Dim objPalette As New Document(False)
        ' The new palette belongs to the settings of this level and starts as a palette of its
        ' own, under the untitled name.
        objPalette.PaletteWithin = m_objConfig
        objPalette.PalettePurpose = Palette.Purpose.Custom
        objPalette.PaletteDescription = Strings.Item("Config_Palette_Untitled", False)
        objPalette.Filename = objPalette.PaletteDescription
        ' Added to this level's palettes, which are keyed by ID as btnDelete_Click shows, before
        ' the change is reported.
        m_objConfig.CustomPalettes.Add(objPalette)
        WrittenToCurrent()
        ' The settings are saved and the new palette opened for its buttons to be made
        Form.CloseAndEditPalette(objPalette)
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        If Selected Is Nothing Then Exit Sub
        ' Opens the palette as it stands; nothing is written at this level first.
        Form.CloseAndEditPalette(Selected)
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim objPalette As Document = Selected
        If objPalette Is Nothing Then Exit Sub
        ' Nothing is removed unless the user answers Yes.
        If MsgBox(Strings.Item("Config_Palette_DeleteConfirm", False), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
        ' The palette is taken out of this level's settings and out of the registered palettes by
        ' its ID, then out of the list, before the change is reported.
        m_objConfig.CustomPalettes.Remove(objPalette.ID)
        Palette.Deregister(objPalette.ID.ToString)
        lstPalettes.Items.Remove(objPalette)
        WrittenToCurrent()
    End Sub

End Class
