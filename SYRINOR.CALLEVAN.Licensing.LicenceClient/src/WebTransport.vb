Imports System.Collections.Specialized
Imports System.Net

''' <summary>
''' Sends a form to a web address and returns the reply's bytes.
''' </summary>
Friend Interface IWebTransport

	Function PostRequest(ByVal url As String, ByVal method As String, ByVal form As NameValueCollection, ByVal credentials As NetworkCredential) As Byte()

End Interface

''' <summary>
''' HTTP form posts (WebClient.UploadValues) with the given method, through the system proxy,
''' which gets the given credentials or, without them, the default ones. An address that is not
''' absolute throws UriFormatException; HTTP errors reach the caller as WebException.
''' </summary>
Friend NotInheritable Class WebTransport
	Implements IWebTransport

	Public Function PostRequest(ByVal url As String, ByVal method As String, ByVal form As NameValueCollection, ByVal credentials As NetworkCredential) As Byte() Implements IWebTransport.PostRequest
		Dim proxy As IWebProxy = WebRequest.DefaultWebProxy

		If (proxy IsNot Nothing) Then
			proxy.Credentials = If(credentials, CredentialCache.DefaultCredentials)
		End If

		Using client As New WebClient()
			client.Proxy = proxy
			Return client.UploadValues(New Uri(url), method, form)
		End Using
	End Function

End Class
