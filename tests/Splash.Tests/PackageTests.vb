''' <summary>
''' The tools of the support menu — licence creation, package creation, resource review
''' and the error screenshot viewer.
''' </summary>
Public Class PackageTests

    ''' <summary>
    ''' A worksheet file of a new document, as the program saves one.
    ''' </summary>
    Friend Shared Function SaveWorksheet(ByVal strFile As String) As Document
        Dim objDocument As New Document(True)
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        Using writer As New DataWriter(strFile, FileMarkers.Document, -1, Nothing)
            writer.Write(objDocument)
        End Using
        Return objDocument
    End Function

    ''' <summary>
    ''' Without a private key of its own, the support tool makes no licence.
    ''' </summary>
    <Fact>
    Public Sub LicenceCreation_RefusedWithoutPrivateKey()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim objLicence As Licence = Licence.CreateNew("School", "D"c)
        Assert.False(Licence.PrivateKeyAvailable("D"c))
        Dim ex As InvalidOperationException = Assert.Throws(Of InvalidOperationException)(Function() objLicence.GetText(True))
        Assert.Contains(objApp.SharedFolder, ex.Message)
        Assert.Equal("", objLicence.GetText(False))
    End Sub

    ''' <summary>
    ''' A folder of worksheets becomes an index and a package; read back, the index lists each
    ''' worksheet with its place in the folders and age range, and each worksheet reads from the package.
    ''' </summary>
    <Fact>
    Public Sub Package_CreatedAndRead()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim strSource As String = Path.Combine(objApp.SharedFolder, "source")
        Dim objDocument As Document = SaveWorksheet(Path.Combine(strSource, "Shapes", "Triangles.splash"))
        Dim strIndex As String = Path.Combine(objApp.SharedFolder, "maths.splix")

        Dim objList As New WorksheetList With {.Name = "Maths", .ResourceType = WorksheetList.ResourceTypes.Worksheet}
        objList.ScanFolder(strSource, strIndex, False, False, "7-11")
        Assert.True(File.Exists(Path.ChangeExtension(strIndex, ".splpack")))

        Dim objRead As WorksheetList = WorksheetList.FromIndexFile(strIndex)
        Assert.Equal(objList.ID, objRead.ID)
        Assert.Equal("Maths", objRead.Name)
        Assert.True(objRead.Available)
        Dim objIndex As WorksheetIndex = objRead.Worksheets.Values.Single
        Assert.Equal(objDocument.ID, objIndex.ID)
        Assert.Equal(Path.Combine("Shapes", "Triangles.splash"), objIndex.RelativeFilename)
        Assert.Equal("7-11", objIndex.Info.AgeRange)
        Using reader As New DataReader(objIndex.GetMemoryStream, FileMarkers.Document)
            Assert.Equal(objDocument.ID, reader.ReadData(FileMarkers.Document).ID)
        End Using

        ' An age folder's range is for its own worksheets; a sibling folder scanned after it has none.
        Dim strAges As String = Path.Combine(objApp.SharedFolder, "ages")
        SaveWorksheet(Path.Combine(strAges, "Shapes", "Age 5-7", "Counting.splash"))
        Do
            SaveWorksheet(Path.Combine(strAges, "Shapes", "Other" & Directory.GetDirectories(Path.Combine(strAges, "Shapes")).Length, "Squares.splash"))
        Loop While Directory.GetDirectories(Path.Combine(strAges, "Shapes")).Last.EndsWith("Age 5-7")
        Dim objAges As New WorksheetList With {.Name = "Ages", .ResourceType = WorksheetList.ResourceTypes.Worksheet}
        objAges.ScanFolder(strAges, Path.Combine(objApp.SharedFolder, "ages.splix"), False, False)
        Assert.Equal({"Counting.splash"}, objAges.Worksheets.Values.Where(Function(X) X.Info.AgeRange <> "").Select(Function(X) X.Leafname).ToArray)
    End Sub

    ''' <summary>
    ''' The package dialog, filled in and Create clicked, writes the package for the
    ''' licence chosen (the message telling of it is closed as the user would).
    ''' </summary>
    <Fact>
    Public Sub PackageDialog_CreatesPackageForTheLicenceChosen()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim strSource As String = Path.Combine(objApp.SharedFolder, "source")
        SaveWorksheet(Path.Combine(strSource, "Shapes", "Triangles.splash"))
        Dim strIndex As String = Path.Combine(objApp.SharedFolder, "maths.splix")
        Using frm As New frmCreatePackage, tmrMessage As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler tmrMessage.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(X) X.GetType.Name = "MessageBoxForm").ToList.ForEach(Sub(X) X.Close())
            FormsDriver.WhileShown(Of frmCreatePackage)(AddressOf frm.ShowDialog,
                Sub(dlg)
                    FormsDriver.Field(Of TextBox)(dlg, "txtName").Text = "Maths"
                    FormsDriver.Field(Of TextBox)(dlg, "txtSource").Text = strSource
                    FormsDriver.Field(Of TextBox)(dlg, "txtOutput").Text = strIndex
                    FormsDriver.Field(Of ComboBox)(dlg, "cmbLicence").SelectedIndex = 1
                    FormsDriver.Click(FormsDriver.Field(Of Button)(dlg, "btnCreate"))
                    Assert.Equal(DialogResult.OK, dlg.DialogResult)
                End Sub)
        End Using
        Assert.Equal(LicenceBlock.Products.SplashCombined, WorksheetList.LoadHeader(strIndex).LicenceProduct)
    End Sub

    <Fact>
    Public Sub Package_RefusesWorksheetsAtTopAndImagesAmongWorksheets()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim strSource As String = Path.Combine(objApp.SharedFolder, "top")
        SaveWorksheet(Path.Combine(strSource, "Loose.splash"))
        Assert.Throws(Of UserException)(Sub() Call New WorksheetList().ScanFolder(strSource, Path.Combine(objApp.SharedFolder, "a.splix"), False, False))
        strSource = Path.Combine(objApp.SharedFolder, "images")
        Directory.CreateDirectory(Path.Combine(strSource, "Pictures"))
        Call New Bitmap(2, 2).Save(Path.Combine(strSource, "Pictures", "cat.png"))
        Assert.Throws(Of UserException)(Sub() Call New WorksheetList().ScanFolder(strSource, Path.Combine(objApp.SharedFolder, "b.splix"), False, False))
        Assert.Throws(Of InvalidOperationException)(Sub() Call New WorksheetList().ScanFolder(strSource, Path.Combine(objApp.SharedFolder, "c.zip"), False, False))
    End Sub

    ''' <summary>
    ''' The review lists each worksheet of a folder, its age taken from an "Age" folder.
    ''' </summary>
    <Fact>
    Public Sub ResourceReview_ListsWorksheets()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim strFolder As String = Path.Combine(objApp.SharedFolder, "review")
        SaveWorksheet(Path.Combine(strFolder, "Age 5-7", "Counting.splash"))
        Using frm As New frmReviewResources(strFolder)
            Dim lst As ListView = frm.Controls.Find("lstMain", True).OfType(Of ListView).Single
            Assert.Equal("Counting", lst.Items.Cast(Of ListViewItem).Single.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The error screenshot viewer draws the picture centred at no more than its own size, and
    ''' Escape closes it.
    ''' </summary>
    <Fact>
    Public Sub ErrorScreenshot_ShownCentred()
        Dim bmpShot As New Bitmap(40, 20)
        Using gr As Graphics = Graphics.FromImage(bmpShot) : gr.Clear(Color.Red) : End Using
        Dim frm As New frmShowErrorScreenshot(bmpShot) With {.ClientSize = New Size(400, 200)}
        Using bmp As New Bitmap(400, 200), gr As Graphics = Graphics.FromImage(bmp)
            GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {New PaintEventArgs(gr, New Rectangle(0, 0, 400, 200))})
            Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(181, 91).ToArgb)
            Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(218, 108).ToArgb)
            Assert.NotEqual(Color.Red.ToArgb, bmp.GetPixel(178, 100).ToArgb)
        End Using
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {New KeyEventArgs(Keys.Escape)})
        Assert.True(frm.IsDisposed)
    End Sub

End Class
