''' <summary>
''' The version of this software, as a number such as 213 (release 2, revision 13) or 204.1, and as
''' text in the same form; delta files and packages are named and compared by it.
''' </summary>
Public Module SoftwareVersion

    Public Const Version As Single = 213

    Public ReadOnly Property VersionString As String
        Get
            Return VersionStringFromNumber(Version)
        End Get
    End Property

    Public Function VersionStringFromNumber(ByVal sngVersion As Single) As String
        Return sngVersion.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Throws FormatException for text that is not a number.
    ''' </summary>
    Public Function VersionNumberFromString(ByVal strVersion As String) As Single
        Return Single.Parse(strVersion.Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
