''' <summary>
''' Speaks text with the speech component (SplashSAPILib.SAPI5), using the voice, volume, speed and
''' pitch in the current settings. Silent if the component cannot be created.
''' </summary>
Public Class Speech2

    Private ReadOnly m_objEngine As SplashSAPILib.ISAPI5

    Public Sub New()
        Try
            m_objEngine = CType(CreateObject("SplashSAPILib.SAPI5"), SplashSAPILib.ISAPI5)
        Catch ex As Exception
            LogSubError("Speech not available: " & ex.Message, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Names of the voices that can be chosen in Speech_Voice
    ''' </summary>
    Public Function Voices() As List(Of String)
        Dim colVoices As New List(Of String)
        If m_objEngine Is Nothing Then Return colVoices
        For intIndex As Integer = 0 To m_objEngine.VoiceCount - 1
            colVoices.Add(m_objEngine.VoiceName(intIndex))
        Next
        Return colVoices
    End Function

    ''' <summary>
    ''' Starts speaking the text, stopping anything still being spoken
    ''' </summary>
    ''' <param name="objConfig">Settings to speak with; the current ones if not given</param>
    Public Sub Speak(ByVal strText As String, Optional ByVal objConfig As AppliedConfig = Nothing)
        If m_objEngine Is Nothing Then Exit Sub
        Try
            If objConfig Is Nothing Then objConfig = Misc.AM.CurrentConfig
            Dim intVoice As Integer = Voices.IndexOf(objConfig.ReadString(Config.Speech_Voice))
            If intVoice >= 0 Then m_objEngine.SelectVoice(intVoice)
            m_objEngine.SetVolume(objConfig.ReadInteger(Config.Speech_Volume, 100))
            m_objEngine.SetSpeed(objConfig.ReadInteger(Config.Speech_Speed, 0))
            m_objEngine.SetPitch(objConfig.ReadInteger(Config.Speech_Pitch, 0))
            m_objEngine.Stop()
            m_objEngine.Speak(strText)
        Catch ex As Exception
            LogSubError(ex, False, False)
        End Try
    End Sub

End Class
