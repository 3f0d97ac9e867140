''' <summary>
''' Base of the clients that talk to the licence web service (LicenceApiClient).
''' </summary>
Friend MustInherit Class WebServiceBase
End Class
