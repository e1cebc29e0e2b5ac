''' <summary>
''' An error whose message is meant for the user (it may be a "[Key]" of the string table), as
''' opposed to a fault in the program. bolLog asks for it to be logged as a sub error too.
''' </summary>
Public Class UserException
    Inherits Exception

    Public Sub New(ByVal strMessage As String, Optional ByVal bolLog As Boolean = True)
        MyBase.New(strMessage)
        If bolLog Then LogSubError("User error: " & strMessage, False, False)
    End Sub

End Class
