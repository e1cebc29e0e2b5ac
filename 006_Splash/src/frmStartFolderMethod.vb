''' <summary>
''' Asks how a folder on disk is added to the start menu: as a folder button, or its contents
''' </summary>
Public Class frmStartFolderMethod
    Inherits System.Windows.Forms.Form

    Private ReadOnly rdoFolder As RadioButton
    Private ReadOnly rdoContents As RadioButton
    Private ReadOnly chkSubFolders As CheckBox
    Private ReadOnly chkAllFiles As CheckBox

    ''' <param name="bolAllFiles">True to offer all files first, not only worksheets</param>
    Public Sub New(ByVal bolAllFiles As Boolean)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(8), .WrapContents = False}
        rdoFolder = New RadioButton With {.Text = "[Intro_FolderMethod_Folder]", .AutoSize = True, .Checked = True}
        rdoContents = New RadioButton With {.Text = "[Intro_FolderMethod_Contents]", .AutoSize = True}
        chkSubFolders = New CheckBox With {.Text = "[Intro_FolderMethod_SubFolders]", .AutoSize = True, .Enabled = False, .Margin = New Padding(24, 3, 3, 3)}
        chkAllFiles = New CheckBox With {.Text = "[Intro_FolderMethod_AllFiles]", .AutoSize = True, .Checked = bolAllFiles}
        ' Subfolders only matter when the contents are added
        AddHandler rdoContents.CheckedChanged, Sub() chkSubFolders.Enabled = rdoContents.Checked
        pnl.Controls.AddRange({rdoFolder, rdoContents, chkSubFolders, chkAllFiles})
        LayOutDialog(Me, pnl, New Button With {.Text = "[OK]", .DialogResult = DialogResult.OK}, New Size(420, 180), "[Intro_FolderMethod]")
    End Sub

    ''' <summary>
    ''' True to add the folder's contents, False to add one button for the folder
    ''' </summary>
    Public ReadOnly Property Contents As Boolean
        Get
            Return rdoContents.Checked
        End Get
    End Property

    Public ReadOnly Property SubFolders As Boolean
        Get
            Return rdoContents.Checked AndAlso chkSubFolders.Checked
        End Get
    End Property

    ''' <summary>
    ''' True for every file, False for worksheets only
    ''' </summary>
    Public ReadOnly Property AllFiles As Boolean
        Get
            Return chkAllFiles.Checked
        End Get
    End Property

End Class
