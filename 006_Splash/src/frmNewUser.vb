''' <summary>
''' Asks for the name, age group and picture of a new learner, or for importing one instead
''' </summary>
Public Class frmNewUser
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtName As TextBox
    Private ReadOnly pnlAges As FlowLayoutPanel
    Private ReadOnly picPicture As PictureBox
    Private WithEvents btnPicture As Button
    Private WithEvents btnImport As Button
    Private WithEvents btnOK As Button
    ''' <summary>
    ''' Stays "" unless a picture file has loaded successfully, so the caller gets "" when no
    ''' picture was chosen.
    ''' </summary>
    Private m_strPicture As String = ""
    ''' <summary>
    ''' Set only by the import button; Display checks it before reading any other field.
    ''' </summary>
    Private m_bolImport As Boolean = False

    ''' <summary>
    ''' Returns the new learner's name, "(import)" if the user chose to import one, or "" if cancelled
    ''' </summary>
    ''' <param name="eAge">Age group offered first; returns the one chosen</param>
    ''' <param name="strPicture">Returns the picture file chosen, or ""</param>
    Friend Shared Function Display(ByRef eAge As LicenceBlock.Products, ByRef strPicture As String) As String
        Using frm As New frmNewUser(eAge)
            ' A cancelled dialog returns "" and leaves both ByRef arguments untouched.
            If frm.ShowDialog <> DialogResult.OK Then Return ""
            ' On import, the age and picture arguments are not written, so they keep what the
            ' caller passed.
            If frm.m_bolImport Then Return "(import)"
            ' Radio buttons in one panel exclude each other, so at most one sets eAge; with no
            ' licensed age group the panel is empty and eAge is returned unchanged.
            For Each rdo As RadioButton In frm.pnlAges.Controls
                If rdo.Checked Then eAge = CType(rdo.Tag, LicenceBlock.Products)
            Next
            strPicture = frm.m_strPicture
            Return frm.txtName.Text.Trim
        End Using
    End Function

    Private Sub New(ByVal eAge As LicenceBlock.Products)
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 5, .Padding = New Padding(8)}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tbl.Controls.Add(New Label With {.Text = "[User_Enter_Name]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        ' The name box starts with a placeholder, so OK works at once unless the user clears it.
        txtName = New TextBox With {.Dock = DockStyle.Fill, .Text = "[User_Unnamed]"}
        tbl.Controls.Add(txtName, 1, 0)
        tbl.Controls.Add(New Label With {.Text = "[User_Age]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
        pnlAges = New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill}
        ' Only the age groups a licence covers are offered
        For eLoop As LicenceBlock.Products = LicenceBlock.Products.SplashInfant To LicenceBlock.Products.SplashSenior
            If Licence.HasLicence(eLoop) Then pnlAges.Controls.Add(New RadioButton With {.Text = "[Age_" & LicenceBlock.AgeString(eLoop) & "]", .Tag = eLoop, .AutoSize = True, .Checked = (eLoop = eAge)})
        Next
        ' If the age passed in is not among those offered, the first licensed group is
        ' preselected, so Display always finds a checked button when any exist.
        If pnlAges.Controls.Count > 0 AndAlso Not pnlAges.Controls.OfType(Of RadioButton).Any(Function(X) X.Checked) Then CType(pnlAges.Controls(0), RadioButton).Checked = True
        tbl.Controls.Add(pnlAges, 1, 1)
        picPicture = New PictureBox With {.Size = New Size(64, 64), .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle}
        tbl.Controls.Add(picPicture, 0, 2)
        btnPicture = New Button With {.Text = "[User_Picture]", .AutoSize = True, .Anchor = AnchorStyles.Left}
        tbl.Controls.Add(btnPicture, 1, 2)
        btnImport = New Button With {.Text = "[User_Import]", .AutoSize = True, .Anchor = AnchorStyles.Left}
        tbl.Controls.Add(btnImport, 1, 3)
        ' This button has no DialogResult of its own; btnOK_Click decides whether the dialog may
        ' close.
        btnOK = New Button With {.Text = "[OK]"}
        LayOutDialog(Me, tbl, btnOK, New Size(420, 260), "[User_New]")
    End Sub

    Private Sub btnPicture_Click(sender As Object, e As EventArgs) Handles btnPicture.Click
        ' An empty path means the open dialog was cancelled, and the handler stops there.
        Dim strFile As String = FileDialog.ShowOpen(FileDialog.Context.AvatarImage, "", AppCustomization.GetBrowzableResourceFolder("Avatars"))
        If strFile = "" Then Exit Sub
        Try
            ' The image is loaded before the path is stored, so a file that fails to load shows
            ' its error and keeps the previous choice.
            picPicture.Image = New MemoryImage(strFile).GetImage
            m_strPicture = strFile
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        ' Closing with OK here skips the name check in btnOK_Click.
        m_bolImport = True
        DialogResult = DialogResult.OK
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' A blank or all-space name ignores the click and keeps the dialog open.
        If txtName.Text.Trim = "" Then Exit Sub
        DialogResult = DialogResult.OK
    End Sub

End Class
