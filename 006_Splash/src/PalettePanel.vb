''' <summary>
''' A palette control that turns focus changes of itself and its direct child controls into one
''' FocusChanged event, adds tooltips to buttons tagged with a verb, and clamps requested sizes to
''' its MinimumSize. Initialise must run after the child controls exist, because it hooks only the
''' controls present at that moment. The shared ChooseGridLayout fits a number of buttons into an
''' area as a grid and returns the button pitch.
''' </summary>
Public Class PalettePanel
    Inherits UserControl
    Implements IPalette

    Public Event Accessed As IPalette.AccessedEventHandler Implements IPalette.Accessed

    Public Event FocusChanged As IPalette.FocusChangedEventHandler Implements IPalette.FocusChanged

#Region "Initialisation"

    Public Sub Initialise() Implements IPalette.Initialise

        ' Only direct children are hooked. Controls nested inside containers, or added later,
        ' never raise FocusChanged.
        For Each ctl As Control In Me.Controls
            AddHandler ctl.GotFocus, AddressOf SubControl_FocusChanged
            AddHandler ctl.LostFocus, AddressOf SubControl_FocusChanged
        Next

    End Sub

    ''' <summary>
    ''' Also handles the panel's own focus events. The event carries no arguments, so listeners must
    ''' check the focus state themselves.
    ''' </summary>
    Private Sub SubControl_FocusChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus, Me.LostFocus
        RaiseEvent FocusChanged()
    End Sub

    ''' <summary>
    ''' Returning True marks Tab as handled, so the form's default tab navigation does not also move
    ''' focus.
    ''' </summary>
    Protected Overrides Function ProcessTabKey(ByVal forward As Boolean) As Boolean
        GUIUtilities.IterateTabStop(Me, forward)
        Return True
    End Function

#End Region

#Region "Tooltips"

    'NB Process in subclasses
    Public Overridable Sub SetToolTips(ByVal tt As System.Windows.Forms.ToolTip) Implements IPalette.SetToolTips
        If tt Is Nothing Then Exit Sub
        ' Tooltips
        For Each c As Control In Me.Controls
            ' Tags have the form "Verb/Name". Substring(5) strips the five-character prefix.
            ' Enum.Parse throws if the name is not a Verbs member.
            If TypeOf (c) Is Button AndAlso Not c.Tag Is Nothing AndAlso c.Tag.ToString.StartsWith("Verb/") Then
                Dim strVerbName As String = c.Tag.ToString.Substring(5)
                Dim vbVerb As frmMain.Verbs = CType([Enum].Parse(GetType(frmMain.Verbs), strVerbName), frmMain.Verbs)
                If vbVerb <> frmMain.Verbs.None Then
                    ' The text comes from the "Verb_" string entry, with "&" mnemonic markers
                    ' removed so they don't show in the tooltip.
                    tt.SetToolTip(c, Strings.Item("Verb_" & vbVerb.ToString, False).Replace("&", ""))
                End If
            End If
        Next
    End Sub

#End Region

#Region "Layout"

    Public Sub BringPointerInsideOnActivation() Implements IPalette.BringPointerInsideOnActivation
    End Sub

    Public Overridable Function SizeFromSize(szRequested As Size) As Size Implements IPalette.SizeFromSize
        ' Each dimension is raised to at least the minimum on its own.
        Return New Size(Math.Max(szRequested.Width, MinimumSize.Width), Math.Max(szRequested.Height, MinimumSize.Height))
    End Function

    Public Overridable Function SizeFromWidth(intRequested As Integer) As Size Implements IPalette.SizeFromWidth
        ' Only the width follows the request; the height stays at the minimum.
        Return New Size(Math.Max(intRequested, MinimumSize.Width), MinimumSize.Height)
    End Function

    ' As far as possible the minimum width, but if the height is available make intelligent use 
    Public Shared Function ChooseGridLayout(ByVal intButtons As Integer, ByRef sz As Size) As Integer
        Dim intPitch As Integer
        Dim szRequested As Size = sz
        Dim floRequested As Single
        ' Negative counts or a non-positive area throw. Zero buttons gives a 1x1 grid with pitch
        ' 20.
        If intButtons < 0 Or sz.Width <= 0 Or sz.Height <= 0 Then Throw New ArgumentException
        If intButtons = 0 Then
            sz = New Size(1, 1)
            intPitch = 20
        Else
            floRequested = sz.Width / sz.Height
            ' The aspect ratio is at least the button count, so one row fits and the pitch is the
            ' requested height. The mirror case below is one column with pitch equal to the width.
            If floRequested >= intButtons Then
                sz = New Size(intButtons, 1)
                intPitch = szRequested.Height
            ElseIf floRequested <= 1 / intButtons Then
                sz = New Size(1, intButtons)
                intPitch = szRequested.Width
            ElseIf floRequested >= 1 Then
                ' Two candidate grids are tried. For 10 buttons in 200x100 (ratio 2): the first
                ' gives 5 across and 2 down (error 0.5), the second 4 across and 3 down (error 1).
                ' So sz becomes 5x2 and the pitch is Min(40, 50) = 40.
                Dim intCols1 As Integer = CInt(Math.Floor(Math.Sqrt(intButtons / floRequested)))
                Dim intRows1 As Integer = CInt(Math.Ceiling(intButtons / intCols1))
                Dim intCols2 As Integer = intCols1 + 1
                Dim intRows2 As Integer = CInt(Math.Ceiling(intButtons / intCols2))
                If Math.Abs(intCols1 - intRows1 / floRequested) < Math.Abs(intCols2 - intRows2 / floRequested) Then
                    sz = New Size(intRows1, intCols1)
                Else
                    sz = New Size(intRows2, intCols2)
                End If
                intPitch = CInt(Math.Min(szRequested.Width / sz.Width, szRequested.Height / sz.Height))
            Else
                ' This is the tall case, mirroring the wide one. The first value becomes the width
                ' (columns), and the error compares height against columns times the ratio.
                Dim intRows1 As Integer = CInt(Math.Floor(Math.Sqrt(intButtons * floRequested)))
                Dim intCols1 As Integer = CInt(Math.Ceiling(intButtons / intRows1))
                Dim intRows2 As Integer = intRows1 + 1
                Dim intCols2 As Integer = CInt(Math.Ceiling(intButtons / intRows2))
                If Math.Abs(intRows1 - intCols1 * floRequested) < Math.Abs(intRows2 - intCols2 * floRequested) Then
                    sz = New Size(intRows1, intCols1)
                Else
                    sz = New Size(intRows2, intCols2)
                End If
                intPitch = CInt(Math.Min(szRequested.Width / sz.Width, szRequested.Height / sz.Height))
            End If
        End If
        Return intPitch
    End Function
#End Region

End Class
