''' <summary>
''' The version of this software, as a number such as 213.1 (release 2, revision 13, update 1), and
''' as text in the form "2.13.1". Delta files and packages are compared by it.
''' </summary>
Public Module SoftwareVersion

    Public Const Version As Single = 213

    Public ReadOnly Property VersionString As String
        Get
            Return VersionStringFromNumber(Version)
        End Get
    End Property

    Public Function VersionStringFromNumber(ByVal sngVersion As Single) As String
        Dim intWhole As Integer = CInt(Math.Floor(sngVersion))
        Dim intUpdate As Integer = CInt(Math.Round((sngVersion - intWhole) * 10))
        Return (intWhole \ 100).ToString & "." & (intWhole Mod 100).ToString("00") & "." & intUpdate.ToString
    End Function

    ''' <summary>
    ''' Reads "2.13.1" as 213.1; a plain number such as "204.1" is read as it stands. Throws
    ''' FormatException for anything else.
    ''' </summary>
    Public Function VersionNumberFromString(ByVal strVersion As String) As Single
        Dim astrParts() As String = strVersion.Trim.Split("."c)
        If astrParts.Length = 3 Then
            Return CSng(Integer.Parse(astrParts(0)) * 100 + Integer.Parse(astrParts(1)) + Integer.Parse(astrParts(2)) / 10)
        End If
        Return Single.Parse(strVersion.Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
