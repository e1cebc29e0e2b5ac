''' <summary>
''' The table of user interface text. Each line of the embedded Strings.txt is a key, a tab and
''' the text; "\n" in a text stands for a line break. A text written as "[Key]" on a control, or
''' given to Translate, is looked up by its key.
''' </summary>
Public Module Strings

    Private ReadOnly g_colStrings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private g_bolLoaded As Boolean = False
    Private Const RESOURCENAME As String = "Splash.Strings.txt"

    Public Sub Load()
        SyncLock g_colStrings
            g_colStrings.Clear()
            Using objStream As IO.Stream = GetType(Strings).Assembly.GetManifestResourceStream(RESOURCENAME)
                If objStream Is Nothing Then
                    LogSubError("String table missing: " & RESOURCENAME, True, False)
                Else
                    Using reader As New IO.StreamReader(objStream, System.Text.Encoding.UTF8)
                        Dim strLine As String = reader.ReadLine
                        Do Until strLine Is Nothing
                            Dim intTab As Integer = strLine.IndexOf(vbTab)
                            If intTab > 0 AndAlso Not strLine.StartsWith("'") Then
                                g_colStrings(strLine.Substring(0, intTab)) = strLine.Substring(intTab + 1).Replace("\n", vbCrLf)
                            End If
                            strLine = reader.ReadLine
                        Loop
                    End Using
                End If
            End Using
            g_bolLoaded = True
        End SyncLock
    End Sub

    Private Sub EnsureLoaded()
        If Not g_bolLoaded Then Load()
    End Sub

    Public Function Exists(ByVal strKey As String) As Boolean
        EnsureLoaded()
        Return strKey IsNot Nothing AndAlso g_colStrings.ContainsKey(strKey)
    End Function

    ''' <summary>
    ''' The text for a key. A missing key is logged and gives the key itself, or "" when
    ''' bolAllowMissing.
    ''' </summary>
    Public Function Item(ByVal strKey As String, Optional ByVal bolAllowMissing As Boolean = False) As String
        EnsureLoaded()
        Dim strText As String = Nothing
        If strKey IsNot Nothing AndAlso g_colStrings.TryGetValue(strKey, strText) Then Return strText
        If bolAllowMissing Then Return ""
        Debug.WriteLine("Missing string: " & strKey)
        Return strKey
    End Function

    ''' <summary>
    ''' "[Key]" gives the text of the key; any other text is returned unchanged.
    ''' </summary>
    Public Function Translate(ByVal strText As String) As String
        If strText Is Nothing Then Return ""
        If strText.Length > 2 AndAlso strText.StartsWith("[") AndAlso strText.EndsWith("]") AndAlso strText.IndexOf("]"c) = strText.Length - 1 Then
            Return Item(strText.Substring(1, strText.Length - 2), False)
        End If
        Return strText
    End Function

    ''' <summary>
    ''' Translates the text and tooltip of a control, its children, and the items of any menu or
    ''' tool strip within it.
    ''' </summary>
    Public Sub Translate(ByVal ctr As Control, ByVal tt As ToolTip)
        If ctr Is Nothing Then Return
        ctr.Text = Translate(ctr.Text)
        If tt IsNot Nothing Then
            Dim strTip As String = tt.GetToolTip(ctr)
            If strTip <> "" Then tt.SetToolTip(ctr, Translate(strTip))
        End If
        If TypeOf ctr Is ToolStrip Then
            For Each objItem As ToolStripItem In DirectCast(ctr, ToolStrip).Items
                Translate(objItem)
            Next
        End If
        If TypeOf ctr Is ComboBox Then
            Dim cmb As ComboBox = DirectCast(ctr, ComboBox)
            For intC As Integer = 0 To cmb.Items.Count - 1
                If TypeOf cmb.Items(intC) Is String Then cmb.Items(intC) = Translate(CStr(cmb.Items(intC)))
            Next
        End If
        For Each ctrChild As Control In ctr.Controls
            Translate(ctrChild, tt)
        Next
    End Sub

    Private Sub Translate(ByVal objItem As ToolStripItem)
        objItem.Text = Translate(objItem.Text)
        objItem.ToolTipText = Translate(objItem.ToolTipText)
        If TypeOf objItem Is ToolStripDropDownItem Then
            For Each objChild As ToolStripItem In DirectCast(objItem, ToolStripDropDownItem).DropDownItems
                Translate(objChild)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The part of a link label's text between braces becomes its link, and the braces are removed.
    ''' A text without braces is all link.
    ''' </summary>
    Public Sub AutoLink(ByVal lnk As LinkLabel)
        Dim strText As String = lnk.Text
        Dim intStart As Integer = strText.IndexOf("{"c)
        Dim intEnd As Integer = strText.IndexOf("}"c, Math.Max(intStart, 0))
        If intStart < 0 OrElse intEnd < 0 Then
            lnk.LinkArea = New LinkArea(0, strText.Length)
        Else
            lnk.Text = strText.Remove(intEnd, 1).Remove(intStart, 1)
            lnk.LinkArea = New LinkArea(intStart, intEnd - intStart - 1)
        End If
    End Sub

End Module
