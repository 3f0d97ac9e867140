Imports System.Net

''' <summary>
''' Base of ProxyAuthenticator.
''' </summary>
Friend MustInherit Class ProxyAuthenticatorBase
End Class

''' <summary>
''' Where ProxyAuthenticator keeps the proxy credential between sessions; CredentialStore2 holds
''' it in HKEY_CURRENT_USER.
''' </summary>
Friend Interface ICredentialStore

    Function LoadCredential() As NetworkCredential

    Sub SaveCredential(ByVal credential As NetworkCredential)

End Interface

Friend Interface IClock

    Function GetCurrentTime() As DateTime

End Interface

''' <summary>
''' The local time of this machine.
''' </summary>
Friend NotInheritable Class SystemClock
    Implements IClock

    Public Function GetCurrentTime() As DateTime Implements IClock.GetCurrentTime
        Return DateTime.Now
    End Function

End Class
