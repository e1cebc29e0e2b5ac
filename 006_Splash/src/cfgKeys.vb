''' <summary>
''' Keyboard shortcuts: which action each key performs. A key is stored as Config.KeyKey(key) with
''' the action's text as its value.
''' </summary>
Public Class cfgKeys
    Inherits ConfigPage

    ''' <summary>
    ''' Images of the actions, keyed by the action's text; shared with the toolbar page
    ''' </summary>
    Public ReadOnly ImageList As New ImageList With {.ImageSize = New Size(24, 24), .ColorDepth = ColorDepth.Depth32Bit}
    ''' <summary>
    ''' Set by the first EnsureFilled call, so the images are made once for the life of this page
    ''' even though the toolbar page uses them too.
    ''' </summary>
    Private m_bolImagesFilled As Boolean = False

    Private WithEvents lstKeys As ListView
    Private WithEvents tvActions As ctrActionSelect
    Private WithEvents btnAdd As Button
    Private WithEvents btnRemove As Button

    Public Sub New()
        Dim tbl As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 3}
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tbl.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        tbl.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Dim lblNote As New Label With {.Text = "[Config_Keys_Note]", .AutoSize = True, .Dock = DockStyle.Fill}
        tbl.Controls.Add(lblNote, 0, 0)
        tbl.SetColumnSpan(lblNote, 2)
        ' The list and the action tree share one ImageList, in which each image is keyed by its
        ' action's ToString.
        lstKeys = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False, .SmallImageList = ImageList}
        lstKeys.Columns.Add(Strings.Item("Config_Keys_Key", False), 90)
        lstKeys.Columns.Add(Strings.Item("Config_Keys_Action", False), 200)
        tbl.Controls.Add(lstKeys, 0, 1)
        tvActions = New ctrActionSelect With {.Dock = DockStyle.Fill, .ImageList = ImageList, .Enabled = False}
        tbl.Controls.Add(tvActions, 1, 1)
        Dim pnlButtons As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill}
        btnAdd = New Button With {.Text = "[Config_Keys_Add]", .AutoSize = True}
        btnRemove = New Button With {.Text = "[Config_Keys_Remove]", .AutoSize = True, .Enabled = False}
        pnlButtons.Controls.AddRange({btnAdd, btnRemove})
        tbl.Controls.Add(pnlButtons, 0, 2)
        Controls.Add(tbl)
    End Sub

    ''' <summary>
    ''' Makes the images of every verb and tool that can be listed, once
    ''' </summary>
    Public Sub EnsureFilled()
        If m_bolImagesFilled Then Exit Sub
        m_bolImagesFilled = True
        ' Verbs come from ctrActionSelect.AvailableVerbs and tools from every folder of
        ' Misc.AM.CurrentConfig, rather than from this page's level.
        Dim colActions As New List(Of Config.Action)
        For Each eVerb As frmMain.Verbs In ctrActionSelect.AvailableVerbs
            colActions.Add(New Config.Action(eVerb))
        Next
        For Each objFolder As Config.ShapeFolder In Misc.AM.CurrentConfig.GetAllShapesInFolders(False)
            For Each eShape As Shape.Shapes In objFolder.Shapes
                colActions.Add(New Config.Action(eShape))
            Next
        Next
        For Each objAction As Config.Action In colActions
            Dim strKey As String = objAction.ToString
            ' An action that already has an image is skipped, and so is one whose
            ' CreateSampleImage gives Nothing; such an action is then listed without an image.
            ' Images are made at 32 pixels and drawn at the list's 24 by 24 size.
            If ImageList.Images.ContainsKey(strKey) Then Continue For
            Dim img As Image = objAction.CreateSampleImage(32)
            If img IsNot Nothing Then ImageList.Images.Add(strKey, img)
        Next
    End Sub

    Public Overrides Sub OnLevelChanged()
        ' OnDisplay refills each control only when it is empty, so clearing both here is what
        ' triggers the refill; the tree's tools depend on m_objApplied.
        MyBase.OnLevelChanged()
        ' Refilled for the new level when next displayed
        lstKeys.Items.Clear()
        tvActions.Nodes.Clear()
    End Sub

    Public Overrides Sub OnDisplay()
        MyBase.OnDisplay()
        EnsureFilled()
        ' Each control is filled only when empty, so returning to the page keeps the list and its
        ' selection. A level with no keys at all is refilled on every display.
        If tvActions.Nodes.Count = 0 Then tvActions.Fill(m_objApplied)
        If lstKeys.Items.Count = 0 Then FillKeys()
    End Sub

    ''' <summary>
    ''' Lists every key that has an action at this level or below; keys set only below are grey
    ''' </summary>
    Private Sub FillKeys()
        ' Keys come from two sources: first every "Key_" value stored at this level, decoded back
        ' to a Keys value, then keys set only in levels below.
        Dim colKeys As New List(Of Keys)
        For Each strKey As String In m_objConfig.Values.Keys
            If strKey.StartsWith("Key_") Then colKeys.Add(Config.DecodeKeyKey(strKey))
        Next
        For Each eKey As Keys In [Enum].GetValues(GetType(Keys))
            ' Skips Keys.None, any value carrying modifier bits (above the KeyCode mask), and the
            ' Shift, Ctrl and Alt keys themselves.
            If eKey = Keys.None OrElse eKey > Keys.KeyCode OrElse eKey = Keys.ShiftKey OrElse eKey = Keys.ControlKey OrElse eKey = Keys.Menu Then Continue For
            ' Below-level keys are looked for alone or with one modifier only, so a combination
            ' such as Ctrl+Shift+F that is set only below is not listed.
            For Each eModifier As Keys In {Keys.None, Keys.Shift, Keys.Control, Keys.Alt}
                ' The Contains test stops a key from being listed twice when it is set both here
                ' and below, or when two enum names share one value.
                If m_objExcludingApplied.HasValue(Config.KeyKey(eKey Or eModifier)) AndAlso Not colKeys.Contains(eKey Or eModifier) Then colKeys.Add(eKey Or eModifier)
            Next
        Next
        lstKeys.BeginUpdate()
        For Each eKey As Keys In colKeys
            AddKey(eKey)
        Next
        lstKeys.EndUpdate()
    End Sub

    Private Function AddKey(ByVal eKey As Keys) As ListViewItem
        Dim itm As ListViewItem = lstKeys.Items.Add(ParameterSupport.KeyDescription(eKey))
        itm.Tag = eKey
        itm.SubItems.Add("")
        ShowAction(itm)
        Return itm
    End Function

    Private Sub ShowAction(ByVal itm As ListViewItem)
        Dim strKey As String = Config.KeyKey(CType(itm.Tag, Keys))
        ' This level's own value wins; otherwise the applied value is shown. A key with neither
        ' shows the empty action.
        Dim strAction As String = If(m_objConfig.HasValue(strKey), m_objConfig.ReadString(strKey), m_objApplied.ReadString(strKey))
        Dim objAction As Config.Action = If(strAction Is Nothing, New Config.Action(Parameters.None, ""), New Config.Action(strAction))
        itm.SubItems(1).Text = objAction.DescriptionWithoutAccelerator
        itm.ImageKey = objAction.ToString
        ' The page's ForeColor marks a value set at this level; grey marks one that comes from
        ' elsewhere.
        itm.ForeColor = If(m_objConfig.HasValue(strKey), ForeColor, Color.Gray)
    End Sub

    Private ReadOnly Property SelectedKey As Keys
        Get
            ' Keys.None stands for no selection. FillKeys never lists it, and btnAdd_Click does
            ' not add it.
            If lstKeys.SelectedItems.Count = 0 Then Return Keys.None
            Return CType(lstKeys.SelectedItems(0).Tag, Keys)
        End Get
    End Property

    Private Sub lstKeys_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstKeys.SelectedIndexChanged
        tvActions.Enabled = (SelectedKey <> Keys.None)
        ' Remove is offered only for a key with a value at this level; a grey key has nothing here
        ' to remove.
        btnRemove.Enabled = tvActions.Enabled AndAlso m_objConfig.HasValue(Config.KeyKey(SelectedKey))
        ' Shows the key's applied action in the tree, or no node if that action is not listed. The
        ' selection is made by code, so ctrActionSelect raises no ActionChosen and nothing is
        ' written.
        If tvActions.Enabled Then tvActions.SelectAction(m_objApplied.ReadString(Config.KeyKey(SelectedKey)))
    End Sub

    Private Sub tvActions_ActionChosen(sender As Object, e As EventArgs) Handles tvActions.ActionChosen
        If SelectedKey = Keys.None Then Exit Sub
        ' Stores the chosen action's text under the key at this level. The tree's no-action node
        ' has a Tag as well, so a key can be set here to do nothing.
        m_objConfig.Write(Config.KeyKey(SelectedKey), tvActions.SelectedAction.ToString)
        ShowAction(lstKeys.SelectedItems(0))
        btnRemove.Enabled = True
        WrittenToCurrent()
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Dim eKey As Keys = AskKey()
        If eKey = Keys.None Then Exit Sub
        ' A key that is already listed is selected rather than added again. A new row shows the
        ' key's current values, and nothing is written until an action is chosen in the tree.
        Dim itm As ListViewItem = lstKeys.Items.Cast(Of ListViewItem).FirstOrDefault(Function(X) CType(X.Tag, Keys) = eKey)
        If itm Is Nothing Then itm = AddKey(eKey)
        itm.Selected = True
        itm.EnsureVisible()
        ' Focus moves to the tree so that an action can be picked straight away.
        tvActions.Focus()
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        If SelectedKey = Keys.None Then Exit Sub
        Dim itm As ListViewItem = lstKeys.SelectedItems(0)
        ' Only this level's value is removed, so any remaining value from below then shows through
        ' in grey via ShowAction.
        m_objConfig.RemoveValue(Config.KeyKey(SelectedKey))
        ' A key that still has an action from a level below stays listed
        If m_objExcludingApplied.HasValue(Config.KeyKey(SelectedKey)) Then ShowAction(itm) Else lstKeys.Items.Remove(itm)
        btnRemove.Enabled = False
        WrittenToCurrent()
    End Sub

    ''' <summary>
    ''' Waits for the user to press a key, with Shift, Ctrl or Alt if wanted; Keys.None if cancelled
    ''' </summary>
    Private Function AskKey() As Keys
        Dim eKey As Keys = Keys.None
        ' KeyPreview lets the form see key presses ahead of the label that fills it.
        Using frm As New Form With {.Text = Strings.Item("Config_Keys_Press", False), .FormBorderStyle = FormBorderStyle.FixedDialog, .KeyPreview = True, .ShowInTaskbar = False,
                                    .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(320, 80), .MinimizeBox = False, .MaximizeBox = False}
            frm.Controls.Add(New Label With {.Text = Strings.Item("Config_Keys_Press", False), .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
            AddHandler frm.KeyDown, Sub(s As Object, ek As KeyEventArgs)
                                        Select Case ek.KeyCode
                                            ' Shift, Ctrl and Alt pressed alone are ignored so
                                            ' that they can be held for the next key. KeyData then
                                            ' carries them as modifier bits; for example, Ctrl
                                            ' held with F gives Keys.F Or Keys.Control. Escape
                                            ' always cancels, so Escape itself cannot be assigned
                                            ' here.
                                            Case Keys.ShiftKey, Keys.ControlKey, Keys.Menu
                                            Case Keys.Escape : frm.DialogResult = DialogResult.Cancel
                                            Case Else
                                                eKey = ek.KeyData
                                                frm.DialogResult = DialogResult.OK
                                        End Select
                                    End Sub
            ' Any close other than a pressed key, such as Escape or the title bar's close button,
            ' gives Keys.None. Returning inside Using still disposes the form.
            If frm.ShowDialog(FindForm) <> DialogResult.OK Then Return Keys.None
        End Using
        Return eKey
    End Function

End Class
