''' <summary>
''' Worksheets saved and opened again, with the shapes of the files on them.
''' </summary>
Public Class ShapesDocumentTests

    Private Shared Function Click(ByVal objPage As Page, ByVal x As Single, ByVal y As Single) As EditableView.ClickPosition
        Return New EditableView.ClickPosition(New PointF(x, y), objPage, 4, Shape.SnapModes.Off, Shape.SnapModes.Off, Nothing, EditableView.ClickPosition.Sources.Pointer)
    End Function

    ''' <summary>
    ''' Shapes made through their verbs, as the editor makes them.
    ''' </summary>
    Private Shared Function Make(ByVal objShape As Shape, ByVal objPage As Page, ByVal ParamArray aClicks() As PointF) As Shape
        objShape.DefaultStylesApplied()
        Dim eResult As Shape.VerbResult = objShape.Start(Click(objPage, aClicks(0).X, aClicks(0).Y))
        For intIndex As Integer = 1 To aClicks.Length - 1
            objShape.Float(Click(objPage, aClicks(intIndex).X, aClicks(intIndex).Y))
            eResult = objShape.Choose(Click(objPage, aClicks(intIndex).X, aClicks(intIndex).Y))
        Next
        Assert.True(eResult = Shape.VerbResult.Completed OrElse eResult = Shape.VerbResult.Spawn, objShape.Shape.ToString & " " & eResult.ToString)
        objPage.AddNew(objShape, Nothing)
        Return objShape
    End Function

    <Fact>
    Public Sub Document_SavedAndReopened_Equal()
        TestApplication.Create("Ann")
        Dim objDocument As New Document(False)
        Dim objPage As Page = objDocument(0)
        objPage.Paper = Paper.CreateNew(Paper.Papers.Graph, Nothing)
        Dim objLine As Shape = Make(New Arrow, objPage, New PointF(10, -20), New PointF(90, -40))
        Make(New Pie, objPage, New PointF(100, -100), New PointF(130, -100), New PointF(100, -70))
        Make(New NumberLine, objPage, New PointF(20, -200), New PointF(180, -200))
        Dim objEquation As Shape = Make(New Equation, objPage, New PointF(30, -150))
        objEquation.TextType("x+1")
        Shape.CaretDestroy()
        objDocument.AddPage(objPage, Nothing)
        objDocument.Info.Topic = "Fractions"

        Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "test" & Document.EXTENSION)
        objDocument.SaveToFile(strFile)
        Dim objRead As Document = Document.FromFile(strFile, False)

        Assert.True(objRead.IdenticalTo(objDocument))
        Assert.Equal(2, objRead.Count)
        Assert.Equal({Shape.Shapes.Line, Shape.Shapes.Pie, Shape.Shapes.NumberLine, Shape.Shapes.Equation}, objRead(0).Shapes.Select(Function(X) X.Shape).ToArray)
        Assert.Equal(objLine.Vertices, objRead(0)(0).Vertices)
        Assert.Equal("x+1", objRead(0)(3).Text)
        Assert.Equal("Fractions", objRead.Info.Topic)
        Assert.Equal(Paper.Papers.Graph, objRead(0).Paper.PaperType)
        Assert.Same(objRead(0), objRead(0)(1).Parent)
        ' The file carries a preview of the first page.
        Assert.NotNull(Document.GetFilePreview(strFile))
        Assert.True(Document.IsSplashExtension(Path.GetExtension(strFile)))
    End Sub

    <Fact>
    Public Sub Document_NotSplash_Refused()
        TestApplication.Create("Ann")
        Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "other.splash")
        File.WriteAllText(strFile, "not a worksheet at all")
        Assert.ThrowsAny(Of Exception)(Sub() Document.FromFile(strFile, False))
    End Sub

    ''' <summary>
    ''' A worksheet of the older format (.mth): its squared paper and the line of a group are read
    ''' into a new worksheet, which has no file of its own until it is saved; a circle, an old kind
    ''' with no class now, is skipped.
    ''' </summary>
    <Fact>
    Public Sub Document_OlderFormat_Read()
        TestApplication.Create("Ann")
        Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "old" & Document.LEGACYEXTENSION)
        Using writer As New BinaryWriter(File.Create(strFile))
            Dim fnText = Sub(strText As String, intLength As Integer) writer.Write(Text.Encoding.ASCII.GetBytes(strText.PadRight(intLength, ChrW(0))))
            ' The header record: type 1, length 144, the program's name, the extension, and version 5.2
            writer.Write(1S) : writer.Write(144S)
            fnText("ACCMATH", 20) : fnText(".MTH", 5) : fnText("", 20) : fnText("", 10) : writer.Write(0S) : fnText("", 81)
            writer.Write(5S) : writer.Write(2S)
            ' Squared paper, 10 by 10 (in tenths)
            writer.Write(42S) : writer.Write(14S)
            writer.Write(CShort(5430)) : writer.Write(100S) : writer.Write(100S) : writer.Write(0S) : writer.Write(0S)
            ' A group (bounds, selected, locks) of two records: a circle, a kind which no longer has a class, and the line
            writer.Write(51S) : writer.Write(94S)
            writer.Write(New Byte(16) {}) : writer.Write(2)
            writer.Write(16S) : writer.Write(8S) : writer.Write(0)
            ' A line from (15, -30) to (45, -30): bounds, selected, locks, markers, 2 points, pen
            ' (style, width 5, width, red), background, brush, parity and arc style, then the points.
            writer.Write(4S) : writer.Write(61S)
            writer.Write(150S) : writer.Write(300S) : writer.Write(450S) : writer.Write(300S) : writer.Write(CByte(0)) : writer.Write(0) : writer.Write(0)
            writer.Write(CByte(0)) : writer.Write(2S)
            writer.Write(0US) : writer.Write(5US) : writer.Write(5US) : writer.Write({CByte(255), CByte(0), CByte(0), CByte(0)})
            writer.Write(0) : writer.Write(0S)
            writer.Write(0US) : writer.Write(0) : writer.Write(0US) : writer.Write(CByte(0))
            writer.Write(0S) : writer.Write(0US)
            writer.Write(150S) : writer.Write(300S) : writer.Write(450S) : writer.Write(300S)
            writer.Write(41S) : writer.Write(4S)
        End Using

        Dim objDocument As Document = Document.FromFile(strFile, False)
        Dim objPage As Page = objDocument(0)
        Assert.Equal(1, objDocument.Count)
        Assert.Equal(Paper.Papers.Square, objPage.Paper.PaperType)
        Dim objLine As Line = Assert.IsType(Of Line)(objPage.Shapes.Single)
        Assert.Equal({New PointF(15, -30), New PointF(45, -30)}, objLine.Vertices.ToArray)
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb, objLine.LineStyle.Colour.ToArgb)
        Assert.Equal(0.5!, objLine.LineStyle.Width)
        Assert.Equal("", objDocument.Filename)
        Assert.Equal("old", objDocument.Name)
    End Sub

    ''' <summary>
    ''' A worksheet handed over by another instance while the editor is open (the menu hidden)
    ''' is opened in the editor.
    ''' </summary>
    <Fact>
    Public Sub Document_LoadedFromExternal_IntoTheEditor()
        TestApplication.Create("Ann")
        Dim objDocument As New Document(False)
        Make(New Line, objDocument(0), New PointF(10, -20), New PointF(90, -40))
        Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "external" & Document.EXTENSION)
        objDocument.SaveToFile(strFile)

        Using frm As New frmMain With {.Size = New Size(800, 600)}
            Dim objEmpty As New Document(False)
            Misc.AM.CurrentDocument = objEmpty
            frm.DisplayDocument(objEmpty)
            GetType(AMApplication).GetField("Editor", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Misc.AM, frm)
            ' A menu window which has never been shown (made without its constructor, which builds the start pages).
            Misc.AM.Menu = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(frmMenu)), frmMenu)
            Try
                Misc.AM.LoadDocumentFromExternal(strFile)
            Finally
                Misc.AM.Menu = Nothing
            End Try
            Assert.Equal(strFile, Misc.AM.CurrentDocument.Filename)
            Assert.Equal({Shape.Shapes.Line}, Misc.AM.CurrentDocument(0).Shapes.Select(Function(X) X.Shape).ToArray)
            Dim objView As EditableView = frm.Controls.OfType(Of EditableView).Single
            Assert.Same(Misc.AM.CurrentDocument(0), objView.CurrentPage)
        End Using
    End Sub

End Class
