Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The licence text is only accepted when it verifies; this program holds no public key, so none does.
''' </summary>
Public Class LicenceTests

    ''' <summary>
    ''' A licence text in the form GetText writes, signed with a key of the test's own.
    ''' </summary>
    Private Shared Function SignedText(ByVal strName As String, ByVal chKey As Char, Optional ByVal bolWrongName As Boolean = False) As String
        Dim objLicence As Licence = Licence.CreateNew(strName, chKey)
        objLicence.Data.Level = LicenceBlock.Levels.User
        objLicence.Data.Product = LicenceBlock.Products.SplashJunior
        Dim aBlock() As Byte = objLicence.Data.GetBytes
        Using dsa As New DSACryptoServiceProvider
            Dim aSignature() As Byte = dsa.CreateSignature(aBlock)
            Return "##" & If(bolWrongName, strName & "x", strName) & "##" & Convert.ToBase64String(aBlock) & "##" & Convert.ToBase64String(aSignature) & "##"
        End Using
    End Function

    <Theory>
    <InlineData("")>
    <InlineData("not a licence")>
    <InlineData("##Name##not base64##x##")>
    <InlineData("##Name##AAAA##AAAA##")>
    Public Sub Malformed_IsRefused(ByVal strText As String)
        Dim objLicence As New Licence(strText, False)
        Assert.False(objLicence.Valid)
        Assert.NotEqual("", objLicence.ErrorMessage)
        Assert.ThrowsAny(Of Exception)(Function() New Licence(strText, True))
    End Sub

    <Fact>
    Public Sub NameNotMatchingBlock_IsRefused()
        Dim objLicence As New Licence(SignedText("School", "D"c, True), False)
        Assert.False(objLicence.Valid)
        Assert.Equal(Strings.Item("License_Name_Mismatch"), objLicence.ErrorMessage)
    End Sub

    ''' <summary>
    ''' Well formed and signed, but no public key resource exists to check it against.
    ''' </summary>
    <Fact>
    Public Sub WellFormed_WithoutPublicKey_IsRefused()
        Dim objLicence As New Licence(SignedText("School", "D"c), False)
        Assert.False(objLicence.Valid)
        Assert.Equal("School", objLicence.Name)
        Assert.Equal(LicenceBlock.Products.SplashJunior, objLicence.Data.Product)
        Assert.Contains("D", objLicence.ErrorMessage)
    End Sub

    ''' <summary>
    ''' A block claiming a higher level than its key allows is refused before any signature check.
    ''' </summary>
    <Fact>
    Public Sub LevelAboveKeyMaximum_IsRefused()
        Dim objLicence As Licence = Licence.CreateNew("Demo", "B"c)
        objLicence.Data.Level = LicenceBlock.Levels.Distributor
        Dim strText As String = "##Demo##" & Convert.ToBase64String(objLicence.Data.GetBytes) & "##" & Convert.ToBase64String(New Byte(39) {}) & "##"
        Dim objRead As New Licence(strText, False)
        Assert.False(objRead.Valid)
        Assert.Contains("level", objRead.ErrorMessage)
    End Sub

End Class
