Option Explicit On
Option Strict On

Public Class frmTeacherWorksheet
    Private m_objDocument As Document
    Private m_objIndex As WorksheetIndex
    ''' <summary>
    ''' Negative values keep the fixed outcomes apart from the non-negative user indexes that
    ''' Display returns for the add-user choice.
    ''' </summary>
    Friend Enum Results
        Cancel = -1
        TryWorksheet = -2
        Modify = -3
        'otherwise, the index of the user added
    End Enum

    Sub New(ByVal objIndex As WorksheetIndex)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objDocument = Document.FromWorksheetIndex(objIndex)
        m_objIndex = objIndex
        lblTrySettings.Text = Strings.Item("Intro_Teacher_TrySettings", False).Replace("%0", Misc.AM.CurrentUserDisplayname)

        ' Users are added in index order, so a list position matches the index given to
        ' UserDisplayName.
        For i As Integer = 0 To Misc.AM.Usernames.Count - 1
            lstUsers.Items.Add(Misc.AM.UserDisplayName(i))
        Next i

        lblName.Text = System.IO.Path.GetFileNameWithoutExtension(objIndex.Leafname)
        pnlPreview.Image = m_objIndex.Preview

    End Sub
    ''' <summary>
    ''' Shows the form modally, owned by frmSource, and turns the checked radio button into a
    ''' Results value; the form is disposed when the Using block ends.
    ''' </summary>
    Friend Shared Function Display(objItem As StartResource, frmSource As Form) As Results
        Using dlg As New frmTeacherWorksheet(objItem.Index)
            dlg.Owner = frmSource
            Dim dlgres As DialogResult = dlg.ShowDialog

            ' A cancelled dialog takes the empty branch and returns this default.
            Display = Results.Cancel
            If dlgres = DialogResult.Cancel Then
            ElseIf dlg.rdoTry.Checked Then
                Return Results.TryWorksheet
            ElseIf dlg.rdoModify.Checked Then
                Return Results.Modify
            Else
                ' If no user were selected, SelectedIndex of -1 would cast to Cancel.
                Return CType(dlg.lstUsers.SelectedIndex, Results)
            End If
        End Using

    End Function

    Private Sub frmTeacherWorksheet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Strings.Translate(Me, Nothing)
        GUIUtilities.ScaleDPI(Me)
    End Sub
    Private Sub rdo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoAddUser.Click, rdoTry.Click, rdoModify.Click
        pnlRight.SuspendLayout()
        lblAddUser.Visible = rdoAddUser.Checked
        lstUsers.Visible = rdoAddUser.Checked
        lblTryReturn.Visible = rdoTry.Checked
        lblTrySettings.Visible = rdoTry.Checked
        ' The modify label shows only when Licence.CurrentLevel is above zero.
        lblModify.Visible = rdoModify.Checked AndAlso (Licence.CurrentLevel > 0)
        pnlRight.ResumeLayout()
        ' Called directly so that btnGo is updated whenever the mode changes, not only when the
        ' list selection changes.
        lstUsers_SelectedIndexChanged(Me, Nothing)
    End Sub
    Private Sub lstUsers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.SelectedIndexChanged
        If rdoTry.Checked OrElse rdoModify.Checked Then
            btnGo.Enabled = True
        ElseIf rdoAddUser.Checked Then
            ' Adding a user needs a selected list entry.
            btnGo.Enabled = lstUsers.SelectedIndex >= 0
        Else
            btnGo.Enabled = False
        End If
    End Sub

End Class
