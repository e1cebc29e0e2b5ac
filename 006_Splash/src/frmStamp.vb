''' <summary>
''' Chooses the stamp tool's image: a folder of stamps, then one of its images
''' </summary>
Public Class frmStamp
    Inherits System.Windows.Forms.Form

    Private ReadOnly cmbFolder As ComboBox
    Private ReadOnly lstImages As ListView
    Private m_colImages As List(Of MemoryImage)

    ''' <summary>
    ''' On OK the image chosen is the one the stamp places, and its folder the one offered next time
    ''' </summary>
    Public Shared Sub Display(ByVal frmOwner As Form)
        Using frm As New frmStamp
            If frm.ShowDialog(frmOwner) = DialogResult.OK AndAlso frm.lstImages.SelectedIndices.Count > 0 Then
                Stamp.CurrentFolder = frm.cmbFolder.Text
                Stamp.SetImage(frm.m_colImages(frm.lstImages.SelectedIndices(0)))
            End If
        End Using
    End Sub

    Private Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2, .Padding = New Padding(8)}
        tbl.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        cmbFolder = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill}
        Dim imlImages As New ImageList With {.ImageSize = New Size(48, 48), .ColorDepth = ColorDepth.Depth32Bit}
        lstImages = New ListView With {.Dock = DockStyle.Fill, .MultiSelect = False, .HideSelection = False, .LargeImageList = imlImages}
        ' A ListView does not own its image list, so it goes with the dialog
        AddHandler Disposed, Sub() imlImages.Dispose()
        tbl.Controls.Add(cmbFolder, 0, 0)
        tbl.Controls.Add(lstImages, 0, 1)
        AddHandler cmbFolder.SelectedIndexChanged, Sub() ShowImages()
        cmbFolder.Items.AddRange(Stamp.FolderNames.ToArray)
        ' The folder last chosen, else the first
        cmbFolder.SelectedIndex = Math.Max(cmbFolder.Items.IndexOf(Stamp.CurrentFolder), Math.Min(0, cmbFolder.Items.Count - 1))
        LayOutDialog(Me, tbl, New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK}, New Size(420, 320), "[Shape_Stamp]")
    End Sub

    Private Sub ShowImages()
        m_colImages = Stamp.GetImages(cmbFolder.Text)
        lstImages.Items.Clear()
        lstImages.LargeImageList.Images.Clear()
        For Each objImage As MemoryImage In m_colImages
            lstImages.LargeImageList.Images.Add(objImage.GetImage)
            lstImages.Items.Add("", lstImages.LargeImageList.Images.Count - 1)
        Next
    End Sub

End Class
