' Collects unrelated shared helpers: remote-session detection, proxy credential storage, string
' protection, date and version utilities, a culture check, forced garbage collection and MD5 file
' hashing. Proxy credentials are written as three registry values under the current user's key,
' each encrypted separately by StrEncryptStr. They are read back through StrDecryptStr, which uses
' the same fixed entropy bytes and the current-user protection scope, so only the same Windows
' user can decode them. The remote-session answer is cached on first use, the runtime version when
' the type initializes, and Folders uses the session answer to choose licensing paths.
#Region "Option and Import Statements"

Option Explicit On
Option Infer Off
Option Strict On

Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography

#End Region

#Region "Public Class: Toolkit"

Public Class Toolkit

#Region "Private Constants"

    ''' <summary>
    ''' This must name the same key that Save and Delete open as Software and then the product
    ''' subkey under HKEY_CURRENT_USER, or loading would read another place.
    ''' </summary>
    Private Const _strProxyDataSyrinorRegistryKey As String = "HKEY_CURRENT_USER\Software\SYRINOR"

    ''' <summary>
    ''' Value names for user name, password and domain. What is stored under them is Base64 text of
    ''' the protected bytes, not the plain value.
    ''' </summary>
    Private Const _strProxyDataUserNameValueName As String = "LPD1"

    Private Const _strProxyDataPasswordValueName As String = "LPD2"

    Private Const _strProxyDataDomainValueName As String = "LPD3"

#End Region

#Region "API Functions"

    ''' <summary>
    ''' Win32 import; within this class only FCitrixOrTerminalServices calls it.
    ''' </summary>
    <DllImport("user32.dll")>
    Private Shared Function GetSystemMetrics(ByVal smIndex As Int32) As Int32
    End Function

#End Region

    ''' <summary>
    ''' Read once when the type initializes; both runtime version functions return this same value.
    ''' </summary>
    Private Shared ReadOnly _vverRuntime As Version = Environment.Version

