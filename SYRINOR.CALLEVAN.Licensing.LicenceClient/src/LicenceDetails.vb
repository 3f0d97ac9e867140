' Holds a licence's product code, customer name and email, client version, activation flag, user
' and machine counts, notes and licence code as a SerializableRecord, so it round-trips through
' ToXml and FromXml. Each value has a getter and a setter carrying the same Order number. The
' numbers run 1 to 9 without gaps, as BuildXml's 1-to-Count loop needs.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<EditorBrowsable(EditorBrowsableState.Never)> _
<ElementName("_Rwiyfiy")> _
<ComVisible(False)> _
Friend NotInheritable Class LicenceDetails
    Inherits SerializableRecord

    Private _productCode As String

    Private _customerName As String

    Private _customerEmail As String

    ''' <summary>
    ''' Written with the same type tag as strings. FromXml rebuilds a Version only because the
    ''' mapped type is Version, and it throws when the text is not a valid version.
    ''' </summary>
    Private _clientVersion As Version

    ''' <summary>
    ''' Booleans and integers are always written, even when never set, because their boxed values
    ''' are never Nothing.
    ''' </summary>
    Private _isActivated As Boolean

    Private _maxUsers As Integer

    Private _machineCount As Integer

    Private _notes As String

    ''' <summary>
    ''' FromXml creates records through this logger constructor, so it must remain. Product code and
    ''' licence code start as empty strings, so BuildXml writes them even when never set. The other
    ''' reference fields start as Nothing and are skipped.
    ''' </summary>
    Public Sub New(logger As Logger)
        MyBase.New(logger)
        _productCode = String.Empty
        _licenceCode = String.Empty
        _isActivated = False
    End Sub

    <Order(1)> _
    <ElementName("_swiyfiy_ayx")> _
    Public Function GetProductCode() As String
        Return _productCode
    End Function

    <Order(1)> _
    <ElementName("_swiyfiy_ayx")> _
    Public Sub SetProductCode(value As String)
        _productCode = value
    End Sub

    <Order(2)> _
    <ElementName("")> _
    Public Function GetIsActivated() As Boolean
        Return _isActivated
    End Function

    <Order(2)> _
    <ElementName("")> _
    Public Sub SetIsActivated(value As Boolean)
        _isActivated = value
    End Sub

    <Order(3)> _
    <ElementName("")> _
    Public Function GetClientVersion() As Version
        Return _clientVersion
    End Function

    <Order(3)> _
    <ElementName("")> _
    Public Sub SetClientVersion(value As Version)
        _clientVersion = value
    End Sub

    <Order(4)> _
    <ElementName("")> _
    Public Function GetCustomerName() As String
        Return _customerName
    End Function

    <Order(4)> _
    <ElementName("")> _
    Public Sub SetCustomerName(value As String)
        _customerName = value
    End Sub

    <Order(5)> _
    <ElementName("")> _
    Public Function GetCustomerEmail() As String
        Return _customerEmail
    End Function

    <Order(5)> _
    <ElementName("")> _
    Public Sub SetCustomerEmail(value As String)
        _customerEmail = value
    End Sub

    <Order(6)> _
    <ElementName("_hkgunim_wu")> _
    Public Function GetMaxUsers() As Integer
        Return _maxUsers
    End Function

    <Order(6)> _
    <ElementName("_hkgunim_wu")> _
    Public Sub SetMaxUsers(value As Integer)
        _maxUsers = value
    End Sub

    <Order(7)> _
    <ElementName("")> _
    Public Function GetMachineCount() As Integer
        Return _machineCount
    End Function

    <Order(7)> _
    <ElementName("")> _
    Public Sub SetMachineCount(value As Integer)
        _machineCount = value
    End Sub

    <Order(8)> _
    <ElementName("_nfnlyu")> _
    Public Function GetNotes() As String
        Return _notes
    End Function

    <Order(8)> _
    <ElementName("_nfnlyu")> _
    Public Sub SetNotes(value As String)
        _notes = value
    End Sub

    <Order(9)> _
    <ElementName("")> _
    Public Function GetKeyText() As String
        Return _licenceCode
    End Function

    <Order(9)> _
    <ElementName("")> _
    Public Sub SetKeyText(value As String)
        _licenceCode = value
    End Sub
End Class
