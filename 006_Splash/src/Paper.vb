''' <summary>
''' The background of a page: plain, ruled or squared paper.
''' </summary>
Public Class Paper
    Inherits Datum
End Class
