''' <summary>
''' The base of the style objects of shapes (line, fill, text...): a set of style parameters which
''' the palettes read and set by number.
''' </summary>
Public MustInherit Class StyleBase

    ''' <summary>
    ''' Why a value is being set: UserChanged also makes it the default for new shapes.
    ''' </summary>
    Public Enum Reason
        UserChanged
        Defaults
        Loading
    End Enum

    Default Public MustOverride ReadOnly Property ParameterValue(ByVal eParameter As Parameters) As Integer
    Public MustOverride Sub SetParameterValue(ByVal value As Integer, ByVal eParameter As Parameters, ByVal eReason As Reason)
    Public MustOverride Function ApplicableParameters() As Parameters()

    ''' <summary>
    ''' Copies every applicable parameter from another style.
    ''' </summary>
    Public Overridable Sub CopyFrom(ByVal objOther As StyleBase)
        For Each eParameter As Parameters In ApplicableParameters()
            If objOther.ApplicableParameters.Contains(eParameter) Then SetParameterValue(objOther(eParameter), eParameter, Reason.Defaults)
        Next
    End Sub

    Public Overridable Function IdenticalTo(ByVal objOther As StyleBase) As Boolean
        If objOther Is Nothing OrElse objOther.GetType IsNot Me.GetType Then Return False
        Return ApplicableParameters.All(Function(eParameter) objOther(eParameter) = Me(eParameter))
    End Function

End Class
