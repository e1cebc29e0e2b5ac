' Implements the editing side of the start menu form: a recursive scan of shortcut folders that
' fills a software list, side buttons that delete, reorder, edit, add and restore items on the
' current page, a breadcrumb of visited pages, the placing and start-document choosing modes, a
' floating navigate/remove button, and the File and Options menus. Most handlers share the same
' state. m_objPage is the page shown, and m_intSelected (-1 for none) indexes both m_objPage.Items
' and pnlStartButtons.Controls. m_colHistory is the path of pages from the root, and m_bolChanged
' marks unsaved edits. Handlers that change a page's items either keep the control collection in
' step themselves or call DisplayPage to rebuild it, then call EnableLeftButtons and PlaceNavigate
' to refresh what the user can do. The side buttons stay disabled while m_bolAutoPage is set,
' until the manual link clears it.
Option Explicit On
Option Strict On
Imports System.IO

Partial Public Class frmMenu
    Inherits FloatingHint.ContainerForm
    Implements ILinearAnimated, IAnimationNotifyComplete

#Region " Windows Form Designer generated code "

#End Region

#Region "Software Explorer"

    ''' <summary>
    ''' Fills lstSoftware from m_colSoftware once DoSoftwareSearch has collected it, then sorts the
    ''' list and removes the wait label and wait cursor. Each list item keeps its ExternalSoftware
    ''' in Tag, which btnSoftwareAdd_Click reads back.
    ''' </summary>
    Private Sub SoftwareSearchComplete(ByVal bolSuccess As Boolean)
        For Each objSoftware In m_colSoftware
            Dim objItem = lstSoftware.Items.Add(objSoftware.Name)
            objItem.Tag = objSoftware
            If objSoftware.Image IsNot Nothing Then
                ' An image is added only for entries that have one, so the new image's index is
                ' Count - 1; entries without an image leave ImageIndex unset.
                imlSoftware.Images.Add(objSoftware.Image)
                objItem.ImageIndex = imlSoftware.Images.Count - 1
            End If
        Next
        lstSoftware.Sort()
        lblSoftwareWait.Visible = False
        lstSoftware.UseWaitCursor = False
        ' Stamps m_tmSoftware with the current time, as the add and selection handlers also do on
        ' each interaction with the list.
        m_tmSoftware = Now
    End Sub
    ''' <summary>
    ''' Recursively walks strFolder, adding to m_colSoftware each shortcut whose resolved target has
    ''' an .exe extension. Shortcuts whose file name contains uninstall or readme, in any letter
    ''' case, are skipped, so Uninstall Foo.lnk is left out even if it points at an .exe. Nothing
    ''' here clears m_colSoftware, so results accumulate across calls.
    ''' </summary>
    Private Sub DoSoftwareSearch(ByVal strFolder As String)
        Dim arrFiles = Directory.GetFiles(strFolder, "*.lnk")
        For intFile = 0 To arrFiles.Length - 1
            Dim strLink = arrFiles(intFile)
            Dim strTarget = LinkFile.ResolveShortcut(strLink)
            Dim strLowerName = Path.GetFileNameWithoutExtension(strLink).ToLower
            If Path.GetExtension(strTarget).ToLower = ".exe" AndAlso strLowerName.Contains("uninstall") = False AndAlso strLowerName.Contains("readme") = False Then
                m_colSoftware.Add(New ExternalSoftware(strLink))
            End If
        Next

        ' Subfolders are searched depth-first, after the current folder's own shortcuts.
        For Each strSubFolder In Directory.GetDirectories(strFolder)
            DoSoftwareSearch(strSubFolder)
        Next
    End Sub
    ''' <summary>
    ''' Also handles double-click on the list. Adds the first selected program as a StartUserFile on
    ''' the current page and redisplays the page so the new button appears; with nothing selected it
    ''' does nothing.
    ''' </summary>
    Private Sub btnSoftwareAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSoftwareAdd.Click, lstSoftware.DoubleClick
        If lstSoftware.SelectedIndices.Count = 0 Then Exit Sub
        Dim objItem = DirectCast(lstSoftware.Items(lstSoftware.SelectedIndices(0)).Tag, ExternalSoftware)

        Dim btn As New StartUserFile(objItem.LinkFile, m_objPage, Nothing)
        m_objPage.Items.Add(btn)
        m_bolChanged = True
        DisplayPage(m_objPage)
        m_tmSoftware = Now
    End Sub
    Private Sub lstSoftware_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSoftware.SelectedIndexChanged
        ' Add is usable only while something is selected.
        btnSoftwareAdd.Enabled = lstSoftware.SelectedIndices.Count > 0
        m_tmSoftware = Now
    End Sub
#End Region

#Region " Initialisation "

#End Region

#Region " Edit button panel "

