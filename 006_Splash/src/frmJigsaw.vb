''' <summary>
''' Asks how a picture is cut into a jigsaw: the number of columns and lines, and whether the pieces
''' are shuffled
''' </summary>
Public Class frmJigsaw
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both counts are held to 2 through 20, so the preview always draws at least one cut in each
    ''' direction.
    ''' </summary>
    Private ReadOnly nudColumns As NumericUpDown
    Private ReadOnly nudLines As NumericUpDown
    Private ReadOnly chkShuffle As CheckBox
    ''' <summary>
    ''' Declared WithEvents so that pnlPreview_Paint is bound to it.
    ''' </summary>
    Private WithEvents pnlPreview As Panel
    ''' <summary>
    ''' Set by Display just before the dialog is shown; while it is Nothing, Paint draws nothing.
    ''' </summary>
    Private m_img As Image

    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Right, .Width = 200, .ColumnCount = 2, .RowCount = 4, .Padding = New Padding(8)}
        nudColumns = New NumericUpDown With {.Minimum = 2, .Maximum = 20, .Value = 4, .Width = 60}
        nudLines = New NumericUpDown With {.Minimum = 2, .Maximum = 20, .Value = 3, .Width = 60}
        chkShuffle = New CheckBox With {.Text = "[Jigsaw_Shuffle]", .AutoSize = True, .Checked = True}
        tbl.Controls.Add(New Label With {.Text = "[Jigsaw_Columns]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        tbl.Controls.Add(nudColumns, 1, 0)
        tbl.Controls.Add(New Label With {.Text = "[Jigsaw_Lines]", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
        tbl.Controls.Add(nudLines, 1, 1)
        tbl.Controls.Add(chkShuffle, 0, 2)
        tbl.SetColumnSpan(chkShuffle, 2)
        ' These lambdas use pnlPreview, which is only assigned below. They run only on a later
        ' change of value, and the starting values are set in the initialisers before the handlers
        ' are added.
        AddHandler nudColumns.ValueChanged, Sub() pnlPreview.Invalidate()
        AddHandler nudLines.ValueChanged, Sub() pnlPreview.Invalidate()
        pnlPreview = New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        Dim btnCancel As New Button With {.Text = "[Cancel]", .DialogResult = DialogResult.Cancel}
        Dim btnOK As New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK}
        pnlButtons.Controls.AddRange({btnCancel, btnOK})
        ' The control added last docks first, so pnlButtons takes the bottom, tbl takes the right,
        ' and the preview fills the rest.
        Controls.Add(pnlPreview)
        Controls.Add(tbl)
        Controls.Add(pnlButtons)
        AcceptButton = btnOK
        CancelButton = btnCancel
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(600, 400)
        Text = "[Jigsaw]"
        Strings.Translate(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the picture with the cuts marked, and asks for the choices
    ''' </summary>
    Public Function Display(ByVal img As Image) As DialogResult
        m_img = img
        Return ShowDialog()
    End Function

    ''' <summary>
    ''' Columns, Lines and Shuffle read the controls directly, so after ShowDialog returns they give
    ''' the user's last choices. The preview also uses them while painting.
    ''' </summary>
    Public ReadOnly Property Columns As Integer
        Get
            Return CInt(nudColumns.Value)
        End Get
    End Property

    Public ReadOnly Property Lines As Integer
        Get
            Return CInt(nudLines.Value)
        End Get
    End Property

    Public ReadOnly Property Shuffle As Boolean
        Get
            Return chkShuffle.Checked
        End Get
    End Property

    Private Sub pnlPreview_Paint(sender As Object, e As PaintEventArgs) Handles pnlPreview.Paint
        If m_img Is Nothing Then Exit Sub
        Dim rct As Rectangle = pnlPreview.ClientRectangle
        ' The picture and the cuts are drawn in rct after it has been passed to CalcDestRect with
        ' the picture's size.
        GUIUtilities.CalcDestRect(m_img.Size, rct, 100)
        e.Graphics.DrawImage(m_img, rct)
        ' The cuts, as straight lines
        For intColumn As Integer = 1 To Columns - 1
            ' The cuts split the width evenly using floating division: a width of 400 with 4
            ' columns puts lines at X+100, X+200 and X+300.
            Dim sngX As Single = rct.X + rct.Width * intColumn / Columns
            e.Graphics.DrawLine(Pens.Red, sngX, rct.Top, sngX, rct.Bottom)
        Next
        For intLine As Integer = 1 To Lines - 1
            ' Rows follow the same rule, with 3 lines across a height of 300 giving cuts at Y+100
            ' and Y+200.
            Dim sngY As Single = rct.Y + rct.Height * intLine / Lines
            e.Graphics.DrawLine(Pens.Red, rct.Left, sngY, rct.Right, sngY)
        Next
    End Sub

End Class
