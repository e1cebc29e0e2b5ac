''' <summary>
''' Shows the preview of the first page of a document.
''' </summary>
Public Class frmPreview
    Inherits Form

    Private ReadOnly picPreview As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.White}

    Public Shared Sub Display(ByVal objDocument As Document)
        Dim frm As New frmPreview
        frm.Text = objDocument.DisplayName
        frm.picPreview.Image = objDocument(0).Thumbnail
        frm.Controls.Add(frm.picPreview)
        frm.ClientSize = New Size(400, 400)
        frm.Show()
    End Sub

End Class
