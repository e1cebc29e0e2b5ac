''' <summary>
''' Runs the animations of controls (and other animated objects) on one timer: each tick moves each
''' running animation one step. An object has at most one animation at a time.
''' </summary>
Public Class AnimationController

    Public Const INTERVAL As Integer = 25

    Private Shared ReadOnly g_colAnimations As New Dictionary(Of ILinearAnimated, AnimationLinear)
    Private Shared g_tmr As Timer

    Private Sub New()
    End Sub

    Public Shared Function HasAnimation(ByVal objTarget As ILinearAnimated) As Boolean
        Return g_colAnimations.ContainsKey(objTarget)
    End Function

    ''' <summary>
    ''' The animation running for the object, or Nothing.
    ''' </summary>
    Public Shared Function Item(ByVal objTarget As ILinearAnimated) As AnimationLinear
        Dim objAnimation As AnimationLinear = Nothing
        g_colAnimations.TryGetValue(objTarget, objAnimation)
        Return objAnimation
    End Function

    ''' <summary>
    ''' Stops any animation of the object; bolComplete first moves it to its end value. An animation
    ''' cut short is not told complete.
    ''' </summary>
    Public Shared Sub EnsureNoAnimation(ByVal objTarget As ILinearAnimated, Optional ByVal bolComplete As Boolean = False)
        Dim objAnimation As AnimationLinear = Item(objTarget)
        If objAnimation Is Nothing Then Return
        g_colAnimations.Remove(objTarget)
        If bolComplete Then objAnimation.Finish(False)
    End Sub

    Friend Shared Sub Add(ByVal objAnimation As AnimationLinear)
        EnsureNoAnimation(objAnimation.Target, False)
        g_colAnimations.Add(objAnimation.Target, objAnimation)
        If g_tmr Is Nothing Then
            g_tmr = New Timer With {.Interval = INTERVAL}
            AddHandler g_tmr.Tick, AddressOf Tick
        End If
        g_tmr.Enabled = True
    End Sub

    Private Shared Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each objAnimation As AnimationLinear In g_colAnimations.Values.ToList
            Try
                If objAnimation.Step() Then
                    g_colAnimations.Remove(objAnimation.Target)
                    objAnimation.Finish()
                End If
            Catch ex As Exception
                g_colAnimations.Remove(objAnimation.Target)
                Misc.LogSubError(ex)
            End Try
        Next
        If g_colAnimations.Count = 0 Then g_tmr.Enabled = False
    End Sub

End Class
