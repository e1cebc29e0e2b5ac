''' <summary>
''' Worksheet wizard page choosing which tools the worksheet offers. Followed by the options page,
''' or, in the background file wizard, by the calibration page.
''' </summary>
<System.ComponentModel.ToolboxItem(False)>
Public Class wizWorksheetTools
    Inherits System.Windows.Forms.UserControl
    Implements IWizardPage

    ''' <summary>
    ''' Typed as WizardWorksheet, but Commit also tests whether it is a WizardBackFileState to
    ''' choose the next page.
    ''' </summary>
    Private m_objState As WizardWorksheet
    Private ReadOnly lstTools As ListView
    Private ReadOnly imlTools As ImageList

    Public Sub New()
        imlTools = New ImageList With {.ImageSize = New Size(32, 32), .ColorDepth = ColorDepth.Depth32Bit}
        ' With CheckBoxes on, each item's tick is that tool's enabled state, and its Tag (set in
        ' Display) holds the shape.
        lstTools = New ListView With {.Dock = DockStyle.Fill, .CheckBoxes = True, .View = View.List, .SmallImageList = imlTools, .MultiSelect = False}
        ' A ListView does not own its image list, so it goes with the page
        AddHandler Disposed, Sub() imlTools.Dispose()
        Controls.Add(lstTools)
        Controls.Add(New Label With {.Text = "[Wizard_Worksheet_Tools]", .Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(0, 0, 0, 8)})
    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        ' The applied configuration is rebuilt from the user and the document so each tick is
        ' compared with the value currently in effect, the same value Display used for the initial
        ' tick.
        Dim objApplied As AppliedConfig = Misc.AM.GenerateAppliedConfig(Users.User, m_objState.Document)
        For Each itm As ListViewItem In lstTools.Items
            Dim eShape As Shape.Shapes = CType(itm.Tag, Shape.Shapes)
            ' Only changes are written, so untouched tools keep following the other levels
            If itm.Checked <> objApplied.ShapeEnabled(eShape) Then m_objState.Document.UserSettings.Write(EnableKey(eShape, objApplied), itm.Checked)
        Next
        ' The type of the state picks the branch; in both branches an existing next page of the
        ' right type is reused, so its contents survive going back and forward.
        If TypeOf m_objState Is WizardBackFileState Then
            If TypeOf objExistingNext Is wizBackCalibration Then Return objExistingNext
            Return New wizBackCalibration
        End If
        If TypeOf objExistingNext Is wizWorksheetOptions Then Return objExistingNext
        Return New wizWorksheetOptions
    End Function

    ''' <summary>
    ''' Plain shapes use their own enable key; a palette shape, such as a value of 1030, is first
    ''' resolved through the applied configuration with GetPaletteShape, and the key comes from that
    ''' palette shape.
    ''' </summary>
    Private Shared Function EnableKey(ByVal eShape As Shape.Shapes, ByVal objApplied As AppliedConfig) As String
        ' Numbers from 1024 are palette shapes
        If eShape >= 1024 Then Return Config.PaletteShapeEnableKey(objApplied.GetPaletteShape(eShape))
        Return Config.ShapeEnableKey(eShape)
    End Function

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display
        m_objState = CType(objState, WizardWorksheet)
        objState.PageTitle = Strings.Item("Wizard_Worksheet_ToolsTitle", False)
        objState.Image = My.Resources.AM.Wizard_48
        ' The list is filled only on the first Display, so on a return to this page the ticks stay
        ' as the user left them rather than being reloaded.
        If lstTools.Items.Count > 0 Then Exit Sub
        Dim objApplied As AppliedConfig = Misc.AM.GenerateAppliedConfig(Users.User, m_objState.Document)
        lstTools.BeginUpdate()
        For Each objFolder As Config.ShapeFolder In objApplied.GetAllShapesInFolders(False)
            For Each eShape As Shape.Shapes In objFolder.Shapes
                Dim objAction As New Config.Action(eShape)
                ' The action's text is the image key, so each distinct action gets one 32-pixel
                ' sample image, shared by every item showing it.
                Dim strKey As String = objAction.ToString
                If Not imlTools.Images.ContainsKey(strKey) Then imlTools.Images.Add(strKey, objAction.CreateSampleImage(32))
                Dim itm As ListViewItem = lstTools.Items.Add(objAction.DescriptionWithoutAccelerator, strKey)
                itm.Tag = eShape
                ' Starting from the effective value means that, in Commit, an item the user never
                ' touched matches objApplied and writes nothing.
                itm.Checked = objApplied.ShapeEnabled(eShape)
            Next
        Next
        ' Ends the BeginUpdate above, so the list is redrawn once after all items are added rather
        ' than after each one.
        lstTools.EndUpdate()
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
    End Sub

    Public ReadOnly Property IsLast As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

End Class
