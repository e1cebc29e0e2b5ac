''' <summary>
''' The accessibility wizard, the worksheet wizard and page backgrounds from a
''' file, walked through in the wizard window.
''' </summary>
Public Class FormsWizardTests

    ''' <summary>
    ''' Reads the wizard's private current-page field, so each assert sees the page being shown now.
    ''' </summary>
    Private Shared Function Page(ByVal frm As frmWizard) As IWizardPage
        Return FormsDriver.Field(Of IWizardPage)(frm, "m_objPage")
    End Function

    Private Shared Function NextButton(ByVal frm As frmWizard) As Button
        Return FormsDriver.Field(Of Button)(frm, "btnNext")
    End Function

    ''' <summary>
    ''' Choosing the keyboard, the step button and split cursors, and no help with sight, sets the
    ''' user's settings.
    ''' </summary>
    <Fact>
    Public Sub AccessWizard_Keyboard_SetsUserSettings()
        TestApplication.Create("Ann")
        Dim eResult As DialogResult = FormsDriver.WhileShown(Of frmWizard)(
            Function() frmWizard.Display(New WizardAccessState(False)),
            Sub(frm)
                ' The first Next leaves the opening page for the page with the access-method
                ' panel.
                NextButton(frm).PerformClick()
                Dim pnlMethods As SelectionPanel = FormsDriver.Find(Of SelectionPanel)(frm)
                ' The panel's controls are indexed by the AccessMethods value, so this clicks the
                ' keyboard choice.
                FormsDriver.Click(pnlMethods.Controls(Config.AccessMethods.Keyboard))
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizAccessKeyboard)(Page(frm))
                ' This box and the one two lines down are the choices that the asserts at the end
                ' read back as Show_MouseStepButton and Separate_Cursors.
                FormsDriver.Find(Of WrappingCheckBox)(frm).Checked = True
                NextButton(frm).PerformClick()
                FormsDriver.Find(Of WrappingCheckBox)(frm).Checked = True
                NextButton(frm).PerformClick()
                ' "No" to help with sight, which leads straight on to the completion page.
                FormsDriver.Find(Of RadioButton)(frm, Function(X) X.Name = "rdoNo").Checked = True
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizAccessComplete)(Page(frm))
                ' Next on the last page closes the wizard with OK, which WhileShown returns.
                NextButton(frm).PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, eResult)
        ' Settings store the method as an integer and booleans as TriState, hence the cast and
        ' TriState.True.
        Assert.Equal(Config.AccessMethods.Keyboard, CType(Config.User(0).ReadInteger(Config.Access_Method), Config.AccessMethods))
        Assert.Equal(TriState.True, Config.User(0).ReadBoolean(Config.Show_MouseStepButton))
        Assert.Equal(TriState.True, Config.User(0).ReadBoolean(Config.Separate_Cursors))
    End Sub

    ''' <summary>
    ''' Next waits for an answer where a page asks for one; Back returns to the previous page, and a
    ''' different choice there leads to its own next page.
    ''' </summary>
    <Fact>
    Public Sub AccessWizard_NextWaitsForAnAnswer_BackChangesThePath()
        TestApplication.Create("Ann")
        ' Set before the wizard runs; the final assert shows that leaving the large-buttons box
        ' checked keeps 64.
        Config.User(0).Write(Config.Toolbar_ButtonSize, 64)
        FormsDriver.WhileShown(Of frmWizard)(
            Function() frmWizard.Display(New WizardAccessState(False)),
            Sub(frm)
                NextButton(frm).PerformClick()
                Dim pnlMethods As SelectionPanel = FormsDriver.Find(Of SelectionPanel)(frm)
                FormsDriver.Click(pnlMethods.Controls(Config.AccessMethods.Eyegaze))
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizAccessEyegaze)(Page(frm))
                ' Back returns to the method page. The panel found earlier is clicked again, and
                ' Next then shows the pointer page, so the new choice takes a different branch.
                FormsDriver.Field(Of Button)(frm, "btnBack").PerformClick()
                Assert.IsType(Of wizAccessMethod)(Page(frm))
                FormsDriver.Click(pnlMethods.Controls(Config.AccessMethods.Pointer))
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizAccessPointer)(Page(frm))
                ' Two Next clicks pass the pages after the pointer page to reach the sight page.
                NextButton(frm).PerformClick()
                NextButton(frm).PerformClick()
                ' The sight page has no answer yet
                Assert.IsType(Of wizAccessVI)(Page(frm))
                Assert.False(NextButton(frm).Enabled)
                ' Next is disabled here, so the click does nothing and the page stays.
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizAccessVI)(Page(frm))
                FormsDriver.Find(Of RadioButton)(frm, Function(X) X.Name = "rdoYes").Checked = True
                Assert.True(NextButton(frm).Enabled)
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizAccessVI2)(Page(frm))
                ' Cancelling closes the wizard; whatever the pages already left committed stays in
                ' the settings.
                frm.DialogResult = DialogResult.Cancel
            End Sub)
        ' Each page commits its settings as it is left
        Assert.Equal(Config.AccessMethods.Pointer, CType(Config.User(0).ReadInteger(Config.Access_Method), Config.AccessMethods))
        ' No box was ticked in this test, so one of the pages passed on the way must commit this
        ' setting as it is left.
        Assert.Equal(TriState.True, Config.User(0).ReadBoolean(Config.Selection_Bounds))
        ' The large buttons' box, left checked, keeps the larger size already set
        Assert.Equal(64, Config.User(0).ReadInteger(Config.Toolbar_ButtonSize))
    End Sub

    ''' <summary>
    ''' The worksheet wizard makes a document with a page the shape of the screen, without the tool
    ''' left out, and unprotected.
    ''' </summary>
    <Fact>
    Public Sub WorksheetWizard_MakesDocumentWithChoices()
        TestApplication.Create("Ann")
        ' The wizard fills in this document, and the asserts below inspect it.
        Dim objDocument As New Document(False)
        Dim eResult As DialogResult = FormsDriver.WhileShown(Of frmWizard)(
            Function() frmWizard.Display(New WizardWorksheetFull(objDocument)),
            Sub(frm)
                FormsDriver.Click(FormsDriver.Find(Of IconRadio)(frm, Function(X) X.Name = "rdoScreen"))
                NextButton(frm).PerformClick()
                Dim lstTools As ListView = FormsDriver.Find(Of ListView)(frm)
                ' Finds the protractor's row by its Tag and unticks it.
                lstTools.Items.Cast(Of ListViewItem).Single(Function(X) CType(X.Tag, Shape.Shapes) = Shape.Shapes.Protractor).Checked = False
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizWorksheetOptions)(Page(frm))
                FormsDriver.Find(Of WrappingCheckBox)(frm, Function(X) X.Name = "chkProtect").Checked = False
                NextButton(frm).PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, eResult)
        Dim rctScreen As Rectangle = Screen.PrimaryScreen.Bounds
        Assert.Equal(rctScreen.Width / rctScreen.Height, objDocument(0).Size.Width / objDocument(0).Size.Height, 3)
        ' The unticked tool is written as False, while the untouched Line tool has no key at all.
        Assert.Equal(TriState.False, objDocument.UserSettings.ReadBoolean(Config.ShapeEnableKey(Shape.Shapes.Protractor)))
        Assert.False(objDocument.UserSettings.HasValue(Config.ShapeEnableKey(Shape.Shapes.Line)))
        ' Unticking protection leaves everything allowed.
        Assert.Equal(Document.ProtectionModes.AllowAll, objDocument.ProtectionMode)
    End Sub

    ''' <summary>
    ''' A PDF of two pages becomes a document of two pages, each with its page of the PDF as its
    ''' background, in the page's proportions.
    ''' </summary>
    <Fact>
    Public Sub BackgroundWizard_PdfPagesBecomePageBackgrounds()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim objDocument As New Document(False)
        ' Kept so the test can set the file directly, in place of the file dialog.
        Dim objState As New WizardBackFileState(objDocument)
        Dim eResult As DialogResult = FormsDriver.WhileShown(Of frmWizard)(
            Function() frmWizard.Display(objState),
            Sub(frm)
                ' As chosen in the file dialog
                objState.File = WritePdf(Path.Combine(objApp.SharedFolder, "two.pdf"), 2, 400, 200)
                ' Marks the page as answered so Next moves on.
                objState.CanContinue = True
                NextButton(frm).PerformClick()
                ' The PDF is read in the background, so this waits until the pages page appears.
                FormsDriver.WaitFor(Function() TypeOf Page(frm) Is wizBackPages)
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizWorksheetTools)(Page(frm))
                NextButton(frm).PerformClick()
                Assert.IsType(Of wizBackCalibration)(Page(frm))
                NextButton(frm).PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, eResult)
        Assert.Equal(2, objDocument.Pages.Count)
        For Each objPage As Page In objDocument.Pages
            Assert.NotNull(objPage.BackgroundImage)
            ' 400 by 200 points gives a ratio of 2, checked to 1 decimal place.
            Assert.Equal(2, objPage.BackgroundImage.Size.Width / objPage.BackgroundImage.Size.Height, 1)
            Assert.True(objPage.Size.Width > objPage.Size.Height)
        Next
    End Sub

    ''' <summary>
    ''' A PDF of plain pages, each with a filled rectangle (sizes in points)
    ''' </summary>
    Private Shared Function WritePdf(ByVal strFile As String, ByVal intPages As Integer, ByVal intWidth As Integer, ByVal intHeight As Integer) As String
        ' Object 1 is the catalog; object 2, the page tree, is a placeholder filled in once the
        ' page numbers are known.
        Dim colObjects As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", ""}
        Dim colKids As New List(Of String)
        For intPage As Integer = 1 To intPages
            ' Grey fill of 0.5 and a rectangle inset 20 points on each side, e.g. "0.5 g 20 20 360
            ' 160 re f" for 400 by 200.
            Dim strContent As String = "0.5 g 20 20 " & (intWidth - 40) & " " & (intHeight - 40) & " re f"
            ' Before this Add there are n objects, so the page becomes object n+1 and its contents
            ' n+2; for the first page, objects 3 and 4.
            colObjects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & intWidth & " " & intHeight & "] /Contents " & (colObjects.Count + 2) & " 0 R >>")
            ' After the Add, Count equals the page's own object number.
            colKids.Add((colObjects.Count) & " 0 R")
            ' The text is ASCII, so its character count is the byte length that /Length needs.
            colObjects.Add("<< /Length " & strContent.Length & " >>" & vbLf & "stream" & vbLf & strContent & vbLf & "endstream")
        Next
        ' For two pages, Kids is "3 0 R 5 0 R".
        colObjects(1) = "<< /Type /Pages /Kids [" & String.Join(" ", colKids) & "] /Count " & intPages & " >>"
        Dim sb As New Text.StringBuilder("%PDF-1.4" & vbLf)
        Dim colOffsets As New List(Of Integer)
        For intObject As Integer = 0 To colObjects.Count - 1
            ' In ASCII each character is one byte, so the builder's length is the byte offset the
            ' xref needs.
            colOffsets.Add(sb.Length)
            sb.Append((intObject + 1) & " 0 obj" & vbLf & colObjects(intObject) & vbLf & "endobj" & vbLf)
        Next
        Dim intXref As Integer = sb.Length
        ' Entry 0 is the free-list head with generation 65535. Each entry is exactly 20 bytes: ten
        ' digits, a space, five digits, a space, the letter, a space and a line feed.
        sb.Append("xref" & vbLf & "0 " & (colObjects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
        For Each intOffset As Integer In colOffsets
            sb.Append(intOffset.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        ' The trailer's Size counts object 0 as well, and startxref gives the offset recorded
        ' before the xref was written.
        sb.Append("trailer" & vbLf & "<< /Size " & (colObjects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & intXref & vbLf & "%%EOF" & vbLf)
        File.WriteAllText(strFile, sb.ToString, Text.Encoding.ASCII)
        Return strFile
    End Function

End Class
