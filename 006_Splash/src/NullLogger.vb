''' <summary>
''' A log which discards everything: used until the real log files are open, or when they cannot be.
''' </summary>
Public Class NullLogger
    Implements ILogger

    Public Sub WriteLine(ByVal str As String) Implements ILogger.WriteLine
    End Sub

    Public Function GetEntireContent() As String Implements ILogger.GetEntireContent
        Return ""
    End Function

    Public Property TimeStampEx As ILogger.TimeStamps Implements ILogger.TimeStampEx
    Public Property Indent As Integer Implements ILogger.Indent

End Class
