Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Collections.Generic

Partial Friend Class Licence

#Region "   Licencing stuff"
    ''' <summary>
    ''' Holds the licence the application currently runs under. Startup and CurrentLevel read it
    ''' without a Nothing check, so it must be assigned before either is used.
    ''' </summary>
    Friend Shared CurrentApplication As Licence = Nothing
    ''' <summary>
    ''' The name is hashed with CRCCalc over Encoding.Default bytes into Data.NameHash by CreateNew,
    ''' and the parsing constructor checks it the same way. The name must therefore not change after
    ''' the block is built.
    ''' </summary>
    Public Name As String
    ''' <summary>
    ''' Data is a field rather than a property, so assignments such as Data.Product or Data.Key
    ''' change the stored structure in place. As a property, the compiler would reject those
    ''' assignments in CreateNull and CreateNew.
    ''' </summary>
    Public Data As LicenceBlock

    Private Shared ReadOnly g_KnownGood() As String = New String() _
        {"sampleuser/H5IJokAWiYaPZTkHvLI83w==", _
         "i30802-site/NvmBMaXU5pum+Suxq8+W9Q==", _
         "i31975-6a/6SZkgAWWSpglqT4V2LCvRw=="}


    ''' <summary>
    ''' Leaves Data all zero, which means level Demo, product SplashCombined, key 'A' and Expiry 0,
    ''' so the licence never expires.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Licence levels as the configuration pages name them; the values are LicenceBlock's.
    ''' </summary>
    Friend Enum Levels
        ''' <summary>
        ''' These values mirror LicenceBlock.Levels, so a value casts between the two enums
        ''' unchanged. Serious corresponds to PowerUser.
        ''' </summary>
        Demo = LicenceBlock.Levels.Demo
        User = LicenceBlock.Levels.User
        Serious = LicenceBlock.Levels.PowerUser
        Distributor = LicenceBlock.Levels.Distributor
    End Enum

    ''' <summary>
    ''' Reads a licence text, "##name##block##signature##" with the block and its DSA signature in
    ''' Base64, as GetText writes it. It is valid only if the block is well formed, matches the
    ''' name, carries the signature of its key (checked with that key's public key resource) and
    ''' has not expired. Otherwise ErrorMessage says why, or with bolThrowErrors the error is thrown.
    ''' </summary>
    Public Sub New(ByVal strText As String, ByVal bolThrowErrors As Boolean)
        ' The original text is stored before any check runs, so GetText returns it even for a
        ' licence that turns out to be invalid.
        m_strOriginalText = If(strText, "").Trim
        Try
            ' A well-formed text splits into five parts, with the first and last empty. A name
            ' containing "##" would add parts and fail, which is why CreateNew replaces '#'.
            Dim astrParts() As String = m_strOriginalText.Split(New String() {"##"}, StringSplitOptions.None)
            If astrParts.Length <> 5 OrElse astrParts(0) <> "" OrElse astrParts(4) <> "" Then
                Throw New FormatException(Item("License_Invalid_Format", False))
            End If
            Name = astrParts(1)
            ' Bad Base64 throws FormatException here, and the same Catch handles it as it handles
            ' the explicit checks.
            Dim aBlock() As Byte = Convert.FromBase64String(astrParts(2))
            Dim aSignature() As Byte = Convert.FromBase64String(astrParts(3))
            ' LicenceBlock's constructor rejects a block that is not exactly 20 bytes or whose
            ' level exceeds what its key letter allows.
            Data = New LicenceBlock(aBlock)
            ' The name is not signed itself; this hash ties it to the signed block, so editing the
            ' name in the text makes the licence invalid.
            If Data.NameHash <> CRCCalc.Calc(Encoding.Default.GetBytes(Name)) Then
                Throw New ArgumentException(Item("License_Name_Mismatch", False))
            End If
            ' The key letter inside the signed block chooses the public key resource, and an
            ' unknown letter throws.
            Dim dsaPublic As DSA = GetPublicKey(Data.Key)
            ' The check uses the raw decoded bytes rather than a re-serialisation of Data, so
            ' changes the LicenceBlock constructor makes in memory do not affect it.
            If Not dsaPublic.VerifySignature(aBlock, aSignature) Then
                Throw New CryptographicException(Item("License_Signature_Invalid", False))
            End If
            ' Expiry is checked last, so this message is reached only after the format, name and
            ' signature checks have all passed.
            If Data.Expired Then Throw New ArgumentException(Item("License_Expired", False).Replace("%0", Data.ExpiryDate.ToShortDateString))
            m_bolValid = True
        Catch ex As Exception When Not bolThrowErrors
            ErrorMessage = ex.Message
            m_bolValid = False
        End Try
    End Sub

    Friend Shared Function Startup() As Boolean
        ' CurrentApplication is dereferenced immediately after this call, so it must not be
        ' Nothing by then.
        Config.SystemConfig.SetAgeAndLicence(CType(-1, LicenceBlock.Products))
        If CurrentApplication.Valid Then Return True

        Misc.AM.LogPermanent.WriteLine("No licence available.  List contains " & Config.SystemConfig.Licences.Count.ToString & " licences")
        Dim frmNoLicence As New frmLicenseNeeded
        ' Any result other than OK makes Startup return False. OK returns True without re-checking
        ' the licence.
        If Not frmNoLicence.ShowDialog() = Windows.Forms.DialogResult.OK Then Return False
        Return True
    End Function

    Friend Shared ReadOnly Property CurrentLevel() As LicenceBlock.Levels
        Get
            Return CurrentApplication.Data.Level
        End Get
    End Property

    ''' <summary>
    ''' Builds an invalid placeholder for a product that has no licence. Because ErrorMessage is
    ''' set, GetText returns the empty original text instead of trying to sign.
    ''' </summary>
    Friend Shared Function CreateNull(ByVal eProduct As LicenceBlock.Products) As Licence
        CreateNull = New Licence
        CreateNull.ErrorMessage = Item("License_None", False)
        CreateNull.m_bolValid = False
        CreateNull.Data.Product = eProduct
    End Function

    Friend ReadOnly Property IsFull() As Boolean
        Get
            ' Returns True for User, PowerUser and Distributor; only Demo is not full.
            Return Me.Data.Level >= LicenceBlock.Levels.User
        End Get
    End Property

    Public ReadOnly Property Valid() As Boolean
        Get
            Return m_bolValid
        End Get
    End Property
    Private m_bolValid As Boolean = False

    'Returns true if we subscribe to updates and allow edit.
    Friend ReadOnly Property AllowsEdit() As Boolean
        Get
            ' Returns True only for the age products 0 to LastAge (4). Resource packs start at
            ' &H2000 and return False.
            Return Data.Product <= LicenceBlock.Products.LastAge
        End Get
    End Property

    Friend ReadOnly Property MaximumVersion() As Byte
        Get
            'Version 2 is the maximum if unset, else specified version
            If Data.Version <= 1 Then Return 2
            Return Data.Version
        End Get
    End Property

    ''' <summary>
    ''' A non-empty ErrorMessage stops GetText from signing, so a failed or null licence is never
    ''' signed again.
    ''' </summary>
    Public ErrorMessage As String = ""
    ''' <summary>
    ''' Only the parsing constructor sets this, so it stays empty for licences made by CreateNew or
    ''' CreateNull.
    ''' </summary>
    Private ReadOnly m_strOriginalText As String = ""

    Public Function GetText(ByVal bolThrowErrors As Boolean) As String
        ' A licence parsed from text returns that text unchanged. Only a licence from CreateNew,
        ' with no text and no error, reaches the signing below.
        If m_strOriginalText <> "" Or ErrorMessage <> "" Then Return m_strOriginalText

        Try
            Dim rsa As DSACryptoServiceProvider
            ' Needs the key's private key file in the shared folder, for example "C.private" for
            ' key C; without it GetPrivateKey throws.
            rsa = GetPrivateKey(Data.Key)
            Dim bytBlockData() As Byte = Data.GetBytes
            ' DSA takes the 20-byte block directly as its hash value, which is why
            ' LicenceBlock.Size is 20.
            Dim bytSignature() As Byte = rsa.CreateSignature(bytBlockData)
            ' LicenceBlock's constructor would reject a block whose level is above the key
            ' letter's maximum when reading it back, so no text is returned for such a block.
            If Data.Level > LicenceBlock.MaximumLevel(Data.Key) Then
                Throw New Exception("License exceeds maximum level for this key")
            End If
            ' Produces exactly the layout the constructor splits on "##".
            Return "##" & Name & "##" & Convert.ToBase64String(bytBlockData) & "##" & Convert.ToBase64String(bytSignature) & "##"
        Catch ex As Exception When Not bolThrowErrors
            ' Without bolThrowErrors any failure, including a missing key file, yields "".
            ' SerialiseList then writes that as an empty list entry, which DeserialiseList skips.
            Return ""
        End Try
    End Function

    Public Shared Function CreateNew(ByVal strName As String, ByVal chKey As Char) As Licence
        ' A '#' or '|' in the name would break the "##" field separator or the "||" list
        ' separator; CR, LF and '/' are replaced too. For example, "A#B|C" becomes "A-B-C".
        strName = strName.Replace("#"c, "-"c).Replace(vbCr, "-").Replace(vbLf, "-").Replace("|"c, "-"c).Replace("/"c, "-"c)
        ' Valid is True before any signature exists. Level, Product, Version and Expiry keep their
        ' zero defaults until the caller sets them on Data.
        Dim objLicence As New Licence With {.Name = strName, .m_bolValid = True}
        objLicence.Data.NameHash = CRCCalc.Calc(Encoding.Default.GetBytes(objLicence.Name))
        objLicence.Data.Key = chKey
        Return objLicence
    End Function

    Public Shared Function SerialiseList(ByVal colLicences As Dictionary(Of Integer, Licence)) As String
        Dim sbList As New StringBuilder
        ' Only the dictionary values are written, and DeserialiseList rebuilds the integer keys
        ' from each licence's product.
        For Each objLicence As Licence In colLicences.Values
            If sbList.Length > 0 Then sbList.Append("||")
            sbList.Append(objLicence.GetText(False))
        Next
        ' The joined text is encrypted with the shared Rijndael key, and DeserialiseList decrypts
        ' it before splitting on "||".
        Return Licence.Encryption.Encrypt(sbList.ToString)
    End Function

    Public Shared Function DeserialiseList(ByVal strList As String) As Dictionary(Of Integer, Licence)
        Dim colLicences As New Dictionary(Of Integer, Licence)
        ' A decryption failure is not caught and reaches the caller; only individual entries are
        ' guarded below.
        strList = Licence.Encryption.Decrypt(strList)
        For Each strLicence As String In Split(strList, "||")
            Try
                ' Parsing with bolThrowErrors True makes invalid, expired, wrongly signed or empty
                ' entries throw, and the empty Catch skips them. Only valid licences are returned.
                Dim objLicence As New Licence(strLicence, True)
                ' Entries are keyed by product number, so when two valid licences share a product
                ' only the first in the list is kept.
                If Not colLicences.ContainsKey(CInt(objLicence.Data.Product)) Then
                    colLicences.Add(CInt(objLicence.Data.Product), objLicence)
                End If
            Catch ex As Exception
            End Try
        Next
        Return colLicences
    End Function

    ''' <summary>
    ''' Returns True as soon as one stored licence is valid, has every bit of eFlags set when eFlags
    ''' is positive, and covers the required product.
    ''' </summary>
    Friend Shared Function HasLicence(ByVal eRequiredProduct As LicenceBlock.Products, Optional ByVal eFlags As LicenceBlock.FeatureFlags = 0) As Boolean
        For Each objLicence As Licence In Config.SystemConfig.Licences.Values
            Dim bolOK As Boolean = True
            If Not objLicence.Valid Then bolOK = False
            ' An eFlags of 0 is skipped because the flag indexer reports True for it.
            If eFlags > 0 AndAlso Not objLicence.Data(eFlags) Then bolOK = False

            Select Case eRequiredProduct
                ' NotRequired, or any negative product, needs no product match, only validity and
                ' flags.
                Case LicenceBlock.Products.NotRequired, Is < 0
                Case LicenceBlock.Products.SplashCombined
                    ' SplashCombined is satisfied by any age licence from 0 to LastAge; resource
                    ' packs do not count.
                    If objLicence.Data.Product < 0 Or objLicence.Data.Product > LicenceBlock.Products.LastAge Then bolOK = False
                Case LicenceBlock.Products.SplashInfantJunior
                    ' Any age licence except SplashSenior satisfies SplashInfantJunior, for
                    ' example SplashInfant or SplashCombined.
                    If objLicence.Data.Product > LicenceBlock.Products.LastAge OrElse objLicence.Data.Product = LicenceBlock.Products.SplashSenior Then bolOK = False
                Case Else
                    ' Otherwise the licence must be the same product or an age product that
                    ' contains it. For example, a SplashJunior licence covers the pack
                    ' JuniorNumber1 (&H2201).
                    If Not LicenceBlock.AgeContains(objLicence.Data.Product, eRequiredProduct) AndAlso objLicence.Data.Product <> eRequiredProduct Then bolOK = False
            End Select

            If bolOK Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Tests the requested age range against each valid age licence that has the required flags,
    ''' taking the licence's own range from AgeLower and AgeUpper.
    ''' </summary>
    Friend Shared Function HasLicence(ByVal intLowAge As Integer, ByVal intHighAge As Integer, Optional ByVal eFlags As LicenceBlock.FeatureFlags = 0) As Boolean
        For Each objLicence As Licence In Config.SystemConfig.Licences.Values
            If objLicence.Valid Then
                If eFlags <= 0 OrElse objLicence.Data(eFlags) Then
                    If objLicence.Data.Product <= LicenceBlock.Products.LastAge Then
                        ' The overlap of the two ranges must exceed 2 years, or 1 year when
                        ' intHighAge is below intLowAge. For example, asking for 4 to 11 against
                        ' SplashJunior (7 to 11) gives 11 - 7 = 4, so the result is True.
                        If Math.Min(intHighAge, LicenceBlock.AgeUpper(objLicence.Data.Product)) - Math.Max(intLowAge, LicenceBlock.AgeLower(objLicence.Data.Product)) > If(intHighAge >= intLowAge, 2, 1) Then Return True
                        ' A range that spans the licence's upper age is also accepted. For
                        ' example, asking for 5 to 9 against SplashInfant (4 to 7) gives an
                        ' overlap of only 2, but 5 <= 7 <= 9, so the result is True.
                        If intLowAge <= LicenceBlock.AgeUpper(objLicence.Data.Product) AndAlso intHighAge >= LicenceBlock.AgeUpper(objLicence.Data.Product) Then Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    Public Shared Sub Test()
    End Sub
#End Region


    Public Class Encryption
        ''' <summary>
        ''' Created once and shared by every call, so the key is derived only on first use.
        ''' </summary>
        Private Shared rjn As RijndaelManaged = Nothing
        Public Shared Function GetObject() As RijndaelManaged
            ' On first use the key is derived with Rfc2898DeriveBytes from fixed text and salt, so
            ' every run produces the same key.
            If rjn Is Nothing Then
                'Encrypt with my home-calculated key
                Dim cb As Rfc2898DeriveBytes = New Rfc2898DeriveBytes("KEY_PASSWORD_PLACEHOLDER", Encoding.Unicode.GetBytes("KEY_SALT_PLACEHOLDER"), 2)
                rjn = Rijndael.Create
                ' KeySize is given in bits, so dividing by 8 gives the byte count the key needs,
                ' for example 32 bytes for 256 bits.
                rjn.Key = cb.GetBytes(CInt(rjn.KeySize / 8))
            End If

            ' Eight UTF-16 characters give 16 bytes, one 128-bit Rijndael block. Reusing the same
            ' IV is what lets Decrypt invert an earlier Encrypt without storing an IV.
            rjn.IV = Encoding.Unicode.GetBytes("ACESHIGH")    'Always go back to same IV
            Return rjn
        End Function

        ''' <summary>
        ''' The text is encoded as UTF-16 before encryption, and the ciphertext is returned as
        ''' Base64; Decrypt(String) expects exactly this form.
        ''' </summary>
        Public Shared Function Encrypt(ByVal strText As String) As String
            Dim cto As ICryptoTransform = GetObject.CreateEncryptor
            Dim bytText() As Byte = Encoding.Unicode.GetBytes(strText)

            Using msTgt As New MemoryStream()
                Using csT As New CryptoStream(msTgt, cto, CryptoStreamMode.Write)
                    csT.Write(bytText, 0, bytText.Length)
                    ' FlushFinalBlock writes the last padded block, and reading the stream before
                    ' this call would lose the end of the data.
                    csT.FlushFinalBlock()
                    Return Convert.ToBase64String(msTgt.ToArray)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The byte version of Encrypt skips the text and Base64 steps and pairs with
        ''' Decrypt(Byte()).
        ''' </summary>
        Public Shared Function Encrypt(ByVal aBlock() As Byte) As Byte()
            Dim cto As ICryptoTransform = GetObject.CreateEncryptor

            Using msTgt As New MemoryStream()
                Using csT As New CryptoStream(msTgt, cto, CryptoStreamMode.Write)
                    csT.Write(aBlock, 0, aBlock.Length)
                    csT.FlushFinalBlock()
                    Return msTgt.ToArray
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Invalid Base64 throws FormatException here. Ciphertext with bad padding throws
        ''' CryptographicException at FlushFinalBlock.
        ''' </summary>
        Public Shared Function Decrypt(ByVal strText As String) As String
            Dim cto As ICryptoTransform = GetObject.CreateDecryptor
            Dim bytText() As Byte = Convert.FromBase64String(strText)

            Using msTgt As New MemoryStream()
                Using csT As New CryptoStream(msTgt, cto, CryptoStreamMode.Write)
                    csT.Write(bytText, 0, bytText.Length)
                    csT.FlushFinalBlock()
                    Return Encoding.Unicode.GetString(msTgt.ToArray)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' GetEncryptedFile uses this to decrypt the BlobData file as a whole.
        ''' </summary>
        Public Shared Function Decrypt(ByVal aBlock() As Byte) As Byte()
            Dim cto As ICryptoTransform = GetObject.CreateDecryptor

            Using msTgt As New MemoryStream()
                Using csT As New CryptoStream(msTgt, cto, CryptoStreamMode.Write)
                    csT.Write(aBlock, 0, aBlock.Length)
                    csT.FlushFinalBlock()
                    Return msTgt.ToArray
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Maps lower-cased file names to their contents. It is filled on the first
        ''' GetEncryptedFile call and then kept.
        ''' </summary>
        Private Shared EncryptedFiles As Dictionary(Of String, Byte())
        ''' <summary>
        ''' Looks up a file by name regardless of case. An unknown name throws KeyNotFoundException
        ''' from the dictionary.
        ''' </summary>
        Public Shared Function GetEncryptedFile(ByVal strName As String) As Byte()
            If EncryptedFiles Is Nothing Then   'Initialise
                EncryptedFiles = New Dictionary(Of String, Byte())

                'Read the decrypted binary file
                Dim aEncrypted() As Byte = Decrypt(IO.File.ReadAllBytes(Misc.AM.InternalFolder & "\BlobData"))

                'Read the individual files
                Using ms As New MemoryStream(aEncrypted)
                    Using br As New BinaryReader(ms)
                        ' Each entry consists of a length-prefixed name read by BinaryReader, a
                        ' 32-bit length and that many bytes. The name "END" closes the list, so no
                        ' stored file can carry that name.
                        Dim strFileName As String = br.ReadString
                        Do Until strFileName = "END"    'Wait for the end-marker
                            Dim intLength As Integer = br.ReadInt32
                            Dim aBlock() As Byte = br.ReadBytes(intLength)
                            ' A name that repeats, ignoring case, throws from Add.
                            EncryptedFiles.Add(strFileName.ToLower, aBlock)
                            strFileName = br.ReadString
                        Loop
                    End Using
                End Using
            End If

            Return EncryptedFiles.Item(strName.ToLower)
        End Function
    End Class

#Region "DSA Key utility stuff"
    Private Shared ReadOnly Property RootFolder() As String
        Get
            Return Misc.AM.SharedFolder
        End Get
    End Property

    ''' <summary>
    ''' Writes a new DSA key pair as XML to newkey.public (public part only) and newkey.private
    ''' (including the private part). GetPrivateKey looks for files named after a key letter
    ''' instead.
    ''' </summary>
    Public Shared Sub CreateKeyPair()
        Dim rsa As New DSACryptoServiceProvider
        Dim swPublic As New StreamWriter(RootFolder & "\newkey.public", False)
        swPublic.Write(rsa.ToXmlString(False))
        swPublic.Close()
        Dim swPrivate As New StreamWriter(RootFolder & "\newkey.private", False)
        swPrivate.Write(rsa.ToXmlString(True))
        swPrivate.Close()
    End Sub

    ''' <summary>
    ''' Loads the public key from the resource named "key_" plus the letter, for example "key_C". A
    ''' missing resource throws, with the letter in the message.
    ''' </summary>
    Public Shared Function GetPublicKey(ByVal chKey As Char) As DSA
        DSACryptoServiceProvider.UseMachineKeyStore = True

        Dim cspParams As New CspParameters
        cspParams.Flags = CspProviderFlags.UseMachineKeyStore Or CspProviderFlags.CreateEphemeralKey

        Dim rsa As New DSACryptoServiceProvider
        Dim objPubKey As Object = GUIUtilities.RM.GetObject("key_" & chKey)
        If objPubKey Is Nothing Then
            Throw New Exception(Item("License_Key_Not_Available", False).Replace("%0", chKey))
        End If
        rsa.FromXmlString(CStr(objPubKey))
        Return rsa
    End Function

    ''' <summary>
    ''' Reads "&lt;letter&gt;.private" from the shared folder, for example "C.private", as the XML
    ''' that CreateKeyPair writes. A missing file throws InvalidOperationException.
    ''' </summary>
    Public Shared Function GetPrivateKey(ByVal chKey As Char) As DSA
        Dim strFilename As String = RootFolder & System.IO.Path.DirectorySeparatorChar & chKey & ".private"
        If Not File.Exists(strFilename) Then Throw New InvalidOperationException(Item("License_Private_Key_Missing", False).Replace("%0", strFilename))
        Dim sr As New StreamReader(strFilename)
        Dim strPrivateKey As String = sr.ReadToEnd()
        sr.Close()

        Dim rsa As New DSACryptoServiceProvider
        rsa.FromXmlString(strPrivateKey)
        Return rsa
    End Function

    ''' <summary>
    ''' Only tests whether the file exists, so a malformed file still makes GetPrivateKey fail
    ''' later.
    ''' </summary>
    Friend Shared Function PrivateKeyAvailable(ByVal chKey As Char) As Boolean
        Try
            Return File.Exists(RootFolder & System.IO.Path.DirectorySeparatorChar & chKey & ".private")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Signs a number with key C's private key so that CheckParameterSignature can verify it with
    ''' key C's public key resource.
    ''' </summary>
    Friend Shared Function ServerSignParameter(ByVal lngParameter As Long) As String
        Dim rsa As DSACryptoServiceProvider
        Try
            rsa = GetPrivateKey("C"c)
        Catch ex As Exception
            ' Any failure to load the key, whether a missing file or bad XML, becomes this same
            ' UserException.
            Throw New UserException("Private key required for server communication not available", False)
        End Try

        Dim btyParameter() As Byte = BitConverter.GetBytes(lngParameter)
        ' The long's 8 bytes, in machine byte order, are zero-padded to 20 because DSA signs a
        ' 20-byte hash value. Both methods must pad the same way or verification fails; on a
        ' little-endian machine 1 becomes 01 followed by 19 zero bytes.
        ReDim Preserve btyParameter(19)
        Return Convert.ToBase64String(rsa.CreateSignature(btyParameter))
    End Function

    ''' <summary>
    ''' Returns without error when the signature matches lngParameter under key C's public key. It
    ''' throws ArgumentException on a mismatch and FormatException on invalid Base64.
    ''' </summary>
    Friend Shared Sub CheckParameterSignature(ByVal lngParameter As Long, ByVal strSignature As String)
        Dim rsa As DSACryptoServiceProvider = GetPublicKey("C"c)
        Dim btySignature() As Byte = Convert.FromBase64String(strSignature)

        Dim btyParameter() As Byte = BitConverter.GetBytes(lngParameter)
        ReDim Preserve btyParameter(19)
        If Not rsa.VerifySignature(btyParameter, btySignature) Then
            Throw New ArgumentException("Signature not correct")
        End If
    End Sub
#End Region
End Class
