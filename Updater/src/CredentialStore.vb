' Keeps one proxy sign-in per Windows user in the registry, each part protected with DPAPI for the
' current user and stored as Base64 text. SaveCredentials creates the key
' SoftwareFolder\MsgTitlInfo under HKEY_CURRENT_USER and writes the three encrypted values.
' LoadCredentials reads them back through the full path CredentialsRegistryPath and decrypts them,
' and ClearCredentials deletes them. Encrypt and Decrypt share the entropy from GetEntropy, so a
' value reads back only for the same user with the same entropy. Failures are traced, and loading
' then returns Nothing.
Imports Microsoft.Win32
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Partial Public NotInheritable Class CredentialStore

  ' ****************************************************************************************************
  ' Store the credentials of the current user
  '
  ' ****************************************************************************************************
  Friend Shared Sub SaveCredentials(ByRef credential As NetworkCredential)
    Try
      Dim appKey As RegistryKey
      Dim rootKey As RegistryKey = Registry.CurrentUser
      If rootKey IsNot Nothing Then
        ' CreateSubKey opens the key, or creates it when it is absent, so saving also works on a
        ' first run.
        Dim softwareKey As RegistryKey = rootKey.CreateSubKey(My.Resources.SoftwareFolder, RegistryKeyPermissionCheck.ReadWriteSubTree)
        If softwareKey IsNot Nothing Then
          appKey = softwareKey.CreateSubKey(My.Resources.MsgTitlInfo, RegistryKeyPermissionCheck.ReadWriteSubTree)
          If appKey IsNot Nothing Then
            ' The values are written one by one. If Encrypt throws on a later part, the earlier
            ' parts stay written and the error is only traced.
            appKey.SetValue(My.Resources.RegUserName, Encrypt(credential.UserName))
            appKey.SetValue(My.Resources.RegPassword, Encrypt(credential.Password))
            appKey.SetValue(My.Resources.RegDomain, Encrypt(credential.Domain))
            appKey.Close()
          End If
          softwareKey.Close()
        End If
        rootKey.Close()
      End If
    Catch ex As Exception
      Trace.WriteLine(String.Format(My.Resources.MsgErrSaveCredentials, ex.Message))
    End Try
  End Sub

  ' ****************************************************************************************************
  ' Store the proxy sign-in of the current user, if one was given
  '
  ' ****************************************************************************************************
  Friend Shared Function SaveCredentials(userName As String, password As String) As Boolean
    ' Without a user name there is nothing to store. Otherwise the result tells whether the stored
    ' credential can be read back.
    If String.IsNullOrEmpty(userName) Then Return True
    SaveCredentials(New NetworkCredential(userName, password))
    Return LoadCredentials() IsNot Nothing
  End Function

  ' ****************************************************************************************************
  ' Read the stored credentials of the current user
  '
  ' ****************************************************************************************************
  Friend Shared Function LoadCredentials() As NetworkCredential
    Dim credential As NetworkCredential = Nothing

    Try
      Dim domain As String, password As String
      ' Registry.GetValue returns Nothing when the key or value is missing, and CStr keeps it as
      ' Nothing. So no stored user name means the result is Nothing.
      Dim userName As String = CStr(Registry.GetValue(My.Resources.CredentialsRegistryPath, My.Resources.RegUserName, Nothing))
      If Not String.IsNullOrEmpty(userName) Then
        password = CStr(Registry.GetValue(My.Resources.CredentialsRegistryPath, My.Resources.RegPassword, Nothing))
        domain = CStr(Registry.GetValue(My.Resources.CredentialsRegistryPath, My.Resources.RegDomain, Nothing))
        ' Decrypt gives Nothing for any part it can't decode, such as a part written by another
        ' Windows user or with other entropy. Such a part reaches the NetworkCredential as Nothing
        ' instead of aborting the load.
        credential = New NetworkCredential(Decrypt(userName), Decrypt(password), Decrypt(domain))
      End If
    Catch ex As Exception
      Trace.WriteLine(String.Format(My.Resources.MsgErrLoadCredentials, ex.Message))
    End Try

    Return credential
  End Function

  ' ****************************************************************************************************
  ' Remove the stored credentials of the current user
  '
  ' ****************************************************************************************************
  Friend Shared Sub ClearCredentials()
    Try
      Dim appKey As RegistryKey
      Dim rootKey As RegistryKey = Registry.CurrentUser
      If rootKey IsNot Nothing Then
        Dim softwareKey As RegistryKey = rootKey.CreateSubKey(My.Resources.SoftwareFolder, RegistryKeyPermissionCheck.ReadWriteSubTree)
        If softwareKey IsNot Nothing Then
          ' As in SaveCredentials, the key is created if missing, so clearing leaves an empty key
          ' behind rather than failing.
          appKey = softwareKey.CreateSubKey(My.Resources.MsgTitlInfo, RegistryKeyPermissionCheck.ReadWriteSubTree)
          If appKey IsNot Nothing Then
            ' Passing False makes DeleteValue skip values that are not there, so clearing twice
            ' does not raise.
            appKey.DeleteValue(My.Resources.RegUserName, False)
            appKey.DeleteValue(My.Resources.RegPassword, False)
            appKey.DeleteValue(My.Resources.RegDomain, False)
            appKey.Close()
          End If
          softwareKey.Close()
        End If
        rootKey.Close()
      End If
    Catch ex As Exception
      Trace.WriteLine(String.Format(My.Resources.MsgErrClearCredentials, ex.Message))
    End Try
  End Sub

  ' ****************************************************************************************************
  ' Protect a text for the current user
  '
  ' ****************************************************************************************************
  Friend Shared Function Encrypt(value As String) As String
    Try
      Dim encrypted() As Byte
      ' Encoding.Unicode gives UTF-16 bytes, two per character, and Decrypt reads them back with
      ' the same encoding. A Nothing input makes GetBytes throw, which is traced and rethrown to
      ' the caller.
      Dim data() As Byte = Encoding.Unicode.GetBytes(value)
      ' CurrentUser scope ties the ciphertext to this Windows account.
      encrypted = ProtectedData.Protect(data, GetEntropy(), DataProtectionScope.CurrentUser)
      Return Convert.ToBase64String(encrypted)
    Catch ex As Exception
      Trace.WriteLine(ex.Message)
      Throw
    End Try
  End Function

  ' ****************************************************************************************************
  ' Unprotect a text for the current user
  '
  ' ****************************************************************************************************
  Friend Shared Function Decrypt(value As String) As String
    Dim encrypted() As Byte, data() As Byte
    Dim result As String

    Try
      ' Any failure here gives Nothing instead of an exception: text that is not Base64, or data
      ' protected by another user or with other entropy.
      encrypted = Convert.FromBase64String(value)
      data = ProtectedData.Unprotect(encrypted, GetEntropy(), DataProtectionScope.CurrentUser)
      result = Encoding.Unicode.GetString(data)
    Catch ex As Exception
      Trace.WriteLine(ex.Message)
      result = Nothing
    End Try

    Return result
  End Function
End Class

Partial Public NotInheritable Class CredentialStore

  ''' <summary>
  ''' Entropy of the protected values: the toolkit's proxy store's, so both read one another's
  ''' values.
  ''' </summary>
  Friend Shared Function GetEntropy() As Byte()
    Return SYRINOR.Toolkit._RgbAdditionalEntropy()
  End Function

  ''' <summary>
  ''' Path of the credential key below HKEY_CURRENT_USER.
  ''' </summary>
  Friend Shared Function GetCredentialKeyPath() As String
    ' Joins the same two parts that SaveCredentials and ClearCredentials open one below the other,
    ' so it names the key holding the three values.
    Return My.Resources.SoftwareFolder & "\" & My.Resources.MsgTitlInfo
  End Function
End Class
