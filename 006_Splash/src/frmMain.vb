''' <summary>
''' The editor: a document's current page in an EditableView, with a toolbar of the tools (kinds of
''' shape) and verbs (undo, delete, pages, zoom, save...). Each document keeps its own undo and
''' redo lists of transactions. AMApplication shows it through Display; the tool and the palettes'
''' actions arrive through PerformAction.
''' </summary>
Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' The commands of the editor's buttons and keys. The value is stored in settings (actions), so
    ''' values must not change. Equation verbs (1300-1399) match the equation fragment types they
    ''' insert; UserMin to UserMax are reserved for the user's own verbs.
    ''' </summary>
    Public Enum Verbs
        None = 0
        Choose = 1
        Complete = 2
        Cancel = 3
        Increment = 4
        Decrement = 5
        Info = 6
        Type = 7
        Delete = 10
        Undo = 11
        Redo = 12
        SelectAll = 13
        SelectNone = 14
        NewDocument = 20
        Open = 21
        Save = 22
        SaveAs = 23
        ExportPDF = 26
        PageNext = 40
        PagePrevious = 41
        PageInsertAfter = 42
        PageDelete = 44
        EditPaper = 46
        ZoomIn = 50
        ZoomOut = 51
        Zoom100 = 52
        ZoomPage = 53
        NextDocument = 60
        PreviousDocument = 61
        AddColumn = 80
        AddRow = 81
        RemoveColumn = 82
        RemoveRow = 83
        CountUpOne = 84
        CountDownOne = 85
        SelectJumpTarget1 = 100
        UserMin = 200
        UserMax = 299
        EquationRoot = 1300
        EquationBracket = 1301
        EquationSquareBracket = 1302
        EquationCurlyBracket = 1303
        EquationModulus = 1304
        EquationDivide = 1310
        EquationIntegral = 1315
        EquationSum = 1316
        EquationProduct = 1317
        EquationOverline = 1320
        EquationMatrix = 1330
    End Enum

    Friend WithEvents pnlView As EditableView
    Private WithEvents tbTools As ToolStrip
    ''' <summary>
    ''' The style palettes beside the drawing; the pads are below it.
    ''' </summary>
    Private ReadOnly pnlPalettes As New FlowLayoutPanel With {.Dock = DockStyle.Right, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
    Private ReadOnly m_colPalettes As New List(Of ButtonPalette)
    ''' <summary>
    ''' The palette last switched to (Action_Palette), on which Action_Palette_Button acts.
    ''' </summary>
    Private m_palCurrent As ButtonPalette
    Private m_objDocument As Document
    Private ReadOnly m_colUndo As New Dictionary(Of Document, Stack(Of Transaction))
    Private ReadOnly m_colRedo As New Dictionary(Of Document, Stack(Of Transaction))
    ''' <summary>
    ''' The documents shown in sequence (DisplaySequence), if any.
    ''' </summary>
    Private m_objSequenceStart As StartPage

    ''' <summary>
    ''' The tools on the toolbar: the kinds of shape which have a class.
    ''' </summary>
    Private Shared ReadOnly g_aTools() As Shape.Shapes = Shape.UserShapes.Where(Function(X) X <> Shape.Shapes.TransformMoveVH AndAlso X <> Shape.Shapes.TransformLinearScale AndAlso X <> Shape.Shapes.Acrylic AndAlso X <> Shape.Shapes.Chalk).ToArray

    Public Sub New()
        Text = "Splash"
        KeyPreview = False
        Size = New Size(1000, 750)
        pnlView = New EditableView With {.Dock = DockStyle.Fill}
        tbTools = New ToolStrip With {.Dock = DockStyle.Top, .ImageScalingSize = New Size(32, 32), .AutoSize = False, .LayoutStyle = ToolStripLayoutStyle.Flow}
        For Each eTool As Shape.Shapes In g_aTools
            Dim btn As New ToolStripButton(Strings.Item("Shape_" & eTool.ToString, False)) With {.Tag = eTool, .Image = GUIUtilities.ShapeImage(eTool, 32), .DisplayStyle = ToolStripItemDisplayStyle.Image, .ToolTipText = eTool.ToString, .AutoSize = False}
            AddHandler btn.Click, AddressOf ToolButton_Click
            tbTools.Items.Add(btn)
        Next
        tbTools.Items.Add(New ToolStripSeparator)
        ' The snap modes which have images
        For Each eSnap As Shape.SnapModes In {Shape.SnapModes.Off, Shape.SnapModes.Grid, Shape.SnapModes.Shape, Shape.SnapModes.Angle}
            Dim objAction As New Config.Action(Parameters.Action_Snap, CInt(eSnap))
            Dim btn As New ToolStripButton(objAction.DescriptionWithoutAccelerator) With {.Tag = objAction, .Image = objAction.CreateSampleImage, .DisplayStyle = ToolStripItemDisplayStyle.Image, .ToolTipText = eSnap.ToString, .AutoSize = False}
            AddHandler btn.Click, AddressOf SnapButton_Click
            tbTools.Items.Add(btn)
        Next
        tbTools.Items.Add(New ToolStripSeparator With {.Name = "sepSnap"})
        ' Any verb may be listed for the toolbar (TBShow_ settings)
        For Each eVerb As Verbs In [Enum].GetValues(GetType(Verbs))
            Dim btn As New ToolStripButton(Strings.Item("Verb_" & eVerb.ToString, False)) With {.Tag = eVerb, .Image = GUIUtilities.VariableSizeImage("Verb", "_" & eVerb.ToString, 32), .DisplayStyle = ToolStripItemDisplayStyle.Image, .ToolTipText = eVerb.ToString, .AutoSize = False}
            AddHandler btn.Click, AddressOf VerbButton_Click
            tbTools.Items.Add(btn)
        Next
        ' The pads dock below the view, before it fills the rest (a control added later docks first)
        Controls.Add(pnlView)
        ' A palette for each purpose; the Tools and Verbs palettes are the toolbar's two groups.
        For Each objPurpose As Palette.Purpose In Palette.Purpose.PossiblePurposes
            Dim objPalette As New Palette(objPurpose.Value.ToString, objPurpose)
            If Not objPurpose.IsParameter AndAlso Not objPurpose.IsPopupPad Then Continue For
            Dim pal As New ButtonPalette(objPalette, Me)
            m_colPalettes.Add(pal)
            If objPurpose.IsPopupPad Then pal.Dock = DockStyle.Bottom : Controls.Add(pal) Else pnlPalettes.Controls.Add(pal)
        Next
        Controls.Add(tbTools)
        Controls.Add(ssPrompts)
        Controls.Add(pnlPalettes)
        AddHandler Engine.SettingsChanged, AddressOf ShowEnabledTools
        AddHandler Engine.SettingsChanged, AddressOf ShowPrompts
        AddHandler Engine.HoverChanged, AddressOf Engine_HoverChanged
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler Engine.SettingsChanged, AddressOf ShowEnabledTools
        RemoveHandler Engine.SettingsChanged, AddressOf ShowPrompts
        RemoveHandler Engine.HoverChanged, AddressOf Engine_HoverChanged
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Follows the settings applied to the user and the shown worksheet: the toolbar offers the
    ''' tools switched on (while Show_Tools and the Tools palette are on), the snap modes (while
    ''' Show_Toolbar and Show_ToolbarSnap are on) and the verbs listed for it (while Show_Toolbar,
    ''' Show_ToolbarVerbs and the Verbs palette are on), at the buttons' size; the palettes
    ''' switched on are shown.
    ''' </summary>
    Private Sub ShowEnabledTools()
        Dim objApplied As AppliedConfig = pnlView.Settings
        Dim intSize As Integer = objApplied.ReadInteger(Config.Toolbar_ButtonSize, Config.Toolbar_ButtonSize_Default)
        Dim intToolSize As Integer = If(objApplied.ReadBoolean(Config.Smaller_Tools), intSize * 3 \ 4, intSize)
        Dim bolTools As Boolean = objApplied.ReadBoolean(Config.Show_Tools, True) AndAlso objApplied.ShowPalette(Palette.List(CInt(Palette.Purpose.Specials.Tools).ToString))
        Dim bolToolbar As Boolean = objApplied.ReadBoolean(Config.Show_Toolbar, True)
        Dim bolSnap As Boolean = bolToolbar AndAlso objApplied.ReadBoolean(Config.Show_ToolbarSnap, True)
        Dim bolVerbs As Boolean = bolToolbar AndAlso objApplied.ReadBoolean(Config.Show_ToolbarVerbs, True) AndAlso objApplied.ShowPalette(Palette.List(CInt(Palette.Purpose.Specials.Verbs).ToString))
        ' With Toolbar_OnlyExplicit the verbs are those of the document's own list only
        Dim objOwnList As Config = If(objApplied.ReadBoolean(Config.Toolbar_OnlyExplicit), Misc.AM.CurrentDocument?.UserSettings, Nothing)
        tbTools.Visible = bolTools OrElse bolSnap OrElse bolVerbs
        tbTools.ImageScalingSize = New Size(intToolSize * 4 \ 5, intToolSize * 4 \ 5)
        tbTools.Items("sepSnap").Available = bolSnap
        For Each btn As ToolStripItem In tbTools.Items
            If TypeOf btn.Tag Is Shape.Shapes Then
                Dim eTool As Shape.Shapes = CType(btn.Tag, Shape.Shapes)
                btn.Available = bolTools AndAlso objApplied.ShapeEnabled(eTool) AndAlso (eTool <> Shape.Shapes.TransformCopy OrElse objApplied.ReadBoolean(Config.Show_TransformCopy, True))
                btn.Size = New Size(intToolSize, intToolSize)
            ElseIf TypeOf btn.Tag Is Verbs Then
                Dim strKey As String = Config.ToolbarIncludeKey(CType(btn.Tag, Verbs))
                btn.Available = bolVerbs AndAlso If(objOwnList Is Nothing, objApplied.ReadBoolean(strKey), objOwnList.ReadBooleanEx(strKey))
                btn.Size = New Size(intSize, intSize)
            ElseIf TypeOf btn.Tag Is Config.Action Then
                btn.Available = bolSnap
                btn.Size = New Size(intSize, intSize)
            End If
        Next
        For Each pal As ButtonPalette In m_colPalettes
            pal.Visible = objApplied.ShowPalette(pal.Palette)
            ' Three buttons across beside the drawing; the pads one row high
            pal.Size = New Size(3 * intSize, If(pal.Palette.PalettePurpose.IsPopupPad, 1, (pal.Controls.Count + 2) \ 3) * intSize)
        Next
        pnlPalettes.Width = If(m_colPalettes.Any(Function(X) X.Parent Is pnlPalettes AndAlso objApplied.ShowPalette(X.Palette)), 3 * intSize + SystemInformation.VerticalScrollBarWidth, 0)
    End Sub

    ''' <summary>
    ''' The settings applied to the user and the shown worksheet, which the view reads on
    ''' Engine.SettingsChanged (before the editor's own handlers) and holds for the editor as Settings.
    ''' </summary>
    Friend Function AppliedSettings() As AppliedConfig
        Dim objApplied As AppliedConfig = Misc.AM.GenerateAppliedConfig(Misc.AM.User, Misc.AM.CurrentDocument)
        objApplied.AddConfigAtEnd(Config.SystemConfig)
        Return objApplied
    End Function

    ''' <summary>
    ''' The toolbar's buttons wrap onto further rows (its Flow layout, which Mono never overflows);
    ''' the bar, which does not size itself, is as high as its rows.
    ''' </summary>
    Private Sub tbTools_LayoutCompleted(ByVal sender As Object, ByVal e As EventArgs) Handles tbTools.LayoutCompleted
        tbTools.Height = tbTools.Items.Cast(Of ToolStripItem).Where(Function(X) X.Available).Select(Function(X) X.Bounds.Bottom + X.Margin.Bottom).DefaultIfEmpty(0).Max + tbTools.Padding.Bottom
    End Sub

#Region " Showing documents "
    ''' <summary>
    ''' The document being edited.
    ''' </summary>
    Public ReadOnly Property Document As Document
        Get
            Return m_objDocument
        End Get
    End Property

    ''' <summary>
    ''' Shows the application's current document at its current page.
    ''' </summary>
    Public Sub Display()
        m_objSequenceStart = Nothing
        DisplayDocument(Misc.AM.CurrentDocument, Misc.AM.CurrentPageIndex)
        Show()
        Activate()
    End Sub

    ''' <summary>
    ''' Shows the first of a sequence of documents (the others follow with NextDocument).
    ''' </summary>
    Public Sub DisplaySequence(ByVal objStartPage As StartPage)
        Display()
        m_objSequenceStart = objStartPage
    End Sub

    Public Sub DisplayDocument(ByVal objDocument As Document, Optional ByVal intPage As Integer = 0)
        pnlView.ConcludeOngoing(True)
        ' The caret (one for the program) stays with no shape of a page no longer shown.
        Shape.CaretDestroy()
        m_objDocument = objDocument
        If objDocument Is Nothing Then
            pnlView.CurrentPage = Nothing
            Return
        End If
        If Not m_colUndo.ContainsKey(objDocument) Then
            m_colUndo.Add(objDocument, New Stack(Of Transaction))
            m_colRedo.Add(objDocument, New Stack(Of Transaction))
        End If
        intPage = Math.Max(0, Math.Min(intPage, objDocument.Count - 1))
        objDocument.CurrentPage = intPage
        pnlView.SnapMode = objDocument.SnapMode
        ShowSnapMode()
        pnlView.CurrentPage = objDocument(intPage)
        UpdateTitle()
    End Sub

    Private Sub UpdateTitle()
        If m_objDocument Is Nothing Then Return
        Text = m_objDocument.DisplayName & " - " & Strings.Item("Page", False) & " " & (m_objDocument.CurrentPage + 1).ToString & "/" & m_objDocument.Count.ToString
    End Sub

    ''' <summary>
    ''' Opens a file in the editor (after the current document, if it may be discarded).
    ''' </summary>
    Public Sub RequestLoadDocument(ByVal strFile As String)
        If Not CheckDiscardCurrent(True) Then Return
        Try
            Misc.AM.SelectDocument(Document.FromFile(strFile, True))
            DisplayDocument(Misc.AM.CurrentDocument, Misc.AM.CurrentDocument.CurrentPage)
        Catch ex As Exception
            Misc.LogSubError(ex, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Whether the current document may be put away: unchanged, saved (a learner's own copy, or as
    ''' Save_Discard says), dropped (Save_Discard), or the user agrees to lose the changes (bolAsk;
    ''' without it a changed document may not be discarded).
    ''' </summary>
    Public Function CheckDiscardCurrent(ByVal bolAsk As Boolean) As Boolean
        pnlView.ConcludeOngoing(True)
        If m_objDocument Is Nothing OrElse Not m_objDocument.Changed OrElse m_objDocument.IsEmpty Then Return True
        If ShadowWorksheetFile() IsNot Nothing Then Return Save(False)
        Select Case CType(pnlView.Settings.ReadInteger(Config.Save_Discard), Config.DiscardOptions)
            Case Config.DiscardOptions.Save : Return Save(False)
            Case Config.DiscardOptions.Discard : Return True
        End Select
        If Not bolAsk Then Return False
        Select Case MessageBox.Show(Me, Strings.Item("Document_SaveChanges", False), Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Yes : Return Save(False)
            Case DialogResult.No : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' The user is leaving the editor (for the menu): whatever is being made is finished.
    ''' </summary>
    Public Sub LeavingScreen()
        pnlView.ConcludeOngoing(True)
        Shape.CaretDestroy()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            If Not CheckDiscardCurrent(True) Then Return
            If Misc.AM IsNot Nothing Then Misc.AM.ShowMenu() Else Hide()
        End If
    End Sub
#End Region

#Region " Undo "
    ''' <summary>
    ''' Stores a finished change for undo (the redo list is then cleared).
    ''' </summary>
    Public Sub StoreNewTransaction(ByVal objTransaction As Transaction, Optional ByVal bolAutoRefresh As Boolean = False)
        If objTransaction Is Nothing OrElse objTransaction.Empty OrElse m_objDocument Is Nothing Then Return
        m_colUndo(m_objDocument).Push(objTransaction)
        m_colRedo(m_objDocument).Clear()
        If Not objTransaction.DocumentNotChanged Then m_objDocument.Changed = True
        If bolAutoRefresh Then pnlView.Invalidate()
        UpdateTitle()
    End Sub

    Public ReadOnly Property CanUndo As Boolean
        Get
            Return m_objDocument IsNot Nothing AndAlso m_colUndo(m_objDocument).Count > 0
        End Get
    End Property

    Public Function Undo() As Boolean
        pnlView.ConcludeOngoing(True)
        If Not CanUndo Then Return False
        Dim objTransaction As Transaction = m_colUndo(m_objDocument).Pop
        m_objDocument.ApplyUndo(objTransaction, False)
        m_colRedo(m_objDocument).Push(objTransaction)
        pnlView.Invalidate()
        Return True
    End Function

    Public Function Redo() As Boolean
        pnlView.ConcludeOngoing(True)
        If m_objDocument Is Nothing OrElse m_colRedo(m_objDocument).Count = 0 Then Return False
        Dim objTransaction As Transaction = m_colRedo(m_objDocument).Pop
        m_objDocument.ApplyUndo(objTransaction, True)
        m_colUndo(m_objDocument).Push(objTransaction)
        pnlView.Invalidate()
        Return True
    End Function

    Private Sub pnlView_NewTransaction(ByVal objTransaction As Transaction) Handles pnlView.NewTransaction
        StoreNewTransaction(objTransaction, True)
    End Sub
#End Region

#Region " Actions and verbs "
    ''' <summary>
    ''' An action from a palette, key or button: choose a tool, perform a verb, type a character,
    ''' or set a style of the selected shapes.
    ''' </summary>
    Public Sub PerformAction(ByVal objAction As Config.Action, Optional ByVal eSource As EditableView.ClickPosition.Sources = EditableView.ClickPosition.Sources.Irrelevant)
        Select Case objAction.Change
            Case Parameters.Tool
                pnlView.ConcludeOngoing(True)
                pnlView.Tool = CType(CInt(Val(objAction.TextValue)), Shape.Shapes)
                If pnlView.Tool = Shape.Shapes.Stamp Then frmStamp.Display(Me)
            Case Parameters.Action_Verb
                Dim eVerb As Verbs
                If [Enum].TryParse(objAction.TextValue, eVerb) Then PerformVerb(eVerb, eSource)
            Case Parameters.Action_Character
                If objAction.TextValue.Length > 0 Then pnlView.KeyPressed(Keys.None, objAction.TextValue(0), True)
            Case Parameters.Action_Key
                pnlView.KeyPressed(CType(CInt(Val(objAction.TextValue)), Keys), ChrW(0), True)
            Case Parameters.Action_Snap
                pnlView.SnapMode = CType(CInt(Val(objAction.TextValue)), Shape.SnapModes)
                ShowSnapMode()
            Case Parameters.Action_Palette
                m_palCurrent = m_colPalettes.FirstOrDefault(Function(X) X.Palette.ID = objAction.TextValue)
                If m_palCurrent IsNot Nothing Then m_palCurrent.Select()
            Case Parameters.Action_Palette_Button
                If m_palCurrent IsNot Nothing Then m_palCurrent.PerformButton(objAction)
            Case Parameters.FirstStyle To Parameters.LastStyle
                ' Also the value which shapes started afterwards take
                Engine.SetParameterValue(objAction.Change, CInt(Val(objAction.TextValue)))
                SetStyle(objAction.Change, CInt(Val(objAction.TextValue)))
        End Select
    End Sub

    ''' <summary>
    ''' Sets a style parameter on the selected shapes (one undoable change).
    ''' </summary>
    Public Sub SetStyle(ByVal eParameter As Parameters, ByVal intValue As Integer)
        If pnlView.CurrentPage Is Nothing Then Return
        Dim objTransaction As New Transaction
        For Each objShape As Shape In pnlView.CurrentPage.SelectedShapes
            If objShape.StyleObjectForParameter(eParameter, True) Is Nothing Then Continue For
            objTransaction.Edit(objShape.OuterShape)
            objShape.SetStyleValue(eParameter, intValue)
        Next
        StoreNewTransaction(objTransaction, True)
    End Sub

    ''' <summary>
    ''' Performs a verb; False if it does not apply now.
    ''' </summary>
    Public Function PerformVerb(ByVal eVerb As Verbs, ByVal eSource As EditableView.ClickPosition.Sources) As Boolean
        If m_objDocument Is Nothing Then Return False
        Select Case eVerb
            Case Verbs.Undo : Return Undo()
            Case Verbs.Redo : Return Redo()
            Case Verbs.Delete
                pnlView.DeleteSelection()
            Case Verbs.SelectAll
                pnlView.CurrentPage.SelectOnly(pnlView.CurrentPage.Shapes)
            Case Verbs.SelectNone
                pnlView.CurrentPage.ClearSelection()
            Case Verbs.PageNext, Verbs.PagePrevious
                Dim intPage As Integer = m_objDocument.CurrentPage + If(eVerb = Verbs.PageNext, 1, -1)
                If intPage < 0 OrElse intPage >= m_objDocument.Count Then Return False
                DisplayDocument(m_objDocument, intPage)
            Case Verbs.PageInsertAfter
                Dim objTransaction As New Transaction
                Dim objPage As Page = m_objDocument.AddPage(pnlView.CurrentPage, objTransaction)
                StoreNewTransaction(objTransaction)
                DisplayDocument(m_objDocument, m_objDocument.Pages.IndexOf(objPage))
            Case Verbs.PageDelete
                If m_objDocument.Count <= 1 Then Return False
                Dim objTransaction As New Transaction
                m_objDocument.DeletePage(pnlView.CurrentPage, objTransaction)
                StoreNewTransaction(objTransaction)
                DisplayDocument(m_objDocument, m_objDocument.CurrentPage)
            Case Verbs.ZoomIn
                pnlView.FitPage = False
                pnlView.Zoom *= 1.25!
            Case Verbs.ZoomOut
                pnlView.FitPage = False
                pnlView.Zoom /= 1.25!
            Case Verbs.Zoom100
                pnlView.FitPage = False
                pnlView.Zoom = GUIUtilities.SystemDPI / 25.4!
            Case Verbs.ZoomPage
                pnlView.FitPage = True
                pnlView.ZoomToPage()
            Case Verbs.Save : Return Save(False)
            Case Verbs.SaveAs : Return Save(True)
            Case Verbs.Open
                Dim strFile As String = FileDialog.ShowOpen(FileDialog.Context.Document, Document.LoadFilter, "")
                If String.IsNullOrEmpty(strFile) Then Return False
                RequestLoadDocument(strFile)
            Case Verbs.ExportPDF
                Dim strFile As String = FileDialog.ShowSave(FileDialog.Context.Document, "PDF (*.pdf)|*.pdf", IO.Path.ChangeExtension(If(String.IsNullOrEmpty(m_objDocument.Filename), "document", m_objDocument.Filename), ".pdf"))
                If String.IsNullOrEmpty(strFile) Then Return False
                PDFSupport.ExportPage(pnlView.CurrentPage, strFile)
            Case Verbs.NextDocument, Verbs.PreviousDocument
                If Misc.AM Is Nothing OrElse Misc.AM.DocumentsCount <= 1 Then Return False
                Dim intIndex As Integer = Misc.AM.DocumentIndex + If(eVerb = Verbs.NextDocument, 1, -1)
                If intIndex < 0 OrElse intIndex >= Misc.AM.DocumentsCount Then Return False
                Misc.AM.SelectDocument(intIndex)
                DisplayDocument(Misc.AM.CurrentDocument, Misc.AM.CurrentDocument.CurrentPage)
            Case Else
                If pnlView.PerformShapeVerb(eVerb, Nothing) Then Return True
                Return SelectedShapeVerb(eVerb)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' A verb for a completed, selected shape (e.g. Increment on a number line).
    ''' </summary>
    Private Function SelectedShapeVerb(ByVal eVerb As Verbs) As Boolean
        If pnlView.CurrentPage Is Nothing OrElse pnlView.CurrentPage.SelectedCount <> 1 Then Return False
        Dim objShape As Shape = pnlView.CurrentPage.SelectedShapes(0)
        If Not objShape.AllowVerbWhenComplete(eVerb) Then Return False
        Dim objTransaction As New Transaction
        objTransaction.Edit(objShape.OuterShape)
        Dim objPosition As EditableView.ClickPosition = pnlView.CreatePosition(objShape.Middle, EditableView.ClickPosition.Sources.VerbButton)
        objPosition.Transaction = objTransaction
        Dim eResult As Shape.VerbResult = objShape.OtherVerb(objPosition, eVerb)
        If eResult = Shape.VerbResult.Unexpected OrElse eResult = Shape.VerbResult.Rejected Then
            objTransaction.Cancel()
            Return False
        End If
        StoreNewTransaction(objTransaction, True)
        Return True
    End Function

    ''' <summary>
    ''' Saves the document: a learner's own copy of a menu worksheet, or to its file; one with no
    ''' file goes where the Saving page says (Save_To), or asks for a file (as bolAs does).
    ''' </summary>
    Public Function Save(ByVal bolAs As Boolean) As Boolean
        pnlView.ConcludeOngoing(True)
        Dim strShadow As String = If(bolAs, Nothing, ShadowWorksheetFile())
        Dim strFile As String = If(strShadow, m_objDocument.Filename)
        If Not bolAs AndAlso String.IsNullOrEmpty(strFile) Then strFile = AutoSaveFile()
        If bolAs OrElse String.IsNullOrEmpty(strFile) Then
            strFile = FileDialog.ShowSave(FileDialog.Context.Document, Document.LoadFilter, m_objDocument.Name & Document.EXTENSION)
            If String.IsNullOrEmpty(strFile) Then Return False
        End If
        Try
            m_objDocument.SaveToFile(strFile)
            If strShadow IsNot Nothing Then
                ' The worksheet's menu button shows the copy as its preview
                Misc.AM.CombinedResources.Worksheets(m_objDocument.ID).OnShadowFileChanged()
            ElseIf Config.User(0) IsNot Nothing Then
                Config.User(0).RememberFile(strFile)
            End If
        Catch ex As Exception
            Misc.LogSubError(ex, False, True)
            Return False
        End Try
        UpdateTitle()
        Return True
    End Function

    ''' <summary>
    ''' The learner's own copy (Save_ShadowWorksheet) of the shown worksheet of the menu's resources
    ''' (the document's ID is the worksheet's), which StartResource opens instead of the shared
    ''' worksheet; Nothing if none is kept or the document has another file of its own.
    ''' </summary>
    Private Function ShadowWorksheetFile() As String
        If Misc.AM.User <> Users.User OrElse Not pnlView.Settings.ReadBoolean(Config.Save_ShadowWorksheet) OrElse Not Misc.AM.CombinedResources.Worksheets.ContainsKey(m_objDocument.ID) Then Return Nothing
        Dim strFile As String = Misc.AM.CurrentUserShadowWorksheetFile(m_objDocument.ID)
        Return If(m_objDocument.Filename = "" OrElse m_objDocument.Filename = strFile, strFile, Nothing)
    End Function

    ''' <summary>
    ''' Where a document with no file is saved without asking (Save_To), named after it: in the
    ''' folder chosen, or in the folder of the menu page chosen, which then lists it; Nothing to ask.
    ''' </summary>
    Private Function AutoSaveFile() As String
        Dim objConfig As Config = pnlView.Settings.Source(Config.Save_To)
        If objConfig Is Nothing Then Return Nothing
        Select Case objConfig.SaveOption
            Case Config.SaveOptions.AutoFolder
                Return IO.Path.Combine(objConfig.SaveAutoPath, Misc.ReplaceCharacters(m_objDocument.Name, IO.Path.GetInvalidFileNameChars, "-"c) & Document.EXTENSION)
            Case Config.SaveOptions.AutoMenu
                Dim objPage As StartPage = CType(objConfig.FindStartItemFromPath(objConfig.SaveAutoPath, True), StartPage)
                If objPage Is Nothing Then Return Nothing
                Dim objItem As New StartUserFile("", objPage) With {.Text = m_objDocument.Name}
                objPage.Items.Add(objItem)
                Misc.AM.StartPageFolder(objPage, True)
                Return objItem.File
        End Select
        Return Nothing
    End Function

    Private Sub ToolButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        PerformAction(New Config.Action(CType(DirectCast(sender, ToolStripItem).Tag, Shape.Shapes)), EditableView.ClickPosition.Sources.VerbButton)
        pnlView.Focus()
    End Sub

    Private Sub SnapButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        PerformAction(CType(DirectCast(sender, ToolStripItem).Tag, Config.Action), EditableView.ClickPosition.Sources.VerbButton)
        pnlView.Focus()
    End Sub

    ''' <summary>
    ''' The snap button of the view's snap mode is shown checked.
    ''' </summary>
    Private Sub ShowSnapMode()
        For Each btn As ToolStripButton In tbTools.Items.OfType(Of ToolStripButton).Where(Function(X) TypeOf X.Tag Is Config.Action)
            btn.Checked = CType(btn.Tag, Config.Action).ValueAsInteger = pnlView.SnapMode
        Next
    End Sub

    Private Sub VerbButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        PerformVerb(CType(DirectCast(sender, ToolStripItem).Tag, Verbs), EditableView.ClickPosition.Sources.VerbButton)
        pnlView.Focus()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' A key given an action on the Keys page performs it.
        Dim strAction As String = pnlView.Settings.ReadString(Config.KeyKey(keyData))
        If strAction IsNot Nothing Then
            PerformAction(New Config.Action(strAction), EditableView.ClickPosition.Sources.Keyboard)
            Return True
        End If
        Select Case keyData
            Case Keys.Control Or Keys.Z : Return Undo()
            Case Keys.Control Or Keys.Y : Return Redo()
            Case Keys.Control Or Keys.S : Return Save(False)
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
#End Region

#Region " Prompts, measurements and speech "
    ''' <summary>
    ''' Below the drawing: the prompts (image and text) for what can be done next, and the
    ''' measurement of the shape in hand.
    ''' </summary>
    Private ReadOnly ssPrompts As New StatusStrip With {.AutoSize = False, .Height = 40, .ImageScalingSize = New Size(32, 32), .SizingGrip = False}
    ''' <summary>
    ''' The prompts last handed to Engine.SetHover (for a control of the settings dialog).
    ''' </summary>
    Private m_colHoverPrompts As New List(Of Shape.Prompt)
    ''' <summary>
    ''' What ssPrompts shows (its prompts and measurement), so it is only refilled on a change.
    ''' </summary>
    Private m_strPromptsShown As String

    Private Sub Engine_HoverChanged(ByVal colPrompts As List(Of Shape.Prompt))
        m_colHoverPrompts = colPrompts
        ShowPrompts()
    End Sub

    ''' <summary>
    ''' Shows the prompts of the shape being made, else of the shape under the pointer, with those
    ''' handed to Engine.SetHover (while Show_Prompts is on); and the measurement of the shape being
    ''' made, else of the one selected, in the chosen Units (while Show_InfoMeasurement is on).
    ''' </summary>
    Private Sub ShowPrompts() Handles pnlView.StateChanged
        Dim objSettings As AppliedConfig = pnlView.Settings
        Dim objPage As Page = pnlView.CurrentPage
        Dim objShape As Shape = pnlView.CurrentShape
        Dim colPrompts As New List(Of Shape.Prompt)
        If objSettings.ReadBoolean(Config.Show_Prompts, True) Then
            Dim objPrompting As Shape = If(objShape, objPage?.HitTest(pnlView.MouseToData(pnlView.CursorPositionLocalAction), pnlView.Zoom))
            If objPrompting IsNot Nothing Then colPrompts.AddRange(If(objPrompting.GetPrompts, New List(Of Shape.Prompt)))
            colPrompts.AddRange(m_colHoverPrompts)
            colPrompts.RemoveAll(Function(X) X Is Nothing)
        End If
        If objShape Is Nothing AndAlso objPage IsNot Nothing AndAlso objPage.SelectedCount = 1 Then objShape = objPage.SelectedShapes(0)
        Dim strMeasurement As String = ""
        If objShape IsNot Nothing AndAlso objSettings.ReadBoolean(Config.Show_InfoMeasurement, True) Then
            Measure.Units = objSettings.ReadInteger(Config.Units)
            Measure.GridSquare = objPage.Paper.UnitStep
            strMeasurement = objShape.StatusInformation(objShape Is pnlView.CurrentShape).Trim
        End If
        Dim strShown As String = String.Join(vbLf, colPrompts) & vbLf & strMeasurement
        If strShown = m_strPromptsShown Then Return
        m_strPromptsShown = strShown
        ssPrompts.Items.Clear()
        For Each objPrompt As Shape.Prompt In colPrompts
            ssPrompts.Items.Add(New ToolStripStatusLabel(objPrompt.Text, objPrompt.GetImage))
        Next
        If strMeasurement <> "" Then ssPrompts.Items.Add(strMeasurement)
    End Sub

    ''' <summary>
    ''' With speech on, says the kind and text of a shape selected (Speak_Selected) or right-clicked
    ''' (Describe_Right_Click), as strSetting names.
    ''' </summary>
    Private Sub pnlView_ShapeIndicated(ByVal objShape As Shape, ByVal strSetting As String) Handles pnlView.ShapeIndicated
        Dim objSettings As AppliedConfig = pnlView.Settings
        If objShape Is Nothing OrElse Not objSettings.ReadBoolean(Config.Use_Speech) OrElse Not objSettings.ReadBoolean(strSetting) Then Return
        Misc.AM.Speech?.Speak(Strings.Item(objShape.Name, False) & " " & objShape.Text, objSettings)
    End Sub
#End Region

    ''' <summary>
    ''' The deepest control under the pointer within a form.
    ''' </summary>
    Public Shared Function YoungestChildUnderMouse(ByVal ctrParent As Control) As Control
        Dim ctr As Control = ctrParent
        Do
            Dim ptLocal As Point = ctr.PointToClient(Cursor.Position)
            Dim ctrChild As Control = ctr.GetChildAtPoint(ptLocal, GetChildAtPointSkip.Invisible)
            If ctrChild Is Nothing Then Return ctr
            ctr = ctrChild
        Loop
    End Function

End Class
