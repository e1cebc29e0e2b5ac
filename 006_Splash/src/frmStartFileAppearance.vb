''' <summary>
''' Edits the text and picture of a file's button on the start menu
''' </summary>
Public Class frmStartFileAppearance
    Inherits frmStartPageAppearance

    Public Overloads Shared Function Display(ByVal objItem As StartItemUsingPaperBackground) As DialogResult
        Using frm As New frmStartFileAppearance(objItem)
            Return frm.ShowDialog
        End Using
    End Function

    Private Sub New(ByVal objItem As StartItemUsingPaperBackground)
        MyBase.New(objItem, AddressOf objItem.ChangeImage, False)
    End Sub

End Class
