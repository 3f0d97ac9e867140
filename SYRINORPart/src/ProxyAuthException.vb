''' <summary>
''' Exception carrying a fixed string-table message around the exception that caused it.
''' </summary>
Friend NotInheritable Class ProxyAuthException
    Inherits Exception

    Friend Sub New(ByVal innerException As Exception)
        MyBase.New(StringTable.GetString(1478117872), innerException)
    End Sub

End Class
