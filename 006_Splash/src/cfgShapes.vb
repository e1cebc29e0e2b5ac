''' <summary>
''' Shows every shape as a clickable tile, grouped under folder headers, and lets the user set each
''' shape on, off or inherited for the level being edited; it also manages folder membership, folder
''' order, folder visibility and palette shapes. FillShapes rebuilds the whole tile tree from
''' m_objSubsequentApplied after most structural edits, and it resets the selection, so callers that
''' must keep the current shape call SelectShape afterwards. Shape values of 1024 and above stand
''' for palette shapes, indexed by value minus 1024 into m_objSubsequentApplied.PaletteShapes. Most
''' user edits write to m_objConfig and then call WrittenToCurrent. m_bolFilling is raised while the
''' page sets its own controls, so their change handlers don't write those values back. The nested
''' ctrShape tile reads its states through its owning page's config views and repaints itself.
''' </summary>
Public Class cfgShapes
    Inherits Splash.ConfigPage

    ''' <summary>
    ''' Shapes.Undefined means no selection; in that case FillShapeDetails hides the name, include
    ''' and folder panels.
    ''' </summary>
    Private m_eSelectedShape As Shapes = Shapes.Undefined ' shape whose details we're showing
    ''' <summary>
    ''' One tile per shape shown, keyed by shape value, with palette shapes keyed as 1024 plus their
    ''' index. A shape value may appear only once across all folders, because Dictionary.Add throws
    ''' on a repeated key.
    ''' </summary>
    Private m_colShapeControls As New Dictionary(Of Shapes, ctrShape)
    ''' <summary>
    ''' Folders in display order. Its indexes match the items of cmbShapeFolder, which has one extra
    ''' entry at the end for creating a folder.
    ''' </summary>
    Private m_colFolders As List(Of Config.ShapeFolder)
    ''' <summary>
    ''' Lets a rename update a folder's header text in place, without rebuilding the page.
    ''' </summary>
    Private m_colTitleLabels As New Dictionary(Of Config.ShapeFolder, Label)
    ''' <summary>
    ''' Folder whose dropdown icon was clicked last; every folder popup menu handler acts on it.
    ''' </summary>
    Private m_objMenuFolder As Config.ShapeFolder = Nothing


#Region "Initialisation"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Menu texts are translated once, at construction.
        Strings.Translate(mnuShapePopup, Nothing)
        Strings.Translate(mnuShapeHeaderPopup, Nothing)

    End Sub

#End Region


