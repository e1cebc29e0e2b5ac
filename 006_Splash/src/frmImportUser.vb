''' <summary>
''' Asks whether an imported learner is added under a name, or replaces the selected learner's settings
''' </summary>
Public Class frmImportUser
    Inherits System.Windows.Forms.Form

    Private ReadOnly rdoNew As RadioButton
    Private ReadOnly rdoReplace As RadioButton
    Private ReadOnly txtName As TextBox
    Private WithEvents btnOK As Button

    ''' <param name="strName">Name suggested for the new learner</param>
    ''' <param name="bolCanReplace">True if a learner is selected whose settings may be replaced</param>
    Public Sub New(ByVal strName As String, ByVal bolCanReplace As Boolean)
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 3, .Padding = New Padding(8)}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        rdoNew = New RadioButton With {.Text = "[User_Import_New]", .AutoSize = True, .Checked = True}
        txtName = New TextBox With {.Text = strName, .Dock = DockStyle.Fill}
        rdoReplace = New RadioButton With {.Text = "[User_Import_Replace]", .AutoSize = True, .Enabled = bolCanReplace}
        tbl.Controls.Add(rdoNew, 0, 0)
        tbl.Controls.Add(txtName, 1, 0)
        tbl.Controls.Add(rdoReplace, 0, 1)
        tbl.SetColumnSpan(rdoReplace, 2)
        AddHandler rdoNew.CheckedChanged, Sub() txtName.Enabled = rdoNew.Checked
        btnOK = New Button With {.Text = "[OK]"}
        LayOutDialog(Me, tbl, btnOK, New Size(420, 150), "[User_Import]")
    End Sub

    ''' <summary>
    ''' Name of the learner to add, or "" to replace the selected learner's settings
    ''' </summary>
    Public ReadOnly Property ResultingName As String
        Get
            Return If(rdoNew.Checked, txtName.Text.Trim, "")
        End Get
    End Property

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If rdoNew.Checked AndAlso Not frmMenu.CheckUserName(txtName.Text.Trim) Then Exit Sub
        DialogResult = DialogResult.OK
    End Sub

End Class
