''' <summary>
''' The equation: typed text and structures laid out as a tree of fragments.
''' </summary>
Public Class ShapesEquationTests

    Private Shared Function NewEquation(ByVal objPage As Page) As Equation
        Dim objEquation As New Equation
        objEquation.Start(New EditableView.ClickPosition(New PointF(20, -40), objPage, 2, Shape.SnapModes.Off, Shape.SnapModes.Off, Nothing, EditableView.ClickPosition.Sources.Pointer))
        objPage.AddNew(objEquation, Nothing)
        Return objEquation
    End Function

    <Fact>
    Public Sub Typing_GrowsTheLine_AndBackspaceDeletes()
        TestApplication.Create("Ann")
        Dim objPage As New Page
        Dim objEquation As Equation = NewEquation(objPage)
        Assert.True(objEquation.HasCaret)
        Dim sngEmpty As Single = objEquation.Bounds.Width
        For Each ch As Char In "3+4"
            objEquation.CombinedKey(Keys.None, ch, objPage, False, Nothing)
        Next
        Assert.Equal("3+4", objEquation.Text)
        Assert.True(objEquation.Bounds.Width > sngEmpty)
        ' The equation starts where it was clicked.
        Assert.True(Math.Abs(objEquation.Bounds.Left - 20) < 2)
        objEquation.CombinedKey(Keys.Back, ChrW(0), objPage, False, Nothing)
        Assert.Equal("3+", objEquation.Text)
        ' The line before a fraction, selected from the start and deleted, leaves the fraction.
        Dim fnKey = Sub(eKey As Keys) objEquation.CombinedKey(eKey, ChrW(0), objPage, False, Nothing)
        objEquation.OtherVerb(New EditableView.ClickPosition(PointF.Empty, objPage, 2, Shape.SnapModes.Off, Shape.SnapModes.Off, Nothing, EditableView.ClickPosition.Sources.VerbButton), frmMain.Verbs.EquationDivide)
        objEquation.TextType("1")
        fnKey(Keys.Down)
        objEquation.TextType("2")
        For Each eKey As Keys In {Keys.Left, Keys.Left, Keys.Left, Keys.Left, Keys.Left, Keys.Left, Keys.Home, Keys.Right Or Keys.Shift, Keys.Right Or Keys.Shift, Keys.Back}
            fnKey(eKey)
        Next
        Assert.Equal("12", objEquation.Text)
        Assert.True(objEquation.HasCaret)
        ' Left from the start of a superscript goes to the end of its base, not past what follows.
        objEquation = NewEquation(objPage)
        objEquation.TextType("x")
        fnKey(Keys.Up)
        objEquation.TextType("2")
        fnKey(Keys.Right)
        objEquation.TextType("+1")
        For Each eKey As Keys In {Keys.Left, Keys.Left, Keys.Left, Keys.Up, Keys.Left}
            fnKey(eKey)
        Next
        objEquation.TextType("y")
        Assert.Equal("xy2+1", objEquation.Text)
    End Sub

    <Fact>
    Public Sub Fraction_NumeratorAboveDenominator()
        TestApplication.Create("Ann")
        Dim objPage As New Page
        Dim objEquation As Equation = NewEquation(objPage)
        Dim objPosition As New EditableView.ClickPosition(PointF.Empty, objPage, 2, Shape.SnapModes.Off, Shape.SnapModes.Off, Nothing, EditableView.ClickPosition.Sources.VerbButton)
        Assert.Equal(Shape.VerbResult.Continuing, objEquation.OtherVerb(objPosition, frmMain.Verbs.EquationDivide))
        objEquation.TextType("1")
        objEquation.CombinedKey(Keys.Down, ChrW(0), objPage, False, Nothing)
        objEquation.TextType("2")
        ' Two text fragments: the numerator "1" above the denominator "2", each centred over the other.
        Dim objNumerator As Shape.Fragment = Nothing, objDenominator As Shape.Fragment = Nothing
        For Each objFragment As Shape.Fragment In GetFragments(objEquation)
            If objFragment.Text = "1" Then objNumerator = objFragment
            If objFragment.Text = "2" Then objDenominator = objFragment
        Next
        Assert.NotNull(objNumerator)
        Assert.NotNull(objDenominator)
        Assert.True(objNumerator.Bounds.Bottom <= objDenominator.Bounds.Top + 0.01)
        Assert.True(Math.Abs((objNumerator.Bounds.Left + objNumerator.Bounds.Right) - (objDenominator.Bounds.Left + objDenominator.Bounds.Right)) < 1)
        ' Saved and read back, the fraction is the same.
        Dim objCopy As Shape = objEquation.Clone
        Assert.True(objCopy.IdenticalTo(objEquation))
    End Sub

    ''' <summary>
    ''' The text is drawn within the bounds it is measured to, "3+4=7" at the size of its text.
    ''' </summary>
    <Fact>
    Public Sub Text_DrawnWithinItsBounds()
        TestApplication.Create("Ann")
        Dim objPage As New Page
        Dim objEquation As Equation = NewEquation(objPage)
        objEquation.TextType("3+4=7")
        Shape.CaretDestroy()
        Dim rctBounds As RectangleF = objEquation.Bounds
        rctBounds.Inflate(1, 1)
        Dim sngScale As Single = 1000 / Math.Max(objPage.Size.Width, objPage.Size.Height)
        Dim intInside As Integer = 0, intOutside As Integer = 0
        Using bmp As Bitmap = objPage.GenerateThumbnail(1000, 96)
            For intX As Integer = 0 To bmp.Width - 1
                For intY As Integer = 0 To bmp.Height - 1
                    If bmp.GetPixel(intX, intY).GetBrightness >= 0.5 Then Continue For
                    If rctBounds.Contains(intX / sngScale, intY / sngScale - objPage.Size.Height) Then intInside += 1 Else intOutside += 1
                Next
            Next
        End Using
        Assert.True(intInside > 100 AndAlso intOutside < intInside / 20, intInside & " inside " & intOutside & " outside " & rctBounds.ToString)
    End Sub

    ''' <summary>
    ''' "12" given the largest text size from the palette is laid out at that size: its bounds grow,
    ''' and the selector picks it by its enlarged "2".
    ''' </summary>
    <Fact>
    Public Sub LargerTextSize_GrowsTheBounds()
        Dim objView As EditableView = Nothing
        Using frm As frmMain = ShapesEditorTests.OpenEditor(objView)
            Dim objPage As Page = objView.CurrentPage
            frm.PerformAction(New Config.Action(Shape.Shapes.Equation))
            objView.ClickAt(New PointF(40, -120), EditableView.ClickPosition.Sources.Pointer, False, False)
            objView.KeyPressed(Keys.D1, "1"c, False)
            objView.KeyPressed(Keys.D2, "2"c, False)
            frm.PerformAction(New Config.Action(Shape.Shapes.Selector))
            Dim objEquation As Equation = objPage.Shapes.OfType(Of Equation).Single
            Dim rctOld As RectangleF = objEquation.Bounds
            objPage.SelectOnly(objEquation)
            frm.PerformAction(New Config.Action(Parameters.FontSize, 2800))
            Assert.True(objEquation.Bounds.Width > rctOld.Width * 1.5, rctOld.ToString & " became " & objEquation.Bounds.ToString)
            objPage.ClearSelection()
            objView.ClickAt(New PointF(rctOld.Right + 2, rctOld.Top + 5), EditableView.ClickPosition.Sources.Pointer, False, False)
            Assert.True(objPage.IsShapeSelected(objEquation))
            ' The usual size again for the equations of the other tests
            frm.PerformAction(New Config.Action(Parameters.FontSize, CInt(TextStyleC.DEFAULTSIZE * 100)))
        End Using
    End Sub

    Private Shared Function GetFragments(ByVal objShape As Shape) As List(Of Shape.Fragment)
        Return DirectCast(GetType(Shape).GetField("m_colFragments", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(objShape), List(Of Shape.Fragment))
    End Function

End Class
