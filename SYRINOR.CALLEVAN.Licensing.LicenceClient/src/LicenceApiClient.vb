' Calls a licence web service over HTTP POST. The constructor fixes the logger and base URL, and
' SetCredentials and DisableCertificateChecks are optional setup before any call. Each call builds
' a URL from the base, fills form parameters, posts them through a new WebTransport with the
' stored credentials, and logs the URL and raw reply. The reply is decoded as UTF-8 XML.
' Unregister turns it into an UnregisterStatus, and RegisterLicence reads it into a LicenceRequest
' through SerializableRecord.FromXml.
Imports System.ComponentModel
Imports System.Net
Imports System.Collections.Specialized
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Net.Security
Imports System.Runtime.InteropServices
Imports System.Text

<ComVisible(False)> _
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend NotInheritable Class LicenceApiClient
    Inherits WebServiceBase
    Private _logger As Logger
    Private _baseUrl As String
    Private _credentials As NetworkCredential
    ''' <summary>
    ''' Private and marked obsolete, so instances can only be created with a logger and a base URL.
    ''' </summary>
    <Obsolete("This constructor should never be used.")> _
    Private Sub New()
    End Sub
    Friend Sub New(logger As Logger, baseUrl As String)
        _logger = logger
        _baseUrl = baseUrl
    End Sub

#Region " Certificate Validation"
    ''' <summary>
    ''' These credentials are passed to every later PostRequest; until this is called they are
    ''' Nothing.
    ''' </summary>
    Friend Sub SetCredentials(credentials As NetworkCredential)
        _credentials = credentials
    End Sub


    ''' <summary>
    ''' Sets the process-wide ServicePointManager callback, so it affects every HTTPS request in the
    ''' application, not just this client's. If the setter throws NotImplementedException, the
    ''' exception is swallowed and no callback is installed.
    ''' </summary>
    Friend Sub DisableCertificateChecks()
        Try
            ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
        Catch ex As NotImplementedException
        End Try
    End Sub


    ''' <summary>
    ''' Accepts a server certificate only when SSL reported no policy errors; the certificate and
    ''' chain are not examined beyond that flag.
    ''' </summary>
    Private Function ValidateServerCertificate(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) As Boolean
        Return policyErrors = SslPolicyErrors.None
    End Function
#End Region

    Friend Function Unregister(request As LicenceRequest) As UnregisterStatus
        Dim parameters As NameValueCollection
        Dim url As String
        Dim transport As IWebTransport = New WebTransport()
        parameters = New NameValueCollection()
        ' The licence key is URL-escaped before it goes into the format, so reserved characters in
        ' the key stay data instead of changing the URL.
        url = String.Format(StringTable.nw(-1795894227), _baseUrl, Uri.EscapeDataString(request.GetLicenceKey()))
        Dim response As XmlDocument
        Dim responseText As String = Nothing
        ' The whole request travels as one form value holding its XML from ToXml.
        parameters.Add(StringTable.nw(-1795894190), request.ToXml())
        _logger.Info(StringTable.nw(-1795894171), url)
        responseText = Encoding.UTF8.GetString(transport.PostRequest(url, StringTable.nw(-1795894147), parameters, _credentials))
        _logger.Info(StringTable.nw(-1795894136), responseText)
        response = New XmlDocument()
        response.LoadXml(responseText)
        ' Throws NullReferenceException when the reply lacks the selected node, and
        ' ArgumentException when its text names no UnregisterStatus member. Enum.Parse here is
        ' case-sensitive and also accepts numeric text.
        Return CType([Enum].Parse(GetType(UnregisterStatus), response.SelectSingleNode(StringTable.nw(-1795894088)).InnerText), UnregisterStatus)
    End Function


    Friend Function RegisterLicence(licenceKey As String, productCode As String, customerName As String, customerEmail As String, computerName As String, clientVersion As Version, userCount As Integer, comment As String, isOffline As Boolean, isUpgrade As Boolean) As LicenceRequest
        Dim parameters As NameValueCollection
        Dim url As String
        Dim transport As IWebTransport = New WebTransport()
        parameters = New NameValueCollection()
        url = String.Format(StringTable.nw(-1795894069), _baseUrl, licenceKey)
        parameters.Add(StringTable.nw(-1795894038), productCode)
        parameters.Add(StringTable.nw(-1795894525), customerEmail)
        parameters.Add(StringTable.nw(-1795894509), computerName)
        ' Throws NullReferenceException if clientVersion is Nothing, before any request is sent.
        parameters.Add(StringTable.nw(-1795894490), clientVersion.ToString())
        parameters.Add(StringTable.nw(-1795894480), userCount.ToString())
        parameters.Add(StringTable.nw(-1795894463), comment)
        ' Booleans are sent as Boolean.ToString text, either "True" or "False".
        parameters.Add(StringTable.nw(-1795894445), isOffline.ToString())
        parameters.Add(StringTable.nw(-1795894432), isUpgrade.ToString())
        parameters.Add(StringTable.nw(-1795894406), customerName)
        ' A fixed name and value pair sent with every registration.
        parameters.Add(StringTable.nw(-1795894374), StringTable.nw(-1795894353))
        _logger.Info(StringTable.nw(-1795894340), url.Length, url)
        Dim responseText As String
        responseText = Encoding.UTF8.GetString(transport.PostRequest(url, StringTable.nw(-1795894147), parameters, _credentials))
        _logger.Info(StringTable.nw(-1795894136), responseText)
        ' FromXml reads the reply as a LicenceRequest; any value whose element is absent keeps its
        ' default, and malformed XML throws from LoadXml.
        Return CType(SerializableRecord.FromXml(responseText, _logger, GetType(LicenceRequest)), LicenceRequest)
    End Function
End Class
