''' <summary>
''' Renames an activity: the name is that of the activity's settings document
''' </summary>
Public Class frmActivityRename
    Inherits System.Windows.Forms.Form

    Private ReadOnly m_objDocument As Document
    Private ReadOnly txtName As TextBox
    Private WithEvents btnOK As Button

    ''' <param name="objDocument">The activity's settings document</param>
    Public Sub New(ByVal objDocument As Document)
        ' Kept so that the new name can be written to it when OK is clicked.
        m_objDocument = objDocument
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 2, .Padding = New Padding(8)}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tbl.Controls.Add(New Label With {.Text = "[Config_Activity_Name]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        ' The box starts with the current name.
        txtName = New TextBox With {.Text = objDocument.Name, .Dock = DockStyle.Fill}
        tbl.Controls.Add(txtName, 1, 0)
        btnOK = New Button With {.Text = "[OK]"}
        LayOutDialog(Me, tbl, btnOK, New Size(400, 100), "[Rename]")
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' A blank or all-space name is ignored and the dialog stays open.
        If txtName.Text.Trim = "" Then Exit Sub
        ' The trimmed name is written to the document before the dialog closes with OK; closing
        ' any other way leaves the name unchanged.
        m_objDocument.Name = txtName.Text.Trim
        DialogResult = DialogResult.OK
    End Sub

End Class
