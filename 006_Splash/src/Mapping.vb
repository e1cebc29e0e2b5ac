''' <summary>
''' The new IDs given to copied items, by their old IDs, so that references among the copies can
''' be pointed at the copies. Mapping.Ignore gives new IDs without recording them.
''' </summary>
Public Class Mapping
    Inherits Dictionary(Of Guid, Guid)

    Public Shared ReadOnly Ignore As New Mapping

    ''' <summary>
    ''' The new ID for an old one, made on first use.
    ''' </summary>
    Public Function NewID(ByVal idOld As Guid) As Guid
        If Me Is Ignore Then Return Guid.NewGuid
        Dim idNew As Guid
        If Not TryGetValue(idOld, idNew) Then
            idNew = Guid.NewGuid
            Add(idOld, idNew)
        End If
        Return idNew
    End Function

    ''' <summary>
    ''' The new ID of an item that was copied, or the ID unchanged for one that was not.
    ''' </summary>
    Public Function Map(ByVal idOld As Guid) As Guid
        Dim idNew As Guid
        If TryGetValue(idOld, idNew) Then Return idNew
        Return idOld
    End Function

End Class
