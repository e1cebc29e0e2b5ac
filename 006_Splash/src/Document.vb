''' <summary>
''' A worksheet: its pages, settings, shared images and information.
''' </summary>
Public Class Document
End Class
