Imports System.Collections.Specialized
Imports System.Net

''' <summary>
''' The licence-client calls: the form-post transport against a loopback listener, the register
''' and unregister requests, and the record XML and signature check.
''' </summary>
Public Class LicenceClientTests

	Private Class RecordingLogger
		Implements Logger
		Public ReadOnly Lines As New List(Of Object())
		Public Sub Info(ByVal format As String, ByVal ParamArray args As Object()) Implements Logger.Info
			Lines.Add(New Object() {"info", format, args})
		End Sub
		Public Sub Warning(ByVal format As String, ByVal ParamArray args As Object()) Implements Logger.Warning
			Lines.Add(New Object() {"warning", format, args})
		End Sub
	End Class

	''' <summary>Answers one request with the status given and the method and body it received, then closes the connection.</summary>
	Private Shared Function Serve(ByVal status As Integer, ByRef url As String) As Task(Of String)
		Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
		probe.Start()
		url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/licence/"
		probe.Stop()
		Dim listener As New HttpListener()
		listener.Prefixes.Add(url)
		listener.Start()
		Return Task.Run(Function()
							Dim context As HttpListenerContext = listener.GetContext()
							Dim received As String = context.Request.HttpMethod & " " & New StreamReader(context.Request.InputStream).ReadToEnd()
							Dim reply As Byte() = Text.Encoding.UTF8.GetBytes("<r>" & received & "</r>")
							context.Response.StatusCode = status
							context.Response.KeepAlive = False
							context.Response.ContentLength64 = reply.Length
							context.Response.OutputStream.Write(reply, 0, reply.Length)
							context.Response.Close()
							listener.Close()
							Return received
						End Function)
	End Function

	<Fact>
	Public Sub TransportPostsTheFormWithTheMethodAndReturnsTheReply()
		Dim url As String = Nothing
		Dim server As Task(Of String) = Serve(200, url)
		Dim form As New NameValueCollection From {{"S-1795894038", "machine 1"}, {"S-1795894445", "True"}}

		Dim reply As Byte() = New WebTransport().PostRequest(url, "S-1795894147", form, New NetworkCredential("user", "secret"))

		Assert.Equal("S-1795894147 S-1795894038=machine+1&S-1795894445=True", server.Result)
		Assert.Equal("<r>S-1795894147 S-1795894038=machine+1&S-1795894445=True</r>", Text.Encoding.UTF8.GetString(reply))
	End Sub

	<Fact>
	Public Sub TransportHandsHttpErrorsToTheCaller()
		Dim url As String = Nothing
		Dim server As Task(Of String) = Serve(407, url)

		Dim ex As WebException = Assert.Throws(Of WebException)(Function() New WebTransport().PostRequest(url, "POST", New NameValueCollection(), Nothing))

		Assert.Equal(WebExceptionStatus.ProtocolError, ex.Status)
		Assert.Equal(HttpStatusCode.ProxyAuthenticationRequired, CType(ex.Response, HttpWebResponse).StatusCode)
		server.Wait()
	End Sub

	<Fact>
	Public Sub CertificateCallbackAcceptsOnlyCertificatesWithoutErrors()
		Call New LicenceApiClient(New RecordingLogger(), "").DisableCertificateChecks()
		Dim callback As Security.RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
		ServicePointManager.ServerCertificateValidationCallback = Nothing

		Assert.True(callback(Nothing, Nothing, Nothing, Security.SslPolicyErrors.None))
		Assert.False(callback(Nothing, Nothing, Nothing, Security.SslPolicyErrors.RemoteCertificateNameMismatch))
	End Sub

	<Fact>
	Public Sub RegisterLogsTheRequestAndEndsAtTheHiddenAddress()
		Dim logger As New RecordingLogger()
		Dim client As New LicenceApiClient(logger, "http://127.0.0.1:1/")

		' The address template is hidden: the placeholder is no absolute address, so no request leaves.
		Assert.Throws(Of UriFormatException)(Function() client.RegisterLicence("KEY", "machine", "name", "mail", "domain", New Version(1, 2, 3, 4), 6, "<licence/>", False, True))

		Assert.Equal(New Object() {"info", "S-1795894340", New Object() {12, "S-1795894069"}}, logger.Lines.Single())
	End Sub

	<Fact>
	Public Sub RecordsWithBlankElementNamesCannotBeWrittenSoUnregisterSendsNothing()
		Dim logger As New RecordingLogger()
		Dim request As New LicenceRequest(logger)
		request.SetLicenceKey("KEY 1")

		Assert.Throws(Of KeyNotFoundException)(Function() request.ToXml())
		Assert.Throws(Of KeyNotFoundException)(Function() New LicenceDetails(logger).ToXml())
		Assert.Throws(Of KeyNotFoundException)(Function() New ProductItem(logger).ToXml())
		Assert.Throws(Of KeyNotFoundException)(Function() New LicenceApiClient(logger, "http://127.0.0.1:1/").Unregister(request))
		Assert.Empty(logger.Lines)
	End Sub

	<Fact>
	Public Sub SignatureNeverVerifiesAndTheFailureIsLogged()
		Dim logger As New RecordingLogger()
		Dim record As LicenceRequest = CType(SerializableRecord.FromXml("<licence/>", logger, GetType(LicenceRequest)), LicenceRequest)
		record.SetLicenceCode(Convert.ToBase64String(New Byte(255) {}))

		Assert.False(record.VerifySignature())

		Assert.Equal("warning", logger.Lines(0)(0))
		Assert.Equal("S-1795893629", logger.Lines(0)(1))
	End Sub

End Class
