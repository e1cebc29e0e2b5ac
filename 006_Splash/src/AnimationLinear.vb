''' <summary>
''' Moves the value of an ILinearAnimated object towards an end value by a step each tick, after an
''' optional delay of some ticks. An object which is also IAnimationNotifyComplete is told when the
''' end is reached.
''' </summary>
Public Class AnimationLinear

    Public ReadOnly Target As ILinearAnimated
    Private m_intEnd As Integer
    Private m_intStep As Integer
    Private m_intDelay As Integer

    Private Sub New(ByVal objTarget As ILinearAnimated, ByVal intEnd As Integer, ByVal intStep As Integer, ByVal intDelay As Integer)
        Target = objTarget
        m_intEnd = intEnd
        m_intStep = Math.Max(1, Math.Abs(intStep))
        m_intDelay = intDelay
    End Sub

    ''' <summary>
    ''' Starts animating the object's value to intEnd, intStep per tick (the sign is taken from the
    ''' direction), after intDelay ticks.
    ''' </summary>
    Public Shared Function CreateStart(ByVal objTarget As ILinearAnimated, ByVal intEnd As Integer, ByVal intStep As Integer, Optional ByVal intDelay As Integer = 0) As AnimationLinear
        Dim objAnimation As New AnimationLinear(objTarget, intEnd, intStep, intDelay)
        AnimationController.Add(objAnimation)
        Return objAnimation
    End Function

    ''' <summary>
    ''' Changes the end value (and step) of the running animation.
    ''' </summary>
    Public Sub ChangeMaximumValue(ByVal intEnd As Integer, ByVal intStep As Integer)
        m_intEnd = intEnd
        m_intStep = Math.Max(1, Math.Abs(intStep))
    End Sub

    ''' <summary>
    ''' One tick; True when the end has been reached.
    ''' </summary>
    Friend Function [Step]() As Boolean
        If m_intDelay > 0 Then
            m_intDelay -= 1
            Return False
        End If
        Dim intValue As Integer = Target.VariableValue
        If Math.Abs(m_intEnd - intValue) <= m_intStep Then
            Target.VariableValue = m_intEnd
            Return True
        End If
        Target.VariableValue = intValue + If(m_intEnd > intValue, m_intStep, -m_intStep)
        Return False
    End Function

    Friend Sub Finish(Optional ByVal bolNotify As Boolean = True)
        If Target.VariableValue <> m_intEnd Then Target.VariableValue = m_intEnd
        If bolNotify AndAlso TypeOf Target Is IAnimationNotifyComplete Then DirectCast(Target, IAnimationNotifyComplete).Complete()
    End Sub

End Class
