''' <summary>
''' Items by their ID.
''' </summary>
Public Class DatumList
    Inherits Dictionary(Of Guid, Datum)

    ''' <summary>
    ''' Keys each item by its ID; Dictionary.Add throws on an ID already present, and items added
    ''' before a duplicate stay in.
    ''' </summary>
    Public Overloads Sub Add(ByVal objDatum As Datum)
        Add(objDatum.ID, objDatum)
    End Sub

    Public Overloads Sub Add(ByVal colData As IEnumerable(Of Datum))
        For Each objDatum As Datum In colData
            Add(objDatum.ID, objDatum)
        Next
    End Sub

    ''' <summary>
    ''' Matches by ID alone, so a different object with the same ID counts as contained.
    ''' </summary>
    Public Function Contains(ByVal objDatum As Datum) As Boolean
        Return ContainsKey(objDatum.ID)
    End Function

End Class
