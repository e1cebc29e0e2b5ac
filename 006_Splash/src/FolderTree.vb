Imports System.IO

''' <summary>
''' Tree of the folders on this computer, starting from the user's documents, the desktop and the
''' drives. Folders are listed when first expanded.
''' </summary>
Public Class FolderTree
    Inherits System.Windows.Forms.TreeView

    ''' <summary>
    ''' Raised when the selected folder changes
    ''' </summary>
    Public Event PathChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Placeholder child that makes a folder expandable until its subfolders are listed
    ''' </summary>
    Private Const DUMMY As String = "..."

    Public Sub New()
        HideSelection = False
    End Sub

    ''' <summary>
    ''' Full path of the selected folder, or "" if none
    ''' </summary>
    Public ReadOnly Property SelectedPath As String
        Get
            If SelectedNode Is Nothing Then Return ""
            Return CStr(SelectedNode.Tag)
        End Get
    End Property

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        EnsureRoots()
    End Sub

    Private Sub EnsureRoots()
        If Nodes.Count > 0 Then Exit Sub
        AddFolder(Nodes, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Nothing)
        AddFolder(Nodes, Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), Nothing)
        For Each objDrive As DriveInfo In DriveInfo.GetDrives
            Try
                If objDrive.IsReady AndAlso (objDrive.DriveType = DriveType.Fixed OrElse objDrive.DriveType = DriveType.Removable OrElse objDrive.DriveType = DriveType.Network) Then
                    AddFolder(Nodes, objDrive.RootDirectory.FullName, objDrive.Name)
                End If
            Catch ex As Exception
                ' A drive that cannot be read is left out
            End Try
        Next
    End Sub

    Private Sub AddFolder(nodes As TreeNodeCollection, strPath As String, strText As String)
        If String.IsNullOrEmpty(strPath) OrElse Not Directory.Exists(strPath) Then Exit Sub
        For Each nde As TreeNode In nodes
            If String.Equals(CStr(nde.Tag), strPath, StringComparison.OrdinalIgnoreCase) Then Exit Sub
        Next
        If strText Is Nothing Then strText = Path.GetFileName(strPath.TrimEnd(Path.DirectorySeparatorChar))
        If strText = "" Then strText = strPath
        Dim ndeNew As TreeNode = nodes.Add(strText)
        ndeNew.Tag = strPath
        ndeNew.Nodes.Add(DUMMY)
    End Sub

    ''' <summary>
    ''' Lists the subfolders of the node, if not done already
    ''' </summary>
    Private Sub FillNode(nde As TreeNode)
        If nde.Nodes.Count <> 1 OrElse nde.Nodes(0).Tag IsNot Nothing Then Exit Sub
        nde.Nodes.Clear()
        Try
            Dim colFolders As New List(Of String)(Directory.GetDirectories(CStr(nde.Tag)))
            colFolders.Sort(StringComparer.CurrentCultureIgnoreCase)
            For Each strFolder As String In colFolders
                ' Hidden and system folders are not listed
                If (New DirectoryInfo(strFolder).Attributes And (FileAttributes.Hidden Or FileAttributes.System)) <> 0 Then Continue For
                If Path.GetFileName(strFolder).StartsWith(".") Then Continue For
                AddFolder(nde.Nodes, strFolder, Nothing)
            Next
        Catch ex As Exception
            ' Folders without access simply show no contents
        End Try
    End Sub

    Protected Overrides Sub OnBeforeExpand(e As TreeViewCancelEventArgs)
        FillNode(e.Node)
        MyBase.OnBeforeExpand(e)
    End Sub

    Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
        MyBase.OnAfterSelect(e)
        RaiseEvent PathChanged(Me, EventArgs.Empty)
    End Sub

End Class
