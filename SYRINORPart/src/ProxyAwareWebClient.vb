Option Strict On
Option Explicit On
Option Infer On

Imports System.Net

Friend NotInheritable Partial Class ProxyAwareWebClient
    Inherits System.Net.WebClient

    ''' <summary>
    ''' Kept for the life of this client once loaded from the store or entered in the dialog.
    ''' </summary>
    Private mWebProxyCredentials As NetworkCredential

#Region " Methods "

    ''' <summary>
    ''' Posts the text to the address through the proxy, asking for proxy credentials on a 407.
    ''' Nothing when the post failed or the dialog was cancelled.
    ''' </summary>
    Friend Function WebPostString(ByVal Url As System.Uri, ByVal PostData As String) As String
        Return XmitPostParams(AddressOf UploadString, Url, PostData)
    End Function

    Private Function XmitPostParams(ByVal Post As DownloadDelegate, ByVal Url As System.Uri, ByVal PostData As String) As String

        Dim fShowCredentialDialog As Boolean = True
        Dim WebResp As HttpWebResponse
        Dim Response As String = Nothing

        ' The loop repeats only after a 407 answered with new credentials from the dialog. There
        ' is no retry limit: each rejection asks again until the user cancels.
        Do Until fShowCredentialDialog = False
            Try
                '   Try to get the password off the registry and assign it to web proxy
                If mWebProxyCredentials Is Nothing Then
                    mWebProxyCredentials = CredentialStore2.LoadCredentials()
                End If

                If Not (mWebProxyCredentials Is Nothing) Then
                    Proxy.Credentials = mWebProxyCredentials
                Else
                    ' Without stored credentials, the proxy gets the logged-on user's network
                    ' credentials. The client gets them too unless Credentials is already set.
                    If Me.Credentials Is Nothing Then
                        Me.UseDefaultCredentials = True
                    End If
                    Proxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
                End If

                Response = Post(Url, PostData)
                fShowCredentialDialog = False

            Catch e As WebException
                Trace.WriteLine(String.Format(StringTable.cTxt(1478109061), e.Message, e.InnerException))

                fShowCredentialDialog = False

                ' The stored copy is cleared on any WebException, not only 407, so the next
                ' session starts without it.
                CredentialStore2.ClearCredentials()

                '   The proxy returns an HTTP 407 status code (Proxy authentication required)
                If e.Status = WebExceptionStatus.ProtocolError Then

                    WebResp = TryCast(e.Response, HttpWebResponse)

                    If (Not WebResp Is Nothing AndAlso WebResp.StatusCode = HttpStatusCode.ProxyAuthenticationRequired) Then

                        Dim dlg As MainForm

                        '   Create a dialog that will retrieve creds from user.
                        dlg = New MainForm(Url)

                        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            '   Use the credential for this request and 
                            '   Persist the credential in the Windows registry for use in the next session.
                            mWebProxyCredentials = New NetworkCredential(dlg.GetUserName(), dlg.GetPassword(), dlg.GetDomain())
                            ' Saved before the retry; if the retry fails again, the Catch clears
                            ' them once more.
                            CredentialStore2.SaveCredentials(mWebProxyCredentials)

                            fShowCredentialDialog = True
                        End If
                        dlg.Dispose()
                    End If
                    If WebResp IsNot Nothing Then WebResp.Close()
                End If

            Catch ex As Exception

                Trace.WriteLine(String.Format(StringTable.cTxt(1478109061), ex.Message, ex.InnerException))
                fShowCredentialDialog = False

            End Try
        Loop

        ' Nothing when the post failed or the dialog was cancelled.
        Return Response

    End Function

#End Region

End Class
