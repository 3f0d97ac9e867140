' Record exchanged with the licence service: Unregister sends one as XML through ToXml, and
' RegisterLicence builds one from the service reply through FromXml. It carries the key, product
' code, a ProductItem array, offline, upgrade, enterprise and read-only flags, user and seat
' counts, days remaining, an expiry date, a build number, a comment and the licence code. Each
' value is a getter/setter pair numbered 1 to 14 without gaps, the contiguous range BuildXml
' requires.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComVisible(False)> _
<EditorBrowsable(EditorBrowsableState.Never)> _
<ElementName("")> _
Friend NotInheritable Class LicenceRequest
    Inherits SerializableRecord

    Private _licenceKey As String

    Private _productCode As String

    Private _isOffline As Boolean

    Private _isUpgrade As Boolean

    Private _userCount As Integer

    Private _seatCount As Integer

    Private _isEnterprise As Boolean

    Private _daysRemaining As Integer

    ''' <summary>
    ''' BuildXml writes this in a fixed invariant-culture format. FromXml applies ToUniversalTime to
    ''' the parsed value, so the value read back is in UTC.
    ''' </summary>
    Private _expiryDate As Date

    Private _buildNumber As Integer

    Private _isReadOnly As Boolean

    Private _comment As String

    ''' <summary>
    ''' FromXml fills this from DeserializeArray, which sorts items by GetOrder. SerializeArray
    ''' writes the items sorted by an integer each one exposes and throws when two items share that
    ''' integer.
    ''' </summary>
    Private _items() As ProductItem

    ''' <summary>
    ''' Leaves the logger and the item array as Nothing. FromXml does not use this constructor; it
    ''' always passes a logger.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(logger As Logger)
        MyBase.New(logger)
        ' Starts as a zero-length array rather than Nothing, so BuildXml writes an empty array
        ' element instead of omitting it.
        _items = New ProductItem(-1) {}
    End Sub

    <Order(1)> _
    <ElementName("_swiyfiy_ayx")> _
    Public Function GetLicenceKey() As String
        Return _licenceKey
    End Function

    <Order(1)> _
    <ElementName("_swiyfiy_ayx")> _
    Public Sub SetLicenceKey(value As String)
        _licenceKey = value
    End Sub

    <Order(2)> _
    <ElementName("")> _
    Public Function GetProductCode() As String
        Return _productCode
    End Function

    <Order(2)> _
    <ElementName("")> _
    Public Sub SetProductCode(value As String)
        _productCode = value
    End Sub

    <Order(3)> _
    <ElementName("")> _
    Public Function GetItems() As ProductItem()
        ' Returns the stored array itself, so changing its elements changes this record.
        Return _items
    End Function

    <Order(3)> _
    <ElementName("")> _
    Public Sub SetItems(value As ProductItem())
        _items = value
    End Sub

    <Order(4)> _
    <ElementName("_wl_hykwguwi_uzxl")> _
    Public Function GetIsOffline() As Boolean
        Return _isOffline
    End Function

    <Order(4)> _
    <ElementName("_wl_hykwguwi_uzxl")> _
    Public Sub SetIsOffline(value As Boolean)
        _isOffline = value
    End Sub

    <Order(5)> _
    <ElementName("_hykwguwi_uzxl")> _
    Public Function GetUserCount() As Integer
        Return _userCount
    End Function

    <Order(5)> _
    <ElementName("_hykwguwi_uzxl")> _
    Public Sub SetUserCount(value As Integer)
        _userCount = value
    End Sub

    <Order(6)> _
    <ElementName("")> _
    Public Function GetIsUpgrade() As Boolean
        Return _isUpgrade
    End Function

    <Order(6)> _
    <ElementName("")> _
    Public Sub SetIsUpgrade(value As Boolean)
        _isUpgrade = value
    End Sub

    <Order(7)> _
    <ElementName("")> _
    Public Function GetSeatCount() As Integer
        Return _seatCount
    End Function

    <Order(7)> _
    <ElementName("")> _
    Public Sub SetSeatCount(value As Integer)
        _seatCount = value
    End Sub

    <Order(8)> _
    <ElementName("")> _
    Public Function GetIsEnterprise() As Boolean
        Return _isEnterprise
    End Function

    <Order(8)> _
    <ElementName("")> _
    Public Sub SetIsEnterprise(value As Boolean)
        _isEnterprise = value
    End Sub

    <Order(9)> _
    <ElementName("")> _
    Public Function GetDaysRemaining() As Integer
        Return _daysRemaining
    End Function

    <Order(9)> _
    <ElementName("")> _
    Public Sub SetDaysRemaining(value As Integer)
        _daysRemaining = value
    End Sub

    <Order(10)> _
    <ElementName("_kymkwybyu_zm")> _
    Public Function GetExpiryDate() As Date
        Return _expiryDate
    End Function

    <Order(10)> _
    <ElementName("_kymkwybyu_zm")> _
    Public Sub SetExpiryDate(value As Date)
        _expiryDate = value
    End Sub

    <Order(11)> _
    <ElementName("")> _
    Public Function GetBuildNumber() As Integer
        Return _buildNumber
    End Function

    <Order(11)> _
    <ElementName("")> _
    Public Sub SetBuildNumber(value As Integer)
        _buildNumber = value
    End Sub

    <Order(12)> _
    <ElementName("")> _
    Public Function GetIsReadOnly() As Boolean
        Return _isReadOnly
    End Function

    <Order(12)> _
    <ElementName("")> _
    Public Sub SetIsReadOnly(value As Boolean)
        _isReadOnly = value
    End Sub

    <Order(13)> _
    <ElementName("_nfnlyu")> _
    Public Function GetComment() As String
        Return _comment
    End Function

    <Order(13)> _
    <ElementName("_nfnlyu")> _
    Public Sub SetComment(value As String)
        _comment = value
    End Sub

    <Order(14)> _
    <ElementName("")> _
    Public Shadows Function GetLicenceCode() As String
        Return _licenceCode
    End Function

    <Order(14)> _
    <ElementName("")> _
    Public Shadows Sub SetLicenceCode(value As String)
        _licenceCode = value
    End Sub

End Class
