''' <summary>
''' The program's open and save dialogs. Each context remembers the folder last used in it.
''' </summary>
Public Class FileDialog

    ''' <summary>
    ''' What the file is for; sets the default filter and the remembered folder
    ''' </summary>
    Public Enum Context
        Document
        Image
        AvatarImage
        BackgroundDocument
        UserExport
        OtherTechnical
    End Enum

    Private Shared ReadOnly g_colFolders As New Dictionary(Of Context, String)

    ''' <summary>
    ''' Asks for an existing file; returns "" if cancelled
    ''' </summary>
    ''' <param name="strFilter">Filter as "Description|*.ext|…", a string table key in brackets, or "" for the context's default</param>
    ''' <param name="strFolder">Folder to start in (a folder not rooted is one of AM.ResFolder), or "" for the one last used in this context</param>
    Public Shared Function ShowOpen(ByVal eContext As Context, ByVal strFilter As String, ByVal strFolder As String) As String
        Using dlg As New OpenFileDialog
            dlg.CheckFileExists = True
            Return Show(dlg, eContext, strFilter, strFolder, "")
        End Using
    End Function

    ''' <summary>
    ''' Asks for a file name to save to; returns "" if cancelled
    ''' </summary>
    ''' <param name="strDefault">Suggested file name (may include a folder)</param>
    Public Shared Function ShowSave(ByVal eContext As Context, ByVal strFilter As String, ByVal strDefault As String) As String
        Using dlg As New SaveFileDialog
            dlg.OverwritePrompt = True
            Return Show(dlg, eContext, strFilter, If(strDefault = "", "", IO.Path.GetDirectoryName(strDefault)), IO.Path.GetFileName(strDefault))
        End Using
    End Function

    Private Shared Function Show(ByVal dlg As System.Windows.Forms.FileDialog, ByVal eContext As Context, ByVal strFilter As String, ByVal strFolder As String, ByVal strFile As String) As String
        dlg.Filter = GetFilter(eContext, strFilter)
        If Not String.IsNullOrEmpty(strFolder) AndAlso Not IO.Path.IsPathRooted(strFolder) Then strFolder = IO.Path.Combine(AM.ResFolder, strFolder)
        If String.IsNullOrEmpty(strFolder) Then g_colFolders.TryGetValue(eContext, strFolder)
        If String.IsNullOrEmpty(strFolder) Then strFolder = Environment.GetFolderPath(If(eContext = Context.Image OrElse eContext = Context.AvatarImage, Environment.SpecialFolder.MyPictures, Environment.SpecialFolder.MyDocuments))
        dlg.InitialDirectory = strFolder
        dlg.FileName = strFile
        dlg.RestoreDirectory = True
        If dlg.ShowDialog = DialogResult.OK Then
            g_colFolders(eContext) = IO.Path.GetDirectoryName(dlg.FileName)
            Return dlg.FileName
        End If
        Return ""
    End Function

    Private Shared Function GetFilter(ByVal eContext As Context, ByVal strFilter As String) As String
        If strFilter = "" Then
            Select Case eContext
                Case Context.Document : strFilter = Document.LoadFilter
                Case Context.Image, Context.AvatarImage : strFilter = "[Filter_Image1]"
                Case Context.BackgroundDocument : strFilter = "[Filter_BackgroundDocument]"
                Case Context.UserExport : strFilter = "[Filter_User]"
            End Select
        End If
        ' A bracketed name is looked up in the string table
        If strFilter.StartsWith("[") AndAlso strFilter.EndsWith("]") Then strFilter = Strings.Item(strFilter.Substring(1, strFilter.Length - 2), False)
        Return strFilter
    End Function

End Class
