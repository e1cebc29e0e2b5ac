''' <summary>
''' Links the parts of the program which do not know each other: the editor screen in use, the
''' current style parameters that new shapes take, and the notifications that settings, licences,
''' available activities, key applicability or the hover prompts have changed.
''' </summary>
Public Module Engine

    ''' <summary>
    ''' The editor screen, or Nothing while only the menu has been shown.
    ''' </summary>
    Friend Editor As frmMain

    Public Event SettingsChanged()
    Public Event LicencesChanged()
    Public Event AvailableActivitiesChanged()
    Public Event KeyApplicabilityChanged()
    Public Event HoverChanged(ByVal colPrompts As List(Of Shape.Prompt))
    Public Event ParameterChanged(ByVal eParameter As Parameters)

    Public Sub SetEditor(ByVal frm As frmMain)
        Editor = frm
    End Sub

#Region " Notifications "
    Public Sub OnSettingsChanged()
        RaiseEvent SettingsChanged()
    End Sub

    Public Sub OnLicencesChanged()
        RaiseEvent LicencesChanged()
    End Sub

    Public Sub OnAvailableActivitiesChanged()
        RaiseEvent AvailableActivitiesChanged()
    End Sub

    ''' <summary>
    ''' Something has changed which keys may act on (for example the shape with the caret).
    ''' </summary>
    Public Sub NotifyKeyApplicabilityChanged()
        RaiseEvent KeyApplicabilityChanged()
    End Sub

    ''' <summary>
    ''' The prompts describing what is under the pointer; an empty list clears them.
    ''' </summary>
    Public Sub SetHover(ByVal colPrompts As List(Of Shape.Prompt))
        RaiseEvent HoverChanged(colPrompts)
    End Sub
#End Region

#Region " Style parameters "
    Private ReadOnly g_colParameters As New Dictionary(Of Parameters, Integer) From {
        {Parameters.FillColour, Color.Transparent.ToArgb}, {Parameters.LineColour, Color.Black.ToArgb},
        {Parameters.TextColour, Color.Black.ToArgb}, {Parameters.LineWidth, 200}, {Parameters.FontSize, CInt(TextStyleC.DEFAULTSIZE * 100)},
        {Parameters.MarkerSize, 3}}
    ''' <summary>
    ''' The parameters whose value the user has chosen: shapes started afterwards take these.
    ''' </summary>
    Private ReadOnly g_colChosen As New HashSet(Of Parameters)

    ''' <summary>
    ''' The current value of a style parameter (shown selected in its palette); 0 when it has none.
    ''' </summary>
    Public Function ParameterValue(ByVal eParameter As Parameters) As Integer
        Dim intValue As Integer
        If g_colParameters.TryGetValue(eParameter, intValue) Then Return intValue
        Return 0
    End Function

    Public Sub SetParameterValue(ByVal eParameter As Parameters, ByVal intValue As Integer)
        g_colChosen.Add(eParameter)
        If g_colParameters.ContainsKey(eParameter) AndAlso g_colParameters(eParameter) = intValue Then Return
        g_colParameters(eParameter) = intValue
        RaiseEvent ParameterChanged(eParameter)
    End Sub

    ''' <summary>
    ''' Gives a shape being started the values the user has chosen, before its kind's own defaults
    ''' (DefaultStylesApplied); a shape refuses them by having no style for applying defaults.
    ''' </summary>
    Public Sub ApplyChosenValues(ByVal objShape As Shape)
        For Each eParameter As Parameters In g_colChosen
            Dim objStyle As StyleBase = objShape.StyleObjectForParameter(eParameter, True)
            If objStyle IsNot Nothing Then objStyle.SetParameterValue(g_colParameters(eParameter), eParameter, StyleBase.Reason.Defaults)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Notes in the log whether the system runs a high-contrast scheme, in which the program's own
    ''' colours may be hard to see.
    ''' </summary>
    Public Sub CheckThemeOnStartup()
        Try
            AM.Log.WriteLine("High contrast = " & SystemInformation.HighContrast.ToString)
        Catch ex As Exception
            LogSubError(ex, False, False, False)
        End Try
    End Sub

End Module