#Region " Animate edit button panel "
#Region " Variables "
    ''' <summary>
    ''' Also gives the navigate panel its default width of 96 pixels.
    ''' </summary>
    Private Const EDITOPENGAP As Integer = 96
#End Region

    Private Sub InitialiseEditInserts()
        ' The edit panel sits 100 pixels below the top panel, and pnlTop_ResizeEditButtons keeps that gap
        ' when the top panel changes size.
        pnlEditButtons.Top = pnlTop.Height + 100
        ' Raised so it draws above the other controls.
        pnlEditButtons.BringToFront()
    End Sub

    Private Sub pnlTop_ResizeEditButtons(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlTop.Resize
        ' The null test guards against a Resize arriving before pnlEditButtons exists.
        If pnlEditButtons IsNot Nothing Then pnlEditButtons.Top = pnlTop.Height + 100
    End Sub

    Private Sub pnlDoubleClick_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlDoubleClick.Resize, lblEditExplain.Resize
        ' Centres the explanation label horizontally at the top; for a 400 pixel panel and a 120
        ' pixel label, x = 200 - 60 = 140. It also runs when the label itself resizes, so a text
        ' change re-centres it.
        lblEditExplain.Location = New Point((pnlDoubleClick.Width \ 2) - (lblEditExplain.Width \ 2), 0)
    End Sub

#Region " Paint "
    Private Sub pnlEditButtons_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlEditButtons.Paint
        ' Starting at x = -1 pushes the left edge outside the panel, so only the top, right and
        ' bottom borders show; height - 1 keeps the bottom line visible.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(-1, 0, pnlEditButtons.Width, pnlEditButtons.Height - 1))
    End Sub

    Private Sub lblDoubleClick_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblEditExplain.Paint
        ' Likewise y = -1 hides the top edge of the label's border.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(0, -1, lblEditExplain.Width - 1, lblEditExplain.Height))
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Recomputes which side buttons are usable from the selection, the automatic-page flag and the
    ''' current mode. The user-selection page still allows deleting and editing, but not moving,
    ''' adding pages or restoring.
    ''' </summary>
    Private Sub EnableLeftButtons()
        pnlEditButtons.Enabled = Not IsChoosingStartDocument
        btnDelete.Enabled = m_intSelected >= 0 AndAlso m_bolAutoPage = False
        btnMoveUp.Enabled = m_intSelected >= 1 AndAlso m_bolAutoPage = False AndAlso Not IsUserSelection
        ' Move down needs a selection that is not the last item: with 5 items, indices 0 to 3
        ' qualify.
        btnMoveDown.Enabled = m_intSelected >= 0 And m_intSelected <= m_objPage.Items.Count - 2 AndAlso m_bolAutoPage = False AndAlso Not IsUserSelection
        btnAddPage.Enabled = m_bolAutoPage = False AndAlso Not IsUserSelection
        ' AndAlso keeps Items(m_intSelected) from being read when nothing is selected; only pages,
        ' activities and items on a paper background have an appearance dialog.
        btnEdit.Enabled = m_intSelected >= 0 AndAlso m_bolAutoPage = False AndAlso
            (TypeOf m_objPage.Items(m_intSelected) Is StartPage OrElse
            TypeOf m_objPage.Items(m_intSelected) Is StartActivity OrElse
            TypeOf m_objPage.Items(m_intSelected) Is StartItemUsingPaperBackground)
        pnlEditButtons.Enabled = Not NoEditPanel
        btnUndelete.Enabled = m_colDeleted.Count > 0 AndAlso m_bolAutoPage = False AndAlso Not IsUserSelection
    End Sub

    ''' <summary>
    ''' Moves the highlight from the old selection to intIndex (-1 clears it) and stores the new
    ''' index before refreshing, so EnableLeftButtons, UpdateUserPanel, UpdateChooseStart and
    ''' PlaceNavigate all see the new selection.
    ''' </summary>
    Private Sub SelectButton(ByVal intIndex As Integer)
        If m_intSelected >= 0 Then Me(m_intSelected).Selected = False
        If intIndex >= 0 Then Me(intIndex).Selected = True
        m_intSelected = intIndex
        EnableLeftButtons()
        If IsUserSelection Then UpdateUserPanel()
        If IsChoosingStartDocument Then UpdateChooseStart()
        PlaceNavigate()
    End Sub

#Region " Left buttons "
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Works only while the edit panel is open and an item is selected.
        If m_bolEditOpen = False OrElse m_intSelected < 0 Then Exit Sub
        Dim objItem = m_objPage.Items(m_intSelected)
        Dim strFile = Misc.AM.StartItemPath(objItem, Nothing)

        If TypeOf objItem Is StartPage Then
            ' Automatic pages are populated first so the item count below reflects their real
            ' contents.
            If TypeOf objItem Is StartItem.IAutomatic Then DirectCast(objItem, StartItem.IAutomatic).EnsurePopulated()
            ' Confirmation is asked only for a non-empty manual page, and its wording depends on
            ' whether the page's folder on disk still holds files. Any answer but Yes abandons the
            ' delete.
            If DirectCast(objItem, StartPage).Items.Count > 0 AndAlso DirectCast(objItem, StartPage).Auto = False Then
                If Directory.Exists(strFile) AndAlso Misc.DirectoryHasFiles(strFile) Then
                    If MsgBox(Strings.Item("Intro_Confirm_Delete_PageWithFiles", False), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
                Else
                    If MsgBox(Strings.Item("Intro_Confirm_Delete_Page", False), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
                End If
            End If

            ' The page's folder is removed with all its contents; any failure is ignored and the
            ' item is still taken off the page.
            Try
                If Directory.Exists(strFile) Then Directory.Delete(strFile, True)
            Catch
            End Try
        Else
            ' Other items remove their file, again ignoring failures.
            Try
                If File.Exists(strFile) Then File.Delete(strFile)
            Catch
            End Try
        End If

        ' Control and item are removed at the same index so the two collections stay aligned.
        pnlStartButtons.Controls.RemoveAt(m_intSelected)
        m_colDeleted.Add(objItem)
        ' The undo list is capped: when an eleventh item is added, the two oldest are dropped,
        ' leaving 9.
        If m_colDeleted.Count > 10 Then m_colDeleted.RemoveRange(0, 2)
        m_objPage.Items.RemoveAt(m_intSelected)
        m_intSelected = -1
        EnableLeftButtons()
        m_bolChanged = True
        PlaceNavigate()
    End Sub

    ''' <summary>
    ''' Swaps the selected item with the one above, both as a control in pnlStartButtons and as an
    ''' entry in m_objPage.Items, so the two orders stay identical.
    ''' </summary>
    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        If m_bolEditOpen = False OrElse m_intSelected < 1 Then Exit Sub
        pnlStartButtons.Controls.SetChildIndex(pnlStartButtons.Controls.Item(m_intSelected), m_intSelected - 1)
        Dim objItem = m_objPage.Items(m_intSelected)
        m_objPage.Items.RemoveAt(m_intSelected)
        m_objPage.Items.Insert(m_intSelected - 1, objItem)

        ' The two buttons that changed position get the shortcut key for their new index.
        DirectCast(pnlStartButtons.Controls(m_intSelected - 1), StartButton).StartChar = GetKeyForIndex(m_intSelected - 1)
        DirectCast(pnlStartButtons.Controls(m_intSelected), StartButton).StartChar = GetKeyForIndex(m_intSelected)

        ' The selection follows the moved item.
        m_intSelected -= 1
        EnableLeftButtons()
        m_bolChanged = True
        PlaceNavigate()
    End Sub
    ''' <summary>
    ''' Maps a button position to its keyboard shortcut when the user configuration enables
    ''' shortcuts: 0 to 8 give '1' to '9', 9 gives 'A', 10 gives 'B', and so on. Returns Nothing
    ''' when shortcuts are off.
    ''' </summary>
    Private Shared Function GetKeyForIndex(ByVal intIndex As Integer) As Char
        If Misc.AM.CurrentConfig.Keyboard_User = False Then
            GetKeyForIndex = Nothing
        ElseIf intIndex <= 8 Then
            GetKeyForIndex = ChrW(AscW("1"c) + intIndex)
        Else
            GetKeyForIndex = ChrW(AscW("A"c) + intIndex - 9)
        End If
    End Function
    ''' <summary>
    ''' Mirror of btnMoveUp_Click; the guard uses the control count so the last item cannot move
    ''' further down.
    ''' </summary>
    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        If m_bolEditOpen = False OrElse m_intSelected < 0 OrElse m_intSelected >= pnlStartButtons.Controls.Count - 1 Then Exit Sub
        pnlStartButtons.Controls.SetChildIndex(pnlStartButtons.Controls.Item(m_intSelected), m_intSelected + 1)
        Dim objItem = m_objPage.Items(m_intSelected)
        m_objPage.Items.RemoveAt(m_intSelected)
        m_objPage.Items.Insert(m_intSelected + 1, objItem)

        DirectCast(pnlStartButtons.Controls(m_intSelected + 1), StartButton).StartChar = GetKeyForIndex(m_intSelected + 1)
        DirectCast(pnlStartButtons.Controls(m_intSelected), StartButton).StartChar = GetKeyForIndex(m_intSelected)

        m_intSelected += 1
        EnableLeftButtons()
        m_bolChanged = True
        PlaceNavigate()
    End Sub
