''' <summary>
''' A control showing a page.
''' </summary>
Public Class StaticView
    Inherits Control
End Class
