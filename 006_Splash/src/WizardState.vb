''' <summary>
''' State shared by the pages of one wizard run, shown by frmWizard. Pages set the title, image,
''' explanation and progress here, and say whether the user may continue.
''' </summary>
Public MustInherit Class WizardState
    Implements IDisposable

    Private m_strTitle As String = ""
    Private m_strPageTitle As String = ""
    Private m_strExplain As String = ""
    Private m_img As Image
    Private m_intProgressValue As Integer = 0
    Private m_intProgressMaximum As Integer = 0
    Private m_bolCanContinue As Boolean = True

    ''' <summary>
    ''' Raised when any displayed value changes
    ''' </summary>
    Friend Event Changed()
    ''' <summary>
    ''' Raised when a page asks to move on as if Next were pressed
    ''' </summary>
    Friend Event NextRequested()
    ''' <summary>
    ''' Raised when a page asks to go back as if Back were pressed
    ''' </summary>
    Friend Event PreviousRequested()

    ''' <summary>
    ''' If set during a Commit, the committed page is not kept, so Back skips it. Cleared by the
    ''' wizard after each Commit.
    ''' </summary>
    Public ReplaceCurrentOnCommit As Boolean = False

    ''' <summary>
    ''' The first page of the wizard
    ''' </summary>
    Public MustOverride Function GetInitialPage() As IWizardPage

    ''' <summary>
    ''' True if the wizard shows which step the user is on
    ''' </summary>
    Public Overridable ReadOnly Property ShowStepCount() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Called once the last page has been committed, before the wizard closes with OK
    ''' </summary>
    Public Overridable Sub OnFinish()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        m_img = Nothing
    End Sub

#Region "Displayed values"
    ''' <summary>
    ''' Caption of the wizard window
    ''' </summary>
    Public Property Title As String
        Get
            Return m_strTitle
        End Get
        Set(value As String)
            m_strTitle = value
            RaiseEvent Changed()
        End Set
    End Property

    ''' <summary>
    ''' Heading above the current page
    ''' </summary>
    Public Property PageTitle As String
        Get
            Return m_strPageTitle
        End Get
        Set(value As String)
            m_strPageTitle = value
            RaiseEvent Changed()
        End Set
    End Property

    ''' <summary>
    ''' Text shown beside the page, under the image
    ''' </summary>
    Public Property Explain As String
        Get
            Return m_strExplain
        End Get
        Set(value As String)
            m_strExplain = value
            RaiseEvent Changed()
        End Set
    End Property

    ''' <summary>
    ''' Picture shown beside the page
    ''' </summary>
    Public Property Image As Image
        Get
            Return m_img
        End Get
        Set(value As Image)
            m_img = value
            RaiseEvent Changed()
        End Set
    End Property

    Public Property ProgressValue As Integer
        Get
            Return m_intProgressValue
        End Get
        Set(value As Integer)
            m_intProgressValue = value
            RaiseEvent Changed()
        End Set
    End Property

    ''' <summary>
    ''' The progress bar is shown only when this is above 0
    ''' </summary>
    Public Property ProgressMaximum As Integer
        Get
            Return m_intProgressMaximum
        End Get
        Set(value As Integer)
            m_intProgressMaximum = value
            RaiseEvent Changed()
        End Set
    End Property

    ''' <summary>
    ''' False disables Next (and Finish). Set to True before each page is displayed.
    ''' </summary>
    Public Property CanContinue As Boolean
        Get
            Return m_bolCanContinue
        End Get
        Set(value As Boolean)
            m_bolCanContinue = value
            RaiseEvent Changed()
        End Set
    End Property
#End Region

#Region "Navigation requests"
    Public Sub TriggerNext()
        RaiseEvent NextRequested()
    End Sub

    Public Sub TriggerPrevious()
        RaiseEvent PreviousRequested()
    End Sub
#End Region

End Class
