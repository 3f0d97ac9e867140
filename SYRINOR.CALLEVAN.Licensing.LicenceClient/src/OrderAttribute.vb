' Attribute that holds one integer; record get/set methods carry it in matching pairs, numbered
' from 1 with no gaps within a class.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<EditorBrowsable(EditorBrowsableState.Never)> _
<ComVisible(False)> _
Friend NotInheritable Class OrderAttribute
    Inherits Attribute

    Private _order As Integer

    Public Sub New(orderValue As Integer)
        _order = orderValue
    End Sub

    Public Property Order() As Integer
        Get
            Return _order
        End Get
        Set(value As Integer)
            _order = value
        End Set
    End Property
End Class
