''' <summary>
''' A product as an entry of a list box: Value is the product and Text its name, which is the
''' product's own name when none is given.
''' </summary>
Friend Class LicenceItem

    Private ReadOnly m_eValue As LicenceBlock.Products
    Private ReadOnly m_strText As String

    Friend Sub New(ByVal eProduct As LicenceBlock.Products, ByVal strText As String)
        m_eValue = eProduct
        m_strText = If(strText = "", LicenceBlock.ProductName(eProduct), strText)
    End Sub

    Public ReadOnly Property Value As LicenceBlock.Products
        Get
            Return m_eValue
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return m_strText
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return m_strText
    End Function

End Class
