''' <summary>
''' The changes made by one user action, which are undone and redone together. Each item is
''' recorded (Edit before it is changed) once only.
''' </summary>
Public Class Transaction

    Friend ReadOnly Changes As New List(Of Change)
    ''' <summary>
    ''' True when the changes do not alter the document, so it does not need saving.
    ''' </summary>
    Public DocumentNotChanged As Boolean = False

    Private Function Contains(ByVal objDatum As Datum) As Boolean
        Return Changes.Any(Function(X) X.Key Is objDatum)
    End Function

    ''' <summary>
    ''' Must be called before the item is modified.
    ''' </summary>
    Public Sub Edit(ByVal objDatum As Datum)
        If objDatum Is Nothing OrElse Contains(objDatum) Then Return
        Changes.Add(Change.CreateEdit(objDatum))
    End Sub

    Public Sub Create(ByVal objDatum As Datum)
        If Contains(objDatum) Then Return
        Changes.Add(Change.CreateCreate(objDatum))
    End Sub

    Public Sub Delete(ByVal objDatum As Datum)
        ' An item created in this same transaction leaves no trace.
        Dim objExisting As Change = Changes.FirstOrDefault(Function(X) X.Key Is objDatum AndAlso X.IsCreate)
        If objExisting IsNot Nothing Then
            Changes.Remove(objExisting)
            Return
        End If
        Changes.Add(Change.CreateDelete(objDatum))
    End Sub

    Public ReadOnly Property Empty As Boolean
        Get
            Return Changes.Count = 0
        End Get
    End Property

    Public Sub Undo()
        For intC As Integer = Changes.Count - 1 To 0 Step -1
            Changes(intC).Undo()
        Next
    End Sub

    Public Sub Redo()
        For Each objChange As Change In Changes
            objChange.Redo()
        Next
    End Sub

    ''' <summary>
    ''' Puts every edited item back as it was, and forgets the changes.
    ''' </summary>
    Public Sub Cancel()
        Undo()
        Changes.Clear()
    End Sub

End Class
