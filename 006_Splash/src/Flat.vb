''' <summary>
''' The base of closed shapes which can be filled (the circular shapes).
''' </summary>
Public MustInherit Class Flat
    Inherits Lined

    Public Overrides ReadOnly Property Closed As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Allows As AllowedActions
        Get
            Return MyBase.Allows Or AllowedActions.Fill
        End Get
    End Property

    Protected Overrides Sub PrepareDraw(ByVal objResources As DrawResources)
        MyBase.PrepareDraw(objResources)
    End Sub

End Class
