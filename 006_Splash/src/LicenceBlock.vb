''' <summary>
''' Packs one licence into a 20-byte record holding a name hash, an expiry day count, a key letter,
''' a version and a 32-bit word. Within that word the low two bits hold the level, bits 2 to 15 the
''' product and bits 16 to 23 the feature flags. The byte constructor reads the fields in the same
''' order that GetBytes writes them, so a block that Licence has signed reads back unchanged. Shared
''' helpers give the highest level each key letter may grant, name products and relate products to
''' age ranges. Licence uses them to decide whether a licence covers a required product or age
''' range.
''' </summary>
Friend Structure LicenceBlock
    ''' <summary>
    ''' Numeric order matters because Licence compares levels with &gt;= and &gt;, giving Demo &lt;
    ''' User &lt; PowerUser &lt; Distributor. None (-1) is below every level that two bits can hold.
    ''' </summary>
    Public Enum Levels
        Demo
        User
        PowerUser
        Distributor
        None = -1
    End Enum

    ''' <summary>
    ''' Flags live in bits 16 to 23 of FeaturesData, above the level and product bits. All
    ''' (&amp;HFF0000) covers exactly that byte.
    ''' </summary>
    <Flags()> Public Enum FeatureFlags
        None = 0
        Inclusive = 2 ^ 16
        FirstUnused = 2 ^ 17
        LastUnused = 2 ^ 23
        UnusedOn = FirstUnused Or (2 ^ 18) Or (2 ^ 19)
        All = &HFF0000
    End Enum

#Region "Product numbering"
    ''' <summary>
    ''' Level uses bits 0 to 1 of FeaturesData and Product uses bits 2 to 15, so a product number
    ''' must fit in 14 bits, up to &amp;H3FFF.
    ''' </summary>
    Private Const LevelMask As Integer = &H3
    Private Const LevelShift As Integer = 0
    Private Const ProductMask As Integer = &HFFFC
    Private Const ProductShift As Integer = 2

    ''' <summary>
    ''' Age products run from 0 to 4. Resource packs start at &amp;H2000 and carry the age group in
    ''' the second hex digit: &amp;H21xx for infant and &amp;H22xx for junior, &amp;H100 apart.
    ''' </summary>
    Public Enum Products As Integer
        SplashCombined = 0
        SplashInfant = 1
        SplashJunior = 2
        SplashSenior = 3
        SplashInfantJunior = 4
        LastAge = 4

        NotRequired = &H1FFF
        NonSplashStart = &H1FFF

        FirstResource = &H2000
        FreeResources = &H2000
        FreeResourceAgeMultiplier = &H100

        InfantNumber = &H2101
        InfantDrawing = &H2102
        InfantShapeMeasure = &H2103
        InfantMisc = &H2104

        JuniorNumber1 = &H2201
        JuniorNumber2 = &H2202
        JuniorShapeMeasure = &H2203
        JuniorMisc = &H2204
        LastProduct = &H2204
    End Enum
#End Region

    ''' <summary>
    ''' The fields add up to 4 + 2 + 1 + 1 + 4 + 4 + 4 = 20 bytes. Licence passes the block straight
    ''' to DSA as its 20-byte hash value.
    ''' </summary>
    Public Const Size As Integer = 20

    ''' <summary>
    ''' Field order and widths must match both the constructor and GetBytes, or signed blocks stop
    ''' reading back unchanged.
    ''' </summary>
    Public NameHash As Integer                      '4 bytes
    ''' <summary>
    ''' Counts days from the base date used in ExpiryDate. A value of 0 or less means the licence
    ''' never expires.
    ''' </summary>
    Public Expiry As Short                          '2 bytes
    ''' <summary>
    ''' Stored as an offset from 'A' and read and written only through Key.
    ''' </summary>
    Private KeyNumber As Byte                       '1 byte
    Public Version As Byte
    ''' <summary>
    ''' Packs the level, product and feature flags into one word.
    ''' </summary>
    Friend FeaturesData As Integer
    Private Reserved2 As Integer
    Private Reserved3 As Integer

    ''' <summary>
    ''' Reads the fields in the order GetBytes writes them, using BitConverter in machine byte
    ''' order.
    ''' </summary>
    Public Sub New(ByVal aData() As Byte)
        If aData.Length <> Size Then Throw New ArgumentException("LicenceBlock must be " & Size.ToString & " bytes long")
        Me.NameHash = BitConverter.ToInt32(aData, 0)
        Me.Expiry = BitConverter.ToInt16(aData, 4)
        Me.KeyNumber = aData(6)
        Me.Version = aData(7)
        Me.FeaturesData = BitConverter.ToInt32(aData, 8)
        Me.Reserved2 = BitConverter.ToInt32(aData, 12)
        Me.Reserved3 = BitConverter.ToInt32(aData, 16)

        ' MaximumLevel returns None for letters past G, and any two-bit level exceeds None, so
        ' such blocks always fail here.
        If Level > MaximumLevel(Key) Then
            Throw New ArgumentException("License invalid: level exceeds maximum for this key")
        End If
        ' The flag is set in memory only. Licence verifies the decoded bytes rather than GetBytes,
        ' so the signature check is unaffected, but a later GetBytes would include the flag.
        If Product = 0 Then Me(FeatureFlags.Inclusive) = True   'Make the ages licences work till we implement combined licences
    End Sub

    ''' <summary>
    ''' The writer wraps a fixed-size stream over aData, so it fills the array in place and would
    ''' throw rather than grow past 20 bytes.
    ''' </summary>
    Public Function GetBytes() As Byte()
        Dim aData(Size - 1) As Byte
        Using bw As New IO.BinaryWriter(New IO.MemoryStream(aData))
            bw.Write(NameHash)
            bw.Write(Expiry)
            bw.Write(KeyNumber)
            bw.Write(Version)
            bw.Write(FeaturesData)
            bw.Write(Reserved2)
            bw.Write(Reserved3)
        End Using
        Return aData
    End Function

    Public Property Level() As Levels
        Get
            ' For example, FeaturesData &H8811 gives Level 1 (User) here. Below it gives Product
            ' (&H8811 And &HFFFC) >> 2 = &H2204 (JuniorMisc).
            Return CType((FeaturesData And LevelMask) >> LevelShift, Levels)
        End Get
        Set(ByVal value As Levels)
            ' Clears the old level bits before OR-ing in the new ones, so product and flags are
            ' left unchanged.
            FeaturesData = (FeaturesData And Not LevelMask) Or (CType(value, Integer) << LevelShift)
        End Set
    End Property

    Public Property Product() As Products
        Get
            Return CType((FeaturesData And ProductMask) >> ProductShift, Products)
        End Get
        Set(ByVal value As Products)
            FeaturesData = (FeaturesData And Not ProductMask) Or (CType(value, Integer) << ProductShift)
        End Set
    End Property

    Default Public Property FeatureFlag(ByVal eFlag As FeatureFlags) As Boolean
        Get
            ' Returns True only if every bit of eFlag is set, so a zero eFlag always reads True.
            Return (FeaturesData And eFlag) = eFlag
        End Get
        Set(ByVal value As Boolean)
            ' Clearing the bits first makes the following addition act like OR, even when some of
            ' them were already set.
            FeaturesData = FeaturesData And Not eFlag
            If value Then FeaturesData += eFlag
        End Set
    End Property

    Public Function ProductName() As String
        Return ProductName(Product)
    End Function

    ''' <summary>
    ''' Age products map to "App_&lt;number&gt;" and packs to "Pack_&lt;enum name&gt;", for example
    ''' SplashJunior gives "App_2". Anything in between, or a key with no text entry, yields "?".
    ''' </summary>
    Public Shared Function ProductName(ByVal eProduct As Products) As String
        Dim strKey As String
        Select Case eProduct
            Case Is <= Products.LastAge
                strKey = "App_" & CInt(eProduct).ToString
            Case Is >= Products.FirstResource
                strKey = "Pack_" & eProduct.ToString
            Case Else
                strKey = "?"
        End Select
        If Exists(strKey) Then
            Return Item(strKey, False)
        Else
            Return "?"
        End If
    End Function

    Public Property ExpiryDate() As DateTime
        Get
            ' The getter adds one day that the setter does not subtract, so a date that is set
            ' reads back as the next day. For example, Expiry 10 gives the base date plus 11 days.
            Return New DateTime(2010, 1, 1).AddDays(Expiry + 1)
        End Get
        Set(ByVal value As DateTime)
            ' The day count must fit in a Short. CShort rounds fractional days and throws
            ' OverflowException above 32767.
            Expiry = CShort(value.Subtract(New DateTime(2010, 1, 1)).TotalDays)
        End Set
    End Property

    Public ReadOnly Property Expires() As Boolean
        Get
            Return Expiry > 0
        End Get
    End Property

    Public Property Key() As Char
        Get
            ' KeyNumber 2 gives 'C'. The setter accepts only 'A' to 'Z', which is 0 to 25.
            Return ChrW(AscW("A"c) + KeyNumber)
        End Get
        Set(ByVal value As Char)
            If value < "A"c Or value > "Z"c Then
                Throw New ArgumentException("LicenceBlock.Key must be A-Z")
            End If
            KeyNumber = Asc(value) - AscW("A"c)
        End Set
    End Property

    Public ReadOnly Property Expired() As Boolean
        Get
            ' In Visual Basic True is -1, so -Expires is 0 only when Expires is False, and a
            ' licence without an expiry never counts as expired.
            If -Expires = 0 Then Return False
            Return ExpiryDate < Now()
        End Get
    End Property

    ''' <summary>
    ''' Key letters past G, and any other character, return None.
    ''' </summary>
    Friend Shared Function MaximumLevel(ByVal chKey As Char) As Levels
        Select Case chKey
            Case "A"c : Return Levels.Distributor
            Case "B"c : Return Levels.Demo
            Case "C"c : Return Levels.PowerUser
            Case "D"c : Return Levels.User
            Case "E"c : Return Levels.User
            Case "F"c : Return Levels.User
            Case "G"c : Return Levels.User
            Case Else : Return Levels.None
        End Select
    End Function

    'Compares for superiority considering level, expiry date, feature flags & product
    Public Function SuperiorToOrEqual(ByVal objOther As LicenceBlock, ByVal bolIgnoreProduct As Boolean) As Boolean
        ' An expiring licence loses to one that never expires or that expires later. A licence
        ' that never expires passes this stage without any expiry comparison.
        If Me.Expires Then
            'Check expiry
            If Not objOther.Expires Then Return False
            If Me.ExpiryDate < objOther.ExpiryDate Then Return False
        End If

        'Check level
        If Me.Level < objOther.Level Then Return False

        'Check flags
        If (Me(FeatureFlags.All) And objOther(FeatureFlags.All)) <> objOther(FeatureFlags.All) Then Return False

        'Now check product
        If bolIgnoreProduct Then Return True
        ' With bolIgnoreProduct False, the products must match or this product must contain the
        ' other one as AgeContains decides.
        If Me.Product = objOther.Product Then Return True

        'Is Other within our age range?
        If AgeContains(Me.Product, objOther.Product) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' SplashCombined never counts as contained in anything, while as the outer product it contains
    ''' every other product.
    ''' </summary>
    Public Shared Function AgeContains(ByVal eOuter As Products, ByVal eInner As Products) As Boolean
        If eInner = Products.SplashCombined Then Return False
        Select Case eOuter
            Case Products.SplashCombined : Return True
            Case Products.SplashInfantJunior
                ' The range 8448 to 8959 is &H2100 to &H22FF, which covers the infant and junior
                ' pack ranges.
                Return eInner = Products.SplashInfant OrElse eInner = Products.SplashJunior OrElse (eInner >= 8448 AndAlso eInner <= 8959)
            Case Products.SplashInfant, Products.SplashJunior, Products.SplashSenior
                ' 65280 is &HFF00 and 8192 is &H2000, so this tests a pack's high byte. For
                ' SplashJunior (2) the test needs &H2200, and JuniorNumber1 passes because &H2201
                ' And &HFF00 = &H2200.
                Return (eInner And 65280) = (8192 + 256 * eOuter)
            Case Else : Return False
        End Select
    End Function

    Public Shared Function AgeString(ByVal eAge As Products) As String
        ' Drops the first six characters of the enum name, so SplashJunior gives "Junior".
        Return eAge.ToString.Substring(6)
    End Function

    ''' <summary>
    ''' Gives the ranges used by Licence.HasLicence together with AgeUpper: Infant 4 to 7, Junior 7
    ''' to 11, Senior 11 to 18, InfantJunior 4 to 11, and Combined or anything else 4 to 18.
    ''' </summary>
    Public Shared Function AgeLower(ByVal eAge As Products) As Integer
        Select Case eAge
            Case Products.SplashJunior : Return 7
            Case Products.SplashSenior : Return 11
            Case Else : Return 4
        End Select
    End Function

    Public Shared Function AgeUpper(ByVal eAge As Products) As Integer
        Select Case eAge
            Case Products.SplashJunior, Products.SplashInfantJunior : Return 11
            Case Products.SplashInfant : Return 7
            Case Else : Return 18
        End Select
    End Function
End Structure
