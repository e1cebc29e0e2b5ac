''' <summary>
''' A page exported as PDF through Obmevel.
''' </summary>
Public Class ShapesPdfTests

    <Fact>
    Public Sub Page_ExportedAsPdf_WithItsText()
        ' Each call makes a new shared folder under the temp path, so the page.pdf written there
        ' cannot meet another test's file.
        TestApplication.Create("Ann")
        Dim objPage As New Page
        objPage.AddNew(New Line With {.Vertices = New List(Of PointF) From {New PointF(10, -10), New PointF(190, -280)}}, Nothing)
        Dim objEquation As New Equation
        objEquation.Start(New EditableView.ClickPosition(New PointF(30, -60), objPage, 2, Shape.SnapModes.Off, Shape.SnapModes.Off, Nothing, EditableView.ClickPosition.Sources.Pointer))
        objPage.AddNew(objEquation, Nothing)
        objEquation.TextType("12345")
        Shape.CaretDestroy()

        Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "page.pdf")
        PDFSupport.ExportPage(objPage, strFile)

        ' A PDF file begins with the %PDF header, so this checks that the export wrote a PDF and
        ' not just some file.
        Assert.True(File.ReadAllText(strFile).StartsWith("%PDF"))
        ' The "-" argument makes pdftotext write the text to standard output. The path is quoted
        ' so that spaces in the temp path survive. Redirecting output requires UseShellExecute to
        ' be False.
        Dim objInfo As New Diagnostics.ProcessStartInfo("pdftotext", """" & strFile & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using objProcess As Diagnostics.Process = Diagnostics.Process.Start(objInfo)
            ' The output is read to the end before WaitForExit, so a full pipe cannot stall the
            ' child process while the test waits for it.
            Dim strText As String = objProcess.StandardOutput.ReadToEnd
            objProcess.WaitForExit()
            Assert.Contains("12345", strText)
        End Using
    End Sub

    ''' <summary>
    ''' Export PDF on a worksheet never saved offers "document.pdf", and the name the
    ''' user gives gets the page.
    ''' </summary>
    <Fact>
    Public Sub NewWorksheet_ExportPdf_OffersDocumentPdf()
        TestApplication.Create("Ann")
        Dim strFile As String = Path.Combine(Misc.AM.SharedFolder, "sums.pdf")
        Using frm As New frmMain With {.Size = New Size(800, 600)}
            Dim objDocument As New Document(False)
            Misc.AM.CurrentDocument = objDocument
            frm.DisplayDocument(objDocument)
            FormsDriver.WhileShown(Of Form)(
                Function() If(frm.PerformVerb(frmMain.Verbs.ExportPDF, EditableView.ClickPosition.Sources.VerbButton), DialogResult.OK, DialogResult.Cancel),
                Sub(dlg)
                    ' The dialog's file box is found by the name it offers, so the search fails
                    ' unless document.pdf is offered.
                    FormsDriver.Find(Of ComboBox)(dlg, Function(X) X.Text = "document.pdf").Text = strFile
                    FormsDriver.Click(FormsDriver.Find(Of Button)(dlg, Function(X) X.Text = "Save"))
                End Sub)
        End Using
        Assert.True(File.ReadAllText(strFile).StartsWith("%PDF"))
    End Sub

End Class
