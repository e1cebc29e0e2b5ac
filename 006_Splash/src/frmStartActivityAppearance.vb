''' <summary>
''' Edits the text and picture of an activity's button on the start menu. An empty text shows the
''' activity's own name.
''' </summary>
Public Class frmStartActivityAppearance
    Inherits frmStartPageAppearance

    Public Overloads Shared Function Display(ByVal objActivity As StartActivity) As DialogResult
        Using frm As New frmStartActivityAppearance(objActivity)
            Return frm.ShowDialog
        End Using
    End Function

    Private Sub New(ByVal objActivity As StartActivity)
        MyBase.New(objActivity, AddressOf objActivity.ChangeImage, False)
    End Sub

End Class
