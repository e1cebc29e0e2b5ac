''' <summary>
''' One page of a document: its size and paper, the shapes on it and the selection.
''' </summary>
Public Class Page
End Class
