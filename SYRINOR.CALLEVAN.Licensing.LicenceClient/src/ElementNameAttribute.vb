' Attribute that holds one element-name string. SerializableRecord.GetElementName requires exactly
' one of these on each record type, and each record get/set method carries one too.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<EditorBrowsable(EditorBrowsableState.Never)> _
<ComVisible(False)> _
Friend NotInheritable Class ElementNameAttribute
    Inherits Attribute

    Private _elementName As String

    Public Sub New(name As String)
        _elementName = name
    End Sub

    Public Property ElementName() As String
        Get
            Return _elementName
        End Get
        Set(value As String)
            _elementName = value
        End Set
    End Property
End Class
