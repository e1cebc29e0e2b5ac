''' <summary>
''' The worksheet wizard: page shape (A4 or screen), then the tools, then the worksheet options.
''' </summary>
Public Class WizardWorksheetFull
    Inherits WizardWorksheet

    ''' <summary>
    ''' True for an A4 page, False for a page the shape of the screen
    ''' </summary>
    Public A4 As Boolean = True

    Public Sub New(ByVal objDocument As Document)
        MyBase.New(objDocument)
        Title = Strings.Item("WizardWorksheetFull", False)
    End Sub

    Public Overrides Function GetInitialPage() As IWizardPage
        Return New wizWorksheetStart
    End Function

    ''' <summary>
    ''' Sets up the document as the wizard would with all its choices left as they start
    ''' </summary>
    Public Sub ApplyDefaults()
        ApplyPageSize()
    End Sub

    Public Overrides Sub OnFinish()
        ApplyPageSize()
        Document.Changed = True
    End Sub

    ''' <summary>
    ''' Sizes every page as chosen: A4 portrait, or as wide as A4 landscape in the proportions of the
    ''' screen
    ''' </summary>
    Private Sub ApplyPageSize()
        Dim szPage As SizeF = Page.A4
        If Not A4 Then
            Dim rctScreen As Rectangle = Screen.PrimaryScreen.Bounds
            szPage = New SizeF(Page.A4.Height, Page.A4.Height * rctScreen.Height / rctScreen.Width)
        End If
        For Each objPage As Page In Document.Pages
            objPage.SetSize(szPage, objPage.Margin)
        Next
    End Sub

End Class
