' Downloads text through a proxy that may ask for a sign-in, returning Nothing instead of raising
' on failure. The public DownloadString hands WebClient's own download to a loop that sets the
' proxy credentials. It takes them from the shared g_Network_Credential, loading it from
' CredentialStore when empty, or else uses the default network credentials. On a 407 response it
' clears the stored sign-in, asks for a new one with CredentialPromptForm, saves it and tries
' again; every other outcome ends the loop.
Imports System.Net

Partial Friend NotInheritable Class RetryingWebClient
  Inherits System.Net.WebClient

  Private Overloads Function DownloadString(ByVal method As DownloadDelegate _
                                            , ByVal address As Uri _
                                            , ByVal userName As String) As String
    Dim Retry As Boolean = True
    Dim result As String = Nothing
    Dim responseWeb As HttpWebResponse
    Dim promptForm As CredentialPromptForm

    While Retry
      Try
        ' g_Network_Credential outlives this call, so a sign-in loaded or entered once is reused
        ' by later downloads.
        If (g_Network_Credential Is Nothing) Then
          g_Network_Credential = CredentialStore.LoadCredentials()
        End If

        If g_Network_Credential IsNot Nothing Then
          Proxy.Credentials = g_Network_Credential
        Else
          ' Explicit Credentials already set on the client are kept; UseDefaultCredentials is
          ' switched on only without them.
          If Credentials Is Nothing Then
            UseDefaultCredentials = True
          End If

          ' If Proxy is Nothing, this assignment throws and the general handler ends the loop with
          ' Nothing.
          Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
        End If

        result = method(address, userName)
        Retry = False
      Catch ex As WebException
        Trace.WriteLine(String.Format(My.Resources.MsgErrDownloadString1 & _
                                      My.Resources.MsgErrDownloadString2, _
                                      ex.Message, _
                                      ex.InnerException))

        Retry = False
        ' Stored credentials are cleared on every WebException, not only on a 407.
        CredentialStore.ClearCredentials()

        If ex.Status = WebExceptionStatus.ProtocolError Then
          responseWeb = TryCast(ex.Response, HttpWebResponse)
          If responseWeb IsNot Nothing Then
            If (responseWeb.StatusCode = HttpStatusCode.ProxyAuthenticationRequired) Then
              promptForm = New CredentialPromptForm(address)
              ' Cancel leaves Retry False, so the call returns Nothing. Each OK tries again, with
              ' no limit on attempts.
              If promptForm.ShowDialog() = DialogResult.OK Then
                g_Network_Credential = New System.Net.NetworkCredential(promptForm.UserName(), promptForm.Password(), promptForm.Domain())
                CredentialStore.SaveCredentials(g_Network_Credential)
                Retry = True
              End If
              promptForm.Dispose()
            End If
            responseWeb.Close()
          End If
        End If

      Catch ex As Exception
        Trace.WriteLine(String.Format(My.Resources.MsgErrDownloadString1 & _
                                     My.Resources.MsgErrDownloadString2, _
                                     ex.Message, _
                                     ex.InnerException))

        Retry = False
      End Try
    End While

    Return result
  End Function
End Class

Partial Friend NotInheritable Class RetryingWebClient

  ''' <summary>
  ''' Downloads the text at address through the proxy sign-in and retry above; Nothing on failure.
  ''' </summary>
  Public Overloads Function DownloadString(ByVal address As Uri) As String
    Return DownloadString(AddressOf BaseDownloadString, address, Nothing)
  End Function

  ''' <summary>
  ''' This has the shape the loop's delegate needs. It ignores value and calls WebClient's own
  ''' DownloadString, not the overloads of this class.
  ''' </summary>
  Private Function BaseDownloadString(ByVal address As Uri, ByVal value As String) As String
    Return MyBase.DownloadString(address)
  End Function
End Class