#Region "Private Shared Variables"

    ''' <summary>
    ''' Nothing until first asked, then the cached answer for the rest of the process.
    ''' </summary>
    Private Shared _vfCitrixOrTs As System.Nullable(Of Boolean)

#End Region

    Public Shared Function FCitrixOrTerminalServices() As Boolean

        If _vfCitrixOrTs Is Nothing Then
            ' The metric is queried only while the cache is empty, and any nonzero result counts
            ' as true.
            _vfCitrixOrTs = (GetSystemMetrics(4096) <> 0)
        End If
        Return _vfCitrixOrTs.Value

    End Function

    ''' <summary>
    ''' Encrypts each of the three credential fields separately and stores it. Any failure,
    ''' including an encryption error rethrown by StrEncryptStr, is logged and swallowed, which can
    ''' leave some values written and others not.
    ''' </summary>
    Friend Shared Sub SaveProxyNetworkCredential(ByRef ncProxy As System.Net.NetworkCredential)

        Try

            Dim oRegistryHKEY_CURRENT_USER As RegistryKey = Registry.CurrentUser

            If (oRegistryHKEY_CURRENT_USER IsNot Nothing) Then

                ' CreateSubKey opens the key if it exists and creates it otherwise, so saving also
                ' works on a first run.
                Dim oRegistryHKEY_CURRENT_USER_Software As RegistryKey = oRegistryHKEY_CURRENT_USER.CreateSubKey("Software", RegistryKeyPermissionCheck.ReadWriteSubTree)

                If (oRegistryHKEY_CURRENT_USER_Software IsNot Nothing) Then

                    Dim oRegistryHKEY_CURRENT_USER_Software_SYRINOR As RegistryKey = oRegistryHKEY_CURRENT_USER_Software.CreateSubKey("SYRINOR", RegistryKeyPermissionCheck.ReadWriteSubTree)

                    If (oRegistryHKEY_CURRENT_USER_Software_SYRINOR IsNot Nothing) Then

                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.SetValue(_strProxyDataUserNameValueName, StrEncryptStr(ncProxy.UserName))
                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.SetValue(_strProxyDataPasswordValueName, StrEncryptStr(ncProxy.Password))
                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.SetValue(_strProxyDataDomainValueName, StrEncryptStr(ncProxy.Domain))

                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.Close()

                    End If

                    oRegistryHKEY_CURRENT_USER_Software.Close()

                End If

                oRegistryHKEY_CURRENT_USER.Close()

            End If


        Catch ex_Registry As Exception
            Trace.WriteLine(String.Format("Exception thrown storing proxy authentication data - message = '{0}'", ex_Registry.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing when no user-name value is stored or reading fails. Password and domain are
    ''' decrypted even when absent, because StrDecryptStr turns a missing or undecodable value into
    ''' Nothing.
    ''' </summary>
    Friend Shared Function LoadProxyNetworkCredential() As System.Net.NetworkCredential

        Dim ncProxy As System.Net.NetworkCredential = Nothing

        Try

            Dim strUserName As String = CStr(Registry.GetValue(_strProxyDataSyrinorRegistryKey, _strProxyDataUserNameValueName, Nothing))

            If (Not String.IsNullOrEmpty(strUserName)) Then

                Dim strPassword As String = CStr(Registry.GetValue(_strProxyDataSyrinorRegistryKey, _strProxyDataPasswordValueName, Nothing))
                Dim strDomain As String = CStr(Registry.GetValue(_strProxyDataSyrinorRegistryKey, _strProxyDataDomainValueName, Nothing))

                ncProxy = New System.Net.NetworkCredential(StrDecryptStr(strUserName), StrDecryptStr(strPassword), StrDecryptStr(strDomain))

            End If


        Catch ex_Registry As Exception
            Trace.WriteLine(String.Format("Exception thrown getting proxy authentication data - message = '{0}'", ex_Registry.Message))
        End Try

        Return ncProxy

    End Function

    Friend Shared Sub DeleteProxyNetworkCredential()

        Try

            Dim oRegistryHKEY_CURRENT_USER As RegistryKey = Registry.CurrentUser

            If (oRegistryHKEY_CURRENT_USER IsNot Nothing) Then

                Dim oRegistryHKEY_CURRENT_USER_Software As RegistryKey = oRegistryHKEY_CURRENT_USER.CreateSubKey("Software", RegistryKeyPermissionCheck.ReadWriteSubTree)

                If (oRegistryHKEY_CURRENT_USER_Software IsNot Nothing) Then

                    Dim oRegistryHKEY_CURRENT_USER_Software_SYRINOR As RegistryKey = oRegistryHKEY_CURRENT_USER_Software.CreateSubKey("SYRINOR", RegistryKeyPermissionCheck.ReadWriteSubTree)

                    If (oRegistryHKEY_CURRENT_USER_Software_SYRINOR IsNot Nothing) Then

                        ' Passing False makes a missing value no error, so deleting twice is
                        ' harmless; the key itself is left in place.
                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.DeleteValue(_strProxyDataUserNameValueName, False)
                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.DeleteValue(_strProxyDataPasswordValueName, False)
                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.DeleteValue(_strProxyDataDomainValueName, False)

                        oRegistryHKEY_CURRENT_USER_Software_SYRINOR.Close()

                    End If

                    oRegistryHKEY_CURRENT_USER_Software.Close()

                End If

                oRegistryHKEY_CURRENT_USER.Close()

            End If


        Catch ex_Registry As Exception
            Trace.WriteLine(String.Format("Exception thrown deleting proxy authentication data - message = '{0}'", ex_Registry.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Protect and Unprotect must receive the same bytes. Changing them makes every stored value
    ''' undecodable, and StrDecryptStr would then return Nothing.
    ''' </summary>
    Friend Shared Function _RgbAdditionalEntropy() As Byte()

        Dim rgbEntropy As Byte() = System.Text.Encoding.ASCII.GetBytes("o6n5w4a3r2d1s0")
        Return rgbEntropy

    End Function

    ''' <summary>
    ''' Encodes the text as UTF-16, protects it with the current-user scope and returns Base64, so
    ''' the result fits a registry string. A Nothing input fails in GetBytes, and any error is
    ''' logged and rethrown.
    ''' </summary>
    Friend Shared Function StrEncryptStr(ByVal strOri As String) As String

        Try

            Dim rgbOri() As Byte = System.Text.Encoding.Unicode.GetBytes(strOri)
            Dim rgbEncrypted() As Byte = ProtectedData.Protect(rgbOri, _RgbAdditionalEntropy(), DataProtectionScope.CurrentUser)
            Return Convert.ToBase64String(rgbEncrypted)

        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Reverses StrEncryptStr step by step. Bad Base64, another user or changed entropy all yield
    ''' Nothing instead of an exception.
    ''' </summary>
    Friend Shared Function StrDecryptStr(ByVal strEncrypted As String) As String

        Try

            Dim rgbEncrypted() As Byte = System.Convert.FromBase64String(strEncrypted)
            Dim rgbOri() As Byte = ProtectedData.Unprotect(rgbEncrypted, _RgbAdditionalEntropy(), DataProtectionScope.CurrentUser)
            Dim strOri As String = System.Text.Encoding.Unicode.GetString(rgbOri)
            Return strOri

        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Arguments are month then year, reordered for the Date constructor; an invalid month or year
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function GetFirstDayOfMonth(ByVal intMonth As Integer, ByVal intYear As Integer) As Date

        Return New Date(intYear, intMonth, 1)

    End Function

    Public Shared Function GetLastDayOfMonth(ByVal intMonth As Integer, ByVal intYear As Integer) As Date

        ' DaysInMonth supplies the day, so month 2 gives day 28, or 29 in a leap year; the time
        ' part is midnight.
        Return New Date(intYear, intMonth, Date.DaysInMonth(intYear, intMonth))

    End Function

    Public Shared Function CommonLanguageRuntimeVersion() As Version

        Return _vverRuntime

    End Function

    Public Shared Function CommonLanguageRuntimeVersionShort() As String

        Return "v"c & _vverRuntime.Major & "."c & _vverRuntime.Minor & "."c & _vverRuntime.Build

    End Function

    '* c.f. - A.Toolkit.VersionFromString
    Public Shared Function VersionFromString(ByVal strVersion As String, Optional ByVal fApplyDefault As Boolean = True) As Version

        Dim verReturn As Version = Nothing

        Dim fValid As Boolean = False

        Dim vastrValues As String()

        If (Not String.IsNullOrEmpty(strVersion) AndAlso strVersion.Contains(".")) Then

            vastrValues = strVersion.Split("."c)

            If (vastrValues IsNot Nothing AndAlso vastrValues.Length = 4) Then

                Dim vastrValues_Int(3) As Integer

                Try

                    For j_VintIndex As Integer = 0 To 3

                        vastrValues_Int(j_VintIndex) = Integer.Parse(vastrValues(j_VintIndex))

                    Next

                    ' A negative part makes the Version constructor throw, and the Catch turns
                    ' that into the default as well.
                    verReturn = New Version(vastrValues_Int(0), vastrValues_Int(1), vastrValues_Int(2), vastrValues_Int(3))
                    fValid = True

                Catch ex_Integer As Exception
                    fValid = False
                End Try
            End If
        End If

        If Not fValid Then
            If (fApplyDefault) Then
                verReturn = New Version(0, 0, 0, 0)
            End If
        End If

        Return verReturn

    End Function

    ''' <summary>
    ''' Returns True when the current culture name is not in the list, and fEnglish then reports
    ''' whether that name starts with en. So en-IE gives True and True, fr-FR gives True and False,
    ''' and en-GB gives False and True. On an exception it returns False and leaves fEnglish
    ''' unchanged.
    ''' </summary>
    Friend Shared Function FUnexpectedCulture(ByRef fEnglish As Boolean) As Boolean

        Dim fReturnValue As Boolean = False

        Dim lstCultureNames As New List(Of String)
        lstCultureNames.Add("en")
        lstCultureNames.Add("en-AU")
        lstCultureNames.Add("en-CA")
        lstCultureNames.Add("en-NZ")
        lstCultureNames.Add("en-GB")
        lstCultureNames.Add("en-US")
        Dim lstCultureNamesReadOnly As IList(Of String) = lstCultureNames

        Try

            Dim strCultureName As String = System.Threading.Thread.CurrentThread.CurrentCulture.ToString()

            If lstCultureNamesReadOnly.Contains(strCultureName) Then

                fEnglish = True

            Else
                fReturnValue = True

                fEnglish = strCultureName.StartsWith("en")

            End If

        Catch ex_Culture As Exception
            fReturnValue = False
        End Try

        Return fReturnValue

    End Function

    Public Shared Sub ForceGarbageCollection()
        ' Two collect-and-wait rounds, so objects released by finalizers in the first round are
        ' reclaimed in the second.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    Friend Shared Function GetProjectTypeIdentifier(ByVal strDeveloperCode As String, ByVal strGenre As String, ByVal strCategory As String) As String

        ' Joins the parts with hyphens, so A, B and C give A-B-C. The parts are not checked, so a
        ' hyphen inside one part cannot be told apart from a separator.
        Return strDeveloperCode & "-" & strGenre & "-" & strCategory

    End Function

    ''' <summary>
    ''' Returns the hash as 32 lowercase hex characters, or Nothing when the file does not exist;
    ''' read errors propagate to the caller.
    ''' </summary>
    Public Shared Function Md5Hash(ByVal strFilename As String) As String
        Dim vstrHashString As String = Nothing
        If (IO.File.Exists(strFilename)) Then
            Using md5Verify As MD5 = MD5.Create()
                Using fsVerify As Stream = System.IO.File.OpenRead(strFilename)
                    Dim vbytHash As Byte() = md5Verify.ComputeHash(fsVerify)
                    vstrHashString = BitConverter.ToString(vbytHash).Replace("-", "").ToLower()
                End Using
            End Using
        End If
        Return vstrHashString
    End Function

    Public Shared Function Md5HashValid(ByVal strFilename As String, ByVal strMd5Hash As String) As Boolean
        Dim fValid As Boolean = False
        If (IO.File.Exists(strFilename) AndAlso Not String.IsNullOrEmpty(strMd5Hash)) Then
            ' The comparison is exact and case-sensitive, so an expected hash in uppercase hex
            ' never matches.
            fValid = (Md5Hash(strFilename) = strMd5Hash)
        End If
        Return fValid
    End Function


End Class

#End Region
