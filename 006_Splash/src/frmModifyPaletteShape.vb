''' <summary>
''' Edits a palette shape (a tool the user made from a shape): its name and how it applies styles
''' </summary>
Public Class frmModifyPaletteShape
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtName As TextBox
    Private ReadOnly chkApplyStyles As CheckBox
    Private ReadOnly chkOnlyStyles As CheckBox
    Private ReadOnly chkResetTool As CheckBox

    ''' <summary>
    ''' True if OK was pressed and the shape changed
    ''' </summary>
    Public Shared Function Display(ByVal objPaletteShape As Config.PaletteShape, ByVal frmOwner As frmEditConfig) As Boolean
        ' The shape is written only after OK, so closing the dialog any other way returns False
        ' and leaves every property of the shape as it was.
        Using frm As New frmModifyPaletteShape(objPaletteShape)
            If frm.ShowDialog(frmOwner) <> DialogResult.OK Then Return False
            ' The name is trimmed but not checked, so a blank entry is stored as an empty name.
            objPaletteShape.Name = frm.txtName.Text.Trim
            objPaletteShape.OnlyStyles = frm.chkOnlyStyles.Checked
            ' Only styles excludes applying the tool's own styles, as when loaded
            objPaletteShape.ApplyStyles = frm.chkApplyStyles.Checked AndAlso Not frm.chkOnlyStyles.Checked
            objPaletteShape.ResetToolAfterCreation = frm.chkResetTool.Checked
            Return True
        End Using
    End Function

    Private Sub New(ByVal objPaletteShape As Config.PaletteShape)
        ' Column 0 holds the label, column 1 the name and check boxes, and column 2 the thumbnail;
        ' the middle column takes all spare width.
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 4, .Padding = New Padding(8)}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.Controls.Add(New Label With {.Text = "[Config_PaletteShape_Name]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        txtName = New TextBox With {.Text = objPaletteShape.Name, .Dock = DockStyle.Fill}
        tbl.Controls.Add(txtName, 1, 0)
        Dim pic As New PictureBox With {.Size = New Size(48, 48), .SizeMode = PictureBoxSizeMode.Zoom}
        ' A shape without a 48-pixel thumbnail simply shows an empty picture box.
        If objPaletteShape.Thumbnail48 IsNot Nothing Then pic.Image = objPaletteShape.Thumbnail48.GetImage
        tbl.Controls.Add(pic, 2, 0)
        ' Spanning rows 0 to 2 keeps the thumbnail beside the name and the first two check boxes.
        tbl.SetRowSpan(pic, 3)
        chkApplyStyles = New CheckBox With {.Text = "[Config_PaletteShape_ApplyStyles]", .AutoSize = True, .Checked = objPaletteShape.ApplyStyles}
        chkOnlyStyles = New CheckBox With {.Text = "[Config_PaletteShape_OnlyStyles]", .AutoSize = True, .Checked = objPaletteShape.OnlyStyles}
        chkResetTool = New CheckBox With {.Text = "[Config_PaletteShape_ResetTool]", .AutoSize = True, .Checked = objPaletteShape.ResetToolAfterCreation}
        ' The handler only reacts to later clicks; the next line sets the starting state, so a
        ' shape loaded with OnlyStyles on opens with ApplyStyles already greyed out.
        AddHandler chkOnlyStyles.CheckedChanged, Sub() chkApplyStyles.Enabled = Not chkOnlyStyles.Checked
        chkApplyStyles.Enabled = Not chkOnlyStyles.Checked
        tbl.Controls.Add(chkApplyStyles, 1, 1)
        tbl.Controls.Add(chkOnlyStyles, 1, 2)
        tbl.Controls.Add(chkResetTool, 1, 3)
        ' The OK button carries DialogResult.OK itself, so pressing it closes the dialog without a
        ' Click handler.
        LayOutDialog(Me, tbl, New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK}, New Size(420, 170), "[Config_PaletteShape_Modify]")
    End Sub

End Class
