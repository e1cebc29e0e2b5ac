''' <summary>
''' A view of a page on which shapes are made and edited with the pointer and keys.
''' </summary>
Public Class EditableView
    Inherits StaticView
End Class
