''' <summary>
''' One licence entry of a validated server reply.
''' </summary>
Friend Interface LicenceEntry
End Interface

Friend NotInheritable Class ValidationRecord
    Implements LicenceEntry

    Friend ReadOnly LicenceKey As String
    Friend ReadOnly DaysRemaining As Integer
    Friend ReadOnly Kind As LicenceType
    Friend ReadOnly ExpiryDate As Date
    Friend ReadOnly Issuer As String
    Friend ReadOnly IsTrial As Boolean

    ''' <summary>
    ''' daysRemaining is the server's count for a cached registration, else the days to expiry.
    ''' </summary>
    Friend Sub New(ByVal licenceKey As String, ByVal daysRemaining As Integer, ByVal kind As LicenceType, ByVal expiryDate As Date, ByVal issuer As String, ByVal isTrial As Boolean)
        Me.LicenceKey = licenceKey
        Me.DaysRemaining = daysRemaining
        Me.Kind = kind
        Me.ExpiryDate = expiryDate
        Me.Issuer = issuer
        Me.IsTrial = isTrial
    End Sub

End Class

Friend NotInheritable Class ValidationRecordCollection
    Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of LicenceEntry)

    Friend Sub New(ByVal entries As IList(Of LicenceEntry))
        MyBase.New(entries)
    End Sub

End Class
