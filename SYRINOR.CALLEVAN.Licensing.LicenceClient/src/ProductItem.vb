' One element of LicenceRequest's item array: a rank, product name, quantity, seats, expiry,
' edition, trial flag and notes, as getter/setter pairs numbered 1 to 8. The rank is stored in the
' inherited _order field, so GetOrder returns it and OrdinalComparer sorts deserialized items by
' it.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComVisible(False)> _
<ElementName("_WyzmnkyUmzmnl")> _
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend NotInheritable Class ProductItem
    Inherits SerializableRecord

    Private _productName As String

    Private _quantity As Integer

    Private _seats As Integer

    ''' <summary>
    ''' A Date is never Nothing, so BuildXml always writes it, including its default value.
    ''' </summary>
    Private _expiry As Date

    Private _edition As String

    Private _isTrial As Boolean

    Private _notes As String

    ''' <summary>
    ''' This is the only constructor, and it takes the logger that FromXml's
    ''' Activator.CreateInstance call passes. Without it, deserializing an item array fails.
    ''' </summary>
    Public Sub New(logger As Logger)
        MyBase.New(logger)
    End Sub

    <Order(1)> _
    <ElementName("_wu")> _
    Public Function GetRank() As Integer
        ' Reads the inherited _order, so the rank and GetOrder are always the same value.
        Return _order
    End Function

    <Order(1)> _
    <ElementName("_wu")> _
    Public Sub SetRank(value As Integer)
        _order = value
    End Sub

    <Order(2)> _
    <ElementName("_fzdy")> _
    Public Function GetProductName() As String
        Return _productName
    End Function

    <Order(2)> _
    <ElementName("_fzdy")> _
    Public Sub SetProductName(value As String)
        _productName = value
    End Sub

    <Order(3)> _
    <ElementName("")> _
    Public Function GetQuantity() As Integer
        Return _quantity
    End Function

    <Order(3)> _
    <ElementName("")> _
    Public Sub SetQuantity(value As Integer)
        _quantity = value
    End Sub

    <Order(4)> _
    <ElementName("_mxhy")> _
    Public Function GetSeats() As Integer
        Return _seats
    End Function

    <Order(4)> _
    <ElementName("_mxhy")> _
    Public Sub SetSeats(value As Integer)
        _seats = value
    End Sub

    <Order(5)> _
    <ElementName("")> _
    Public Function GetExpiry() As Date
        Return _expiry
    End Function

    <Order(5)> _
    <ElementName("")> _
    Public Sub SetExpiry(value As Date)
        _expiry = value
    End Sub

    <Order(6)> _
    <ElementName("_bzsny")> _
    Public Function GetEdition() As String
        Return _edition
    End Function

    <Order(6)> _
    <ElementName("_bzsny")> _
    Public Sub SetEdition(value As String)
        _edition = value
    End Sub

    <Order(7)> _
    <ElementName("")> _
    Public Function GetIsTrial() As Boolean
        Return _isTrial
    End Function

    <Order(7)> _
    <ElementName("")> _
    Public Sub SetIsTrial(value As Boolean)
        _isTrial = value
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
End Class
