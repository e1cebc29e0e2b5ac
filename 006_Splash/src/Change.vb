''' <summary>
''' Encapsulates a change to a data item, for undo and redo.
''' </summary>
Friend Class Change
    ''' <summary>
    ''' Current is the object itself, which Undo and Redo overwrite in place; it is Nothing only for
    ''' a change made by CreateDelete.
    ''' </summary>
    Public Current As Datum
    ''' <summary>
    ''' Previous is a separate snapshot holding the other state; it is Nothing only for a change
    ''' made by CreateCreate.
    ''' </summary>
    Public Previous As Datum

    Private Sub New(ByVal objCurrent As Datum, ByVal objPrevious As Datum)
        Current = objCurrent
        Previous = objPrevious
    End Sub

    Public Shared Function CreateEdit(ByVal objData As Datum) As Change
        ' The snapshot must be made before objData is modified, so an edit is recorded by calling
        ' this first and then changing objData.
        Dim objPrevious As Datum = Datum.Create(objData.TypeByte)

        objPrevious.CopyFrom(objData, Datum.CopyDepth.Undo, Nothing)
        Return New Change(objData, objPrevious)
    End Function

    Public Shared Function CreateDelete(ByVal objData As Datum) As Change
        ' A delete keeps the removed object as Previous, so Key and ToString can still identify
        ' it.
        Return New Change(Nothing, objData)
    End Function

    Public Shared Function CreateCreate(ByVal objNewData As Datum) As Change
        Return New Change(objNewData, Nothing)
    End Function

    Public ReadOnly Property IsDelete As Boolean
        Get
            Return (Current Is Nothing)
        End Get
    End Property

    Public ReadOnly Property IsCreate As Boolean
        Get
            Return (Previous Is Nothing)
        End Get
    End Property

    Public ReadOnly Property Key As Datum
        Get
            ' Key picks whichever side is present: Current for edits and creates, Previous for
            ' deletes.
            Return If(Current Is Nothing, Previous, Current)
        End Get
    End Property

    Public Overrides Function ToString() As String
        With If(Current Is Nothing, Previous, Current)
            Return CType(.TypeByte, w.Shapes).ToString & "/" & .ID.ToString
        End With
    End Function

    Public Sub Undo()
        Dim objNewCurrent As Datum

        ' Creates and deletes change no data here; only a w held as Previous has its Status set,
        ' to force the redraw described below.
        If IsDelete Or IsCreate Then
            ' Delete or create: force redraw (need to do this just in case, for example, the 
            ' previous version text in the shape was visible
            If TypeOf (Previous) Is w Then CType(Previous, w).Status = w.StatusValues.Complete
            Return
        End If

        ' Edit: swap current and previous
        objNewCurrent = Datum.Create(Current.TypeByte)
        ' Current is first copied into a fresh object because the next line overwrites Current.
        ' Current itself is never replaced, so other references to it stay valid.
        objNewCurrent.CopyFrom(Current, Datum.CopyDepth.Undo, Nothing)
        Current.CopyFrom(Previous, Datum.CopyDepth.Undo, Nothing)
        Previous = objNewCurrent

        ' Containers are told once their contents have been replaced by the swap.
        If TypeOf (Current) Is IShapeContainer Then CType(Current, IShapeContainer).FinishedModifyingContents(Nothing, Nothing)
    End Sub

    Public Sub Redo()
        Dim objNewCurrent As Datum

        ' Redo performs the same swap as Undo, so alternating Undo and Redo toggles an edit
        ' between its two states.
        If IsDelete Or IsCreate Then Return

        ' Edit: swap current and previous to redo
        objNewCurrent = Datum.Create(Current.TypeByte)
        objNewCurrent.CopyFrom(Current, Datum.CopyDepth.Undo, Nothing)
        Current.CopyFrom(Previous, Datum.CopyDepth.Undo, Nothing)
        Previous = objNewCurrent

        If TypeOf (Current) Is IShapeContainer Then CType(Current, IShapeContainer).FinishedModifyingContents(Nothing, Nothing)
    End Sub
End Class
