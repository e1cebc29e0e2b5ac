Imports System.Drawing.Drawing2D

''' <summary>
''' A palette of round buttons made from its purpose: for a style parameter, buttons standing for
''' its values (shown selected while Engine holds the value); for the number pad and the keyboard,
''' buttons typing their characters. A click performs the button's action in the editor.
''' </summary>
Public Class ButtonPalette
    Inherits PalettePanel

    Public ReadOnly Palette As Palette
    Private ReadOnly m_frmEditor As frmMain

    Public Sub New(ByVal objPalette As Palette, ByVal frmEditor As frmMain)
        Palette = objPalette
        m_frmEditor = frmEditor
        Margin = New Padding(0, 0, 0, 8)
        For Each objAction As Config.Action In ButtonActions(objPalette.PalettePurpose)
            Dim btn As RoundButton = If(objAction.Change = Parameters.MarkerType OrElse objAction.Change = Parameters.MarkerSize, New MarkerButton, New RoundButton)
            btn.Tag = objAction
            If objAction.IsParamSelectable Then btn.AttachParameter(objAction.Change, objAction.ValueAsInteger)
            ' Refine has no image of its own: its description shows as text
            If objAction.Change <> Parameters.Action_Palette_Button Then btn.Image = objAction.CreateSampleImage Else btn.Text = objAction.DescriptionWithoutAccelerator
            AddHandler btn.Click, Sub() PerformButton(objAction)
            Controls.Add(btn)
        Next
        Initialise()
    End Sub

    ''' <summary>
    ''' The actions of the buttons: a colour palette's plain colours, Transparent and Refine
    ''' (Action_Palette_Button 1); the line patterns and line widths; the fill patterns; the marker
    ''' types and sizes; the arrowheads; a few text sizes; the digits or the letters.
    ''' </summary>
    Private Shared Function ButtonActions(ByVal objPurpose As Palette.Purpose) As IEnumerable(Of Config.Action)
        Dim fnActions = Function(eParameter As Parameters, colValues As IEnumerable) colValues.Cast(Of Object).Select(Function(X) New Config.Action(eParameter, CInt(X)))
        Select Case objPurpose.Special
            Case Palette.Purpose.Specials.NumberPad : Return "0123456789".Select(Function(ch) New Config.Action(ch))
            Case Palette.Purpose.Specials.Keyboard : Return "abcdefghijklmnopqrstuvwxyz".Select(Function(ch) New Config.Action(ch))
        End Select
        Select Case objPurpose.Parameter
            Case Parameters.FillColour, Parameters.LineColour
                Return fnActions(objPurpose.Parameter, {Color.Black, Color.White, Color.Red, Color.Orange, Color.Yellow, Color.Green, Color.Blue, Color.Purple, Color.Transparent}.Select(Function(X) X.ToArgb)).Concat({New Config.Action(Parameters.Action_Palette_Button, 1)})
            Case Parameters.LinePattern
                Return fnActions(Parameters.LinePattern, {DashStyle.Solid, DashStyle.Dash, DashStyle.Dot, DashStyle.DashDot, DashStyle.DashDotDot}).Concat(fnActions(Parameters.LineWidth, ParameterSupport.StandardLineWidths))
            Case Parameters.FillPattern : Return fnActions(Parameters.FillPattern, [Enum].GetValues(GetType(Shape.FillStyleC.Patterns)))
            Case Parameters.MarkerType : Return fnActions(Parameters.MarkerType, [Enum].GetValues(GetType(Shape.MarkerStyleC.Types))).Concat(fnActions(Parameters.MarkerSize, {3, 5, 8}))
            Case Parameters.ArrowheadEndType : Return fnActions(Parameters.ArrowheadEndType, [Enum].GetValues(GetType(ArrowheadC.Styles)))
            Case Parameters.FontSize : Return fnActions(Parameters.FontSize, {1000, 1400, 2000, 2800})
        End Select
        Return {}
    End Function

    ''' <summary>
    ''' Performs a button's action in the editor. On a colour palette Refine (Action_Palette_Button
    ''' 1) chooses the colour in a dialog, and Transparent (2) chooses no colour.
    ''' </summary>
    Public Sub PerformButton(ByVal objAction As Config.Action)
        Dim eParameter As Parameters = Palette.PalettePurpose.Parameter
        If objAction.Change = Parameters.Action_Palette_Button Then
            If Not ParameterSupport.IsColour(eParameter) Then Return
            Select Case objAction.ValueAsInteger
                Case 1
                    Using dlg As New ColorDialog With {.Color = Color.FromArgb(Engine.ParameterValue(eParameter))}
                        If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                        objAction = New Config.Action(eParameter, dlg.Color.ToArgb)
                    End Using
                Case 2 : objAction = New Config.Action(eParameter, Color.Transparent.ToArgb)
                Case Else : Return
            End Select
        End If
        m_frmEditor.PerformAction(objAction, EditableView.ClickPosition.Sources.VerbButton)
        m_frmEditor.pnlView.Focus()
    End Sub

    ''' <summary>
    ''' The buttons in the grid which ChooseGridLayout gives for the palette's size.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Dim szGrid As Size = ClientSize
        If szGrid.Width <= 0 OrElse szGrid.Height <= 0 Then Return
        Dim intPitch As Integer = ChooseGridLayout(Controls.Count, szGrid)
        For intIndex As Integer = 0 To Controls.Count - 1
            Controls(intIndex).Bounds = New Rectangle((intIndex Mod szGrid.Width) * intPitch, (intIndex \ szGrid.Width) * intPitch, intPitch, intPitch)
        Next
    End Sub

End Class
