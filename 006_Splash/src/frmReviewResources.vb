''' <summary>
''' Reviews every .splash and .splat document under a folder tree as a read-only table, and can
''' apply one configuration delta to their user settings. The constructor loads each document into
''' m_colDocuments and builds one list row per document. Each row carries every column group at
''' once. Radio buttons then choose which group is given width, so switching views never rebuilds
''' the rows. Double-click, the edit link, delta application and text export all act on the Document
''' object stored in a row's Tag or in the shared list. When closing, the form offers to write every
''' document back only after a delta was applied to all of them.
''' </summary>
Public Class frmReviewResources
    ''' <summary>
    ''' Documents in scan order. Each row's Tag refers to the same Document object, so a change made
    ''' through a row reaches this list, and this is the list that is saved on close.
    ''' </summary>
    Private m_colDocuments As New List(Of Document)
    ''' <summary>
    ''' Chooses which column group SetColumnWidths widens. It starts at Info and otherwise changes
    ''' only in the radio handler.
    ''' </summary>
    Private m_eSection As Sections = Sections.Info
    ''' <summary>
    ''' Set only when a delta is applied to all documents, and never cleared. It is the only thing
    ''' that makes closing offer to save.
    ''' </summary>
    Private m_bolChanged As Boolean = False
    ''' <summary>
    ''' Never reset, so the missing-activity warning appears at most once for the life of the form,
    ''' however many documents lack their activity.
    ''' </summary>
    Private m_bolActivityWarningGiven As Boolean = False

    ''' <summary>
    ''' Each value matches one radio button and one group of list columns in SetColumnWidths.
    ''' </summary>
    Private Enum Sections
        Location
        Tools
        Protection
        Info
        ScreenAreas
        Content
    End Enum

    ''' <summary>
    ''' The order matters. Scanning fills the list, and activities are loaded before FillDisplay,
    ''' which looks up each document's activity settings and text. The scan starts with no inherited
    ''' age range.
    ''' </summary>
    Public Sub New(ByVal strFolder As String)
        Me.InitializeComponent()
        ScanFolder(strFolder, "")
        Activities.EnsureAllActivitiesLoaded()
        FillDisplay()

    End Sub

    Private Sub frmReviewResources_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Saving happens only when something changed and the user answers Yes. Otherwise the form
        ' closes without writing, and the close is never cancelled.
        If Me.m_bolChanged AndAlso MsgBox("Save changes to all documents?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Me.Cursor = Cursors.WaitCursor

            Dim bufErr As New System.Text.StringBuilder

            For Each doc As Document In Me.m_colDocuments
                Try
                    ' Each document overwrites its own file, with a thumbnail of its first page at
                    ' FILEDOCUMENTTHUMBNAILSIZE and 96 dpi. A failure on one file is caught, so
                    ' the rest are still attempted.
                    Using objCF As New DataWriter(doc.Filename, FileMarkers.Document, -1, doc(0).GenerateThumbnail(Page.FILEDOCUMENTTHUMBNAILSIZE, 96))
                        objCF.Write(doc)
                    End Using
                Catch oEX As Exception
                    ' Failed filenames are collected one per line and reported together in a
                    ' single message after all saves have been tried.
                    bufErr.Append(doc.Filename).Append(vbCrLf)
                End Try
            Next
            Me.Cursor = Cursors.Default

            If bufErr.Length > 0 Then
                MsgBox("Saving one or more files failed: " & vbCrLf & bufErr.ToString())
            End If
        End If
    End Sub

    Private Sub frmReviewResources_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Translation happens before DPI scaling, so any resized translated text is already in
        ' place when controls are scaled.
        Strings.Translate(Me, Nothing)
        GUIUtilities.ScaleDPI(Me)
    End Sub

    ''' <summary>
    ''' Recursive depth-first scan. Files in a folder are added before its subfolders are visited,
    ''' and strAge is the age range inherited from the nearest enclosing "age" folder.
    ''' </summary>
    Private Sub ScanFolder(ByVal strFolder As String, ByVal strAge As String)

        For Each strFile As String In IO.Directory.GetFiles(strFolder)

            ' The extension is lower-cased so that ".SPLASH" or ".Splat" match too.
            Dim strExt As String = IO.Path.GetExtension(strFile).ToLower

            If strExt = ".splash" OrElse strExt = ".splat" Then
                Dim doc As Document = Document.FromFile(strFile, False)
                ' An age range stored in the document always wins. The folder-derived value only
                ' fills a blank one.
                If doc.Info.AgeRange = "" Then
                    doc.Info.AgeRange = strAge
                End If
                Me.m_colDocuments.Add(doc)
            End If
        Next
        For Each strDir As String In IO.Directory.GetDirectories(strFolder)

            Dim strDirent As String = IO.Path.GetFileName(strDir)
            Dim strDirAge As String = strAge

            ' The match ignores case, and Substring(4) drops the four characters "age ". So "Age
            ' 5-7" gives "5-7". A subfolder such as "Age 5-7\Maths" keeps "5-7" because it does
            ' not match and inherits its parent's value.
            If strDirent.ToLower.StartsWith("age ") Then
                strDirAge = strDirent.Substring(4)
            End If
            ScanFolder(strDir, strDirAge)
        Next
    End Sub

    Private Sub FillDisplay()

        ' Cleared first so a repeated call does not duplicate rows.
        lstMain.Items.Clear()

        For Each doc As Document In Me.m_colDocuments

            ' Subitems line up with columns by position. So every branch below must add the same
            ' number of subitems in the same order as the column set used by SetColumnWidths.
            Dim objLI As New ListViewItem(IO.Path.GetFileNameWithoutExtension(doc.Filename))

            objLI.SubItems.Add(IO.Path.GetDirectoryName(doc.Filename))

            objLI.SubItems.Add(IO.File.GetLastWriteTime(doc.Filename).ToShortDateString)
            objLI.SubItems.Add(IO.File.GetCreationTime(doc.Filename).ToShortDateString)

            Dim strToolsSummary As String = ""

            ' Built fresh for each document. It layers system config, then user config 0, then the
            ' document's own settings when present, and is used to compute effective tool and
            ' screen-area visibility.
            Dim cfgFinal As New AppliedConfig
            cfgFinal.AddConfigAtEnd(Config.SystemConfig)
            cfgFinal.AddConfigWithPriority(Config.User(0))

            Dim guidActivityID As Guid = doc.ActivityID
            ' Only the first document with a missing activity triggers the message, and its GUID
            ' is the one shown.
            If guidActivityID <> Guid.Empty AndAlso Not Config.ActivityExists(guidActivityID, True) AndAlso Not Me.m_bolActivityWarningGiven Then

                MsgBox("WARNING: one or more documents cannot be displayed correctly because the activity for it is missing from this machine.  (First missing activity = " & guidActivityID.ToString() & ")")
                Me.m_bolActivityWarningGiven = True
            End If
            ' These five placeholders stand in for the five tools and screen-area subitems added
            ' by the other branch, which keeps later columns aligned.
            If doc.UserSettings Is Nothing Then
                objLI.SubItems.Add("(Default)")
                objLI.SubItems.Add("")
                objLI.SubItems.Add("--")
                objLI.SubItems.Add("(Default)")
                objLI.SubItems.Add("--")
            Else

                ' Highlights the row if any of these four keys is present in the document's
                ' settings, whatever its value.
                If doc.UserSettings.HasValue("Access_Method") OrElse doc.UserSettings.HasValue("Separate_Cursors") OrElse doc.UserSettings.HasValue("Display_Jumps") OrElse doc.UserSettings.HasValue("Shapes_Menu") Then
                    objLI.BackColor = Color.Tomato
                End If
                cfgFinal.AddConfigWithPriority(doc.UserSettings)

                Dim intShapeCount As Integer = 0

                ' Counts every enabled shape but names only the first four. At five or more, the
                ' names are replaced by the count, so seven enabled shapes show "[7]" and three
                ' show their three names separated by "; ".
                For Each shpGlobal As w.Shapes In w.UserShapes
                    If cfgFinal.ShapeEnabled(shpGlobal) Then
                        intShapeCount += 1
                        If intShapeCount < 5 Then
                            strToolsSummary &= Strings.Item("Shape_" & shpGlobal.ToString, False) & "; "
                        End If
                    End If

                Next
                If intShapeCount >= 5 Then
                    strToolsSummary = "[" & intShapeCount.ToString() & "]"
                End If

                ' "[Hidden]" overrides the shape summary when Show_Tools is explicitly false. It
                ' also applies when Show_DefaultOff is explicitly true and Show_Tools is not
                ' explicitly true.
                If doc.UserSettings.ReadBoolean("Show_Tools") = TriState.False OrElse (doc.UserSettings.ReadBoolean("Show_DefaultOff") = TriState.True AndAlso doc.UserSettings.ReadBoolean("Show_Tools") <> TriState.True) Then
                    strToolsSummary = "[Hidden]"

                End If
                objLI.SubItems.Add(strToolsSummary)

                ' The same variable is reused for each summary column, so it is reset before every
                ' column.
                strToolsSummary = ""
                If doc.BothSettings IsNot Nothing Then
                    For Each objShp As Config.PaletteShape In doc.BothSettings.PaletteShapes
                        strToolsSummary &= objShp.Name & "; "
                    Next
                End If
                objLI.SubItems.Add(strToolsSummary)
                ' This column shows Yes only when Shapes_DefaultOff is explicitly true in the
                ' document's own settings.
                AddBooleanColumn(objLI, doc.UserSettings.ReadBoolean("Shapes_DefaultOff") = TriState.True)

                strToolsSummary = ""
                ' This is the default for every unset Show_ key. If the layered config sets
                ' Show_DefaultOff, unset areas count as hidden; otherwise they count as shown.
                Dim bolDefaultOff As Boolean = Not cfgFinal.ReadBoolean("Show_DefaultOff", False)

                If cfgFinal.ReadBoolean("Show_Tools", bolDefaultOff) Then
                    strToolsSummary &= "Tools; "
                End If
                If cfgFinal.ReadBoolean("Show_Toolbar", bolDefaultOff) Then
                    strToolsSummary &= "TB"
                    ' Toolbar parts are checked only when the toolbar itself shows. For example,
                    ' user and button parts give "TB+User+Btns; ".
                    If cfgFinal.ReadBoolean("Show_ToolbarUser", bolDefaultOff) Then
                        strToolsSummary &= "+User"
                    End If
                    If cfgFinal.ReadBoolean("Show_ToolbarSnap", bolDefaultOff) Then
                        strToolsSummary &= "+Snap"
                    End If
                    If cfgFinal.ReadBoolean("Show_ToolbarVerbs", bolDefaultOff) Then
                        strToolsSummary &= "+Btns"
                    End If
                    strToolsSummary &= "; "
                End If
                ' The page list is reported only for unprotected documents or those with more than
                ' one page.
                If doc.ProtectionMode = Document.ProtectionModes.None OrElse doc.Count > 1 Then
                    If cfgFinal.ReadBoolean("Show_PageList", bolDefaultOff) Then
                        strToolsSummary &= "Pages; "
                    End If
                End If
                If cfgFinal.ReadBoolean("Show_InfoMeasurement", bolDefaultOff) Then
                    strToolsSummary &= "Info line; "
                End If
                If cfgFinal.ReadBoolean("Show_Prompts", bolDefaultOff) Then
                    strToolsSummary &= "Prompts; "
                End If
                If cfgFinal.ReadBoolean(Config.ShowPaletteKey(Parameters.LineColour), bolDefaultOff) Then
                    strToolsSummary &= "LineClr; "
                End If
                If cfgFinal.ReadBoolean(Config.ShowPaletteKey(Parameters.LinePattern), bolDefaultOff) Then
                    strToolsSummary &= "LineStyle; "
                End If
                If cfgFinal.ReadBoolean(Config.ShowPaletteKey(Parameters.FirstStyle), bolDefaultOff) Then
                    strToolsSummary &= "FillClr; "
                End If
                If cfgFinal.ReadBoolean(Config.ShowPaletteKey(Parameters.FillPattern), bolDefaultOff) Then
                    strToolsSummary &= "FillPtrn; "
                End If
                If cfgFinal.ReadBoolean(Config.ShowPaletteKey(Parameters.MarkerType), bolDefaultOff) Then
                    strToolsSummary &= "Markers; "
                End If
                If cfgFinal.ReadBoolean(Config.ShowPaletteKey(Parameters.FontSize), bolDefaultOff) Then
                    strToolsSummary &= "Font; "
                End If
                If cfgFinal.ReadBoolean(Config.ShowPaletteKey(Parameters.Number), bolDefaultOff) Then
                    strToolsSummary &= "Number; "
                End If
                ' A summary over 60 characters collapses to "[Various]" so the column stays
                ' readable.
                If strToolsSummary.Length > 60 Then
                    strToolsSummary = "[Various]"

                End If
                objLI.SubItems.Add(strToolsSummary)
                ' Screen-only uses the document's own Show_DefaultOff, not the layered value.
                AddBooleanColumn(objLI, doc.UserSettings.ReadBoolean("Show_DefaultOff") = TriState.True)

            End If
            ' Everything from here is added for every document, whichever branch ran above.
            objLI.SubItems.Add(doc.Count.ToString)
            objLI.SubItems.Add(doc(0).SizeName)
            If doc.BothSettings Is Nothing OrElse Not doc.BothSettings.HasValue("Default_Zoom") Then
                objLI.SubItems.Add("")

            Else

                Dim assZoom As Single = doc.BothSettings.ReadSingle("Default_Zoom")

                ' -100 and -200 are the markers this code shows as "Fit" and "Fit width". Other
                ' values are percentages: 150 becomes 1.5, and the "0%" format shows it as "150%".
                If assZoom = -100 Then
                    objLI.SubItems.Add("Fit")
                Else
                    If assZoom = -200 Then
                        objLI.SubItems.Add("Fit width")

                    Else
                        objLI.SubItems.Add((assZoom / 100).ToString("0%"))
                    End If
                End If
            End If
            objLI.SubItems.Add(doc.SnapMode.ToString)
            If doc.ActivityID.Equals(Guid.Empty) Then
                objLI.SubItems.Add("")
            Else
                ' The activity text is looked up through the settings document returned for the
                ' ID, using that document's ActivityID.
                Dim activitySettings As Document = Activities.GetActivitySettings(doc.ActivityID)
                objLI.SubItems.Add(Activities.GetActivityText(activitySettings.ActivityID, True, False))
            End If

            ' The four protection columns are protected, has password, typed answers on page one,
            ' and full protection.
            AddBooleanColumn(objLI, doc.ProtectionMode <> Document.ProtectionModes.None)
            AddBooleanColumn(objLI, doc.Password <> "")
            AddBooleanColumn(objLI, doc(0).TypedAnswers)
            AddBooleanColumn(objLI, doc.ProtectionMode = Document.ProtectionModes.Full)
            objLI.SubItems.Add(doc.Info.AgeRange)
            objLI.SubItems.Add(doc.Info.Topic)
            objLI.SubItems.Add(doc.Info.SubjectName)
            strToolsSummary = ""
            If doc.RequiresKeyboard Then
                strToolsSummary &= "Needs kbd "
            End If
            If doc.RequiresMouse Then
                strToolsSummary &= "Needs mouse "
            End If
            ' A document with value 4 set in UserFlag is labelled "Incomplete" and its row text is
            ' greyed.
            If (doc.Info.UserFlag And 4) > 0 Then
                strToolsSummary &= "Incomplete "
                objLI.ForeColor = Color.Gray
            End If

            objLI.SubItems.Add(strToolsSummary)

            ' The Tag is what the double-click, edit and delta handlers read back to reach the
            ' document.
            objLI.Tag = doc
            lstMain.Items.Add(objLI)

        Next

    End Sub

    ''' <summary>
    ''' Always adds exactly one subitem, so column positions stay aligned. True gives a green "Yes"
    ''' cell, and false gives an empty light gray cell.
    ''' </summary>
    Private Sub AddBooleanColumn(ByVal objLine As ListViewItem, ByVal bol As Boolean)

        Dim objSubItem As ListViewItem.ListViewSubItem = objLine.SubItems.Add("")
        If bol Then
            objSubItem.BackColor = Color.Green
            objSubItem.Text = "Yes"
        Else
            objSubItem.BackColor = Color.LightGray
        End If

    End Sub

    Private Sub SetColumnWidths()

        ' 24 pixels are kept back from the list width. For example, a width of 1024 leaves 1000,
        ' so the Location view gives name 300, path 500 and each date 100.
        Dim intWidth As Integer = Me.lstMain.Width - 24

        ' A very small or collapsed list leaves widths unchanged rather than computing tiny or
        ' negative ones.
        If intWidth < 10 Then
            Exit Sub
        End If
        ' The name column is always visible. Every other column is given width only for its own
        ' section and is set to zero otherwise, which hides it.
        Me.colName.Width = CInt(intWidth * If(Me.m_eSection = Sections.Location, 0.3, 0.4))
        Me.lstMain.SuspendLayout()
        Me.colPath.Width = CInt(If(Me.m_eSection = Sections.Location, intWidth * 0.5, 0))
        Me.colModDate.Width = CInt(If(Me.m_eSection = Sections.Location, intWidth * 0.1, 0))
        Me.colCreateDate.Width = CInt(If(Me.m_eSection = Sections.Location, intWidth * 0.1, 0))
        Me.colTools.Width = CInt(If(Me.m_eSection = Sections.Tools, intWidth * 0.3, 0))
        Me.colCustomTools.Width = CInt(If(Me.m_eSection = Sections.Tools, intWidth * 0.2, 0))
        Me.colToolsOnly.Width = CInt(If(Me.m_eSection = Sections.Tools, intWidth * 0.1, 0))
        Me.colScreen.Width = CInt(If(Me.m_eSection = Sections.ScreenAreas, intWidth * 0.5, 0))
        Me.colScreenOnly.Width = CInt(If(Me.m_eSection = Sections.ScreenAreas, intWidth * 0.1, 0))
        Me.colPages.Width = CInt(If(Me.m_eSection = Sections.Content, intWidth * 0.1, 0))
        Me.colPageSize.Width = CInt(If(Me.m_eSection = Sections.Content, intWidth * 0.15, 0))
        Me.colZoom.Width = CInt(If(Me.m_eSection = Sections.Content, intWidth * 0.1, 0))
        Me.colGrid.Width = CInt(If(Me.m_eSection = Sections.Content, intWidth * 0.15, 0))
        Me.colActivity.Width = CInt(If(Me.m_eSection = Sections.Content, intWidth * 0.2, 0))
        Me.colProtected.Width = CInt(If(Me.m_eSection = Sections.Protection, intWidth * 0.1, 0))
        Me.colPassword.Width = CInt(If(Me.m_eSection = Sections.Protection, intWidth * 0.1, 0))
        Me.colTyped.Width = CInt(If(Me.m_eSection = Sections.Protection, intWidth * 0.1, 0))
        Me.colRestricted.Width = CInt(If(Me.m_eSection = Sections.Protection, intWidth * 0.2, 0))
        Me.colAge.Width = CInt(If(Me.m_eSection = Sections.Info, intWidth * 0.1, 0))
        Me.colKeywords.Width = CInt(If(Me.m_eSection = Sections.Info, intWidth * 0.2, 0))
        Me.colSubject.Width = CInt(If(Me.m_eSection = Sections.Info, intWidth * 0.15, 0))
        Me.colFlags.Width = CInt(If(Me.m_eSection = Sections.Info, intWidth * 0.15, 0))
        Me.lstMain.ResumeLayout()

    End Sub

    ''' <summary>
    ''' One handler serves all six radio buttons. It tests their Checked states in turn and falls
    ''' back to Info when none of the first five is checked, then re-lays out the columns.
    ''' </summary>
    Private Sub rdoPath_Clicked(sender As Object, e As EventArgs) Handles rdoTools.Click, rdoProtection.Click, rdoPath.Click, rdoInfo.Click, rdoScreen.Click, rdoContent.Click

        If Me.rdoPath.Checked Then
            Me.m_eSection = Sections.Location
        Else
            If Me.rdoProtection.Checked Then
                Me.m_eSection = Sections.Protection
            Else
                If Me.rdoTools.Checked Then
                    Me.m_eSection = Sections.Tools
                Else
                    If Me.rdoScreen.Checked Then
                        Me.m_eSection = Sections.ScreenAreas
                    Else
                        If Me.rdoContent.Checked Then
                            Me.m_eSection = Sections.Content
                        Else
                            Me.m_eSection = Sections.Info

                        End If
                    End If
                End If
            End If
        End If
        Me.SetColumnWidths()

    End Sub

    Private Sub lstMain_DoubleClick(sender As Object, e As EventArgs) Handles lstMain.DoubleClick


        ' Nothing happens without a selection, since only the first selected row is used.
        If Me.lstMain.SelectedIndices.Count = 0 Then
            Exit Sub
        End If

        ' The Tag is an Object assigned straight to Document, which relies on late-bound
        ' conversion.
        Dim doc As Document = Me.lstMain.SelectedItems(0).Tag
        ' The thumbnail of page one is generated on demand. If there is still none, a message
        ' replaces the preview.
        doc(0).EnsureThumbnail(Page.FILEDOCUMENTTHUMBNAILSIZE)
        If doc(0).Thumbnail Is Nothing Then
            MsgBox("No preview of page 1 of this document available")
            Exit Sub
        End If
        frmPreview.Display(doc)

    End Sub

    Private Sub lstMain_Resize(sender As Object, e As EventArgs) Handles lstMain.Resize
        Me.SetColumnWidths()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub lnkEdit_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkEdit.LinkClicked

        If Me.lstMain.SelectedIndices.Count = 0 Then
            Exit Sub
        End If
        Dim doc As Document = Me.lstMain.SelectedItems(0).Tag
        ' The row is coloured red to mark it as sent for editing, whether or not the document was
        ' already open.
        Me.lstMain.Items(Me.lstMain.SelectedIndices(0)).ForeColor = Color.Red
        ' Each entry of AM is compared by filename. On a match, SelectDocument is called for that
        ' index and the handler returns. With no match, the file is loaded through
        ' LoadDocumentFromExternal.
        For intDoc As Integer = 0 To AM.DocumentsCount - 1

            If AM(intDoc).Filename = doc.Filename Then

                AM.SelectDocument(intDoc)
                Exit Sub

            End If
        Next
        AM.LoadDocumentFromExternal(doc.Filename)

    End Sub

    Private Sub btnApplyDelta_Click(sender As Object, e As EventArgs) Handles btnApplyDelta.Click

        If Me.dlgOpen.ShowDialog = DialogResult.OK Then

            ' Only the entry under the key "X" in the loaded deltas is applied below.
            Dim odctDeltas As Dictionary(Of String, Config) = Config.Delta.LoadDeltas(dlgOpen.FileName)
            Dim lstTargets As New List(Of Config)

            'Apply to *ALL* listed files
            If Me.chkConfigAll.Checked Then

                ' Every scanned document's UserSettings is targeted and marked changed, and the
                ' form flag is set so closing offers to save them.
                For Each doc As Document In Me.m_colDocuments
                    lstTargets.Add(doc.UserSettings)
                    doc.Changed = True
                Next
                Me.m_bolChanged = True

            Else

                If Me.lstMain.SelectedItems.Count = 0 Then
                    MsgBox("No line selected")

                    Exit Sub
                End If
                ' Routes through the edit link first so the selected file is selected or loaded.
                ' The targets are then the UserSettings of the matching AM entries, not of the
                ' scanned document. The handler ignores its event argument, so Nothing is passed.
                Me.lnkEdit_LinkClicked(sender, Nothing)
                Dim doc As Document = Me.lstMain.SelectedItems(0).Tag
                For intDoc As Integer = 0 To AM.DocumentsCount - 1

                    If AM(intDoc).Filename = doc.Filename Then
                        lstTargets.Add(AM(intDoc).UserSettings)
                        doc.Changed = True
                    End If
                Next

            End If
            ' One call applies the delta to all collected targets together.
            Config.Delta.ApplySingleDelta(odctDeltas("X"), lstTargets)

        End If

    End Sub

    Private Sub lnkExportText_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkExportText.LinkClicked

        If Me.dlgSave.ShowDialog = DialogResult.OK Then

            ' The chosen file is created or overwritten.
            Using txtOutput As New IO.StreamWriter(dlgSave.FileName)

                ' For each document, this writes its name without extension, then every qualifying
                ' label from all pages in page and shape order, then a blank line.
                For Each doc As Document In Me.m_colDocuments

                    txtOutput.WriteLine(IO.Path.GetFileNameWithoutExtension(doc.Filename))
                    For intPage As Integer = 0 To doc.Count - 1

                        Dim objPage As Page = doc(intPage)

                        For Each shp As w In objPage.Shapes
                            WriteShape(shp, txtOutput)
                        Next
                    Next
                    txtOutput.WriteLine()

                Next
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Recursive. A shape's label is written when shp(True) holds and the text has more than three
    ''' characters, then its contents are visited, so nested labels follow their container's own
    ''' label.
    ''' </summary>
    Private Sub WriteShape(ByVal shp As w, ByVal output As IO.StreamWriter)

        If shp(True) AndAlso shp.LabelText IsNot Nothing AndAlso shp.LabelText.Length > 3 Then
            output.WriteLine(shp.LabelText)
        End If
        If TypeOf shp Is IShapeContainer Then

            For Each shpContained As w In DirectCast(shp, IShapeContainer).Contents
                WriteShape(shpContained, output)
            Next
        End If

    End Sub

End Class
