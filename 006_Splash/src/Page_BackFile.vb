' Turns a chosen file into page background images for a new document through a chain of wizard
' pages. wizBackFileStart picks the file and calls StartConversion. StartConversion either copies
' an image file to a temp file or renders each page of a PDF or DOCX to a temp JPEG on a
' background thread. wizBackConvert polls that thread on a timer: it moves forward when the thread
' ends, or back if ImageFiles ended up Nothing. wizBackCalibration lets the user drag a line over
' the first image and type its real length to set Scale. WizardBackFileState holds the shared
' state, the thread and the temp files, and OnFinish turns each image into a scaled page.
Imports Gnostice.Documents
Imports Obmevel
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml.Linq
Imports System.Threading

Public Class wizBackCalibration
    Implements IWizardPage

    ''' <summary>
    ''' Loaded in Display and disposed in Hiding; Paint draws it, so it must be set while the page
    ''' is shown.
    ''' </summary>
    Private m_objImage As Image
    Private m_objState As WizardBackFileState
    ''' <summary>
    ''' Drag endpoints in panel client coordinates; an empty m_ptStart means no drag is in progress,
    ''' and an empty m_ptEnd means no line is drawn.
    ''' </summary>
    Private m_ptStart As Point
    Private m_ptEnd As Point

    Public Function Commit(objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        Return Nothing
    End Function

    Public Sub Display(objState As WizardState) Implements IWizardPage.Display
        m_objState = objState
        m_ptStart = Point.Empty
        m_ptEnd = Point.Empty

        objState.Image = My.Resources.AM.Wizard_Back_Calibration

        ' Needs at least one image file, and only the first is measured. Image.FromFile keeps the
        ' file open until Hiding disposes the image.
        m_objImage = Image.FromFile(m_objState.ImageFiles(0))
        pnlPreview.AutoScrollMinSize = m_objImage.Size

        SetFooter()
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding
        If m_objImage IsNot Nothing Then
            m_objImage.Dispose()
            m_objImage = Nothing
        End If
    End Sub

    Public ReadOnly Property IsLast As Boolean Implements IWizardPage.IsLast
        Get
            Return True
        End Get
    End Property

    Private Sub pnlPreview_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlPreview.MouseDown
        m_ptStart = e.Location
        ' The one-pixel offset keeps m_ptEnd non-empty, so the line paints before the mouse moves.
        m_ptEnd = e.Location + New Size(1, 1)
        InvalidateIndicator()
        SetFooter()
    End Sub

    Private Sub pnlPreview_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlPreview.MouseMove
        If Not m_ptStart.IsEmpty Then
            ' Invalidating before and after moving m_ptEnd repaints both the old line's area,
            ' which erases it, and the new one.
            InvalidateIndicator()
            m_ptEnd = e.Location
            InvalidateIndicator()
            SetFooter()
        End If
    End Sub

    Private Sub pnlPreview_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlPreview.MouseUp
        Dim sngPxLength As Single
        Dim strNewLength As String
        Dim sngNewLength As Single

        sngPxLength = Length(ToSizeF(VectorTo(m_ptStart, m_ptEnd)))
        ' Example: a 378-pixel drag gives 378 / 3.7795277 ≈ 100.0. With Scale 1 the prompt offers
        ' 100.0, and typing 150 sets Scale to 1.5. SetFooter uses the same constant.
        sngPxLength /= 3.7795277!

        ' Lengths under 10 after the division are rejected and Scale stays as it was.
        If sngPxLength < 10 Then
            MsgBox(Item("WizardBackFile_Calibration_TooShort", False))
        Else
            strNewLength = InputBox(Item("WizardBackFile_Calibration_EnterLength", False).Replace("%0", (sngPxLength * m_objState.Scale).ToString("0.0")))
            ' A blank or cancelled reply keeps Scale; text that doesn't parse only beeps.
            If strNewLength <> "" Then
                If Single.TryParse(strNewLength, sngNewLength) = False Then
                    Beep()
                Else
                    ' Scale is taken against the raw measured length, not the old Scale, which
                    ' matches the prompt that showed sngPxLength * Scale.
                    m_objState.Scale = sngNewLength / sngPxLength
                    ' Results within about half a percent of 1 snap to exactly 1: typing 100.2 for
                    ' a measured 100.0 gives 1.002, which is stored as 1.
                    If m_objState.Scale >= 0.993 And m_objState.Scale <= 1.003 Then
                        m_objState.Scale = 1
                    End If
                End If
            End If
        End If

        ' The line is erased while the endpoints still describe it, and only then are they
        ' cleared.
        InvalidateIndicator()
        m_ptStart = Point.Empty
        m_ptEnd = Point.Empty

        SetFooter()
    End Sub

    Private Sub InvalidateIndicator()
        Dim objBounds As Rectangle

        ' Zero-size rectangles at the two endpoints are unioned into the line's bounding box, and
        ' inflating by 2 covers the 2-pixel pen.
        objBounds = New Rectangle(m_ptStart, Point.Empty)
        objBounds = Rectangle.Union(objBounds, New Rectangle(m_ptEnd, Point.Empty))
        objBounds.Inflate(2, 2)
        pnlPreview.Invalidate(objBounds)
    End Sub

    Private Sub pnlPreview_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pnlPreview.Paint
        ' AutoScrollPosition is negative when scrolled, so the image follows the scrollbars, while
        ' the red line stays in the client coordinates it was drawn in.
        e.Graphics.DrawImage(m_objImage, pnlPreview.AutoScrollPosition.X, pnlPreview.AutoScrollPosition.Y)

        If Not m_ptEnd.IsEmpty Then
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Using objPen = New Pen(Color.Red, 2)
                e.Graphics.DrawLine(objPen, m_ptStart, m_ptEnd)
            End Using
        End If
    End Sub

    Private Sub SetFooter()
        Dim strFooter As String
        Dim sngLength As Single

        If m_objState IsNot Nothing Then
            ' m_objState is Nothing until Display runs. "0.#%" shows Scale as a percentage, so 1.5
            ' appears as "150%".
            strFooter = Item("WizardBackFile_Calibration_Footer1", False).Replace("%0", m_objState.Scale.ToString("0.#%"))
            If Not m_ptEnd.IsEmpty Then
                sngLength = Length(ToSizeF(VectorTo(m_ptStart, m_ptEnd)))
                sngLength *= m_objState.Scale / 3.7795277!
                strFooter &= "    " & Item("WizardBackFile_Calibration_Footer2", False).Replace("%0", sngLength.ToString("0.0"))
            End If
            lblFooter.Text = strFooter
        End If
    End Sub
End Class

Public Class wizBackConvert
    Implements IWizardPage

    Private m_objState As WizardBackFileState
    ''' <summary>
    ''' Image count last shown in the label, so the label is only rewritten when the count changes.
    ''' </summary>
    Private m_intDoneDisplayed As Integer

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Function Commit(objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        ' Several images lead to wizBackPages and one image to wizWorksheetTools; an existing next
        ' page of the right type is reused.
        If m_objState.ImageFiles.Count > 1 Then
            If TypeOf objExistingNext Is wizBackPages = False Then
                objExistingNext = New wizBackPages
            End If
        Else
            If TypeOf objExistingNext Is wizWorksheetTools = False Then
                objExistingNext = New wizWorksheetTools
            End If
        End If

        m_objState.ReplaceCurrentOnCommit = True
        Return objExistingNext
    End Function

    Public Sub Display(objState As WizardState) Implements IWizardPage.Display
        m_objState = objState

        objState.Image = My.Resources.AM.Wizard_Back_Convert
        ' Continue stays disabled until tmrCheck_Tick sees the conversion thread end.
        objState.CanContinue = False
        lbl.Text = Item("WizardBackFile_Converting", False)
        m_intDoneDisplayed = 0
    End Sub

    Public ReadOnly Property IsLast As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

    Private Sub tmrCheck_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrCheck.Tick
        If Me.Visible = True Then
            ' Conversion becomes Nothing when DoDocumentConversion ends. At that point ImageFiles
            ' is Nothing only after a failure or an abandon, which sends the wizard back;
            ' otherwise it moves on.
            If m_objState.Conversion Is Nothing Then
                If m_objState.ImageFiles Is Nothing Then
                    m_objState.TriggerPrevious()
                Else
                    m_objState.CanContinue = True
                    m_objState.TriggerNext()
                End If
            Else
                ' VB compares left to right, so this reads (Count = m_intDoneDisplayed) = False,
                ' meaning the count changed. Example: with 3 images done and 2 shown, the label
                ' becomes "(3 / N)", where N is PagesInOriginal.
                If Not (m_objState.ImageFiles Is Nothing) AndAlso m_objState.ImageFiles.Count = m_intDoneDisplayed = False Then
                    m_intDoneDisplayed = m_objState.ImageFiles.Count
                    lbl.Text = Item("WizardBackFile_Converting", False) & " (" & m_intDoneDisplayed.ToString & " / " & m_objState.PagesInOriginal.ToString & ")"
                End If
            End If
        End If
    End Sub

    Private Sub wizBackConvert_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' The timer only runs while the page is visible.
        tmrCheck.Enabled = Me.Visible
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding

    End Sub
End Class

Public Class wizBackFileStart
    Implements IWizardPage

    Private m_objState As WizardBackFileState

    Public Sub Display(objState As WizardState) Implements IWizardPage.Display
        m_objState = objState
        ' Returning to this page stops a running conversion and deletes its files, so Commit
        ' starts a new one.
        If m_objState.Conversion IsNot Nothing Then
            m_objState.AbandonConversion()
        End If
        m_objState.CanContinue = (m_objState.File <> "")
        m_objState.Title = Item("Intro_Create_UseFileBackground", False)
        m_objState.Image = My.Resources.AM.Wizard_Back_Start
    End Sub

    Public Function Commit(objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit
        ' A finished earlier conversion is reused; a new one starts only when no image list
        ' exists.
        If m_objState.ImageFiles Is Nothing Then
            m_objState.StartConversion()
        End If

        ' Image files are copied synchronously and leave Conversion Nothing, so the progress page
        ' is skipped.
        If m_objState.Conversion Is Nothing Then
            If TypeOf objExistingNext Is wizWorksheetTools = False Then
                objExistingNext = New wizWorksheetTools
            End If
        Else
            If TypeOf objExistingNext Is wizBackConvert = False Then
                objExistingNext = New wizBackConvert
            End If
            ' Blocks the UI thread for 200 ms while the worker runs.
            Thread.Sleep(200)
        End If

        Return objExistingNext
    End Function

    Public ReadOnly Property IsLast As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

    Private Sub btnFile_Click(sender As System.Object, e As System.EventArgs) Handles btnFile.Click
        Dim strFile As String

        strFile = FileDialog.ShowOpen(FileDialog.Context.BackgroundDocument, "", "")
        If strFile <> "" Then
            m_objState.File = strFile
            m_objState.CanContinue = True
            ' Starting here sets ImageFiles, so a later Commit won't start a second conversion.
            m_objState.StartConversion()
            m_objState.TriggerNext()
        End If
    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding

    End Sub
End Class

Public Class WizardBackFileState
    Inherits WizardWorksheet

    Public File As String
    ''' <summary>
    ''' Applied to the image pixel size in OnFinish; calibration sets it, and 1 means unscaled.
    ''' </summary>
    Public Scale As Single = 1
    ''' <summary>
    ''' The worker thread adds to this while UI code reads Count; Nothing means no images exist or
    ''' the conversion failed.
    ''' </summary>
    Public ImageFiles As List(Of String)
    ''' <summary>
    ''' The worker clears this itself when it ends, and tmrCheck_Tick polls for that.
    ''' </summary>
    Public Conversion As Thread
    Public PagesInOriginal As Integer

    Public Sub New(objDocument As Document)
        MyBase.New(objDocument)
    End Sub

    Public Overrides Function GetInitialPage() As IWizardPage
        Return New wizBackFileStart
    End Function

    Public Sub RemoveImageFiles()
        If ImageFiles IsNot Nothing Then
            For Each strImage As String In ImageFiles
                ' Failed deletions are ignored so the remaining files are still removed.
                Try
                    IO.File.Delete(strImage)
                Catch ex As Exception
                End Try
            Next

            ImageFiles = Nothing
        End If
    End Sub

    Public Sub StartConversion()
        Dim strExt As String
        Dim strTemp As String

        RemoveImageFiles()

        ImageFiles = New List(Of String)

        ' Only .pdf and .docx, in any letter case, go to the converter; any other extension is
        ' treated as an image.
        strExt = Path.GetExtension(File).ToLower
        If strExt = ".pdf" OrElse strExt = ".docx" Then
            Conversion = New Thread(AddressOf DoDocumentConversion)
            Conversion.Start()
        Else
            ' The copy keeps the original extension under a new GUID name.
            strTemp = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & Path.GetExtension(File))
            AM.Log.WriteLine("WizardBackFileState.StartConversion from " & File & " to " & strTemp)
            IO.File.Copy(File, strTemp)
            ImageFiles.Add(strTemp)
        End If
    End Sub

    Private Sub DoDocumentConversion()
        PagesInOriginal = 0
        Try
            SharedDocumentConversion(File, ImageFiles, CancellationToken.None, PagesInOriginal)
            ' After success the total equals the number of images actually produced.
            PagesInOriginal = ImageFiles.Count
        Catch ex As IO.IOException
            ' RemoveImageFiles leaves ImageFiles Nothing, which is how failure reaches tmrCheck_Tick.
            RemoveImageFiles()
            MsgBox(Item("WizardBackFile_IO_Error", False) & ex.Message)
        Catch ex As UserException
            ' Setting ImageFiles to Nothing reports the failure to tmrCheck_Tick.
            ImageFiles = Nothing
            MsgBox(ex.Message)
        Catch ex As ThreadAbortException
        Catch ex As Exception
            ' An error after AbandonConversion has cleared the list is swallowed; any other error
            ' propagates on the worker thread.
            If ImageFiles IsNot Nothing Then
                Throw
            End If
        End Try
        ' Clearing Conversion is the completion signal polled by tmrCheck_Tick.
        Conversion = Nothing
    End Sub

    ''' <summary>
    ''' Renders each page of the first loaded document to its own temp JPEG. Each path is added as
    ''' soon as it exists so callers can follow progress, and cancellation is checked before every
    ''' page.
    ''' </summary>
    Public Shared Sub SharedDocumentConversion(ByVal strFile As String, ByVal colImages As List(Of String), ByVal objCancellation As CancellationToken, ByRef intCount As Integer)
        Dim objManager As DocumentManager
        Dim objParams As ConverterParams
        Dim strOutName As String
        Dim intPage As Integer

        colImages.Clear()
        objManager = New DocumentManager("YOUR-GNOSTICE-LICENSE-KEY")

        Try
            ' A password-protected file becomes a UserException; any other load error becomes one
            ' that carries the original message.
            objManager.LoadDocument(strFile)
        Catch ex As InvalidPasswordException
            Throw New UserException("[PDF_Password_NotSupported]", False)
        Catch ex As Exception
            Throw New UserException(Item("PDF_Read_Fail", False).Replace("%0", ex.Message), False)
        End Try

        ' The page count is reported before any page is rendered, so a progress total is available
        ' early.
        intCount = objManager.Documents(0).Count
        For intPage = 0 To objManager.Documents(0).Count - 1
            objCancellation.ThrowIfCancellationRequested()

            objParams = New ConverterParams
            objParams.PageRange = PageRange.CustomPages
            ' CustomPageRange is 1-based, so loop index 0 renders page "1".
            objParams.CustomPageRange = (intPage + 1).ToString
            strOutName = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
            objManager.ConvertDocument(objManager.Documents(0), strOutName & ".jpg", objParams)
            ' The stored path is the base name with "1.jpg" appended, not the name passed to
            ' ConvertDocument.
            strOutName &= "1.jpg"

            ' The UI thread reads this list and AbandonConversion locks it.
            SyncLock colImages
                colImages.Add(strOutName)
            End SyncLock
        Next
    End Sub

    Public Overrides Sub Dispose()
        ' Stops the worker and deletes the temp images before the base class disposes.
        AbandonConversion()
        MyBase.Dispose()
    End Sub

    Public Sub AbandonConversion()
        If Conversion IsNot Nothing Then
            Conversion.Abort()
            Conversion = Nothing
        End If

        If ImageFiles IsNot Nothing Then
            ' Holding the list's lock waits out any add in progress on the worker before the files
            ' are deleted.
            SyncLock ImageFiles
                RemoveImageFiles()
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Builds one page per image inside a single transaction: page 0 takes the first image, and a
    ''' page is added for each later one. Requires ImageFiles to be set.
    ''' </summary>
    Public Overrides Sub OnFinish()
        Dim objTrans As Transaction
        Dim i As Integer
        Dim strImage As String
        Dim objSharedImage As SharedImage
        Dim objPage As Page
        Dim objSize As SizeF

        objTrans = New Transaction

        For i = 0 To ImageFiles.Count - 1
            Try
                strImage = ImageFiles(i)
                objSharedImage = Document.AddSharedBitmapFromFile(strImage, objTrans)
                If i > 0 Then
                    Document.AddPage(Document.Pages(0), objTrans)
                End If
                objPage = Document.Pages(i)

                ' Example: a 1000×800 image with Scale 1.5 becomes 1500×1200 before the length
                ' multiplier, then gains 0.5 cm per dimension; the 0.25 cm passed to SetSize is
                ' half of that.
                objSize = ToSizeF(objSharedImage.Size)
                objSize = MultiplyBy(objSize, Scale)
                objSize = MultiplyBy(objSize, Document.BothSettings.LengthMultiplier)
                objSize.Width += CM_ToUnits(0.5)
                objSize.Height += CM_ToUnits(0.5)

                objPage.SetSize(objSize, CM_ToUnits(0.25))
                objPage.BackgroundImage = objSharedImage
                ' Release is called only for pages after the first.
                If i > 0 Then
                    objSharedImage.Release()
                End If
                objPage.BackgroundImageMode = Page.BackgroundImageModes.FitWithin
                objPage.Paper = Paper.CreateNew(Paper.Papers.Plain, objPage.Paper)

                Document.BothSettings.Write(Config.Tally_AlwaysGrid, False)
            Catch ex As Exception
                LogSubError(ex)
                ' Any failure stops the loop and reports the 1-based page number.
                Throw New UserException(Item("WizardBackFile_Failed").Replace("%0", (i + 1).ToString) & ": " & ex.Message)
            End Try
        Next

        Document.Changed = True
    End Sub

End Class
