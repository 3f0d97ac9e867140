' Keeps one proxy NetworkCredential per Windows user in the registry. Each of its three parts is
' encrypted with DPAPI for the current user and stored as Base64 text. SaveCredentials and
' ClearCredentials walk from HKEY_CURRENT_USER through two created sub keys, while LoadCredentials
' reads the same value names through Registry.GetValue with a full key path. EncryptString and
' DecryptString both pass CredentialStore.GetEntropy() as extra entropy, so a value decrypts only
' for the same user with the same entropy. The private interface members forward to the shared
' methods.
Imports Microsoft.Win32
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Partial Class CredentialStore2
    Implements ICredentialStore

#Region " Methods "

    ''' <summary>
    ''' Persists the proxy credential encrypted for the current user.
    ''' </summary>
    Friend Shared Sub SaveCredentials(ByRef iCredentials As NetworkCredential)

        Try
            Dim ProxyKey As RegistryKey
            Dim RootKey As RegistryKey = Registry.CurrentUser

            If Not (RootKey Is Nothing) Then
                ' CreateSubKey opens the key when it is present and creates it otherwise, so the
                ' first save also builds the path.
                Dim AppKey As RegistryKey = RootKey.CreateSubKey(StringTable.cTxt(1478111130), RegistryKeyPermissionCheck.ReadWriteSubTree)

                If Not (AppKey Is Nothing) Then
                    ProxyKey = AppKey.CreateSubKey(StringTable.cTxt(1478129324), RegistryKeyPermissionCheck.ReadWriteSubTree)

                    If Not (ProxyKey Is Nothing) Then
                        ' Each part is encrypted on its own and written as a string value.
                        ' EncryptString rethrows, so a failure on a later part lands in the Catch
                        ' below after the earlier parts are already written.
                        ProxyKey.SetValue(StringTable.cTxt(1478105159), EncryptString(iCredentials.UserName))
                        ProxyKey.SetValue(StringTable.cTxt(1478105176), EncryptString(iCredentials.Password))
                        ProxyKey.SetValue(StringTable.cTxt(1478105197), EncryptString(iCredentials.Domain))
                        ProxyKey.Close()
                    End If

                    AppKey.Close()
                End If

                RootKey.Close()
            End If

        Catch ex As Exception
            Trace.WriteLine(String.Format(StringTable.cTxt(1478105190), ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Reads the stored proxy credential, or Nothing if there is none.
    ''' </summary>
    Friend Shared Function LoadCredentials() As NetworkCredential

        Dim Credential As NetworkCredential = Nothing

        Try
            Dim StoredDomain As String
            Dim StoredPassword As String
            ' Registry.GetValue gives Nothing both when the key is missing and, with the Nothing
            ' default passed here, when the value is missing, so no stored user means a Nothing
            ' result. The full key path given here has to name the key that SaveCredentials
            ' reaches from CurrentUser for the two to round trip.
            Dim StoredUser As String = CStr(Registry.GetValue(StringTable.cTxt(1478128595), StringTable.cTxt(1478105159), Nothing))

            If Not String.IsNullOrEmpty(StoredUser) Then
                StoredPassword = CStr(Registry.GetValue(StringTable.cTxt(1478128595), StringTable.cTxt(1478105176), Nothing))
                StoredDomain = CStr(Registry.GetValue(StringTable.cTxt(1478128595), StringTable.cTxt(1478105197), Nothing))

                ' Only the user name decides whether a credential comes back. A password or domain
                ' that is missing or fails to decrypt comes back as Nothing from DecryptString,
                ' and the credential is still built with it.
                Credential = New NetworkCredential(DecryptString(StoredUser), DecryptString(StoredPassword), DecryptString(StoredDomain))
            End If

        Catch ex As Exception
            Trace.WriteLine(String.Format(StringTable.cTxt(1478105531), ex.Message))
        End Try

        Return Credential

    End Function

    ''' <summary>
    ''' Removes the stored proxy credential.
    ''' </summary>
    Friend Shared Sub ClearCredentials()

        Try
            Dim ProxyKey As RegistryKey
            Dim RootKey As RegistryKey = Registry.CurrentUser

            If Not (RootKey Is Nothing) Then
                Dim AppKey As RegistryKey = RootKey.CreateSubKey(StringTable.cTxt(1478111130), RegistryKeyPermissionCheck.ReadWriteSubTree)

                If Not (AppKey Is Nothing) Then
                    ProxyKey = AppKey.CreateSubKey(StringTable.cTxt(1478129324), RegistryKeyPermissionCheck.ReadWriteSubTree)

                    If Not (ProxyKey Is Nothing) Then
                        ' Passing False makes each delete do nothing when the value is absent, so
                        ' clearing twice or before any save does not throw. CreateSubKey above
                        ' still creates the keys, empty, in that case.
                        ProxyKey.DeleteValue(StringTable.cTxt(1478105159), False)
                        ProxyKey.DeleteValue(StringTable.cTxt(1478105176), False)
                        ProxyKey.DeleteValue(StringTable.cTxt(1478105197), False)
                        ProxyKey.Close()
                    End If

                    AppKey.Close()
                End If

                RootKey.Close()
            End If

        Catch ex As Exception
            Trace.WriteLine(String.Format(StringTable.cTxt(1478105356), ex.Message))
        End Try

    End Sub

    Friend Shared Function EncryptString(ByVal iText As String) As String

        Try
            Dim Encrypted() As Byte
            ' UTF-16 bytes, the same encoding DecryptString uses to turn the plain bytes back into
            ' text.
            Dim Plain() As Byte = Encoding.Unicode.GetBytes(iText)

            Encrypted = ProtectedData.Protect(Plain, CredentialStore.GetEntropy(), DataProtectionScope.CurrentUser)

            Return Convert.ToBase64String(Encrypted)

        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            ' Rethrown after tracing, so the caller gets the failure rather than an empty value.
            Throw
        End Try

    End Function

    Friend Shared Function DecryptString(ByVal iText As String) As String

        Dim Encrypted() As Byte
        Dim Plain() As Byte
        Dim Result As String

        Try
            ' Any failure here is traced and gives Nothing: text that is not Base64, a Nothing
            ' input, or data protected for another user or with other entropy.
            Encrypted = Convert.FromBase64String(iText)
            Plain = ProtectedData.Unprotect(Encrypted, CredentialStore.GetEntropy(), DataProtectionScope.CurrentUser)
            Result = Encoding.Unicode.GetString(Plain)

        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Result = Nothing
        End Try

        Return Result

    End Function

    Private Function LoadCredential() As NetworkCredential Implements ICredentialStore.LoadCredential
        Return LoadCredentials()
    End Function

    Private Sub SaveCredential(ByVal credential As NetworkCredential) Implements ICredentialStore.SaveCredential
        SaveCredentials(credential)
    End Sub

#End Region

End Class