#End Region

    ''' <summary>
    ''' Converts the automatic page to a manual one. Every page in m_colHistory has Auto cleared and
    ''' the pnlAuto notice is hidden. The top section's add controls are then re-evaluated, since
    ''' their enabled state depends on m_bolAutoPage.
    ''' </summary>
    Private Sub lnkManual_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkManual.LinkClicked
        ' Has no effect on a page that is already manual.
        If m_objPage.Auto = False Then Exit Sub
        For Each objPage In m_colHistory
            objPage.Auto = False
        Next
        pnlAuto.Visible = False
        m_bolChanged = True
        m_bolAutoPage = False
        EnableLeftButtons()
        Select Case m_eTopSection
            Case TopSections.Activities
                btnAddActivity.Enabled = lstActivities.SelectedItems.Count > 0
            Case TopSections.Resources
                ' Called directly with a null event argument only to recompute the resource and
                ' file add controls.
                tvResources_AfterSelect(Me, Nothing)
            Case TopSections.Files
                tvResources_AfterSelect(Me, Nothing)
        End Select
    End Sub

#Region " Left buttons "
    ''' <summary>
    ''' Creates a custom folder under the current page and adds it only if the appearance dialog
    ''' returns OK; otherwise the object is discarded.
    ''' </summary>
    Private Sub btnAddPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPage.Click
        Dim objNew As New StartCustomFolder(m_objPage)
        If frmStartPageAppearance.Display(objNew, True) = Windows.Forms.DialogResult.OK Then
            m_objPage.Items.Add(objNew)
            Me.DisplayPage(m_objPage)
            m_bolChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the appearance dialog for the selected item's type, tested in this order, and
    ''' redisplays the page after OK. Any other type is logged; EnableLeftButtons disables the
    ''' button for such items.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If m_intSelected < 0 Then Exit Sub
        If TypeOf m_objPage.Items(m_intSelected) Is StartPage Then
            If frmStartPageAppearance.Display(DirectCast(m_objPage.Items(m_intSelected), StartPage), False) = Windows.Forms.DialogResult.OK Then
                DisplayPage(m_objPage)
                m_bolChanged = True
            End If
        ElseIf TypeOf m_objPage.Items(m_intSelected) Is StartActivity Then
            If frmStartActivityAppearance.Display(DirectCast(m_objPage.Items(m_intSelected), StartActivity)) = Windows.Forms.DialogResult.OK Then
                DisplayPage(m_objPage)
                m_bolChanged = True
            End If
        ElseIf TypeOf m_objPage.Items(m_intSelected) Is StartItemUsingPaperBackground Then
            If frmStartFileAppearance.Display(DirectCast(m_objPage.Items(m_intSelected), StartItemUsingPaperBackground)) = Windows.Forms.DialogResult.OK Then
                DisplayPage(m_objPage)
                m_bolChanged = True
            End If
        Else : Misc.LogSubError("Unexpected button type in frmMenu.btnEdit_Click", False, False)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the breadcrumb in pnlLocation from m_colHistory. The label at index 1 names the
    ''' root. Each further history entry uses a pair of controls, a '&gt;' separator then a
    ''' clickable label, so the label for history entry h sits at index 2h + 1.
    ''' </summary>
    Private Sub RebuildLocation()
        pnlLocation.SuspendLayout()
        Try
            Dim objLabel = DirectCast(pnlLocation.Controls(1), Label)
            ' The root label's text depends on the mode and user, not on the root page's own text.
            If IsUserSelection Then
                objLabel.Text = Strings.Item("Intro_Location_UserSelection", False)
            ElseIf Misc.AM.User = Users.Teacher Then
                objLabel.Text = Strings.Item("User_Teacher", False)
            Else
                objLabel.Text = Strings.Item("Intro_Location_Root", False).Replace("%0", Misc.AM.CurrentUserDisplayname)
            End If
            Dim intControl As Integer = 2
            For intHistory = 1 To m_colHistory.Count - 1
                ' Pairs are created only when the history is longer than before; existing ones are
                ' reused and relabelled.
                If intControl >= pnlLocation.Controls.Count Then
                    Dim objNew As New Label
                    objNew.Text = ">"
                    objNew.Margin = New Padding(2)
                    objNew.TextAlign = ContentAlignment.MiddleLeft
                    objNew.Anchor = AnchorStyles.Left
                    objNew.AutoSize = True
                    pnlLocation.Controls.Add(objNew)

                    objLabel = New Label
                    objLabel.Margin = New Padding(2)
                    objLabel.TextAlign = ContentAlignment.MiddleLeft
                    objLabel.Anchor = AnchorStyles.Left
                    objLabel.AutoSize = True
                    objLabel.BackColor = lblLocationRoot.BackColor
                    objLabel.Cursor = Cursors.Hand
                    ' New labels share the root label's click handler, which works out the history
                    ' entry from the label's position.
                    AddHandler objLabel.Click, AddressOf lblLocationRoot_Click
                    pnlLocation.Controls.Add(objLabel)
                Else
                    objLabel = DirectCast(pnlLocation.Controls(intControl + 1), Label)
                End If
                objLabel.Text = m_colHistory(intHistory).Text
                intControl += 2
            Next
            ' Surplus pairs from a longer earlier history are removed; going back to 2 entries
            ' keeps 4 controls, indices 0 to 3.
            Do While pnlLocation.Controls.Count > intControl
                pnlLocation.Controls.RemoveAt(intControl)
            Loop
        Finally
            pnlLocation.ResumeLayout()
        End Try
    End Sub
    ''' <summary>
    ''' Turns the clicked label's index into a history position by integer division: the root label
    ''' at 1 gives 0, and the label at 5 gives 2. History after that entry is discarded and the
    ''' chosen page is displayed; clicking the last entry does nothing.
    ''' </summary>
    Private Sub lblLocationRoot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLocationRoot.Click
        Dim intIndex = pnlLocation.Controls.IndexOf(DirectCast(sender, Control))
        ' Logs and ignores a sender that is not in the panel.
        If intIndex < 0 Then
            Misc.LogSubError("Intro page location label index not found", False, False)
            Exit Sub
        End If
        intIndex \= 2
        If intIndex < m_colHistory.Count - 1 Then
            m_colHistory.RemoveRange(intIndex + 1, m_colHistory.Count - intIndex - 1)
            DisplayPage(m_colHistory(intIndex))
        End If
    End Sub

    ''' <summary>
    ''' Restores the most recently deleted item by appending it to the end of the current page, not
    ''' at its old position. Only the item is put back; this handler writes nothing to disk.
    ''' </summary>
    Private Sub btnUndelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndelete.Click
        If m_colDeleted.Count = 0 Then Exit Sub
        Dim objItem = m_colDeleted(m_colDeleted.Count - 1)
        m_colDeleted.RemoveAt(m_colDeleted.Count - 1)
        m_objPage.Items.Add(objItem)
        m_bolChanged = True
        DisplayPage(m_objPage)
    End Sub
#End Region

    ''' <summary>
    ''' The 2 pixel pen is drawn from (1,1) across the full panel width, so the right edge falls
    ''' outside the panel while the left, top and bottom show.
    ''' </summary>
    Private Sub pnlPlacingOrChooseStart_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlPlacing.Paint
        Dim pnlSender = DirectCast(sender, TableLayoutPanel)
        Using objPen = New Pen(Color.Black, 2)
            e.Graphics.DrawRectangle(objPen, 1, 1, pnlSender.Width, pnlSender.Height - 2)
        End Using
    End Sub
    ''' <summary>
    ''' Finishes placing m_objPlacing by adding it to the current page. As in lnkManual_LinkClicked,
    ''' every page in the history is made manual. The field is cleared before the page is
    ''' redisplayed and the user is asked whether to return.
    ''' </summary>
    Private Sub btnPlacingOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlacingOK.Click
        If m_objPlacing Is Nothing Then
            pnlPlacing.Visible = False
            Misc.LogSubError("m_objPlacing not defined", False, False)
            Exit Sub
        End If
        m_objPage.Items.Add(m_objPlacing)
        For Each objPage In m_colHistory
            objPage.Auto = False
        Next
        m_bolAutoPage = False
        m_bolChanged = True
        pnlPlacing.Visible = False
        m_objPlacing = Nothing
        DisplayPage(m_colHistory(m_colHistory.Count - 1))
        PlacingOptionalReturn()
    End Sub
    ''' <summary>
    ''' Drops the item being placed, but still offers the return prompt before hiding the panel.
    ''' </summary>
    Private Sub btnPlacingCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlacingCancel.Click
        m_objPlacing = Nothing
        PlacingOptionalReturn()
        pnlPlacing.Visible = False
    End Sub
    ''' <summary>
    ''' If the user agrees, saves changes, switches to the teacher user and restores the teacher
    ''' root and the history kept in m_colPlacingHistory. The undo list is cleared so deleted items
    ''' from the other pages cannot be restored here. AnimateTop runs whatever the answer.
    ''' </summary>
    Private Sub PlacingOptionalReturn()
        If MsgBox(Strings.Item("Intro_Placing_Done", False), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            SaveChanges()
            Misc.AM.User = Users.Teacher
            m_objRootPage = m_objTeacherRoot
            m_colHistory = m_colPlacingHistory
            m_colDeleted.Clear()
            DisplayPage(m_colHistory(m_colHistory.Count - 1))
        End If
        AnimateTop()
    End Sub

#Region " Navigate "
    ''' <summary>
    ''' Whether the pointer is over the navigate panel; chooses the hover image.
    ''' </summary>
    Private m_bolNavigateHover As Boolean
    ''' <summary>
    ''' True when the panel offers removing a completed worksheet, False when it offers navigating
    ''' into the item.
    ''' </summary>
    Private m_bolNavigateIsRemove As Boolean
    Private m_objNavigateSmallFont As Font
    ''' <summary>
    ''' Builds the floating panel once, hidden, as a child of the form rather than of
    ''' pnlStartButtons, which is why PlaceNavigate offsets it by that panel's position.
    ''' </summary>
    Private Sub CreateNavigate()
        pnlNavigate = New DBPanel(False, False)
        Me.Controls.Add(pnlNavigate)
        pnlNavigate.Visible = False
        pnlNavigate.Size = New Size(EDITOPENGAP, 48)
        pnlNavigate.BackColor = Color.White
        pnlNavigate.Font = New Font(Me.Font.FontFamily, 12, FontStyle.Regular)
        m_objNavigateSmallFont = New Font(Me.Font.FontFamily, 8.5F, FontStyle.Regular)
        AddHandler pnlNavigate.Paint, AddressOf pnlNavigate_Paint
        AddHandler pnlNavigate.MouseEnter, AddressOf pnlNavigate_MouseEnter
        AddHandler pnlNavigate.MouseLeave, AddressOf pnlNavigate_MouseLeave
        AddHandler pnlNavigate.Click, AddressOf pnlNavigate_Click
    End Sub
    ''' <summary>
    ''' Shows the panel under the selected button only while editing. Pages and users offer
    ''' navigation, resources with a shadow file offer removal, and any other item hides the panel.
    ''' </summary>
    Private Sub PlaceNavigate()
        If m_intSelected < 0 OrElse m_bolEditOpen = False Then
            pnlNavigate.Visible = False
        Else
            Dim objButton = Me(m_intSelected)
            Dim objItem = objButton.Item
            If TypeOf objItem Is StartPage Then
                m_bolNavigateIsRemove = False
            ElseIf TypeOf objItem Is StartUser Then
                m_bolNavigateIsRemove = False
            ElseIf TypeOf objItem Is StartResource AndAlso DirectCast(objItem, StartResource).HasShadowFile Then
                m_bolNavigateIsRemove = True
            Else
                pnlNavigate.Visible = False
                Exit Sub
            End If

            ' Buttons narrower than 100 pixels get a scaled panel, half the button's width wide
            ' and a quarter of it high, so an 80 pixel button gives 40 by 20. Wider buttons use
            ' the fixed 96 by 48.
            If objButton.Width < 100 Then
                pnlNavigate.Width = CInt(objButton.Width / 2)
                pnlNavigate.Height = CInt(objButton.Width / 4)
            Else
                pnlNavigate.Size = New Size(EDITOPENGAP, 48)
            End If

            ' Centres the panel horizontally on the button and overlaps its lower 40 pixels. For a
            ' button at left 10, 200 wide, with a 96 pixel panel, x = 10 + 100 - 48 = 62 plus
            ' pnlStartButtons.Left.
            pnlNavigate.Location = New Point(
                CInt(objButton.Left + (objButton.Width / 2) - (pnlNavigate.Width / 2)) + pnlStartButtons.Left,
                objButton.Bottom - 40 + pnlStartButtons.Top)
            pnlNavigate.Visible = True
            ' Keeps the panel above the buttons.
            pnlNavigate.BringToFront()
        End If
    End Sub
    Private Sub pnlNavigate_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If m_bolNavigateIsRemove = False Then
            e.Graphics.DrawImage(If(m_bolNavigateHover, My.Resources.AM.NavigateHover, My.Resources.AM.Navigate), Point.Empty)
            ' Navigate text fills the left three quarters of the panel; the removal text below
            ' starts a quarter in and uses the smaller font.
            Dim rcText = New Rectangle(2, 2, CInt(pnlNavigate.Width * 0.75), pnlNavigate.Height - 2)
            e.Graphics.DrawString(Strings.Item("Intro_Edit_Navigate", False), pnlNavigate.Font, Brushes.Black, rcText, GUIUtilities.StringFormatCentreCentre)
        Else
            e.Graphics.DrawImage(If(m_bolNavigateHover, My.Resources.AM.DeleteUserWorksheetHover, My.Resources.AM.DeleteUserWorksheet), Point.Empty)
            Dim rcText = New Rectangle(CInt(pnlNavigate.Width * 0.25), 2, CInt(pnlNavigate.Width * 0.75), pnlNavigate.Height - 2)
            e.Graphics.DrawString(Strings.Item("Intro_Edit_RemoveCompletedWorksheet", False), m_objNavigateSmallFont, Brushes.Black, rcText, GUIUtilities.StringFormatCentreCentre)
        End If
    End Sub
    ''' <summary>
    ''' Hover changes repaint the panel to swap between the normal and hover images.
    ''' </summary>
    Private Sub pnlNavigate_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_bolNavigateHover = True
        pnlNavigate.Invalidate()
    End Sub
    Private Sub pnlNavigate_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_bolNavigateHover = False
        pnlNavigate.Invalidate()
    End Sub
    ''' <summary>
    ''' Logs and hides the panel if it is clicked without an open editor and a selection.
    ''' </summary>
    Private Sub pnlNavigate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_intSelected < 0 Or m_bolEditOpen = False Then
            Misc.LogSubError("pnlNavigate_Click when it should not be displayed", False, False)
            pnlNavigate.Visible = False
            Exit Sub
        End If

        If m_bolNavigateIsRemove = False Then
            ' Sets the ignore time, then routes through StartButton_DoubleClick as if the selected
            ' button had been double-clicked.
            Splash.StartButton.IgnoreFastClickFrom = Now
            StartButton_DoubleClick(Me(m_intSelected), EventArgs.Empty)
        Else
            ' Deletes the current user's shadow worksheet for the resource, tells its index that
            ' the shadow file changed, repaints the button and re-runs PlaceNavigate so the panel
            ' reflects the new state. Any error is shown and logged.
            Try
                Dim objResource = DirectCast(Me(m_intSelected).Item, StartResource)
                Dim strShadow = Misc.AM.CurrentUserShadowWorksheetFile(objResource.Index.ID)
                If File.Exists(strShadow) Then File.Delete(strShadow)
                objResource.Index.OnShadowFileChanged()
                Me(m_intSelected).Refresh()
                PlaceNavigate()
            Catch ex As Exception
                MsgBox(ex.Message)
                Misc.LogSubError(ex, False, False, False)
            End Try
        End If
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Opens the start configuration dialog and calls Misc.Jabberwocky only on OK.
    ''' </summary>
    Private Sub btnConfigureStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigureStart.Click
        Using frm As New frmConfigureStart
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Misc.Jabberwocky()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Abandons choosing a start document: the start type reverts to ChooseUser and is saved before
    ''' the mode flag is cleared and the top panel changed.
    ''' </summary>
    Private Sub btnChooseStartCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseStartCancel.Click
        Config.SystemConfig.Write("Start_Type", Config.StartTypes.ChooseUser)
        Misc.AM.SaveSystemConfig()
        MsgBox(Strings.Item("Start_Document_Cancelled", False))
        IsChoosingStartDocument = False
        ChangeTopPanel()
    End Sub
    ''' <summary>
    ''' Stores the selected item as the start document. The ID written depends on the type: the
    ''' activity ID, the resource ID, or the user file's path. Any other type is logged and nothing
    ''' is saved.
    ''' </summary>
    Private Sub btnChooseStartConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseStartConfirm.Click
        If m_intSelected < 0 Then Exit Sub
        Dim objItem = DirectCast(pnlStartButtons.Controls(m_intSelected), StartButton).Item
        Dim strID As String
        If TypeOf objItem Is StartActivity Then
            strID = DirectCast(objItem, StartActivity).ActivityID.ToString
        ElseIf TypeOf objItem Is StartResource Then
            strID = DirectCast(objItem, StartResource).ID.ToString
        ElseIf TypeOf objItem Is StartUserFile Then
            strID = DirectCast(objItem, StartUserFile).File
        Else
            Misc.LogSubError("btnChooseStartConfirm_Click: selection understood - " & objItem.GetType.ToString, False, False)
            Exit Sub
        End If
        IsChoosingStartDocument = False
        Config.SystemConfig.Write("Start_Document", strID)
        Misc.AM.SaveSystemConfig()
        MsgBox(Strings.Item("Start_Document_Selected", False))
        ChangeTopPanel()
    End Sub
    ''' <summary>
    ''' Describes the selected item in choosing mode. The teacher item gets a message saying it
    ''' cannot be the start, activities and worksheets get their name inserted at %0, and user files
    ''' show their file name without extension.
    ''' </summary>
    Private Sub UpdateChooseStart()
        If m_intSelected < 0 Then
            lblStartDescribe.Text = ""
        Else
            Dim objItem = (DirectCast(pnlStartButtons.Controls(m_intSelected), StartButton)).Item
            If TypeOf objItem Is StartTeacher Then
                lblStartDescribe.Text = Strings.Item("Start_Not_Teacher", False)
            ElseIf TypeOf objItem Is StartActivity Then
                lblStartDescribe.Text = Strings.Item("Start_SelectedActivity", False).Replace("%0", objItem.Text)
            ElseIf TypeOf objItem Is StartResource Then
                lblStartDescribe.Text = Strings.Item("Start_SelectedWorksheet", False).Replace("%0", objItem.Text)
            ElseIf TypeOf objItem Is StartUserFile Then
                lblStartDescribe.Text = Strings.Item("Start_SelectedWorksheet", False).Replace("%0", Path.GetFileNameWithoutExtension(DirectCast(objItem, StartUserFile).File))
            Else
                lblStartDescribe.Text = ""
            End If
        End If
        ' Confirm is enabled whenever a description is shown, except for the teacher, whose
        ' description explains why it cannot be chosen. An empty description means nothing
        ' is selected or the type cannot be chosen.
        btnChooseStartConfirm.Enabled = lblStartDescribe.Text <> "" AndAlso
            Not (m_intSelected >= 0 AndAlso TypeOf DirectCast(pnlStartButtons.Controls(m_intSelected), StartButton).Item Is StartTeacher)
        ' Re-evaluated because choosing mode affects whether the edit panel is enabled.
        EnableLeftButtons()
    End Sub


    ''' <summary>
    ''' Recent files are offered only when the first user configuration has any. Sequence is offered
    ''' only to the teacher, on a page holding at least one user file or resource.
    ''' </summary>
    Private Sub mnuFile_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile.DropDownOpened
        mnuRecent.Enabled = Config.User(0).RecentFiles.Count > 0
        mnuSequence.Enabled = Misc.AM.User = Users.Teacher AndAlso
            (From X In m_objPage.Items Where TypeOf X Is StartUserFile OrElse TypeOf X Is StartResource).Any
    End Sub
    ''' <summary>
    ''' Rebuilds the menu on each opening in reverse order, so the last entry of RecentFiles appears
    ''' first.
    ''' </summary>
    Private Sub mnuRecent_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecent.DropDownOpening
        mnuRecent.DropDownItems.Clear()
        With Config.User(0).RecentFiles
            For L = .Count - 1 To 0 Step -1
                AddHandler mnuRecent.DropDownItems.Add(Path.GetFileName(.Item(L))).Click, AddressOf mnuRecent_Click
            Next
        End With
    End Sub
    Private Sub mnuRecent_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intIndex = mnuRecent.DropDownItems.IndexOf(DirectCast(sender, System.Windows.Forms.ToolStripItem))
        If intIndex < 0 Then
            Misc.LogSubError("mnuRecent_Click: menu item not found in recent menu", False, False)
            Exit Sub
        End If
        ' Converts the menu position back to a list position because the menu is reversed: with 5
        ' recent files, the top item (0) opens entry 4.
        intIndex = Config.User(0).RecentFiles.Count - 1 - intIndex
        Dim strFile = Config.User(0).RecentFiles.Item(intIndex)
        ' A missing file gets its own message naming the path; other failures show the exception
        ' message.
        Try
            Misc.AM.OpenFile(strFile, False)
            Misc.AM.ShowMainScreen(Misc.AM.CurrentDocument, False)
        Catch ex As FileNotFoundException
            MsgBox(Strings.Item("Recent_Not_Found", False).Replace("%0", strFile))
        Catch ex As Exception
            MsgBox(Strings.Item("Recent_Failed", False).Replace("%0", ex.Message))
        End Try

    End Sub
    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        Dim strFile = FileDialog.ShowOpen(FileDialog.Context.Document, Document.LoadFilter, "")
        ' An empty path from the dialog means nothing was chosen.
        If strFile = "" Then Exit Sub
        Misc.AM.OpenFile(strFile, True)
        Misc.AM.ShowMainScreen(Misc.AM.CurrentDocument, False)
    End Sub

    Private Sub muQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles muQuit.Click
        Misc.AM.CloseApplication()
    End Sub

    ''' <summary>
    ''' User configuration is offered only to the teacher and not on the user-selection page. The
    ''' edit-mode tick mirrors m_bolEditOpen and is disabled when there is no edit panel.
    ''' </summary>
    Private Sub mnuOptions_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions.DropDownOpening
        mnuConfigUser.Enabled = Misc.AM.User = Users.Teacher AndAlso Not TypeOf m_objPage Is StartUserSelection
        mnuEditMode.Checked = m_bolEditOpen
        mnuEditMode.Enabled = Not NoEditPanel
    End Sub

    Private Sub mnuConfigUser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConfigUser.Click
        ' Edits the user-level configuration held in Config.User(0); only an OK result redraws the
        ' page.
        If frmEditConfig.EditConfig(Config.Levels.User, Nothing, Config.User(0), True, frmEditConfig.Sections.None) = Windows.Forms.DialogResult.OK Then
            ' Config has been changed
            DisplayPage(m_objPage)
        End If
    End Sub

End Class
