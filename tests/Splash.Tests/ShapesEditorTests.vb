''' <summary>
''' The editor — shapes made with a tool, selected, moved and undone through
''' frmMain's view and verbs — and the rules it rests on (hit testing, snapping, intersections).
''' </summary>
Public Class ShapesEditorTests

    Friend Shared Function OpenEditor(ByRef objView As EditableView) As frmMain
        TestApplication.Create("Ann")
        Dim frm As New frmMain With {.Size = New Size(800, 600)}
        ' The application's editor, as ShowMainScreen makes it (tools store their changes through it).
        GetType(AMApplication).GetField("Editor", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Misc.AM, frm)
        Dim objDocument As New Document(False)
        Misc.AM.CurrentDocument = objDocument
        frm.DisplayDocument(objDocument)
        objView = frm.Controls.OfType(Of EditableView).Single
        objView.FitPage = False
        objView.Zoom = 2
        Return frm
    End Function

    ''' <summary>
    ''' A tool used as the pointer uses it: chosen, a click at the first point, then moved to and
    ''' clicked at each of the others, and the shape concluded.
    ''' </summary>
    Private Shared Sub UseTool(ByVal frm As frmMain, ByVal objView As EditableView, ByVal eTool As Shape.Shapes, ByVal ParamArray aPoints() As PointF)
        frm.PerformAction(New Config.Action(eTool))
        objView.ClickAt(aPoints(0), EditableView.ClickPosition.Sources.Pointer, False, False)
        For Each pt As PointF In aPoints.Skip(1)
            objView.FloatAt(pt, EditableView.ClickPosition.Sources.Pointer)
            objView.ClickAt(pt, EditableView.ClickPosition.Sources.Pointer, False, False)
        Next
        objView.ConcludeOngoing(True)
    End Sub

    <Fact>
    Public Sub Line_MadeSelectedMovedAndUndone()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            ' The line tool: two clicks make a line, which is then on the page and selected.
            frm.PerformAction(New Config.Action(Shape.Shapes.Line))
            objView.ClickAt(New PointF(20, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.FloatAt(New PointF(80, -50), EditableView.ClickPosition.Sources.Pointer)
            objView.ClickAt(New PointF(80, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            Dim objLine As Shape = objPage.Shapes.Single
            Assert.IsType(Of Line)(objLine)
            Assert.True(objPage.IsShapeSelected(objLine))
            Assert.True(frm.CanUndo)

            ' The selector: a click on the line selects it, a click elsewhere clears the selection.
            frm.PerformAction(New Config.Action(Shape.Shapes.Selector))
            objView.ClickAt(New PointF(50, -90), EditableView.ClickPosition.Sources.Pointer, False, False)
            Assert.Equal(0, objPage.SelectedCount)
            objView.ClickAt(New PointF(50, -50.5F), EditableView.ClickPosition.Sources.Pointer, False, False)
            Assert.True(objPage.IsShapeSelected(objLine))

            ' Dragging the end's grab spot moves it; undo puts it back, redo again.
            objView.ClickAt(New PointF(80, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.FloatAt(New PointF(80, -10), EditableView.ClickPosition.Sources.Pointer)
            objView.ConcludeOngoing(True)
            Assert.Equal(New PointF(80, -10), objLine.Vertices(1))
            Assert.True(frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton))
            Assert.Equal(New PointF(80, -50), objLine.Vertices(1))
            Assert.True(frm.PerformVerb(frmMain.Verbs.Redo, EditableView.ClickPosition.Sources.VerbButton))
            Assert.Equal(New PointF(80, -10), objLine.Vertices(1))

            ' Deleting takes it off the page; undo puts it back.
            objPage.SelectOnly(objLine)
            frm.PerformVerb(frmMain.Verbs.Delete, EditableView.ClickPosition.Sources.VerbButton)
            Assert.Empty(objPage.Shapes)
            frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton)
            Assert.Same(objLine, objPage.Shapes.Single)
            ' Undoing the line's creation takes it away.
            frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton)
            frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton)
            Assert.Empty(objPage.Shapes)
        End Using
    End Sub

    ''' <summary>
    ''' With a folder chosen on the Saving page (Save_To), a new worksheet is saved
    ''' there, named after it, without the file dialog.
    ''' </summary>
    <Fact>
    Public Sub Save_IntoTheChosenFolder_WithoutADialog()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Config.User(0).Write(Config.Save_To, "Folder:" & Misc.AM.SharedFolder)
            Engine.OnSettingsChanged()
            Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, frm.Document.Name & Document.EXTENSION)
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(20, -50), New PointF(80, -50))
            WithoutDialog(Sub() Assert.True(frm.PerformVerb(frmMain.Verbs.Save, EditableView.ClickPosition.Sources.VerbButton)))
            Assert.Equal(strFile, frm.Document.Filename)
            Assert.Single(Document.FromFile(strFile, False)(0).Shapes)
        End Using
    End Sub

    ''' <summary>
    ''' With "discard" chosen for closing (Save_Discard), the editor closed with changes
    ''' goes back to the menu without asking, and nothing is saved.
    ''' </summary>
    <Fact>
    Public Sub Closing_WithDiscardChosen_DropsTheChanges()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView), frmStart As frmMenu = TestApplication.CreateMenu()
            Config.User(0).Write(Config.Save_Discard, CInt(Config.DiscardOptions.Discard))
            Engine.OnSettingsChanged()
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(20, -50), New PointF(80, -50))
            WithoutDialog(Sub() GetType(frmMain).GetMethod("OnFormClosing", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {New FormClosingEventArgs(CloseReason.UserClosing, False)}))
            Assert.Null(Misc.AM.CurrentDocument)
            Assert.Equal("", frm.Document.Filename)
        End Using
    End Sub

    ''' <summary>
    ''' A learner who keeps copies (Save_ShadowWorksheet) saves a worksheet of the menu's
    ''' resources, without a dialog, as their own copy, which its menu button opens the next time.
    ''' </summary>
    <Fact>
    Public Sub LearnersCopy_WrittenAndOpenedNextTime()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim strSource As String = Path.Combine(Misc.AM.SharedFolder, "source")
            PackageTests.SaveWorksheet(Path.Combine(strSource, "Shapes", "Triangles.splash"))
            Dim objList As New WorksheetList With {.Name = "Maths", .ResourceType = WorksheetList.ResourceTypes.Worksheet}
            objList.ScanFolder(strSource, Path.Combine(Misc.AM.SharedFolder, "maths.splix"), False, False)
            Misc.AM.CombinedResources.Merge(WorksheetList.FromIndexFile(Path.Combine(Misc.AM.SharedFolder, "maths.splix")))
            Dim objItem As New StartResource(Misc.AM.CombinedResources.Worksheets.Values.Single, Nothing)
            Config.User(0).Write(Config.Save_ShadowWorksheet, True)
            Engine.OnSettingsChanged()
            Dim objDocument As Document = Nothing
            Assert.True(objItem.Start(objDocument, Nothing))
            Misc.AM.CurrentDocument = objDocument
            frm.DisplayDocument(objDocument)
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(20, -50), New PointF(80, -50))
            WithoutDialog(Sub() Assert.True(frm.PerformVerb(frmMain.Verbs.Save, EditableView.ClickPosition.Sources.VerbButton)))
            Assert.True(objItem.HasShadowFile)
            Assert.True(objItem.Start(objDocument, Nothing))
            Assert.Single(objDocument(0).Shapes)
        End Using
    End Sub

    ''' <summary>
    ''' The user's step, which must open no dialog: one that opens is closed and fails the test.
    ''' </summary>
    Private Shared Sub WithoutDialog(ByVal fnStep As Action)
        FormsDriver.WhileShown(Of Form)(Function()
                                            fnStep()
                                            Return DialogResult.None
                                        End Function,
                                        Sub(dlg) Throw New Exception("A dialog was shown: " & dlg.Text))
    End Sub

    ''' <summary>
    ''' Keys reach the shapes with their characters (CombinedKey): digits typed on a number line
    ''' make its value, Backspace takes the last digit off; in an equation, letters are typed once
    ''' each and the arrows move the caret.
    ''' </summary>
    <Fact>
    Public Sub Keys_GivenWithTheirCharacters()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            frm.PerformAction(New Config.Action(Shape.Shapes.NumberLine))
            objView.ClickAt(New PointF(20, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.FloatAt(New PointF(180, -50), EditableView.ClickPosition.Sources.Pointer)
            objView.ClickAt(New PointF(180, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            Dim objLine As NumberLine = objPage.Shapes.OfType(Of NumberLine).Single
            objPage.SelectOnly(objLine)
            Dim fldValue As Reflection.FieldInfo = GetType(NumberLine).GetField("m_intValue", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Press(objView, Keys.D1, "1"c)
            Press(objView, Keys.D2, "2"c)
            Assert.Equal(12, CInt(fldValue.GetValue(objLine)))
            Press(objView, Keys.Back, ChrW(0))
            Assert.Equal(1, CInt(fldValue.GetValue(objLine)))
            ' 100 takes no fourth digit: the line goes no higher than 999.
            Press(objView, Keys.D0, "0"c)
            Press(objView, Keys.D0, "0"c)
            Press(objView, Keys.D5, "5"c)
            Assert.Equal(100, CInt(fldValue.GetValue(objLine)))
            objView.ConcludeOngoing(True)

            frm.PerformAction(New Config.Action(Shape.Shapes.Equation))
            objView.ClickAt(New PointF(20, -120), EditableView.ClickPosition.Sources.Pointer, False, False)
            Dim objEquation As Shape = objPage.Shapes.OfType(Of Equation).Single
            Press(objView, Keys.A, "a"c)
            Press(objView, Keys.C, "c"c)
            Press(objView, Keys.Left, ChrW(0))
            Press(objView, Keys.B, "b"c)
            Assert.Equal("abc", objEquation.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Characters selected with Shift+Left stay drawn: the selection is drawn behind them.
    ''' </summary>
    <Fact>
    Public Sub Equation_SelectedCharactersStillDrawn()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            frm.PerformAction(New Config.Action(Shape.Shapes.Equation))
            objView.ClickAt(New PointF(20, -120), EditableView.ClickPosition.Sources.Pointer, False, False)
            For Each ch As Char In "3+4=7"
                Press(objView, Keys.None, ch)
            Next
            Press(objView, Keys.Left Or Keys.Shift, ChrW(0))
            Press(objView, Keys.Left Or Keys.Shift, ChrW(0))
            ' The selection's light blue box, and the dark glyph pixels within it.
            Dim rctSelection As Rectangle = Rectangle.Empty, intDark As Integer = 0
            Using bmp As Bitmap = objView.CurrentPage.GenerateThumbnail(1000, 96)
                For intX As Integer = 0 To bmp.Width - 1
                    For intY As Integer = 0 To bmp.Height - 1
                        If bmp.GetPixel(intX, intY).ToArgb = Color.LightBlue.ToArgb Then rctSelection = Rectangle.Union(If(rctSelection.IsEmpty, New Rectangle(intX, intY, 1, 1), rctSelection), New Rectangle(intX, intY, 1, 1))
                    Next
                Next
                intDark = CountPixels(bmp, rctSelection, Function(X) X.GetBrightness < 0.5)
            End Using
            Assert.False(rctSelection.IsEmpty)
            Assert.True(intDark > 20, intDark & " dark pixels in " & rctSelection.ToString)
        End Using
    End Sub

    ''' <summary>
    ''' A key as the keyboard gives it to the view: KeyDown, then KeyPress when it has a character.
    ''' </summary>
    Private Shared Sub Press(ByVal objView As EditableView, ByVal eKey As Keys, ByVal ch As Char)
        Dim e As New KeyEventArgs(eKey)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(objView, {e})
        If ch <> ChrW(0) AndAlso Not e.SuppressKeyPress Then
            GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(objView, {New KeyPressEventArgs(ch)})
        End If
    End Sub

    ''' <summary>
    ''' Every tool of the toolbar places its shape with clicks in the view (the paints paint the
    ''' page's pixels); the page draws, and is saved and read back the same.
    ''' </summary>
    <Fact>
    Public Sub EveryTool_PlacesItsShape_PageDrawsAndIsSaved()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            Dim intY As Single = -20
            Dim aTools() As Shape.Shapes = {Shape.Shapes.Line, Shape.Shapes.InfiniteLine, Shape.Shapes.Pie, Shape.Shapes.Protractor, Shape.Shapes.NumberLine,
                                            Shape.Shapes.NumberArcLine, Shape.Shapes.NumberGrid, Shape.Shapes.HundredGrid, Shape.Shapes.Equation, Shape.Shapes.Crayon, Shape.Shapes.Acrylic, Shape.Shapes.Chalk}
            For Each eTool As Shape.Shapes In aTools
                frm.PerformAction(New Config.Action(eTool))
                objView.ClickAt(New PointF(20, intY), EditableView.ClickPosition.Sources.Pointer, False, False)
                objView.KeyPressed(Keys.D7, "7"c, False)
                objView.FloatAt(New PointF(120, intY - 5), EditableView.ClickPosition.Sources.Pointer)
                objView.ClickAt(New PointF(120, intY - 5), EditableView.ClickPosition.Sources.Pointer, False, False)
                objView.FloatAt(New PointF(100, intY - 20), EditableView.ClickPosition.Sources.Pointer)
                objView.ClickAt(New PointF(100, intY - 20), EditableView.ClickPosition.Sources.Pointer, False, False)
                objView.ConcludeOngoing(True)
                If eTool = Shape.Shapes.Crayon OrElse eTool = Shape.Shapes.Acrylic OrElse eTool = Shape.Shapes.Chalk Then
                    ' The paints leave no shape: they paint the page's pixels.
                    Assert.True(objPage.HasPixels, eTool.ToString)
                Else
                    Assert.True(objPage.Shapes.Any(Function(X) X.Shape = eTool), eTool.ToString)
                End If
                intY -= 30
            Next
            ' Chalk by the page's left edge paints around the click, not shifted off the page.
            UseTool(frm, objView, Shape.Shapes.Chalk, New PointF(1, -100))
            Dim ptChalk As Point = Point.Round(objPage.PixelCoordinate(New PointF(3, -100)))
            Assert.NotEqual(0, objPage.Pixels.GetPixel(ptChalk.X, ptChalk.Y).A)
            Shape.CaretDestroy()
            Using bmp As Image = objPage.GenerateThumbnail(400, 96)
                Assert.Equal(400, Math.Max(bmp.Width, bmp.Height))
            End Using
            Dim objDocument As Document = Misc.AM.CurrentDocument
            Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "tools" & Document.EXTENSION)
            objDocument.SaveToFile(strFile)
            Dim objRead As Document = Document.FromFile(strFile, False)
            Assert.Equal(objPage.Shapes.Select(Function(X) X.Shape).ToArray, objRead(0).Shapes.Select(Function(X) X.Shape).ToArray)
            For intIndex As Integer = 0 To objPage.Count - 1
                Assert.True(objRead(0)(intIndex).IdenticalTo(objPage(intIndex)), objPage(intIndex).Shape.ToString)
                Assert.True(objPage(intIndex).Bounds.ContainsApprox(objRead(0)(intIndex).Bounds) AndAlso objRead(0)(intIndex).Bounds.ContainsApprox(objPage(intIndex).Bounds), objPage(intIndex).Shape.ToString & " " & objPage(intIndex).Bounds.ToString & " read " & objRead(0)(intIndex).Bounds.ToString)
            Next
            Assert.True(objRead.IdenticalTo(objDocument))
            Assert.True(objRead(0).HasPixels)
            Assert.Equal(objPage.Pixels.Size, objRead(0).Pixels.Size)
            ' Where the crayon's stroke ended
            Dim ptPainted As Point = Point.Round(objPage.PixelCoordinate(New PointF(120, -295)))
            Assert.NotEqual(0, objPage.Pixels.GetPixel(ptPainted.X, ptPainted.Y).A)
            Assert.Equal(objPage.Pixels.GetPixel(ptPainted.X, ptPainted.Y).ToArgb, objRead(0).Pixels.GetPixel(ptPainted.X, ptPainted.Y).ToArgb)
        End Using
    End Sub

    ''' <summary>
    ''' The splatter fills the area a click is in: here the part of the page below a line drawn
    ''' across it, bounded by the line and the page's edges.
    ''' </summary>
    <Fact>
    Public Sub Splatter_FillsTheAreaClicked()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            Dim sngWidth As Single = objPage.Size.Width
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(-5, -150), New PointF(sngWidth + 5, -150))
            frm.PerformAction(New Config.Action(Shape.Shapes.Splatter))
            objView.ClickAt(New PointF(100, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.ConcludeOngoing(True)
            Dim objSplatter As Shape = objPage.Shapes.Single(Function(X) X.Shape = Shape.Shapes.Splatter)
            ' Behind the line, and covering the area below it only.
            Assert.Equal(0, objPage.Shapes.ToList.IndexOf(objSplatter))
            Assert.True(objSplatter.HitTest(New PointF(100, -50), 1, True))
            Assert.True(objSplatter.HitTest(New PointF(10, -140), 1, True))
            Assert.False(objSplatter.HitTest(New PointF(100, -160), 1, True))
            Assert.True(Math.Abs(objSplatter.Bounds.Top - -150) < 1, objSplatter.Bounds.ToString)
            ' Saved and read back the same
            Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "splatter" & Document.EXTENSION)
            Misc.AM.CurrentDocument.SaveToFile(strFile)
            Dim objRead As Shape = Document.FromFile(strFile, False)(0)(0)
            Assert.Equal(Shape.Shapes.Splatter, objRead.Shape)
            Assert.True(objRead.IdenticalTo(objSplatter))
            Assert.True(objRead.HitTest(New PointF(100, -50), 1, True))
        End Using
    End Sub

    ''' <summary>
    ''' The stamp tool offers the images of the Stamps folders: cancelled, its clicks leave
    ''' nothing; with an image chosen, a click places it, drawn within the stamp's bounds.
    ''' </summary>
    <Fact>
    Public Sub Stamp_ChosenFromAFolder_PlacedAndDrawn()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim strFolder As String = Path.Combine(Misc.AM.SharedFolder, "Stamps", "Shapes")
            Directory.CreateDirectory(strFolder)
            Using bmp As New Bitmap(60, 60)
                Using gr As Graphics = Graphics.FromImage(bmp)
                    gr.Clear(Color.Red)
                End Using
                bmp.Save(Path.Combine(strFolder, "red.png"), Imaging.ImageFormat.Png)
            End Using
            For Each bolChoose As Boolean In {False, True}
                FormsDriver.WhileShown(Of Form)(Function()
                                                    UseTool(frm, objView, Shape.Shapes.Stamp, New PointF(60, -60), New PointF(60, -60))
                                                    Return DialogResult.None
                                                End Function,
                                                Sub(dlg)
                                                    If bolChoose Then FormsDriver.Find(Of ListView)(dlg).Items(0).Selected = True
                                                    FormsDriver.Click(DirectCast(If(bolChoose, dlg.AcceptButton, dlg.CancelButton), Control))
                                                End Sub)
            Next
            Dim objPage As Page = objView.CurrentPage
            Dim rctStamp As RectangleF = objPage.Shapes.Single(Function(X) X.Shape = Shape.Shapes.Stamp).Bounds
            ' The thumbnail's pixel of a page point is (X, Y + page height) × scale
            Dim sngScale As Single = 800 / Math.Max(objPage.Size.Width, objPage.Size.Height)
            Dim rctPixels As Rectangle = Rectangle.Round(New RectangleF(rctStamp.X * sngScale, (rctStamp.Y + objPage.Size.Height) * sngScale, rctStamp.Width * sngScale, rctStamp.Height * sngScale))
            Using bmpThumbnail As Bitmap = objPage.GenerateThumbnail(800, 96)
                Dim intRed As Integer = CountPixels(bmpThumbnail, rctPixels, Function(X) X.ToArgb = Color.Red.ToArgb)
                Assert.True(intRed > rctPixels.Width * rctPixels.Height * 0.9, intRed & " of " & rctPixels.ToString)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A splatter in an area already splattered gives that fill its colour, as one undoable
    ''' change, and the tool is ready for the next click.
    ''' </summary>
    <Fact>
    Public Sub Splatter_InASplatteredArea_RecoloursIt()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(-5, -150), New PointF(objPage.Size.Width + 5, -150))
            UseTool(frm, objView, Shape.Shapes.Splatter, New PointF(100, -50))
            Dim objSplatter As Shape = objPage.Shapes.Single(Function(X) X.Shape = Shape.Shapes.Splatter)
            ' The fill made red, then a splatter clicked inside it.
            objPage.SelectOnly(objSplatter)
            frm.SetStyle(Parameters.FillColour, Color.Red.ToArgb)
            objPage.ClearSelection()
            objView.ClickAt(New PointF(60, -80), EditableView.ClickPosition.Sources.Pointer, False, False)
            Assert.Equal(2, objPage.Count)
            Assert.Equal(Shape.FillStyleC.DEFAULTCOLOUR.ToArgb, objSplatter.FillStyle.Colour.ToArgb)
            ' The next click, above the line, fills that area.
            objView.ClickAt(New PointF(100, -160), EditableView.ClickPosition.Sources.Pointer, False, False)
            Assert.Equal(3, objPage.Count)
            Assert.True(objPage.Shapes.Any(Function(X) X IsNot objSplatter AndAlso X.HitTest(New PointF(100, -160), 1, True)))
            ' Undone: that fill goes, then the first has its old colour again.
            frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton)
            Assert.True(frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton))
            Assert.Equal(Color.Red.ToArgb, objSplatter.FillStyle.Colour.ToArgb)
        End Using
    End Sub

    ''' <summary>
    ''' A splatter below an infinite line fills the area between it and the page's edges.
    ''' </summary>
    <Fact>
    Public Sub Splatter_BelowAnInfiniteLine_FillsTheAreaBelowIt()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            UseTool(frm, objView, Shape.Shapes.InfiniteLine, New PointF(20, -150), New PointF(180, -150))
            UseTool(frm, objView, Shape.Shapes.Splatter, New PointF(100, -50))
            Dim objSplatter As Shape = objPage.Shapes.Single(Function(X) X.Shape = Shape.Shapes.Splatter)
            Assert.True(objSplatter.HitTest(New PointF(10, -140), 1, True))
            Assert.False(objSplatter.HitTest(New PointF(100, -160), 1, True))
        End Using
    End Sub

    ''' <summary>
    ''' The transformation tools on a selected line: moved by the pointer's movement, copied (the
    ''' copy moved, the line left), rotated a quarter turn about a centre; each undone. A hundred
    ''' grid scaled to half has cells of half the size.
    ''' </summary>
    <Fact>
    Public Sub Transformations_MoveCopyRotate_AndUndo()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(50, -50), New PointF(90, -50))
            Dim objLine As Shape = objPage.Shapes.Single
            Dim aOriginal() As PointF = objLine.Vertices.ToArray

            ' Move: from a point to another; the line follows.
            objPage.SelectOnly(objLine)
            UseTool(frm, objView, Shape.Shapes.TransformMove, New PointF(60, -50), New PointF(70, -80))
            AssertPoints({New PointF(60, -80), New PointF(100, -80)}, objLine.Vertices)
            Assert.True(frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton))
            AssertPoints(aOriginal, objLine.Vertices)

            ' Copy: a second line where the first would have gone.
            objPage.SelectOnly(objLine)
            UseTool(frm, objView, Shape.Shapes.TransformCopy, New PointF(60, -50), New PointF(60, -100))
            Assert.Equal(2, objPage.Count)
            AssertPoints(aOriginal, objLine.Vertices)
            AssertPoints({New PointF(50, -100), New PointF(90, -100)}, objPage.Shapes.Single(Function(X) X IsNot objLine).Vertices)
            Assert.True(frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton))
            Assert.Same(objLine, objPage.Shapes.Single)

            ' Rotate: the centre, a start on the ray to (90, -50), then a quarter turn clockwise.
            objPage.SelectOnly(objLine)
            UseTool(frm, objView, Shape.Shapes.TransformRotate, New PointF(50, -50), New PointF(70, -50), New PointF(50, -30))
            AssertPoints({New PointF(50, -50), New PointF(50, -10)}, objLine.Vertices)
            Assert.True(frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton))
            AssertPoints(aOriginal, objLine.Vertices)

            ' Scale: about the grid's corner, from 40 to 20 along its top.
            UseTool(frm, objView, Shape.Shapes.HundredGrid, New PointF(20, -250))
            Dim objGrid As HundredGrid = objPage.Shapes.OfType(Of HundredGrid).Single
            Dim rctCell As RectangleF = objGrid.CellBounds(1)
            objPage.SelectOnly(objGrid)
            UseTool(frm, objView, Shape.Shapes.TransformScale, rctCell.Location, rctCell.Location + New SizeF(40, 0), rctCell.Location + New SizeF(20, 0))
            Assert.Equal(rctCell.Width / 2, objGrid.CellBounds(1).Width, 2)
        End Using
    End Sub

    ''' <summary>
    ''' The pixels of a bitmap's area that fit.
    ''' </summary>
    Private Shared Function CountPixels(ByVal bmp As Bitmap, ByVal rct As Rectangle, ByVal fnFits As Func(Of Color, Boolean)) As Integer
        Dim intCount As Integer = 0
        For intX As Integer = rct.Left To rct.Right - 1
            For intY As Integer = rct.Top To rct.Bottom - 1
                If fnFits(bmp.GetPixel(intX, intY)) Then intCount += 1
            Next
        Next
        Return intCount
    End Function

    Private Shared Sub AssertPoints(ByVal aExpected As IEnumerable(Of PointF), ByVal aActual As IEnumerable(Of PointF))
        Assert.Equal(aExpected.Count, aActual.Count)
        For intIndex As Integer = 0 To aExpected.Count - 1
            Assert.True(Shape.DirtyDistance(aExpected(intIndex), aActual(intIndex)) < 0.01, String.Join(" ", aActual) & " expected " & String.Join(" ", aExpected))
        Next
    End Sub

    ''' <summary>
    ''' The scissors cut a line they cross into two, beside a number grid in their box, and undo
    ''' joins it again.
    ''' </summary>
    <Fact>
    Public Sub Scissors_CutALine_AndUndo()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(50, -50), New PointF(90, -50))
            Dim objLine As Shape = objPage.Shapes.Single
            ' A number grid (which is not cut) within the cut's box.
            frm.PerformAction(New Config.Action(Shape.Shapes.NumberGrid))
            objView.ClickAt(New PointF(70, -40), EditableView.ClickPosition.Sources.Pointer, False, False)
            Press(objView, Keys.D7, "7"c)
            objView.ConcludeOngoing(True)

            UseTool(frm, objView, Shape.Shapes.Scissors, New PointF(70, -70), New PointF(70, -30))
            Dim aPieces() As Shape = objPage.Shapes.Where(Function(X) X.Shape = Shape.Shapes.Line).OrderBy(Function(X) X.Bounds.Left).ToArray
            Assert.Equal(2, aPieces.Length)
            AssertPoints({New PointF(50, -50), New PointF(70, -50)}, aPieces(0).Vertices)
            AssertPoints({New PointF(70, -50), New PointF(90, -50)}, aPieces(1).Vertices)
            Assert.True(frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton))
            Assert.Same(objLine, objPage.Shapes.Single(Function(X) X.Shape = Shape.Shapes.Line))
        End Using
    End Sub

    ''' <summary>
    ''' The protractor is centred where it is first clicked, its radius reaching the third click.
    ''' </summary>
    <Fact>
    Public Sub Protractor_CentredOnItsFirstClick()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.Protractor, New PointF(100, -100), New PointF(160, -100), New PointF(100, -160))
            Dim objProtractor As Shape = objView.CurrentPage.Shapes.Single
            Assert.Equal(New PointF(100, -100), objProtractor.Middle)
            Assert.True(objProtractor.HitTest(New PointF(100, -150), 1, True) AndAlso Not objProtractor.HitTest(New PointF(100, -170), 1, True))
            ' Swept three quarters of a turn, the whole disc is drawn and can be clicked.
            objView.CurrentPage.Shapes.Clear()
            frm.PerformAction(New Config.Action(Shape.Shapes.Protractor))
            objView.ClickAt(New PointF(100, -100), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.ClickAt(New PointF(160, -100), EditableView.ClickPosition.Sources.Pointer, False, False)
            For Each pt As PointF In {New PointF(100, -160), New PointF(40, -100), New PointF(100, -40)}
                objView.FloatAt(pt, EditableView.ClickPosition.Sources.Pointer)
            Next
            objView.ClickAt(New PointF(100, -40), EditableView.ClickPosition.Sources.Pointer, False, False)
            Assert.True(objView.CurrentPage.Shapes.Single.HitTest(New PointF(130, -70), 1, True))
        End Using
    End Sub

    ''' <summary>
    ''' What the editor shows below the drawing (the prompts and the measurement).
    ''' </summary>
    Private Shared Function Shown(ByVal frm As frmMain) As List(Of String)
        Return FormsDriver.Field(Of StatusStrip)(frm, "ssPrompts").Items.Cast(Of ToolStripItem).Select(Function(X) X.Text).ToList
    End Function

    ''' <summary>
    ''' The prompts of a line being made are shown, and none once Show_Prompts is switched off.
    ''' </summary>
    <Fact>
    Public Sub Prompts_OfTheShapeBeingMade_UnlessSwitchedOff()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            frm.PerformAction(New Config.Action(Shape.Shapes.Line))
            objView.ClickAt(New PointF(20, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            Assert.Equal({Strings.Item("Line_Choose"), Strings.Item("Line_Finish"), Strings.Item("CancelAll")}, Shown(frm).Take(3))
            Config.User(0).Write(Config.Show_Prompts, False)
            Engine.OnSettingsChanged()
            Assert.DoesNotContain(Strings.Item("Line_Choose"), Shown(frm))
        End Using
    End Sub

    ''' <summary>
    ''' The measurement of the selected shape is shown: a protractor's angle, a line's length in the
    ''' unit chosen on the Display page.
    ''' </summary>
    <Fact>
    Public Sub Measurement_AngleAndLengthInTheChosenUnit()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.Protractor, New PointF(100, -100), New PointF(160, -100), New PointF(100, -160))
            Assert.Contains(Geometry.FormatAngle(CSng(Math.PI / 2)), Shown(frm))
            Config.User(0).Write(Config.Units, 2)
            Engine.OnSettingsChanged()
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(20, -50), New PointF(71, -50))
            Assert.Contains(Strings.Item("Info_Length") & ": 2.0 " & Strings.Item("inch"), Shown(frm))
        End Using
    End Sub

    ''' <summary>
    ''' A key given an action on the Keys page performs it: here it chooses its tool.
    ''' </summary>
    <Fact>
    Public Sub AssignedKey_ChoosesItsTool()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Config.User(0).Write(Config.KeyKey(Keys.F7), New Config.Action(Shape.Shapes.Protractor).ToString)
            Engine.OnSettingsChanged()
            GetType(frmMain).GetMethod("ProcessCmdKey", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {New Message, Keys.F7})
            Assert.Equal(Shape.Shapes.Protractor, objView.Tool)
        End Using
    End Sub

    ''' <summary>
    ''' A number arc line: Space starts an arc at the line's start, a click ends it; Enter gives
    ''' the arc's text the caret, and what is typed there appears once.
    ''' </summary>
    <Fact>
    Public Sub NumberArc_MadeAndLabelled()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.NumberArcLine, New PointF(20, -50), New PointF(180, -50))
            Dim objLine As NumberArcLine = objPage.Shapes.OfType(Of NumberArcLine).Single
            objPage.SelectOnly(objLine)
            Press(objView, Keys.Space, " "c)
            objView.FloatAt(New PointF(60, -50), EditableView.ClickPosition.Sources.Pointer)
            objView.ClickAt(New PointF(60, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            Dim objArc As Shape = DirectCast(objLine, IShapeContainer).Contents.Single
            ' From the line's start to the click (its ends are its own, not the base Vertices).
            Assert.True(Math.Abs(objArc.Bounds.Left - 20) < 3 AndAlso Math.Abs(objArc.Bounds.Right - 60) < 3, objArc.Bounds.ToString)
            objPage.SelectOnly(objArc)
            Press(objView, Keys.Enter, ChrW(0))
            Assert.True(objArc.HasCaret)
            Press(objView, Keys.D4, "4"c)
            Press(objView, Keys.D2, "2"c)
            Press(objView, Keys.Back, ChrW(0))
            Press(objView, Keys.D0, "0"c)
            Assert.Equal("40", objArc.Text.Replace(vbCr, "").Replace(vbLf, ""))
            ' Escape ends the typing; the line is saved with its arc and label.
            Press(objView, Keys.Escape, ChrW(0))
            Assert.False(objArc.HasCaret)
            Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "arcs" & Document.EXTENSION)
            Misc.AM.CurrentDocument.SaveToFile(strFile)
            Dim objRead As NumberArcLine = Document.FromFile(strFile, False)(0).Shapes.OfType(Of NumberArcLine).Single
            Dim objReadArc As Shape = DirectCast(objRead, IShapeContainer).Contents.Single
            Assert.Equal("40", objReadArc.Text.Replace(vbCr, "").Replace(vbLf, ""))
            Assert.Same(objRead, objReadArc.Parent)
            ' The typing is undone as one change of the line.
            Assert.True(frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton))
            Assert.Equal("", DirectCast(objLine, IShapeContainer).Contents.Single.Text.Replace(vbCr, "").Replace(vbLf, ""))
        End Using
    End Sub

    <Fact>
    Public Sub Style_SetOnSelection_AndUndone()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            frm.PerformAction(New Config.Action(Shape.Shapes.Line))
            objView.ClickAt(New PointF(20, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.ClickAt(New PointF(80, -60), EditableView.ClickPosition.Sources.Pointer, False, False)
            Dim objLine As Shape = objView.CurrentPage.Shapes.Single
            frm.PerformAction(New Config.Action(Parameters.LineColour, Color.Red.ToArgb))
            Assert.Equal(Color.Red.ToArgb, objLine.LineStyle.Colour.ToArgb)
            frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton)
            Assert.Equal(Color.Black.ToArgb, objLine.LineStyle.Colour.ToArgb)
            ' Black again for the lines of the other tests
            frm.PerformAction(New Config.Action(Parameters.LineColour, Color.Black.ToArgb))
        End Using
    End Sub

    ''' <summary>
    ''' The toolbar offers the tools the worksheet and the user's settings leave switched on, and
    ''' follows a change of the settings.
    ''' </summary>
    <Fact>
    Public Sub Toolbar_OffersTheEnabledTools()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objDocument As New Document(False)
            objDocument.GetCreateUserSettings(Nothing).Write(Config.ShapeEnableKey(Shape.Shapes.Protractor), False)
            Misc.AM.CurrentDocument = objDocument
            frm.DisplayDocument(objDocument)
            Dim fnOffered = Function(eTool As Shape.Shapes) FormsDriver.Field(Of ToolStrip)(frm, "tbTools").Items.Cast(Of ToolStripItem).Single(Function(X) Equals(X.Tag, eTool)).Available
            Assert.False(fnOffered(Shape.Shapes.Protractor))
            Assert.True(fnOffered(Shape.Shapes.Line))
            Config.User(0).Write(Config.ShapeEnableKey(Shape.Shapes.Line), False)
            Engine.OnSettingsChanged()
            Assert.False(fnOffered(Shape.Shapes.Line))
        End Using
    End Sub

    ''' <summary>
    ''' A colour button of the fill colour palette colours the selected shape, as one undoable
    ''' change, and the next shape started takes the colour.
    ''' </summary>
    <Fact>
    Public Sub FillColourPalette_ColoursTheSelection_AndNewShapes()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            UseTool(frm, objView, Shape.Shapes.Pie, New PointF(50, -50), New PointF(80, -50), New PointF(50, -80))
            Dim objPie As Shape = objView.CurrentPage.Shapes.Single
            Dim objPalette As ButtonPalette = FormsDriver.Find(Of ButtonPalette)(frm, Function(X) X.Palette.PalettePurpose.Parameter = Parameters.FillColour)
            Dim fnButton = Function(col As Color) FormsDriver.Find(Of RoundButton)(objPalette, Function(X) New Config.Action(Parameters.FillColour, col.ToArgb).Equals(X.Tag))
            FormsDriver.Click(fnButton(Color.Red))
            Assert.Equal(Color.Red.ToArgb, objPie.FillStyle.Colour.ToArgb)
            frm.PerformVerb(frmMain.Verbs.Undo, EditableView.ClickPosition.Sources.VerbButton)
            Assert.NotEqual(Color.Red.ToArgb, objPie.FillStyle.Colour.ToArgb)
            UseTool(frm, objView, Shape.Shapes.Pie, New PointF(150, -50), New PointF(180, -50), New PointF(150, -80))
            Assert.Equal(Color.Red.ToArgb, objView.CurrentPage.Shapes.Last.FillStyle.Colour.ToArgb)
            ' No fill again for the shapes of the other tests
            FormsDriver.Click(fnButton(Color.Transparent))
        End Using
    End Sub

    <Fact>
    Public Sub Palette_SwitchedOff_NotShown()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            frm.Show()
            Dim objPalette As ButtonPalette = FormsDriver.Find(Of ButtonPalette)(frm, Function(X) X.Palette.PalettePurpose.Parameter = Parameters.LineColour)
            Assert.True(objPalette.Visible)
            Config.User(0).Write(Config.ShowPaletteKey(Parameters.LineColour), False)
            Engine.OnSettingsChanged()
            Assert.False(objPalette.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' The toolbar shows the verbs listed for it (the system's defaults here) at the buttons' size.
    ''' </summary>
    <Fact>
    Public Sub Toolbar_FollowsItsVerbsAndButtonSize()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Config.SystemConfig.InitialiseAsDefaultSystem()
            Engine.OnSettingsChanged()
            Dim fnButton = Function(eVerb As frmMain.Verbs) FormsDriver.Field(Of ToolStrip)(frm, "tbTools").Items.Cast(Of ToolStripItem).Single(Function(X) Equals(X.Tag, eVerb))
            Assert.True(fnButton(frmMain.Verbs.Undo).Available)
            Config.User(0).Write(Config.ToolbarIncludeKey(frmMain.Verbs.Undo), False)
            Config.User(0).Write(Config.Toolbar_ButtonSize, 60)
            Engine.OnSettingsChanged()
            Assert.False(fnButton(frmMain.Verbs.Undo).Available)
            Assert.Equal(New Size(60, 60), fnButton(frmMain.Verbs.Redo).Size)
        End Using
    End Sub

    ''' <summary>
    ''' At the editor's own size (here after a smaller one) every toolbar button offered
    ''' lies within the bar and over no other, or in the overflow drop-down.
    ''' </summary>
    <Fact>
    Public Sub Toolbar_EveryButtonHasItsPlace()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Config.SystemConfig.InitialiseAsDefaultSystem()
            Engine.OnSettingsChanged()
            frm.Size = New Size(1000, 750)
            frm.Show()
            Application.DoEvents()
            Dim tbTools As ToolStrip = FormsDriver.Field(Of ToolStrip)(frm, "tbTools")
            Dim colShown As List(Of ToolStripItem) = tbTools.Items.Cast(Of ToolStripItem).Where(Function(X) X.Available AndAlso X.Placement <> ToolStripItemPlacement.Overflow).ToList
            For Each btn As ToolStripItem In colShown
                Assert.True(btn.Placement = ToolStripItemPlacement.Main AndAlso tbTools.ClientRectangle.Contains(btn.Bounds) AndAlso Not colShown.Any(Function(X) X IsNot btn AndAlso X.Bounds.IntersectsWith(btn.Bounds)), btn.ToolTipText & " " & btn.Bounds.ToString)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The number pad and the keyboard leave the whole page in view above them: a click
    ''' near the page's foot reaches the view and places a point.
    ''' </summary>
    <Fact>
    Public Sub Pads_LeaveThePageFootToClick()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Engine.OnSettingsChanged()
            frm.Show()
            frm.PerformVerb(frmMain.Verbs.ZoomPage, EditableView.ClickPosition.Sources.VerbButton)
            frm.PerformAction(New Config.Action(Shape.Shapes.Line))
            Cursor.Position = objView.PointToScreen(Point.Round(objView.DataToClient(New PointF(100, -3))))
            Dim ctrUnder As Control = frmMain.YoungestChildUnderMouse(frm)
            For Each strEvent As String In {"OnMouseDown", "OnMouseUp"}
                Dim pt As Point = ctrUnder.PointToClient(Cursor.Position)
                GetType(Control).GetMethod(strEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ctrUnder, {New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0)})
            Next
            Assert.NotNull(objView.CurrentShape)
        End Using
    End Sub

    ''' <summary>
    ''' The toolbar's snap buttons (while Show_ToolbarSnap is on) set the view's snap
    ''' mode, the current one checked.
    ''' </summary>
    <Fact>
    Public Sub SnapButton_SetsTheSnapMode()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Engine.OnSettingsChanged()
            Dim fnButton = Function(eSnap As Shape.SnapModes) FormsDriver.Field(Of ToolStrip)(frm, "tbTools").Items.OfType(Of ToolStripButton).Single(Function(X) Equals(X.Tag, New Config.Action(Parameters.Action_Snap, CInt(eSnap))))
            Assert.True(fnButton(Shape.SnapModes.Grid).Available)
            fnButton(Shape.SnapModes.Grid).PerformClick()
            Assert.Equal(Shape.SnapModes.Grid, objView.SnapMode)
            Assert.True(fnButton(Shape.SnapModes.Grid).Checked AndAlso Not fnButton(Shape.SnapModes.Off).Checked)
            Config.User(0).Write(Config.Show_ToolbarSnap, False)
            Engine.OnSettingsChanged()
            Assert.False(fnButton(Shape.SnapModes.Grid).Available)
        End Using
    End Sub

    ''' <summary>
    ''' A page's background picture (as the background wizard gives it) is drawn in the scaled
    ''' drawing of a thumbnail, over the top of the page where it fits.
    ''' </summary>
    <Fact>
    Public Sub BackgroundImage_DrawnScaled()
        TestApplication.Create("Ann")
        Dim objDocument As New Document(False)
        Using bmp As New Bitmap(40, 20)
            Using gr As Graphics = Graphics.FromImage(bmp)
                gr.Clear(Color.Red)
            End Using
            objDocument(0).BackgroundImage = objDocument.AddSharedBitmapFromMemoryImage(New MemoryImage(bmp), Nothing)
        End Using
        Using bmpThumbnail As Bitmap = objDocument(0).GenerateThumbnail(300, 96)
            ' The picture is half as high as the page is wide
            Dim intRed As Integer = CountPixels(bmpThumbnail, New Rectangle(0, 0, bmpThumbnail.Width, bmpThumbnail.Width \ 2 - 1), Function(X) X.ToArgb = Color.Red.ToArgb)
            Assert.True(intRed > bmpThumbnail.Width * (bmpThumbnail.Width \ 2 - 1) * 0.9, intRed.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub HitTest_TopShapeFirst_AndOutlineTolerance()
        TestApplication.Create("Ann")
        Dim objPage As New Page
        Dim objA As New Line With {.Vertices = New List(Of PointF) From {New PointF(0, -50), New PointF(100, -50)}}
        Dim objB As New Line With {.Vertices = New List(Of PointF) From {New PointF(50, 0), New PointF(50, -100)}}
        objPage.AddNew(objA, Nothing)
        objPage.AddNew(objB, Nothing)
        ' Where both cross, the one added last (on top) is found; HitTestAll finds both.
        Assert.Same(objB, objPage.HitTest(New PointF(50, -50), 1))
        Assert.Equal(2, objPage.HitTestAll(New PointF(50, -50), 1).Count)
        ' A few pixels away still hits at a low zoom, not at a high one.
        Assert.Same(objA, objPage.HitTest(New PointF(10, -51.5F), 2))
        Assert.Null(objPage.HitTest(New PointF(10, -51.5F), 20))
        ' A protected shape is not selected.
        objB.Protect = Shape.ProtectOptions.Protect
        Assert.Same(objA, objPage.HitTest(New PointF(50, -50), 1))
    End Sub

    <Fact>
    Public Sub Intersections_RecordedOnBothShapes()
        TestApplication.Create("Ann")
        Dim objPage As New Page
        Dim objA As New Line With {.Vertices = New List(Of PointF) From {New PointF(0, -50), New PointF(100, -50)}}
        Dim objB As New Line With {.Vertices = New List(Of PointF) From {New PointF(30, 0), New PointF(30, -100)}}
        objPage.AddNew(objA, Nothing)
        objPage.AddNew(objB, Nothing)
        Dim objCrossing As Intersection = objA.Intersections.Single
        Assert.Same(objCrossing, objB.Intersections.Single)
        Assert.True(Geometry.ApproxEqual(New PointF(30, -50), objCrossing.Position))
        Assert.Same(objB, objCrossing.OtherShape(objA))
        ' Deleting one shape takes the crossing off the other.
        objPage.Delete(objB, Nothing)
        Assert.Empty(objA.Intersections)
    End Sub

    <Fact>
    Public Sub Snapping_ToGridAndToShapes()
        TestApplication.Create("Ann")
        Dim objPage As New Page
        objPage.Paper = Paper.CreateNew(Paper.Papers.Square, Nothing)
        Dim objGrid As New EditableView.ClickPosition(New PointF(23, -38), objPage, 2, Shape.SnapModes.Grid, Shape.SnapModes.Grid, Nothing, EditableView.ClickPosition.Sources.Pointer)
        Assert.Equal(New PointF(20, -40), objGrid.Snapped)
        Dim objLine As New Line With {.Vertices = New List(Of PointF) From {New PointF(10, -10), New PointF(90, -10)}}
        objPage.AddNew(objLine, Nothing)
        ' Near the end of the line the point snaps to it; far away it stays.
        Dim objNear As New EditableView.ClickPosition(New PointF(91, -11), objPage, 2, Shape.SnapModes.Shape, Shape.SnapModes.Shape, Nothing, EditableView.ClickPosition.Sources.Pointer)
        Assert.Equal(New PointF(90, -10), objNear.Snapped)
        Dim objFar As New EditableView.ClickPosition(New PointF(50, -60), objPage, 2, Shape.SnapModes.Shape, Shape.SnapModes.Shape, Nothing, EditableView.ClickPosition.Sources.Pointer)
        Assert.Equal(New PointF(50, -60), objFar.Snapped)
        ' Angles snap to 15 degree steps about the base point.
        Dim ptSnapped As PointF = Geometry.AngleSnapPoint(New PointF(100, -2), New PointF(0, 0), -1)
        Assert.True(Geometry.ApproxEqual(New PointF(100, 0), ptSnapped))
    End Sub

    ''' <summary>
    ''' With Angle_45, a line's end dragged with angle snapping turns in 45 degree steps.
    ''' </summary>
    <Fact>
    Public Sub Angle45_SnapsAngleIn45DegreeSteps()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(50, -50), New PointF(90, -50))
            Config.User(0).Write(Config.Angle_45, True)
            Engine.OnSettingsChanged()
            objView.SnapMode = Shape.SnapModes.Angle
            frm.PerformAction(New Config.Action(Shape.Shapes.Selector))
            objView.ClickAt(New PointF(90, -50), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.FloatAt(New PointF(90, -70), EditableView.ClickPosition.Sources.Pointer)
            objView.ConcludeOngoing(True)
            ' 63 degrees from straight up goes to 45 (to 60 in 15 degree steps), its length along it.
            AssertPoints({New PointF(50, -50), New PointF(80, -80)}, objView.CurrentPage.Shapes.Single.Vertices)
        End Using
    End Sub

    ''' <summary>
    ''' With angle snapping, a rotation turns in steps of 15 degrees.
    ''' </summary>
    <Fact>
    Public Sub Rotate_WithAngleSnapping_TurnsInSteps()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(50, -50), New PointF(90, -50))
            Dim objLine As Shape = objView.CurrentPage.Shapes.Single
            objView.CurrentPage.SelectOnly(objLine)
            objView.SnapMode = Shape.SnapModes.Angle
            ' The centre, a start on the line, then 63 degrees swept, which goes to 60.
            UseTool(frm, objView, Shape.Shapes.TransformRotate, New PointF(50, -50), New PointF(70, -50), New PointF(60, -30))
            Assert.Equal(150, Geometry.Degrees(Geometry.VectorAngle(objLine.Vertices(0), objLine.Vertices(1))), 2)
        End Using
    End Sub

    ''' <summary>
    ''' With Selection_Bounds, the view draws a rectangle round the selected shapes' bounds.
    ''' </summary>
    <Fact>
    Public Sub SelectionBounds_DrawnRoundTheSelection()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(50, -150), New PointF(90, -190))
            Config.User(0).Write(Config.Selection_Bounds, True)
            Engine.OnSettingsChanged()
            ' The middle of the bounds' lower edge, away from the line.
            Dim pt As Point = Point.Round(objView.DataToClient(New PointF(70, objView.CurrentPage.Shapes.Single.Bounds.Bottom)))
            Using bmp As New Bitmap(objView.Width, objView.Height)
                Using gr As Graphics = Graphics.FromImage(bmp)
                    GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(objView, {New PaintEventArgs(gr, objView.ClientRectangle)})
                End Using
                Assert.True(CountPixels(bmp, New Rectangle(pt.X - 3, pt.Y - 3, 7, 7), Function(X) X.R > 200 AndAlso X.B < 128) > 0)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' With Transform_Copy, the move tool starts as a copy: the selected line stays, a copy moves.
    ''' </summary>
    <Fact>
    Public Sub TransformCopy_MoveToolStartsAsCopy()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            objView.SnapMode = Shape.SnapModes.Off
            UseTool(frm, objView, Shape.Shapes.Line, New PointF(50, -50), New PointF(90, -50))
            Dim objLine As Shape = objPage.Shapes.Single
            Config.User(0).Write(Config.Transform_Copy, True)
            Engine.OnSettingsChanged()
            UseTool(frm, objView, Shape.Shapes.TransformMove, New PointF(60, -50), New PointF(60, -100))
            Assert.Equal(2, objPage.Count)
            AssertPoints({New PointF(50, -50), New PointF(90, -50)}, objLine.Vertices)
        End Using
    End Sub

    ''' <summary>
    ''' The protractor's measuring line is drawn in the Measure_Indicator_Colour.
    ''' </summary>
    <Fact>
    Public Sub Protractor_MeasuringLineInTheIndicatorColour()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            objView.SnapMode = Shape.SnapModes.Off
            Config.User(0).Write(Config.Measure_Indicator_Colour, Color.Lime.ToArgb)
            UseTool(frm, objView, Shape.Shapes.Protractor, New PointF(100, -100), New PointF(160, -100), New PointF(142.4F, -142.4F))
            Dim objPage As Page = objView.CurrentPage
            ' Halfway out along the 45 degrees measured; the thumbnail's pixel of a page point is (X, Y + page height) × scale
            Dim sngScale As Single = 800 / Math.Max(objPage.Size.Width, objPage.Size.Height)
            Dim pt As Point = Point.Round(New PointF(121.2F * sngScale, (-121.2F + objPage.Size.Height) * sngScale))
            Using bmp As Bitmap = objPage.GenerateThumbnail(800, 96)
                Assert.True(CountPixels(bmp, New Rectangle(pt.X - 3, pt.Y - 3, 7, 7), Function(X) X.G > 200 AndAlso X.R < 100 AndAlso X.B < 100) > 0)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A press dragged and released places the next point where it is released; a click places
    ''' one point; with Allow_Drag_Placement off, a drag places none.
    ''' </summary>
    <Fact>
    Public Sub DragPlacement_PressDragAndRelease()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            objView.SnapMode = Shape.SnapModes.Off
            Dim fnMouse = Sub(strEvent As String, pt As Point) GetType(Control).GetMethod(strEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(objView, {New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0)})
            frm.PerformAction(New Config.Action(Shape.Shapes.Line))
            fnMouse("OnMouseDown", New Point(100, 100))
            fnMouse("OnMouseMove", New Point(200, 100))
            fnMouse("OnMouseUp", New Point(200, 100))
            AssertPoints({objView.MouseToData(New Point(100, 100)), objView.MouseToData(New Point(200, 100))}, objPage.Shapes.Single.Vertices)
            ' A click (the pointer moving a pixel) starts the next line only; a second click ends it.
            fnMouse("OnMouseDown", New Point(100, 200))
            fnMouse("OnMouseUp", New Point(101, 200))
            Assert.Equal(1, objPage.Count)
            fnMouse("OnMouseMove", New Point(200, 200))
            fnMouse("OnMouseDown", New Point(200, 200))
            fnMouse("OnMouseUp", New Point(200, 200))
            Assert.Equal(2, objPage.Count)
            Config.User(0).Write(Config.Allow_Drag_Placement, False)
            Engine.OnSettingsChanged()
            fnMouse("OnMouseDown", New Point(100, 300))
            fnMouse("OnMouseMove", New Point(200, 300))
            fnMouse("OnMouseUp", New Point(200, 300))
            Assert.Equal(2, objPage.Count)
            Assert.NotNull(objView.CurrentShape)
        End Using
    End Sub

End Class
