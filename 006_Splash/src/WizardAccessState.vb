''' <summary>
''' Holds the shared state for the access wizard: the first user configuration it edits, whether the
''' user is new, and an eight-step progress range whose step count is hidden.
''' </summary>
Public Class WizardAccessState
    Inherits WizardState

    Public Config As Config
    Public ReadOnly NewUser As Boolean

    Public Sub New(ByVal bolNewUser As Boolean)
        Config = Splash.Config.User(0)
        Title = Strings.Item("Wizard_Access")
        NewUser = bolNewUser
        ProgressMaximum = 8
    End Sub

    Public Overrides Function GetInitialPage() As IWizardPage
        Return New wizAccessStart
    End Function

    Public Overrides ReadOnly Property ShowStepCount() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
