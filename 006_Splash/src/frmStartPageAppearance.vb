''' <summary>
''' Edits how a button of the start menu looks: its text, its picture and, for a folder, its shape.
''' Changes are made only when OK is pressed.
''' </summary>
Public Class frmStartPageAppearance
    Inherits System.Windows.Forms.Form

    Private ReadOnly m_objItem As StartItem
    ''' <summary>
    ''' Supplied by Display or a subclass as the item's own ChangeImage, and called only from
    ''' btnOK_Click.
    ''' </summary>
    Private ReadOnly m_fnChangeImage As Action(Of String)
    ''' <summary>
    ''' Picture chosen: Nothing if unchanged, "" to remove the picture
    ''' </summary>
    Private m_strImage As String = Nothing

    ''' <summary>
    ''' The picture chosen is kept in m_strImage as a tri-state: Nothing leaves the current picture,
    ''' "" removes it, and a path replaces it.
    ''' </summary>
    Private ReadOnly txtText As TextBox
    Private ReadOnly cmbRepresentation As ComboBox
    Private ReadOnly picPreview As PictureBox
    Private WithEvents btnImage As Button
    Private WithEvents btnNoImage As Button
    Private WithEvents btnOK As Button

    ''' <summary>
    ''' The shapes a folder can take, in the order listed
    ''' </summary>
    Private Shared ReadOnly g_aRepresentations() As StartItem.Representations = {StartItem.Representations.Folder, StartItem.Representations.NotePad, StartItem.Representations.NotePadBlue, StartItem.Representations.NotePadGreen, StartItem.Representations.Box}

    ''' <summary>
    ''' Edits a folder (page) of the start menu
    ''' </summary>
    ''' <param name="bolNew">True for a folder being created, which gets a default name</param>
    Public Shared Function Display(ByVal objPage As StartPage, ByVal bolNew As Boolean) As DialogResult
        ' Only a new folder with no text gets the default name; an existing folder with an empty
        ' text keeps it empty.
        If bolNew AndAlso objPage.Text = "" Then objPage.Text = Strings.Item("Intro_NewFolder", False)
        Using frm As New frmStartPageAppearance(objPage, AddressOf objPage.ChangeImage, True)
            Return frm.ShowDialog
        End Using
    End Function

    ''' <summary>
    ''' bolRepresentation is True only for folders; the file and activity dialogs pass False, which
    ''' hides the shape choice.
    ''' </summary>
    Protected Sub New(ByVal objItem As StartItem, ByVal fnChangeImage As Action(Of String), ByVal bolRepresentation As Boolean)
        m_objItem = objItem
        m_fnChangeImage = fnChangeImage
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 4, .Padding = New Padding(8)}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.Controls.Add(New Label With {.Text = "[Intro_Appearance_Text]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        txtText = New TextBox With {.Text = objItem.Text, .Dock = DockStyle.Fill}
        tbl.Controls.Add(txtText, 1, 0)
        ' The combo box is created even when it is not shown, because btnOK_Click tests its
        ' Visible state to decide whether to write Representation.
        cmbRepresentation = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill, .Visible = bolRepresentation}
        If bolRepresentation Then
            tbl.Controls.Add(New Label With {.Text = "[Intro_Appearance_Style]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
            For Each eRepresentation As StartItem.Representations In g_aRepresentations
                ' The items are added in the order of g_aRepresentations, so a combo index maps
                ' directly to an array index in btnOK_Click.
                cmbRepresentation.Items.Add(Strings.Item("Intro_Appearance_" & eRepresentation.ToString, False))
            Next
            ' If the item's current shape is not in the list, IndexOf gives -1 and the first
            ' entry, Folder, is selected instead.
            cmbRepresentation.SelectedIndex = Math.Max(0, Array.IndexOf(g_aRepresentations, objItem.Representation))
            tbl.Controls.Add(cmbRepresentation, 1, 1)
        End If
        ' The preview starts from the item's current content image at 96 pixels, which is the same
        ' size as the box.
        picPreview = New PictureBox With {.Size = New Size(96, 96), .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle, .Image = objItem.GetContentImage(96)}
        tbl.Controls.Add(picPreview, 2, 0)
        ' Spanning rows 0 to 2 keeps the preview beside the text, the shape and the picture
        ' buttons.
        tbl.SetRowSpan(picPreview, 3)
        Dim pnlImage As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill}
        btnImage = New Button With {.Text = "[Intro_Appearance_Image]", .AutoSize = True}
        btnNoImage = New Button With {.Text = "[Intro_Appearance_NoImage]", .AutoSize = True}
        pnlImage.Controls.AddRange({btnImage, btnNoImage})
        tbl.Controls.Add(pnlImage, 1, 2)
        ' OK has no DialogResult of its own, so nothing is written to the item unless btnOK_Click
        ' runs and sets the result itself.
        btnOK = New Button With {.Text = "[OK]"}
        LayOutDialog(Me, tbl, btnOK, New Size(460, 190), "[Intro_Appearance]")
    End Sub

    Private Sub btnImage_Click(sender As Object, e As EventArgs) Handles btnImage.Click
        Dim strFile As String = FileDialog.ShowOpen(FileDialog.Context.Image, "", "")
        ' An empty path means the file dialog was cancelled, and the earlier choice stays.
        If strFile = "" Then Exit Sub
        Try
            ' The file is loaded before m_strImage is set, so an unreadable file shows its error
            ' and is never passed to the item.
            picPreview.Image = New MemoryImage(strFile).GetImage
            m_strImage = strFile
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnNoImage_Click(sender As Object, e As EventArgs) Handles btnNoImage.Click
        ' An empty string, unlike Nothing, tells btnOK_Click to remove the picture.
        m_strImage = ""
        picPreview.Image = Nothing
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The text is trimmed and may be empty; for an activity, an empty text means the
        ' activity's own name is shown.
        m_objItem.Text = txtText.Text.Trim
        If cmbRepresentation.Visible Then m_objItem.Representation = g_aRepresentations(cmbRepresentation.SelectedIndex)
        ' The picture delegate is called only when a picture was chosen or removed, so an
        ' untouched dialog keeps the item's picture.
        If m_strImage IsNot Nothing Then m_fnChangeImage(m_strImage)
        DialogResult = DialogResult.OK
    End Sub

End Class
