''' <summary>
''' Reads the target of a Windows shortcut (.lnk) file: the local path held in its link
''' information, or "" if it has none or cannot be read.
''' </summary>
Public Module LinkFile

    Private Const HASLINKTARGETIDLIST As Integer = &H1
    Private Const HASLINKINFO As Integer = &H2

    Public Function ResolveShortcut(ByVal strLink As String) As String
        Try
            Dim aData() As Byte = IO.File.ReadAllBytes(strLink)
            Dim intFlags As Integer = BitConverter.ToInt32(aData, &H14)
            Dim intOffset As Integer = &H4C
            If (intFlags And HASLINKTARGETIDLIST) <> 0 Then intOffset += 2 + BitConverter.ToUInt16(aData, intOffset)
            If (intFlags And HASLINKINFO) = 0 Then Return ""
            ' LocalBasePath is a zero-terminated string at the offset the link information gives.
            Dim intPath As Integer = intOffset + BitConverter.ToInt32(aData, intOffset + &H10)
            Dim intEnd As Integer = Array.IndexOf(aData, CByte(0), intPath)
            Return System.Text.Encoding.Default.GetString(aData, intPath, intEnd - intPath)
        Catch ex As Exception
            LogSubError("ResolveShortcut(" & strLink & "): " & ex.Message, False, False)
            Return ""
        End Try
    End Function

End Module
