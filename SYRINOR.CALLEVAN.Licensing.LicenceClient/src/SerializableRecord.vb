' Base for records that write themselves to XML, read themselves back, and check an RSA signature
' over that XML. BuildXml walks the record's PropertyMapping entries by order number, writing each
' non-Nothing value as an element with a type tag, and writes arrays through SerializeArray.
' FromXml creates the record with its logger constructor and sets each value found in the document
' according to its tag, reading arrays through DeserializeArray. VerifySignature decrypts the
' Base64 licence code with an embedded RSA public key and compares the result with a SHA-256
' digest of BuildXml(True).
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Digests
Imports Org.BouncyCastle.Crypto.Encodings
Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Parameters
Imports Org.BouncyCastle.OpenSsl

<EditorBrowsable(EditorBrowsableState.Never)> _
<ComVisible(False)> _
Friend MustInherit Class SerializableRecord
    ''' <summary>
    ''' ProductItem stores its rank here, and GetOrder and OrdinalComparer read it.
    ''' </summary>
    Protected _order As Integer

    ''' <summary>
    ''' Holds the Base64 text that VerifySignature decodes; subclasses expose it under their own
    ''' method names.
    ''' </summary>
    Protected _licenceCode As String

    Protected _logger As Logger

    ''' <summary>
    ''' Maps each record type to its single ElementNameAttribute value. Each type is filled in on
    ''' its first lookup and kept for the life of the process.
    ''' </summary>
    Protected Shared _elementNameCache As New Dictionary(Of Type, String)

    Public Sub New()
    End Sub

    Public Sub New(logger As Logger)
        _logger = logger
    End Sub

    Public Overridable Function GetLicenceCode() As String
        Return _licenceCode
    End Function

    Public Overridable Sub SetLicenceCode(value As String)
        _licenceCode = value
    End Sub

    Public Overridable Function GetOrder() As Integer
        Return _order
    End Function

    Public Overridable Sub SetOrder(value As Integer)
        _order = value
    End Sub

    ''' <summary>
    ''' When excludeSignature is True, one named value is set to Nothing so that no element is
    ''' written for it; this gives the text that VerifySignature hashes.
    ''' </summary>
    Public Overridable Function BuildXml(excludeSignature As Boolean) As String
        Dim orders As Dictionary(Of Integer, String)
        Dim xml = String.Format(StringTable.nw(-1795893040), GetElementName(Me))
        orders = GetPropertyOrders(Me)
        ' Orders must run from 1 to Count with no gaps. For orders 1, 2 and 4, the lookup of 3
        ' throws KeyNotFoundException.
        For index As Integer = 1 To orders.Keys.Count
            Dim name = orders(index)
            Dim mapping = PropertyMapping.FindMapping(name, Me.GetType())
            If mapping Is Nothing Then
                Throw New InvalidOperationException(StringTable.nw(-1795893028) & name & StringTable.nw(-1795892994) & Me.GetType().Name)
            End If
            Dim value As Object = mapping.GetValue(Me)
            If name = StringTable.nw(-1795893489) Then
                If excludeSignature Then
                    value = Nothing
                End If
            End If
            ' A Nothing value produces no element, so FromXml later leaves that field at its
            ' default.
            If value IsNot Nothing Then
                ' A one-dimensional array such as ProductItem() has Array as its base type. The
                ' cast to Object() relies on reference-type array covariance, so a value-type
                ' array throws InvalidCastException here.
                If mapping.GetValueType().BaseType Is GetType(Array) Then
                    xml &= Me.SerializeArray(CType(value, Object()), mapping.GetElementName())
                Else
                    Dim valueType As String, text As String
                    Dim elementName = mapping.GetElementName()
                    valueType = Nothing
                    text = Nothing
                    If mapping.GetValueType() Is GetType(Date) Then
                        valueType = StringTable.nw(-1795893476)
                        ' A fixed format under the invariant culture keeps the text independent of
                        ' the machine's locale.
                        text = CDate(value).ToString(StringTable.nw(-1795893460), CultureInfo.InvariantCulture)
                    ElseIf mapping.GetValueType() Is GetType(Integer) Then
                        valueType = StringTable.nw(-1795893428)
                        text = CInt(value).ToString()
                    ElseIf mapping.GetValueType() Is GetType(String) Then
                        valueType = StringTable.nw(-1795893409)
                        text = DirectCast(value, String).ToString()
                    ElseIf mapping.GetValueType() Is GetType(Version) Then
                        ' Version uses the same tag as String; FromXml tells the two apart by the
                        ' mapped type.
                        valueType = StringTable.nw(-1795893409)
                        text = CType(value, Version).ToString()
                    ElseIf mapping.GetValueType() Is GetType(Boolean) Then
                        ' True and False get separate tags, and FromXml reads only the tag, not
                        ' the text.
                        If CBool(value) Then
                            valueType = StringTable.nw(-1795893399)
                            text = StringTable.nw(-1795893378)
                        Else
                            valueType = StringTable.nw(-1795893371)
                            text = StringTable.nw(-1795893349)
                        End If
                    Else
                        ' Only Date, Integer, String, Version, Boolean and array values can be
                        ' written; any other type throws.
                        Throw New InvalidOperationException(StringTable.nw(-1795893337) & mapping.GetValueType().Name & StringTable.nw(-1795893306))
                    End If
                    ' The type-attribute name used here is also used by SerializeArray, and
                    ' FromXml reads it to choose how to parse the element.
                    xml &= String.Format(StringTable.nw(-1795893298), elementName, StringTable.nw(-1795893271), valueType, text, elementName)
                End If
            End If
        Next
        Return String.Format(StringTable.nw(-1795893259), xml, GetElementName(Me))
    End Function

    Private Shared Overloads Function GetElementName(record As Object) As String
        Return GetElementName(record.GetType())
    End Function

    Private Shared Overloads Function GetElementName(recordType As Type) As String
        ' Each type's attributes are read once and cached. Zero attributes, or more than one,
        ' throws InvalidOperationException; inherited attributes are counted.
        If Not _elementNameCache.ContainsKey(recordType) Then
            Dim attributes = recordType.GetCustomAttributes(GetType(ElementNameAttribute), True)
            If attributes.Length <> 1 Then
                Throw New InvalidOperationException(StringTable.nw(-1795893755))
            End If
            _elementNameCache.Add(recordType, CType(attributes(0), ElementNameAttribute).ElementName)
        End If
        Dim elementName As String = _elementNameCache(recordType)
        Return elementName
    End Function

    Private Shared Function DeserializeArray(xml As String, itemType As Type, logger As Logger) As Object()
        Dim document = New XmlDocument()
        Dim items = New List(Of SerializableRecord)()
        document.LoadXml(xml)
        ' ChildNodes(0) is the array element itself, because a node's OuterXml has no declaration.
        ' Each of its children becomes one record of itemType.
        For Each node As XmlNode In document.ChildNodes(0).ChildNodes
            items.Add(CType(FromXml(node.OuterXml, logger, itemType), SerializableRecord))
        Next
        ' Sort the return array by its sort order
        items.Sort(New OrdinalComparer())
        Return items.ToArray()
    End Function

    ''' <summary>
    ''' Sorts items by an integer read through a fixed-name mapping, then writes each one with
    ''' ToXml. For example, items with values 3, 1 and 2 are written in the order 1, 2, 3. Two items
    ''' with the same value make Dictionary.Add throw ArgumentException.
    ''' </summary>
    Private Function SerializeArray(items As Object(), elementName As String) As String
        ' The array element carries the array tag, which FromXml sends to DeserializeArray.
        Dim xml = String.Format(StringTable.nw(-1795893692), elementName, StringTable.nw(-1795893271), StringTable.nw(-1795893666))
        Dim itemsByOrder = New Dictionary(Of Integer, Object)()
        Dim orders = New List(Of Integer)()
        For Each item As Object In items
            Dim itemOrder As Integer
            Dim mapping = PropertyMapping.FindMapping(StringTable.nw(-1795893653), item.GetType())
            itemOrder = CInt(mapping.GetValue(item))
            orders.Add(itemOrder)
            itemsByOrder.Add(itemOrder, item)
        Next
        orders.Sort()
        For Each sortedOrder In orders
            Dim entry As Object = itemsByOrder(sortedOrder)
            xml &= CType(entry, SerializableRecord).ToXml()
        Next
        Return String.Format(StringTable.nw(-1795893259), xml, elementName)
    End Function

    Public Function ToXml() As String
        Return BuildXml(False)
    End Function

    Public Shared Function FromXml(xml As String, logger As Logger, recordType As Type) As Object
        Dim document = New XmlDocument()
        document.LoadXml(xml)
        Return FromXml(document, logger, recordType)
    End Function

    ''' <summary>
    ''' Returns False on any exception, after logging its message and stack trace. This includes a
    ''' Nothing or non-Base64 licence code, a key of the wrong kind, and failed OAEP decoding.
    ''' </summary>
    Public Overridable Function VerifySignature() As Boolean
        Dim result = False
        Try

            ' Decrypt the signature with the public key. The decrypted message must 
            ' be a SHA256 hash (32 bytes) of the model serialized without its signature.
            Dim signature = Convert.FromBase64String(_licenceCode)
            Dim key = GetPublicKey()
            ' OAEP over raw RSA, initialised to decrypt with the public key; decoding succeeds
            ' only for a block made with the matching private key.
            Dim cipher = New OaepEncoding(New RsaEngine())
            Dim digest As IDigest
            digest = New Sha256Digest()
            ' Sized from the digest, which is 32 bytes for SHA-256.
            Dim hash(digest.GetDigestSize() - 1) As Byte
            cipher.Init(False, key)
            Dim decrypted(-1) As Byte
            decrypted = cipher.ProcessBlock(signature, 0, signature.Length)
            Dim decryptedText As String = System.Text.Encoding.UTF8.GetString(decrypted)
            Dim hashText = String.Empty
            ' Hashes the UTF-8 bytes of the XML with the signature value left out, so a change to
            ' any other written value changes the hash.
            Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(BuildXml(True))
            digest.BlockUpdate(data, 0, data.Length)
            digest.DoFinal(hash, 0)
            ' Each byte is formatted with a fixed format string and appended. The decrypted text
            ' must equal the whole string exactly.
            For Each hashByte In hash
                hashText = hashText & String.Format(StringTable.nw(-1795893647), hashByte)
            Next
            result = hashText = decryptedText

        Catch ex As Exception
            _logger.Warning(StringTable.nw(-1795893629), ex.Message)
            _logger.Info(ex.StackTrace)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Maps each order number to its element name; two mappings with the same order make Add throw
    ''' ArgumentException.
    ''' </summary>
    Private Shared Function GetPropertyOrders(record As Object) As Dictionary(Of Integer, String)
        Dim orders = New Dictionary(Of Integer, String)()
        For Each mapping As PropertyMapping In PropertyMapping.GetMappings(record.GetType())
            orders.Add(mapping.GetOrder(), mapping.GetElementName())
        Next
        Return orders
    End Function

    ''' <summary>
    ''' Used only to build the error message when a mapping is missing; returns Nothing when no
    ''' mapping has that order.
    ''' </summary>
    Private Shared Function FindIdentifier(recordType As Type, order As Integer) As String
        For Each mapping As PropertyMapping In PropertyMapping.GetMappings(recordType)
            If mapping.GetOrder() = order Then
                Return mapping.GetMethodName()
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the record through its logger constructor, then selects one node per mapped element
    ''' name. Absent nodes are skipped, so those fields keep their defaults.
    ''' </summary>
    Private Shared Function FromXml(document As XmlDocument, logger As Logger, recordType As Type) As Object
        Dim mapping As PropertyMapping = Nothing
        Dim path As String
        Dim record As SerializableRecord
        Dim valueType As String = Nothing
        Dim node As XmlNode = Nothing
        ' The record's element name sits between two copies of the same fixed string, and each
        ' value's element name is appended to this to form the XPath.
        path = StringTable.nw(-1795893568) & GetElementName(recordType) & StringTable.nw(-1795893568)
        record = CType(Activator.CreateInstance(recordType, logger), SerializableRecord)
        Dim orders = GetPropertyOrders(record)
        For Each order As Integer In orders.Keys
            node = document.SelectSingleNode(path & orders(order))
            If node IsNot Nothing Then
                ' An element that is present but has no type attribute throws
                ' NullReferenceException here.
                valueType = node.Attributes(StringTable.nw(-1795893271)).Value
                mapping = PropertyMapping.FindMapping(orders(order), recordType)
                If mapping Is Nothing Then
                    Throw New InvalidOperationException(StringTable.nw(-1795893560) & FindIdentifier(recordType, order) & StringTable.nw(-1795892994) & recordType.Name)
                End If
                Select Case valueType
                    Case StringTable.nw(-1795893409)
                        If mapping.GetValueType() Is GetType(Version) Then
                            mapping.SetValue(record, New Version(node.InnerText))
                        Else
                            mapping.SetValue(record, node.InnerText)
                        End If
                    Case StringTable.nw(-1795893428)
                        ' Integer.Parse uses the current culture and throws FormatException or
                        ' OverflowException on bad text.
                        mapping.SetValue(record, Integer.Parse(node.InnerText))
                    Case StringTable.nw(-1795893476)
                        ' One fixed substring is replaced before parsing with the invariant
                        ' culture, and the result is converted to UTC.
                        Dim dateText = node.InnerText.Replace(StringTable.nw(-1795893523), StringTable.nw(-1795893506))
                        mapping.SetValue(record, Date.Parse(dateText, CultureInfo.InvariantCulture).ToUniversalTime())
                    Case StringTable.nw(-1795893666)
                        ' Items are read as the array's element type and copied into a typed
                        ' array, so SetValue receives, for example, ProductItem() rather than
                        ' Object().
                        Dim items = DeserializeArray(node.OuterXml, mapping.GetValueType().GetElementType(), logger)
                        Dim values = Array.CreateInstance(mapping.GetValueType().GetElementType(), items.Length)
                        For index = 0 To items.Length - 1
                            values.SetValue(items(index), index)
                        Next
                        mapping.SetValue(record, values)
                    Case StringTable.nw(-1795893399)
                        mapping.SetValue(record, True)
                    Case StringTable.nw(-1795893371)
                        mapping.SetValue(record, False)
                    Case Else
                        ' An unknown type tag throws InvalidOperationException.
                        Throw New InvalidOperationException(StringTable.nw(-1795894002) & valueType & StringTable.nw(-1795893306))
                End Select
            End If
        Next
        Return record
    End Function

    ''' <summary>
    ''' Parses the embedded PEM text on every call. A PEM object that is not RsaKeyParameters throws
    ''' InvalidCastException, which VerifySignature catches.
    ''' </summary>
    Private Function GetPublicKey() As RsaKeyParameters
        Dim key As RsaKeyParameters
        Dim pem = StringTable.nw(-1795893969)
        Using reader As New StringReader(pem)
            key = CType(New PemReader(reader).ReadObject(), RsaKeyParameters)
        End Using
        Return key
    End Function
End Class
