' Lets the user pick which verbs appear on the toolbar, using two trees: verbs that are available
' and verbs that are included. Both trees are filled from the verbs enum, and each node is tagged
' with its verb and kept in verb order. The add and remove buttons write or delete a per-verb
' include key in m_objConfig, move the node to the other tree and call WrittenToCurrent. Reset,
' clear and the only-explicit checkbox rewrite those keys in bulk. Typing in the search box
' rebuilds the trees once the timer fires.
Imports System.Xml.XPath
Imports System.Collections.Generic

Public Class cfgToolbar
    Inherits Splash.ConfigPage

    Public Sub SetImageList(ByVal objList As ImageList)
        tvToolbarAvailable.ImageList = objList
        tvToolbarExisting.ImageList = objList
    End Sub

    ''' <summary>
    ''' Emptying both trees makes the next OnDisplay rebuild them for the new level.
    ''' </summary>
    Public Overrides Sub OnLevelChanged()
        MyBase.OnLevelChanged()
        tvToolbarAvailable.Nodes.Clear()
        tvToolbarExisting.Nodes.Clear()
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()

        ' Stops chkToolbarOnlyExplicit_CheckedChanged from writing config while Checked is set
        ' below; the Finally clears the flag even if filling throws.
        m_bolFilling = True

        Try
            Form.EnsureActionImageListFilled()

            ' initial - create trees if necessary
            If tvToolbarAvailable.Nodes.Count = 0 And tvToolbarExisting.Nodes.Count = 0 Then
                FillToolbarLists()
            End If

            btnToolbarAdd.Enabled = False
            btnToolbarRemove.Enabled = False

            ' note for blocks
            lblToolbarDisplayNote.BackColor = Color.LightSalmon

            ' The salmon highlight stays only when the applied settings hide the toolbar or its
            ' verbs; otherwise the note takes the page background.
            If Not m_objApplied.ReadBoolean("Show_Toolbar", True) Then
                lblToolbarDisplayNote.Text = Strings.Item("Config_ToolbarHidden", False)
            ElseIf Not m_objApplied.ReadBoolean("Show_ToolbarVerbs", True) Then
                lblToolbarDisplayNote.Text = Strings.Item("Config_ToolbarVerbsHidden", False)
            Else
                lblToolbarDisplayNote.Text = Strings.Item("Config_ToolbarHideAll", False)
                lblToolbarDisplayNote.BackColor = Me.BackColor
            End If

            chkToolbarOnlyExplicit.Visible = m_eLevel = Config.Levels.DocumentUser
            ' At every level except Default, this level's Toolbar_OnlyExplicit value is deleted,
            ' so only Default can store it.
            If m_eLevel <> Config.Levels.Default Then m_objConfig.RemoveValue("Toolbar_OnlyExplicit")
            chkToolbarOnlyExplicit.Checked = (m_objConfig.ReadBoolean("Toolbar_OnlyExplicit") = TriState.True)

            ' Warns at the other levels when an earlier level applied only-explicit as true.
            lblToolbarExplicitWarning.Visible = m_eLevel <> Config.Levels.Default _
                AndAlso m_objPreviousApplied.ReadBoolean("Toolbar_OnlyExplicit", False)

        Finally
            m_bolFilling = False
        End Try
    End Sub

    Private Sub FillToolbarLists()

        For Each eAction As frmMain.Verbs In [Enum].GetValues(GetType(frmMain.Verbs))
            ' The empty cases skip the user verb range, None, NextDocument, PreviousDocument and
            ' values 1300 to 1399; every other verb goes to AddToolbarAction.
            Select Case eAction
                Case frmMain.Verbs.UserMin To frmMain.Verbs.UserMax
                Case frmMain.Verbs.None
                Case frmMain.Verbs.NextDocument
                Case frmMain.Verbs.PreviousDocument
                Case 1300 To 1399
                Case Else
                    AddToolbarAction(eAction)
            End Select
        Next
    End Sub

    Private Sub AddToolbarAction(ByVal eVerb As frmMain.Verbs)
        ' Verbs that have no 32-pixel image never appear in either tree.
        If GUIUtilities.VariableSizeImage("Verb", "_" + eVerb.ToString, 32) IsNot Nothing Then
            Dim strName As String = Strings.Item("Verb_" + eVerb.ToString, False).Replace("&", "")
            Dim strSubKey As String = Config.ToolbarIncludeKey(eVerb)
            Dim bolExist As Boolean = m_objApplied.ReadBoolean(strSubKey, False)

            ' At Default with only-explicit on, only this level's own key counts; an unset key
            ' reads as not TriState.True, so the verb is treated as not included.
            If m_eLevel = Config.Levels.Default AndAlso m_objConfig.ReadBoolean("Toolbar_OnlyExplicit") = TriState.True Then
                bolExist = (m_objConfig.ReadBoolean(strSubKey) = TriState.True)
            End If

            Dim Trees As TreeNodeCollection = If(bolExist, tvToolbarExisting, tvToolbarAvailable).Nodes

            ' Included verbs are always listed; the search only filters the available list by a
            ' case-insensitive substring of the display name, with ampersands removed.
            If bolExist OrElse Not txtToolbarSearch.Text.Length > 0 OrElse strName.ToLower.Contains(txtToolbarSearch.Text.ToLower) Then

                ' Walks back from the end past nodes whose verb is larger, to keep the tree
                ' sorted; e.g. tags 5, 9, 12 and verb 10 give intPos 3 then 2, so it goes between
                ' 9 and 12.
                Dim intPos As Integer = Trees.Count
                While intPos > 0 AndAlso CType(Trees.Item(intPos - 1).Tag, Integer) > eVerb
                    intPos -= 1
                End While

                ' The verb name becomes the node key, which the add and remove handlers use to
                ' find and select the moved node.
                With Trees.Insert(intPos, eVerb.ToString, strName)
                    .ImageKey = (New Config.Action(eVerb)).ToString
                    .SelectedImageKey = .ImageKey
                    .Tag = eVerb
                    ' Greyed nodes hold a key set by an earlier level; GetToolbarSelection returns
                    ' None for them, so they can't be moved.
                    If m_objPreviousApplied.HasValue(strSubKey) Then .ForeColor = Color.LightGray
                End With

            End If

        End If
    End Sub

    Private Sub tvToolbarAvailable_AfterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvToolbarAvailable.AfterSelect
        btnToolbarAdd.Enabled = Not Me.GetToolbarSelection(sender) = frmMain.Verbs.None
    End Sub

    Private Sub tvToolbarExisting_AfterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvToolbarExisting.AfterSelect
        btnToolbarRemove.Enabled = Not Me.GetToolbarSelection(sender) = frmMain.Verbs.None
    End Sub

    Private Function GetToolbarSelection(ByVal tv As TreeView) As frmMain.Verbs
        Dim nodAction As TreeNode = tv.SelectedNode

        If nodAction Is Nothing Then
            Return frmMain.Verbs.None
        Else
            ' Val turns the verb stored in Tag back into a number.
            Dim eVerb As frmMain.Verbs = Val(nodAction.Tag)
            If m_objPreviousApplied.HasValue(Config.ToolbarIncludeKey(eVerb)) Then
                Return frmMain.Verbs.None ' already applied from inferior level
            Else
                Return eVerb
            End If
        End If
    End Function

    Private Sub btnToolbarAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolbarAdd.Click
        Dim eVerb As frmMain.Verbs = GetToolbarSelection(tvToolbarAvailable)

        If eVerb = frmMain.Verbs.None Then Exit Sub

        m_objConfig.Write(Config.ToolbarIncludeKey(eVerb), True)

        tvToolbarAvailable.Nodes.Remove(tvToolbarAvailable.SelectedNode)
        ' The node is removed and then rebuilt, so AddToolbarAction places it into the tree and
        ' sort position that match the new value.
        AddToolbarAction(eVerb)

        tvToolbarExisting.SelectedNode = tvToolbarExisting.Nodes(eVerb.ToString)

        WrittenToCurrent()
    End Sub

    Private Sub btnToolbarRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolbarRemove.Click
        Dim eVerb As frmMain.Verbs = GetToolbarSelection(tvToolbarExisting)

        If eVerb = frmMain.Verbs.None Then Exit Sub

        Dim strKey As String = Config.ToolbarIncludeKey(eVerb)

        ' If no later level turns the verb on, deleting this level's key is enough; otherwise an
        ' explicit False is stored here.
        If Not m_objSubsequentApplied.HasValue(strKey) OrElse Not m_objSubsequentApplied.ReadBoolean(strKey, False) Then
            m_objConfig.RemoveValue(strKey)
        Else
            m_objConfig.Write(strKey, False)
        End If

        tvToolbarExisting.Nodes.Remove(tvToolbarExisting.SelectedNode)
        AddToolbarAction(eVerb)

        tvToolbarAvailable.SelectedNode = tvToolbarAvailable.Nodes(eVerb.ToString)

        WrittenToCurrent()
    End Sub

    Private Sub lnkToolbarReset_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkToolbarReset.LinkClicked

        Dim strList As New List(Of String)
        ' Matching keys are gathered first and removed in a second loop, so the dictionary is not
        ' changed while its keys are being enumerated.
        For Each sKey In m_objConfig.Values.Keys
            If sKey.StartsWith("TBShow_") Then strList.Add(sKey)
        Next

        For Each sKey In strList
            m_objConfig.RemoveValue(sKey)
        Next

        ' Emptying the trees makes OnDisplay refill them from the reduced config.
        tvToolbarAvailable.Nodes.Clear()
        tvToolbarExisting.Nodes.Clear()
        Call OnDisplay()

        WrittenToCurrent()
    End Sub

    Private Sub lnkToolbarClear_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkToolbarClear.LinkClicked

        ' Stores an explicit False for each verb now shown as included, instead of deleting keys.
        For Each nodIncluded As TreeNode In tvToolbarExisting.Nodes
            Dim eAction As frmMain.Verbs = Val(nodIncluded.Tag)
            m_objConfig.Write(Config.ToolbarIncludeKey(eAction), False)
        Next

        tvToolbarAvailable.Nodes.Clear()
        tvToolbarExisting.Nodes.Clear()
        Call OnDisplay()

        WrittenToCurrent()
    End Sub

    Private Sub chkToolbarOnlyExplicit_CheckedChanged(sender As Object, e As EventArgs) Handles chkToolbarOnlyExplicit.CheckedChanged

        ' Ignored while OnDisplay sets the checkbox, and at every level except Default.
        If m_bolFilling Or m_eLevel <> Config.Levels.Default Then Exit Sub

        If Not chkToolbarOnlyExplicit.Checked Then
            ' cleanup values subsequent to User
            m_objConfig.RemoveValue("Toolbar_OnlyExplicit")
            ' When unchecked, this level's key is deleted only where a later level reads it as
            ' true.
            For Each nodIncluded As TreeNode In tvToolbarExisting.Nodes
                Dim strKey As String = Config.ToolbarIncludeKey(Val(nodIncluded.Tag))
                If m_objSubsequentApplied.ReadBoolean(strKey, False) Then
                    m_objConfig.RemoveValue(strKey)
                End If
            Next
        Else
            ' include all - ensure all keys stored w/true
            m_objConfig.Write("Toolbar_OnlyExplicit", True)
            ' When checked, True is stored for each currently included verb, so the explicit list
            ' matches what is shown.
            For Each nodIncluded As TreeNode In tvToolbarExisting.Nodes
                Dim strKey As String = Config.ToolbarIncludeKey(Val(nodIncluded.Tag))
                m_objConfig.Write(strKey, True)
            Next
        End If

        WrittenToCurrent()
    End Sub

    Private Sub txtToolbarSearch_TextChanged(sender As Object, e As EventArgs) Handles txtToolbarSearch.TextChanged
        ' quick way to simulate timer 'wait for quiescence before search'
        tmrSearch.Enabled = False
        ' Each keystroke restarts the interval, so the tick comes only after typing pauses.
        tmrSearch.Enabled = True
    End Sub

    Private Sub tmrSearch_Tick(sender As Object, e As EventArgs) Handles tmrSearch.Tick
        ' Turned off so the rebuild runs once per pause.
        tmrSearch.Enabled = False

        tvToolbarAvailable.Nodes.Clear()
        tvToolbarExisting.Nodes.Clear()
        Call FillToolbarLists()
    End Sub

End Class
