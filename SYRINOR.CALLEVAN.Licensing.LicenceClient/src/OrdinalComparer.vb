' Sorts records by ascending GetOrder value; DeserializeArray uses it to order array items, and a
' Nothing item makes Compare throw.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<EditorBrowsable(EditorBrowsableState.Never)> _
<ComVisible(False)> _
Friend NotInheritable Class OrdinalComparer
    Implements IComparer(Of SerializableRecord)

    Public Sub New()
    End Sub

    Public Function Compare(x As SerializableRecord, y As SerializableRecord) As Integer Implements IComparer(Of SerializableRecord).Compare
        Return x.GetOrder().CompareTo(y.GetOrder())
    End Function
End Class
