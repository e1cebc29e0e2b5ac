''' <summary>
''' Tree of the actions a key can be given: no action, the verbs and the tools. Each action's node
''' holds its Config.Action in Tag; group nodes hold Nothing.
''' </summary>
Public Class ctrActionSelect
    Inherits System.Windows.Forms.TreeView

    ''' <summary>
    ''' Raised when the user selects an action (not a group)
    ''' </summary>
    Public Event ActionChosen(sender As Object, e As EventArgs)

    Public Sub New()
        HideSelection = False
    End Sub

    ''' <summary>
    ''' The verbs that can be given to keys or shown on the toolbar: those with an image, except the
    ''' user's own verbs and the document sequence
    ''' </summary>
    Friend Shared Function AvailableVerbs() As List(Of frmMain.Verbs)
        Dim colVerbs As New List(Of frmMain.Verbs)
        For Each eVerb As frmMain.Verbs In [Enum].GetValues(GetType(frmMain.Verbs))
            Select Case eVerb
                Case frmMain.Verbs.UserMin To frmMain.Verbs.UserMax, frmMain.Verbs.None, frmMain.Verbs.NextDocument, frmMain.Verbs.PreviousDocument, 1300 To 1399
                Case Else
                    If GUIUtilities.VariableSizeImage("Verb", "_" + eVerb.ToString, 32) IsNot Nothing AndAlso Not colVerbs.Contains(eVerb) Then colVerbs.Add(eVerb)
            End Select
        Next
        Return colVerbs
    End Function

    ''' <summary>
    ''' Lists the actions; the tools are those available with these settings
    ''' </summary>
    Public Sub Fill(ByVal objApplied As AppliedConfig)
        BeginUpdate()
        Nodes.Clear()
        AddAction(Nodes, New Config.Action(Parameters.None, ""))
        Dim ndeVerbs As TreeNode = Nodes.Add(Strings.Item("Config_Keys_Verbs", False))
        For Each eVerb As frmMain.Verbs In AvailableVerbs()
            AddAction(ndeVerbs.Nodes, New Config.Action(eVerb))
        Next
        Dim ndeTools As TreeNode = Nodes.Add(Strings.Item("Config_Keys_Tools", False))
        For Each objFolder As Config.ShapeFolder In objApplied.GetAllShapesInFolders(False)
            For Each eShape As Shape.Shapes In objFolder.Shapes
                AddAction(ndeTools.Nodes, New Config.Action(eShape))
            Next
        Next
        EndUpdate()
    End Sub

    Private Shared Sub AddAction(ByVal nodes As TreeNodeCollection, ByVal objAction As Config.Action)
        Dim nde As TreeNode = nodes.Add(objAction.DescriptionWithoutAccelerator)
        nde.Tag = objAction
        nde.ImageKey = objAction.ToString
        nde.SelectedImageKey = nde.ImageKey
    End Sub

    ''' <summary>
    ''' Selects the node of the action, if listed
    ''' </summary>
    Public Sub SelectAction(ByVal strAction As String)
        SelectedNode = FindNode(Nodes, strAction)
    End Sub

    Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal strAction As String) As TreeNode
        For Each nde As TreeNode In nodes
            If nde.Tag IsNot Nothing AndAlso nde.Tag.ToString = strAction Then Return nde
            Dim ndeFound As TreeNode = FindNode(nde.Nodes, strAction)
            If ndeFound IsNot Nothing Then Return ndeFound
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The action selected; IsEmpty if none or a group is selected
    ''' </summary>
    Public ReadOnly Property SelectedAction As Config.Action
        Get
            If SelectedNode Is Nothing OrElse SelectedNode.Tag Is Nothing Then Return New Config.Action(Parameters.None, "")
            Return CType(SelectedNode.Tag, Config.Action)
        End Get
    End Property

    Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
        MyBase.OnAfterSelect(e)
        If e.Action <> TreeViewAction.Unknown AndAlso e.Node.Tag IsNot Nothing Then RaiseEvent ActionChosen(Me, EventArgs.Empty)
    End Sub

End Class