#Region "UI event handlers"

    Public Overrides Sub OnLevelChanged()

        ' Tiles depend on which level is being edited, so the whole view is rebuilt after the base
        ' class switches level.
        MyBase.OnLevelChanged()

        FillShapes()

    End Sub

    Public Overrides Sub OnDisplay()

        MyBase.OnDisplay()

        ' Each time the page is shown, any selection is cleared, which hides the detail panels.
        SelectShape(Shapes.Undefined)

    End Sub

    ''' <summary>
    ''' Rebuilds the folder headers and tile panels, the folder dropdown and the detail panel, and
    ''' leaves nothing selected. Old controls are disposed and both lookup tables emptied first, so
    ''' no stale tile stays keyed to a shape.
    ''' </summary>
    Public Sub FillShapes()

        GUIUtilities.ClearAndDisposeControls(pnlShapeFolders)
        m_colShapeControls.Clear()
        m_colTitleLabels.Clear()

        ' get all shapes
        m_colFolders = m_objSubsequentApplied.GetAllShapesInFolders(False)

        ' add shapes
        Dim colEmpty As New List(Of Config.ShapeFolder)
        ' Layout is suspended while many docked controls are added, and resumed once at the end.
        pnlShapeFolders.SuspendLayout()
        For Each objFolder As Config.ShapeFolder In m_colFolders
            ' An empty folder that is stored at this level is queued for deletion rather than
            ' shown. The Null folder, and empty folders that come from other levels, are still
            ' shown.
            If objFolder.Shapes.Count = 0 AndAlso Not objFolder.IsNull AndAlso m_objConfig.ShapeFolders.Contains(objFolder) Then
                colEmpty.Add(objFolder)
                Continue For
            End If

            ' add folder
            Dim pnlFolder As New Panel
            pnlFolder.SuspendLayout()
            pnlFolder.Margin = New Padding(6)
            pnlFolder.BackColor = Color.LightCyan
            pnlFolder.AutoSize = False
            pnlFolder.Dock = DockStyle.Top
            pnlFolder.Height = 26
            pnlFolder.Padding = New Padding(1, 1, 10, 1)
            ' The show-folder check is offered only for real folders in advanced mode. It carries
            ' the default from the view that excludes this level, the override from earlier
            ' levels, and this level's own value.
            If Not objFolder.IsNull And frmEditConfig.Advanced Then
                Dim chkShowFolder As New ThreeCheck
                chkShowFolder.AutoSize = True
                chkShowFolder.Dock = DockStyle.Right
                chkShowFolder.Text = Strings.Item("Config_ShowFolder", False)
                chkShowFolder.ImageAlign = ContentAlignment.MiddleRight
                chkShowFolder.DefaultState = m_objExcludingApplied.FolderDisplayed(objFolder)
                chkShowFolder.OverrideState = m_objPreviousApplied.ReadBooleanAsNullable(Config.FolderDisplayedKey(objFolder))
                chkShowFolder.State = m_objConfig.ReadBoolean(Config.FolderDisplayedKey(objFolder))
                ' The Tag carries the folder, so UserChangedFolderDisplay knows which key to
                ' write.
                chkShowFolder.Tag = objFolder
                AddHandler chkShowFolder.UserChangedState, AddressOf UserChangedFolderDisplay
                pnlFolder.Controls.Add(chkShowFolder)
            End If
            Dim lblFolderTitle As New Label
            lblFolderTitle.AutoSize = False
            lblFolderTitle.Dock = DockStyle.Fill
            lblFolderTitle.Text = Strings.Translate(objFolder.Name)
            lblFolderTitle.TextAlign = ContentAlignment.MiddleLeft
            lblFolderTitle.Font = GUIUtilities.Font12
            pnlFolder.Controls.Add(lblFolderTitle)
            ' The title fills the space left by the right-docked check and the left-docked icon.
            ' Being frontmost, it is laid out last among the docked controls.
            lblFolderTitle.BringToFront()
            m_colTitleLabels.Add(objFolder, lblFolderTitle)
            Dim lblFolderMenuIcon As New Label
            lblFolderMenuIcon.Size = New Size(36, 24)
            lblFolderMenuIcon.Text = ""
            lblFolderMenuIcon.Dock = DockStyle.Left
            lblFolderMenuIcon.Image = My.Resources.AM.DropDown
            pnlFolder.Controls.Add(lblFolderMenuIcon)
            ' Sent to the back, so it docks first and takes the left edge of the header.
            lblFolderMenuIcon.SendToBack()
            lblFolderMenuIcon.Cursor = Cursors.Hand
            ' The Tag tells ShapeFolderPopup_Click which folder the menu is for.
            lblFolderMenuIcon.Tag = objFolder
            AddHandler lblFolderMenuIcon.Click, AddressOf ShapeFolderPopup_Click
            pnlShapeFolders.Controls.Add(pnlFolder)
            ' WinForms docks controls from the back of the z-order. Bringing each new Dock Top
            ' panel to the front therefore places it below the ones added before it, so the screen
            ' order follows m_colFolders.
            pnlFolder.BringToFront()
            pnlFolder.ResumeLayout()

            ' add shapes
            Dim pnlFolderShapes As New FlowLayoutPanel
            pnlFolderShapes.SuspendLayout()
            pnlFolderShapes.Dock = DockStyle.Top
            pnlFolderShapes.AutoSize = True
            pnlShapeFolders.Controls.Add(pnlFolderShapes)
            pnlFolderShapes.BringToFront()
            For Each eShape As Shapes In objFolder.Shapes
                ' Values of 1024 and above are palette shapes; the next loop adds them from the
                ' palette list instead.
                If eShape >= 1024 Then Continue For
                Dim objShapeControl As New ctrShape(eShape, Me)
                pnlFolderShapes.Controls.Add(objShapeControl)
                m_colShapeControls.Add(eShape, objShapeControl)
            Next eShape

            ' add palette shapes
            For i As Integer = 0 To m_objSubsequentApplied.PaletteShapes.Count - 1
                Dim objPaletteShape As Config.PaletteShape = m_objSubsequentApplied.PaletteShapes.Item(i)
                Dim objFolderID As Guid = m_objSubsequentApplied.PaletteShapeFolderID(objPaletteShape)
                ' A palette shape is matched to this folder by its folder ID. Its tile value is
                ' 1024 plus its index, e.g. the third palette shape becomes 1026, which
                ' GetPaletteShape maps back to index 2.
                If Not objFolderID.Equals(objFolder.ID) Then Continue For
                Dim objShapeControl As New ctrShape(CType(1024 + i, Shapes), Me)
                pnlFolderShapes.Controls.Add(objShapeControl)
                m_colShapeControls.Add(CType(1024 + i, Shapes), objShapeControl)
            Next i
            pnlFolderShapes.ResumeLayout()

        Next objFolder
        pnlShapeFolders.ResumeLayout()

        ' Empty folders are removed only after the loop, so m_colFolders isn't changed while it is
        ' being enumerated. Each deletion is also recorded in the transaction.
        For Each objFolder As Config.ShapeFolder In colEmpty
            m_objTransaction.Delete(objFolder)
            m_objConfig.ShapeFolders.Remove(objFolder)
            m_colFolders.Remove(objFolder)
        Next objFolder

        ' The dropdown is filled after empty folders are dropped, so its indexes line up with
        ' m_colFolders.
        FillShapeFolderList()

        ' select the appropriate shape or none for start
        m_eSelectedShape = Shapes.Undefined
        ' The tiles are new, so the selection is cleared and the detail panel is hidden.
        FillShapeDetails()

        Dim bolOldFilling As Boolean = m_bolFilling
        ' Under the filling guard, setting the check here doesn't make
        ' chkShapeExplicitOnly_CheckedChanged write the value back.
        m_bolFilling = True
        Try
            ' The explicit-only option is visible only at the DocumentUser level.
            chkShapeExplicitOnly.Visible = (m_eLevel = Config.Levels.DocumentUser)
            ' At any level other than Parent, the stored Shapes_DefaultOff value is removed before
            ' it is read, so there the box starts unchecked.
            If m_eLevel <> Config.Levels.Parent Then m_objConfig.RemoveValue("Shapes_DefaultOff")
            chkShapeExplicitOnly.Checked = (m_objConfig.ReadBoolean("Shapes_DefaultOff") = TriState.True)
        Finally
            m_bolFilling = bolOldFilling
        End Try

    End Sub


#End Region


#Region "Support"

    ''' <summary>
    ''' Does nothing when the shape is already selected. FillShapes sets m_eSelectedShape to
    ''' Undefined, so selecting again after a rebuild still runs. The ContainsKey checks allow
    ''' Undefined, or a shape that has no tile.
    ''' </summary>
    Private Sub SelectShape(ByVal eShape As Shapes)

        If eShape <> m_eSelectedShape Then

            If m_colShapeControls.ContainsKey(m_eSelectedShape) Then m_colShapeControls(m_eSelectedShape).Selected = False
            m_eSelectedShape = eShape
            If m_colShapeControls.ContainsKey(m_eSelectedShape) Then m_colShapeControls(m_eSelectedShape).Selected = True
            FillShapeDetails()

        End If

    End Sub

    ''' <summary>
    ''' Syncs the detail panel with m_eSelectedShape under the filling guard, so setting the radios
    ''' and the combo doesn't trigger writes. A selected shape must have a tile, because Item is
    ''' read without checking.
    ''' </summary>
    Private Sub FillShapeDetails()

        Dim bolOldFilling As Boolean = m_bolFilling
        m_bolFilling = True
        Try
            pnlShapeInclude.SuspendLayout()

            ' visibility
            lblShapeName.Visible = (m_eSelectedShape <> Shapes.Undefined)
            pnlShapeInclude.Visible = (m_eSelectedShape <> Shapes.Undefined)
            pnlShapeFolder.Visible = (m_eSelectedShape <> Shapes.Undefined) And frmEditConfig.Advanced

            Dim objPaletteShape As Config.PaletteShape = Nothing
            If m_eSelectedShape = Shapes.Undefined Then
                lblShapeOverridden.Visible = False
            Else
                Dim ctr As ctrShape = m_colShapeControls.Item(m_eSelectedShape)

                ' At Parent level the note stands for explicit-only mode. At other levels it means
                ' an earlier level already set this shape, which the tile records as Previous.
                If m_eLevel = Config.Levels.Parent Then
                    ' general text for overridden
                    lblShapeOverridden.Visible = m_objConfig.ReadBooleanEx("Shapes_DefaultOff")
                    lblShapeOverridden.Text = Strings.Item("Config_ShapeDefaultOff", False)
                Else
                    ' use applied to determine if actually overridden
                    lblShapeOverridden.Text = Strings.Item("Config_ShapeOverridden", False)
                    lblShapeOverridden.Visible = (ctr.Previous <> TriState.UseDefault)
                End If

                ' name
                lblShapeName.Text = Strings.Item("Shape_" & m_eSelectedShape.ToString, False)
                ' Palette shape values have no Shape_ string of their own. The name is therefore
                ' replaced by the palette shape's translated name, with a user-shape marker when
                ' the system configuration doesn't list it.
                If m_eSelectedShape >= 1024 Then
                    ' palette shape
                    objPaletteShape = GetPaletteShape(m_eSelectedShape)
                    If objPaletteShape IsNot Nothing Then
                        lblShapeName.Text = Strings.Translate(objPaletteShape.Name)
                        If Not Config.SystemConfig.PaletteShapes.Contains(objPaletteShape) Then lblShapeName.Text &= " " & Strings.Item("Config_UserShape", False)
                    End If
                End If

                ' The radios show only this level's own value (MyLevel), not the effective state.
                Select Case ctr.MyLevel
                    Case TriState.True
                        rdoShapeYes.Checked = True
                    Case TriState.False
                        rdoShapeNo.Checked = True
                    Case TriState.UseDefault
                        rdoShapeDefault.Checked = True
                End Select

            End If

            ' Moving is offered only in advanced mode, and only for a palette shape stored in this
            ' level's config.
            pnlPaletteShapeMove.Visible = (objPaletteShape IsNot Nothing AndAlso _
                                           m_objConfig.PaletteShapes.Contains(objPaletteShape) AndAlso _
                                           frmEditConfig.Advanced)
            If objPaletteShape IsNot Nothing AndAlso m_objConfig.PaletteShapes.Contains(objPaletteShape) Then
                ' Buttons are enabled by position: with three palette shapes and this one at index
                ' 0, Top and Up are disabled and Down and Bottom are enabled; at index 2 it is the
                ' other way round.
                btnPaletteShapeTop.Enabled = (m_objConfig.PaletteShapes.IndexOf(objPaletteShape) > 0)
                btnPaletteShapeUp.Enabled = (m_objConfig.PaletteShapes.IndexOf(objPaletteShape) > 0)
                btnPaletteShapeDown.Enabled = (m_objConfig.PaletteShapes.IndexOf(objPaletteShape) < m_objConfig.PaletteShapes.Count - 1)
                btnPaletteShapeBottom.Enabled = (m_objConfig.PaletteShapes.IndexOf(objPaletteShape) < m_objConfig.PaletteShapes.Count - 1)
            End If

            ' "?" remains the key when a palette value no longer resolves to a palette shape.
            Dim strKey As String = "?"
            If m_eSelectedShape >= 1024 Then
                If objPaletteShape IsNot Nothing Then
                    strKey = Config.PaletteShapeFolderKey(objPaletteShape)
                End If
            Else
                strKey = Config.ShapeFolderKey(m_eSelectedShape)
            End If
            ' Set is checked when this level holds its own folder value. The combo still shows the
            ' folder from the fully applied config.
            If m_objConfig.HasValue(strKey) Then
                rdoShapeFolderSet.Checked = True
            Else
                rdoShapeFolderOff.Checked = True
            End If
            Dim objID As Guid = m_objApplied.ReadGuid(strKey)
            Dim objFolder As Config.ShapeFolder = FindFolder(objID)
            ' An ID that isn't in m_colFolders falls back to the first combo entry. Guid.Empty
            ' goes through FindFolder to the Null folder.
            If objFolder Is Nothing Then
                cmbShapeFolder.SelectedIndex = 0
            Else
                cmbShapeFolder.SelectedIndex = m_colFolders.IndexOf(objFolder)
            End If
            pnlShapeFolder.SendToBack()
            ' All folder controls are disabled when the form reports this key as overridden.
            rdoShapeFolderOff.Enabled = Not Form.SettingOverridden(strKey)
            rdoShapeFolderSet.Enabled = rdoShapeFolderOff.Enabled
            cmbShapeFolder.Enabled = rdoShapeFolderOff.Enabled

            ' Delete and modify appear only for palette shapes stored at this level. For palette
            ' shapes from other levels, a note is shown instead.
            btnDeletePaletteShape.Visible = m_eSelectedShape >= 1024 AndAlso m_objConfig.PaletteShapes.Contains(GetPaletteShape(m_eSelectedShape))
            btnModifyPaletteShape.Visible = m_eSelectedShape >= 1024 AndAlso m_objConfig.PaletteShapes.Contains(GetPaletteShape(m_eSelectedShape))
            lblPaletteShapeDeleteNote.Visible = m_eSelectedShape >= 1024 AndAlso Not m_objConfig.PaletteShapes.Contains(GetPaletteShape(m_eSelectedShape))

            ' The warning appears only when TransformCopy is selected and the applied config shows
            ' it, with an unset value counting as shown.
            If m_eSelectedShape = Shapes.TransformCopy AndAlso m_objApplied.ReadBoolean("Show_TransformCopy", True) Then
                lblShapeWarning.Text = Strings.Item("Config_TransformCopy_Warning", False)
                lblShapeWarning.Visible = True
            Else
                lblShapeWarning.Visible = False
            End If
            If lblShapeOverridden.Visible Then lblShapeOverridden.PerformLayout()
        Finally
            pnlShapeInclude.ResumeLayout()
            m_bolFilling = bolOldFilling
        End Try

    End Sub

    ''' <summary>
    ''' Returns the Null folder for Guid.Empty, the matching folder from m_colFolders by linear
    ''' search, or Nothing when the ID is unknown.
    ''' </summary>
    Private Function FindFolder(ByVal ID As Guid) As Config.ShapeFolder

        If ID.Equals(Guid.Empty) Then Return Config.ShapeFolder.Null

        For Each objFolder As Config.ShapeFolder In m_colFolders
            If objFolder.ID.Equals(ID) Then Return objFolder
        Next objFolder

        Return Nothing

    End Function

    ''' <summary>
    ''' Combo items are added in m_colFolders order, followed by the create-folder entry. Handlers
    ''' rely on this when they use SelectedIndex as an index into m_colFolders.
    ''' </summary>
    Private Sub FillShapeFolderList()

        ' shape folder dropdown
        Dim bolOldFilling As Boolean = m_bolFilling
        Try
            m_bolFilling = True
            cmbShapeFolder.Items.Clear()
            For Each objFolder As Config.ShapeFolder In m_colFolders

                cmbShapeFolder.Items.Add(Strings.Translate(objFolder.Name))

            Next objFolder

            ' final entry
            cmbShapeFolder.Items.Add(Strings.Item("Config_CreateFolder", False))

        Finally
            m_bolFilling = bolOldFilling
        End Try

    End Sub

#End Region


#Region "User actions"

    ''' <summary>
    ''' UseDefault removes this level's key, so the folder's visibility is inherited; any other
    ''' state writes the checked value.
    ''' </summary>
    Private Sub UserChangedFolderDisplay(ByVal sender As Object, ByVal e As EventArgs)

        Dim chkSender As ThreeCheck = CType(sender, ThreeCheck)
        Dim objFolder As Config.ShapeFolder = chkSender.Tag
        If chkSender.State = TriState.UseDefault Then
            m_objConfig.RemoveValue(Config.FolderDisplayedKey(objFolder))
        Else
            m_objConfig.Write(Config.FolderDisplayedKey(objFolder), chkSender.Checked)
        End If

        WrittenToCurrent()

    End Sub

    ''' <summary>
    ''' Switching radios raises CheckedChanged on both the old and the new button. The Checked test
    ''' lets only the newly checked one write, and the filling guard ignores changes made by
    ''' FillShapeDetails.
    ''' </summary>
    Private Sub rdoShapeNo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoShapeNo.CheckedChanged

        If Not m_bolFilling And rdoShapeNo.Checked Then UserSetShape(TriState.False)

    End Sub

    Private Sub rdoShapeYes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoShapeYes.CheckedChanged

        If Not m_bolFilling And rdoShapeYes.Checked Then UserSetShape(TriState.True)

    End Sub

    Private Sub rdoShapeDefault_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoShapeDefault.CheckedChanged

        If Not m_bolFilling And rdoShapeDefault.Checked Then UserSetShape(TriState.UseDefault)

    End Sub

    ''' <summary>
    ''' Writes the tri-state for the selected shape under its enable key, then recalculates that
    ''' tile so it repaints with the new value.
    ''' </summary>
    Private Sub UserSetShape(ByVal eState As TriState)

        If m_eSelectedShape = Shapes.Undefined Then Exit Sub

        m_objConfig.WriteBooleanAsTriState(ShapeEnableKeyEx(m_eSelectedShape), eState)
        m_colShapeControls(m_eSelectedShape).CalculateStates()
        WrittenToCurrent()

    End Sub

    ''' <summary>
    ''' Returns the palette enable key for values of 1024 and above, or an empty string when no
    ''' palette shape has that index. Built-in shapes use Config.ShapeEnableKey.
    ''' </summary>
    Private Function ShapeEnableKeyEx(ByVal eShape As Shapes) As String

        If eShape >= 1024 Then
            Dim objPaletteShape As Config.PaletteShape = GetPaletteShape(eShape)
            If objPaletteShape Is Nothing Then Return ""
            Return Config.PaletteShapeEnableKey(objPaletteShape)
        End If

        Return Config.ShapeEnableKey(eShape)

    End Function

    Private Sub rdoShapeFolderOff_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoShapeFolderOff.CheckedChanged

        If m_bolFilling Then Exit Sub

        UserSetFolder(Nothing)

    End Sub

    Private Sub rdoShapeFolderSet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoShapeFolderSet.CheckedChanged

        If m_bolFilling Then Exit Sub

        ' The combo index is also used as an index into m_colFolders, which relies on
        ' FillShapeFolderList adding the folders in the same order.
        UserSetFolder(m_colFolders.Item(cmbShapeFolder.SelectedIndex).ID.ToString)

    End Sub

    Private Sub cmbShapeFolder_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShapeFolder.SelectedIndexChanged

        If m_bolFilling Then Exit Sub

        ' The last entry creates a folder. A blank or cancelled name adds nothing; otherwise the
        ' new folder is added at this level and the selected shape is assigned to it.
        If cmbShapeFolder.SelectedIndex = cmbShapeFolder.Items.Count - 1 Then
            Dim strFolder As String = InputBox(Strings.Item("Config_FolderName", False), "", "")
            If strFolder <> "" Then
                Dim objFolder As New Config.ShapeFolder
                objFolder.Name = strFolder
                m_objConfig.ShapeFolders.Add(objFolder)
                UserSetFolder(objFolder.ID.ToString)
            End If
        Else
            UserSetFolder(m_colFolders.Item(cmbShapeFolder.SelectedIndex).ID.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Writes the folder ID for the selected shape, using the palette key or the built-in key, then
    ''' rebuilds the view, because the shape may now belong in another folder panel.
    ''' </summary>
    Private Sub UserSetFolder(ByVal strID As String)

        If m_eSelectedShape = Shapes.Undefined Then Exit Sub

        If m_eSelectedShape >= 1024 Then
            m_objConfig.Write(Config.PaletteShapeFolderKey(GetPaletteShape(m_eSelectedShape)), strID)
        Else
            m_objConfig.Write(Config.ShapeFolderKey(m_eSelectedShape), strID)
        End If
        WrittenToCurrent()

        ' FillShapes clears the selection, so the shape is kept here and selected again
        ' afterwards.
        Dim eKeep As Shapes = m_eSelectedShape
        FillShapes()
        SelectShape(eKeep)

    End Sub

    Private Sub chkShapeExplicitOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShapeExplicitOnly.CheckedChanged

        If m_bolFilling Then Exit Sub

        ' Every tile's states depend on explicit-only mode, so all of them are recalculated and
        ' repainted.
        m_objConfig.Write("Shapes_DefaultOff", chkShapeExplicitOnly.Checked)

        For Each objShape As ctrShape In m_colShapeControls.Values
            objShape.CalculateStates()
            objShape.Invalidate()
        Next

        WrittenToCurrent()

    End Sub

    ''' <summary>
    ''' Opens the folder menu under the clicked icon and records its folder in m_objMenuFolder.
    ''' </summary>
    Private Sub ShapeFolderPopup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim objLabel As Label = sender
        m_objMenuFolder = objLabel.Tag

        ' Rename and move appear only in advanced mode, and only for folders stored at this level.
        ' Up and down are enabled by position, e.g. the first of three folders can only move down.
        mnuRenameShapeFolder.Visible = frmEditConfig.Advanced AndAlso m_objConfig.ShapeFolders.Contains(m_objMenuFolder)
        mnuShapeMoveFolder.Visible = frmEditConfig.Advanced AndAlso m_objConfig.ShapeFolders.Contains(m_objMenuFolder)
        mnuShapeMoveFolderDown.Enabled = (m_objConfig.ShapeFolders.IndexOf(m_objMenuFolder) < m_objConfig.ShapeFolders.Count - 1)
        mnuShapeMoveFolderUp.Enabled = (m_objConfig.ShapeFolders.IndexOf(m_objMenuFolder) > 0)
        mnuShapePopup.Show(objLabel, New Point(0, objLabel.Height))

    End Sub

    ''' <summary>
    ''' Opens the header menu. The clean-hidden-shapes entry is always hidden.
    ''' </summary>
    Private Sub lblShapesTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblShapesTitle.Click, lblShapesTitleIcon.Click

        mnuResetFolderVisibility.Visible = frmEditConfig.Advanced
        mnuSetFolderVisibility.Visible = frmEditConfig.Advanced
        mnuCleanHiddenShapes.Visible = False
        mnuShapeHeaderPopup.Show(lblShapesTitleIcon, New Point(0, lblShapesTitleIcon.Height))

    End Sub

    Private Sub mnuRenameShapeFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRenameShapeFolder.Click

        ' A blank or cancelled name changes nothing. Otherwise the edit is recorded in the
        ' transaction before the name changes, and the title label is updated in place.
        Dim strFolder As String = InputBox(Strings.Item("Config_FolderName", False), "", m_objMenuFolder.Name)
        If strFolder <> "" Then
            m_objTransaction.Edit(m_objMenuFolder)
            m_objMenuFolder.Name = strFolder
            If m_colTitleLabels.ContainsKey(m_objMenuFolder) Then m_colTitleLabels.Item(m_objMenuFolder).Text = strFolder
        End If

    End Sub

    Private Sub mnuShowAllShapesFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowAllShapesFolder.Click

        SetAllShapesInFolder(m_objMenuFolder, TriState.True)

    End Sub

    Private Sub mnuHideAllShapesFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideAllShapesFolder.Click

        SetAllShapesInFolder(m_objMenuFolder, TriState.False)

    End Sub

    Private Sub mnuDefaultAllShapesFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDefaultAllShapesFolder.Click

        SetAllShapesInFolder(m_objMenuFolder, TriState.UseDefault)

    End Sub

    ''' <summary>
    ''' Writes the same tri-state for every shape listed in the folder, using ShapeEnableKeyEx so
    ''' palette values get their own keys, then rebuilds the view.
    ''' </summary>
    Private Sub SetAllShapesInFolder(ByVal objFolder As Config.ShapeFolder, ByVal eState As TriState)

        For Each eShape As Shapes In objFolder.Shapes
            m_objConfig.WriteBooleanAsTriState(ShapeEnableKeyEx(eShape), eState)
        Next eShape

        FillShapes()
        WrittenToCurrent()

    End Sub

    Private Sub mnuShapeMoveFolderUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShapeMoveFolderUp.Click

        ' Remove, then reinsert one place earlier: with [A, B, C], moving B removes index 1 to
        ' give [A, C] and inserts at 0 to give [B, A, C]. The first folder, or one not stored at
        ' this level, is left alone.
        Dim intIndex As Integer = m_objConfig.ShapeFolders.IndexOf(m_objMenuFolder)
        If intIndex <= 0 Then Exit Sub
        m_objConfig.ShapeFolders.RemoveAt(intIndex)
        m_objConfig.ShapeFolders.Insert(intIndex - 1, m_objMenuFolder)
        FillShapes()
        WrittenToCurrent()

    End Sub

    Private Sub mnuShapeMoveFolderDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShapeMoveFolderDown.Click

        Dim intIndex As Integer = m_objConfig.ShapeFolders.IndexOf(m_objMenuFolder)
        ' Folders not stored at this level, and the last folder, can't move down.
        If intIndex < 0 Or intIndex >= m_objConfig.ShapeFolders.Count - 1 Then Exit Sub
        m_objConfig.ShapeFolders.RemoveAt(intIndex)
        m_objConfig.ShapeFolders.Insert(intIndex + 1, m_objMenuFolder)
        FillShapes()
        WrittenToCurrent()

    End Sub

    Private Sub mnuShowAllShapes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowAllShapes.Click

        SetAllShapes(TriState.True)

    End Sub

    Private Sub mnuHideAllShapes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideAllShapes.Click

        SetAllShapes(TriState.False)

    End Sub

    Private Sub mnuDefaultAllShapes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDefaultAllShapes.Click

        SetAllShapes(TriState.UseDefault)

    End Sub

    ''' <summary>
    ''' Covers the shapes in w.UserShapes, using built-in keys only. Selector is skipped unless
    ''' resetting to default, so this bulk action never switches Selector on or off at this level.
    ''' </summary>
    Private Sub SetAllShapes(ByVal eState As TriState)

        For Each eShape As Shapes In w.UserShapes
            If eShape <> Shapes.Selector Or eState = TriState.UseDefault Then
                m_objConfig.WriteBooleanAsTriState(Config.ShapeEnableKey(eShape), eState)
            End If
        Next eShape

        FillShapes()
        WrittenToCurrent()

    End Sub

    Private Sub mnuResetFolderVisibility_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuResetFolderVisibility.Click

        ' Removes this level's display value for every real folder, so each one falls back to
        ' inherited visibility. The Null folder is skipped, just as FillShapes gives it no check.
        For Each objFolder As Config.ShapeFolder In m_colFolders
            If objFolder.IsNull Then Continue For

            m_objConfig.RemoveValue(Config.FolderDisplayedKey(objFolder))
        Next

        FillShapes()
        WrittenToCurrent()

    End Sub

    Private Sub mnuSetFolderVisibility_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetFolderVisibility.Click

        ' Writes True for every real folder's display key at this level.
        For Each objFolder As Config.ShapeFolder In m_colFolders
            If objFolder.IsNull Then Continue For

            m_objConfig.Write(Config.FolderDisplayedKey(objFolder), True)
        Next

        FillShapes()
        WrittenToCurrent()

    End Sub

    ''' <summary>
    ''' Moves the selected palette shape within this level's list: -2 to the top, -1 up, 1 down, 2
    ''' to the bottom, and any other value does nothing. Shapes not stored at this level are not
    ''' moved.
    ''' </summary>
    Private Sub MovePaletteShape(ByVal intDelta As Integer)

        If m_eSelectedShape < 1024 Then Exit Sub

        ' find the palette shape
        Dim objPaletteShape As Config.PaletteShape = GetPaletteShape(m_eSelectedShape)
        Dim intIndex As Integer = m_objConfig.PaletteShapes.IndexOf(objPaletteShape)
        If intIndex < 0 Then Exit Sub

        ' swap
        Dim intNewIndex As Integer
        Select Case intDelta
            Case -2
                intNewIndex = 0
            Case -1
                intNewIndex = Math.Max(intIndex - 1, 0)
            Case 1
                intNewIndex = Math.Min(intIndex + 1, m_objConfig.PaletteShapes.Count - 1)
            Case 2
                intNewIndex = m_objConfig.PaletteShapes.Count - 1
            Case Else
                Exit Sub
        End Select
        ' The new index is worked out before removal. For bottom with five shapes it is 4, and
        ' inserting at 4 into the four that remain appends the shape.
        m_objConfig.PaletteShapes.RemoveAt(intIndex)
        m_objConfig.PaletteShapes.Insert(intNewIndex, objPaletteShape)
        ' Both applied views cache the palette list. Clearing them makes the 1024-plus-index
        ' mapping follow the new order before the tiles are rebuilt.
        m_objSubsequentApplied.DecachePaletteShapes()
        m_objApplied.DecachePaletteShapes()
        FillShapes()
        ' The new selection value comes from m_objSubsequentApplied's list, whose index can differ
        ' from the shape's index in m_objConfig.
        SelectShape(CType(1024 + m_objSubsequentApplied.PaletteShapes.IndexOf(objPaletteShape), Shapes))
        WrittenToCurrent()

    End Sub

    Private Sub btnPaletteShapeTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaletteShapeTop.Click

        MovePaletteShape(-2)

    End Sub

    Private Sub btnPaletteShapeUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaletteShapeUp.Click

        MovePaletteShape(-1)

    End Sub

    Private Sub btnPaletteShapeDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaletteShapeDown.Click

        MovePaletteShape(1)

    End Sub

    Private Sub btnPaletteShapeBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaletteShapeBottom.Click

        MovePaletteShape(2)

    End Sub


    ''' <summary>
    ''' Removes the selected palette shape from this level and rebuilds the view. It then clears its
    ''' enable value, and any value equal to its action string, from this level and, at
    ''' DocumentBoth, from the document's user settings.
    ''' </summary>
    Private Sub btnDeletePaletteShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeletePaletteShape.Click

        ' get palette shape
        Dim objPaletteShape As Config.PaletteShape = GetPaletteShape(m_eSelectedShape)
        If objPaletteShape Is Nothing Then Exit Sub

        ' remove it
        m_objConfig.PaletteShapes.Remove(objPaletteShape)
        m_objSubsequentApplied.DecachePaletteShapes()
        m_objApplied.DecachePaletteShapes()
        FillShapes()
        ' FillShapes has already cleared the selection, so this hides the detail panel.
        FillShapeDetails()

        ' clean up - value of enable/disable and preferred action
        Dim objAction As New Config.Action(objPaletteShape)
        m_objConfig.RemoveValue(Config.PaletteShapeEnableKey(objPaletteShape))
        m_objConfig.RemoveByValue(objAction.ToString)

        ' and in the user file too
        If m_eLevel = Config.Levels.DocumentBoth AndAlso m_objConfig.Document.UserSettings IsNot Nothing Then
            m_objConfig.Document.UserSettings.RemoveValue(Config.PaletteShapeEnableKey(objPaletteShape))
            m_objConfig.Document.UserSettings.RemoveByValue(objAction.ToString)
        End If

        ' At User level, a message is shown after deletion.
        If m_eLevel = Config.Levels.User Then MsgBox(Strings.Item("Config_DeleteUserLevelShape", False))

        WrittenToCurrent()

    End Sub

    Private Sub btnModifyPaletteShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModifyPaletteShape.Click

        Dim objPaletteShape As Config.PaletteShape = GetPaletteShape(m_eSelectedShape)
        If objPaletteShape Is Nothing Then Exit Sub

        ' The view is refreshed only when the dialog reports a change.
        If frmModifyPaletteShape.Display(objPaletteShape, Form) Then
            FillShapeDetails()
            WrittenToCurrent()
        End If

    End Sub

    ''' <summary>
    ''' Maps a tile value back to a palette shape: 1026 gives index 2. Built-in values give a
    ''' negative index, and any index past the end of the list returns Nothing.
    ''' </summary>
    Private Function GetPaletteShape(ByVal eTool As Shapes) As Config.PaletteShape

        Dim intIndex As Integer = eTool - 1024
        If intIndex >= 0 AndAlso intIndex < m_objSubsequentApplied.PaletteShapes.Count Then Return m_objSubsequentApplied.PaletteShapes.Item(intIndex)

        Return Nothing

    End Function

    Private Sub mnuCleanHiddenShapes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCleanHiddenShapes.Click

        ' Only acts when explicit-only mode is on at this level. It removes keys beginning with
        ' Shape_ whose stored text is False, then rebuilds the view.
        If m_objConfig.ReadBoolean("Shapes_DefaultOff") <> TriState.True Then Exit Sub

        ' Keys are collected first and removed afterwards, so the key collection isn't changed
        ' while it is enumerated.
        Dim colItems As New List(Of String)
        For Each strKey As String In m_objConfig.Values.Keys
            If strKey.StartsWith("Shape_") AndAlso m_objConfig.Values.Item(strKey) = "False" Then colItems.Add(strKey)
        Next

        For Each strKey As String In colItems
            m_objConfig.Values.Remove(strKey)
        Next

        FillShapes()

    End Sub

    Private Sub pnlShapeFolders_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlShapeFolders.MouseWheel

    End Sub

    Private Sub cfgShapes_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

    End Sub


#End Region


    ''' <summary>
    ''' Square tile for one shape. It draws the shape image plus marks for this level's value, the
    ''' effective state and any earlier-level override; a click selects it and a double click cycles
    ''' its value. A palette shape is resolved once, at construction, so tiles must be rebuilt
    ''' whenever the palette list changes.
    ''' </summary>
    Friend Class ctrShape
        Inherits Control

        Public ReadOnly WhichShape As Shapes
        Private ReadOnly Form As cfgShapes
        Private m_bolSelected As Boolean = False
        ''' <summary>
        ''' Whether the shape ends up enabled, taking the current mode into account.
        ''' </summary>
        Public FinalState As Boolean
        ''' <summary>
        ''' Value set by earlier levels; UseDefault when none, or when explicit-only mode is on.
        ''' </summary>
        Public Previous As TriState
        ''' <summary>
        ''' Value stored at the level being edited.
        ''' </summary>
        Public MyLevel As TriState
        Private ReadOnly m_objPaletteShape As Config.PaletteShape
        ''' <summary>
        ''' Enable key, fixed at construction, for the built-in shape or palette shape.
        ''' </summary>
        Private ReadOnly m_strKey As String

        Public Sub New(ByVal eShape As Shapes, ByVal frm As cfgShapes)

            WhichShape = eShape
            ' 56 px square: the 48 px image plus a 4 px border on each side.
            Size = New Size(CONTROLSIZE, CONTROLSIZE)
            Margin = New Padding(2)
            Form = frm
            If WhichShape >= 1024 Then
                m_objPaletteShape = frm.GetPaletteShape(eShape)
                m_strKey = Config.PaletteShapeEnableKey(m_objPaletteShape)
            Else
                m_strKey = Config.ShapeEnableKey(WhichShape)
            End If
            CalculateStates()

        End Sub

        ''' <summary>
        ''' In explicit-only mode the shape is on only when this level stores True, and earlier
        ''' levels are ignored. Otherwise the applied value counts, with an unset value treated as
        ''' on, and the earlier-level value is kept so that OnPaint can dim the tile and draw the
        ''' lock.
        ''' </summary>
        Public Sub CalculateStates()
            If ExplicitOnly Then
                FinalState = (Form.m_objConfig.ReadBoolean(m_strKey) = TriState.True)
                Previous = TriState.UseDefault
            Else
                FinalState = Form.m_objApplied.ReadBoolean(m_strKey, True)
                Previous = Misc.ToTriState(Form.m_objPreviousApplied.ReadBooleanAsNullable(m_strKey))
            End If
            MyLevel = Form.m_objConfig.ReadBoolean(m_strKey)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            If Not m_bolSelected Then
                e.Graphics.Clear(Color.White)
            Else
                e.Graphics.Clear(Color.PeachPuff)
            End If
            ' Background is peach when selected and white otherwise, with a light grey border.
            e.Graphics.DrawRectangle(Pens.LightGray, 0, 0, Width, Height)

            ' paint image
            Dim imgShape As System.Drawing.Image
            If m_objPaletteShape Is Nothing Then
                imgShape = GUIUtilities.ShapeImage(WhichShape, IMAGESIZE)
            Else
                imgShape = m_objPaletteShape.Thumbnail48.GetImage()
            End If

            ' The image is drawn at 40 percent when an earlier level set this shape.
            Dim attr As Imaging.ImageAttributes = If(Previous = TriState.UseDefault, GUIUtilities.DrawImageNormal, GUIUtilities.DrawImage40Percent)
            If imgShape IsNot Nothing Then
                GUIUtilities.DrawImage(e.Graphics, imgShape, New Rectangle(4, 4, IMAGESIZE, IMAGESIZE), attr)
                ' Only images obtained from GUIUtilities.ShapeImage are disposed; the palette
                ' thumbnail is left to its palette shape.
                If m_objPaletteShape Is Nothing Then imgShape.Dispose()
            End If

            ' paint override status
            Dim intShim As Integer = (Width - DRAWMODIFIERSIZE) \ 2
            ' With the tile 56 wide, intShim = (56 - 24) \ 2 = 16. This level's tick or cross is
            ' therefore drawn 24 px square at (16, 16), scaled from the 32 px resource.
            If MyLevel <> TriState.UseDefault Then
                e.Graphics.DrawImage(If(MyLevel = TriState.True, My.Resources.AM.tick_32, My.Resources.AM.cross_32), _
                    New Rectangle(intShim, intShim, DRAWMODIFIERSIZE, DRAWMODIFIERSIZE), 0, 0, MODIFIERSIZE, MODIFIERSIZE, _
                    GraphicsUnit.Pixel, attr)
            Else
                ' With no value of its own, a faint 16 px mark shows the effective state: a tick
                ' at the top right, or a cross at the bottom right.
                If FinalState Then
                    e.Graphics.DrawImage(My.Resources.AM.tick_32, New Rectangle(Width - 16, 0, 16, 16), 0, 0, MODIFIERSIZE, MODIFIERSIZE, _
                            GraphicsUnit.Pixel, GUIUtilities.DrawImage40Percent)
                Else
                    e.Graphics.DrawImage(My.Resources.AM.cross_32, New Rectangle(Width - 16, Height - 16, 16, 16), 0, 0, MODIFIERSIZE, MODIFIERSIZE, _
                            GraphicsUnit.Pixel, GUIUtilities.DrawImage40Percent)
                End If
            End If

            ' A lock in the top-left corner marks a value set at an earlier level.
            If Previous <> TriState.UseDefault Then
                Using imgLock As Bitmap = My.Resources.AM.lock_32
                    e.Graphics.DrawImage(imgLock, New Rectangle(0, 0, MODIFIERSIZE, MODIFIERSIZE))
                End Using
            End If

        End Sub

        Public Property Selected() As Boolean
            Get
                Return m_bolSelected
            End Get
            Set(ByVal value As Boolean)

                ' Repaints only when the value actually changes.
                If value = m_bolSelected Then Exit Property
                m_bolSelected = value
                Invalidate()

            End Set
        End Property

        Private Sub ctrShape_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click

            Form.SelectShape(WhichShape)

        End Sub

        ''' <summary>
        ''' Cycles this level's value and refreshes the page. In explicit-only mode: unset or False
        ''' becomes True, and True becomes unset. Otherwise: unset becomes False, False becomes
        ''' True, and True becomes unset.
        ''' </summary>
        Private Sub ctrShape_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick

            ' reverse current setting
            If ExplicitOnly Then
                Select Case MyLevel
                    Case TriState.UseDefault, TriState.False
                        Form.m_objConfig.Write(m_strKey, True)
                    Case TriState.True
                        Form.m_objConfig.RemoveValue(m_strKey)
                End Select
            Else

                Select Case MyLevel
                    Case TriState.UseDefault
                        Form.m_objConfig.Write(m_strKey, False)
                    Case TriState.False
                        Form.m_objConfig.Write(m_strKey, True)
                    Case TriState.True
                        Form.m_objConfig.RemoveValue(m_strKey)
                End Select
            End If

            Form.WrittenToCurrent()
            CalculateStates()
            Invalidate()
            ' Refreshes the detail panel so the radios follow a change to the selected shape.
            Form.FillShapeDetails()

        End Sub

        ''' <summary>
        ''' Sizes in pixels: the shape image, the tile, the source size of the tick, cross and lock
        ''' resources, and the drawn size of this level's mark.
        ''' </summary>
        Public Const IMAGESIZE As Integer = 48
        Public Const CONTROLSIZE As Integer = IMAGESIZE + 8
        Public Const MODIFIERSIZE As Integer = 32
        Public Const DRAWMODIFIERSIZE As Integer = 24

        Private ReadOnly Property ExplicitOnly() As Boolean
            Get
                ' Read on every call, so a change to explicit-only mode takes effect at the next
                ' CalculateStates.
                Return Form.m_objConfig.ReadBoolean("Shapes_DefaultOff") = TriState.True
            End Get
        End Property

    End Class

End Class
