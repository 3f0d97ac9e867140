' Runs proxy probing, licence loading and activation through an IProxyService, retrying a call
' once after fetching new credentials whenever it reports that the proxy needs authentication.
' Each entry point first applies the credential held in the credential store. New credentials come
' from CredentialSource or, when that is unset, from a dialog; they are saved and applied before
' the retry. Licence file paths and failure reports likewise go to optional delegates and fall
' back to dialogs. The delegate properties are read at the moment of each request, so they must be
' set before TryAuthenticate or TryLoadAndActivate runs.
Imports System.Net

Friend NotInheritable Class ProxyAuthenticator
    Inherits ProxyAuthenticatorBase

    ''' <summary>
    ''' Keeps credentials between calls, so one saved after a prompt is applied first on the next
    ''' call.
    ''' </summary>
    Private ReadOnly _credentialStore As ICredentialStore
    Private ReadOnly _clock As IClock
    Private ReadOnly _proxyService As IProxyService
    Private ReadOnly _dialogs As DialogBase
    ''' <summary>
    ''' The three delegate fields start as Nothing, which selects the dialog fallbacks.
    ''' </summary>
    Private _licenceFileSource As LicenceFileProvider
    Private _credentialSource As CredentialProvider
    Private _resultSink As ResultHandler

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Dialogs, clock and credential store are created here and cannot be replaced from outside;
    ''' only the proxy service is supplied.
    ''' </summary>
    Friend Sub New(ByVal proxyService As IProxyService)
        If proxyService Is Nothing Then
            Throw New ArgumentNullException(StringTable.GetString(1478119491))
        End If
        Me._proxyService = proxyService
        Me._dialogs = New LicenceDialogs()
        Me._clock = New SystemClock()
        Me._credentialStore = New CredentialStore2()
    End Sub

    ''' <summary>
    ''' Probes the proxy using the stored credentials and, when the proxy asks for authentication,
    ''' requests new credentials, stores them and probes once more.
    ''' </summary>
    Friend Function TryAuthenticate() As Boolean
        Dim isProxyConnectedOk As Boolean = False
        Dim passedProxyCredential As NetworkCredential
        Dim connectionStatus As Nullable(Of RegistrationStatus)
        connectionStatus = Nothing
        passedProxyCredential = Nothing

        ' With nothing stored, no credential is applied and the service keeps whatever it already
        ' used.
        passedProxyCredential = _credentialStore.LoadCredential()
        If passedProxyCredential IsNot Nothing Then
            _proxyService.UseCredential(passedProxyCredential)
        End If

        connectionStatus = _proxyService.Probe()
        If connectionStatus.Value = RegistrationStatus.Okay Then
            isProxyConnectedOk = True
        ElseIf connectionStatus.Value = RegistrationStatus.ErrorProxyAuthenticationRequired Then
            passedProxyCredential = RequestCredential()
            ' The credential is saved before the retry, so it stays stored even if the second
            ' probe fails.
            _credentialStore.SaveCredential(passedProxyCredential)
            _proxyService.UseCredential(passedProxyCredential)
            isProxyConnectedOk = _proxyService.Probe() = RegistrationStatus.Okay
        Else
            isProxyConnectedOk = False
        End If

        Return isProxyConnectedOk
    End Function

    Friend Property CredentialSource() As CredentialProvider
        Get
            Return _credentialSource
        End Get
        Set(ByVal value As CredentialProvider)
            _credentialSource = value
        End Set
    End Property

    Friend Property LicenceFileSource() As LicenceFileProvider
        Get
            Return _licenceFileSource
        End Get
        Set(ByVal value As LicenceFileProvider)
            _licenceFileSource = value
        End Set
    End Property

    Friend Property ResultSink() As ResultHandler
        Get
            Return _resultSink
        End Get
        Set(ByVal value As ResultHandler)
            _resultSink = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the licence if needed and activates it, asking for proxy credentials whenever the proxy
    ''' requires authentication. Failures are reported through the result sink or the dialogs.
    ''' </summary>
    Friend Function TryLoadAndActivate() As Boolean
        Dim activation As Nullable(Of ActivationResult)
        Dim outcome As Nullable(Of Boolean)
        ' outcome stays Nothing until a step settles the result, which is how the activation block
        ' knows that the licence load did not fail.
        outcome = Nothing
        activation = Nothing
        Dim passedProxyCredential As NetworkCredential
        Dim loadStatus As Nullable(Of LicenceStatus)
        loadStatus = Nothing
        passedProxyCredential = Nothing

        passedProxyCredential = _credentialStore.LoadCredential()
        If passedProxyCredential IsNot Nothing Then
            _proxyService.UseCredential(passedProxyCredential)
        End If

        Dim licenceFile As String
        ' An already loaded licence skips this block, so loadStatus remains Nothing for any later
        ' report.
        If Not _proxyService.IsLicenceLoaded() Then
            licenceFile = RequestLicenceFile()
            ' The same licence file is reused for the retry, so it is requested only once.
            loadStatus = _proxyService.LoadLicence(licenceFile)
            If loadStatus.Value = LicenceStatus.ErrorProxyAuthenticationRequired Then
                passedProxyCredential = RequestCredential()
                _credentialStore.SaveCredential(passedProxyCredential)
                _proxyService.UseCredential(passedProxyCredential)
                loadStatus = _proxyService.LoadLicence(licenceFile)
            End If
            ' A failed load is reported without an activation value, and setting outcome skips
            ' activation entirely.
            If loadStatus.Value <> LicenceStatus.Okay Then
                ReportResult(_proxyService.IsLicensed(), _proxyService.GetProductName(), loadStatus, Nothing, _clock.GetCurrentTime())
                outcome = False
            End If
        End If

        If Not outcome.HasValue Then
            ' The first attempt passes False, and a second attempt with True runs whenever this
            ' one is not Okay.
            activation = _proxyService.Activate(False)
            Select Case activation.Value
                ' Okay keeps activation set, so the second Activate call is skipped.
                Case ActivationResult.Okay
                Case ActivationResult.ErrorProxyAuthenticationRequired
                    passedProxyCredential = RequestCredential()
                    _credentialStore.SaveCredential(passedProxyCredential)
                    _proxyService.UseCredential(passedProxyCredential)
                    activation = Nothing
                ' Clearing activation here also retries other failures with True, but without
                ' fetching new credentials. For example, a non-auth error from Activate(False)
                ' leads to Activate(True), and that result decides.
                Case Else
                    activation = Nothing
            End Select
            If Not activation.HasValue Then
                activation = _proxyService.Activate(True)
            End If
            ' Only the result of the last Activate call is judged and reported.
            If activation.Value = ActivationResult.Okay Then
                outcome = True
            Else
                ReportResult(_proxyService.IsLicensed(), _proxyService.GetProductName(), loadStatus, activation, _clock.GetCurrentTime())
                outcome = False
            End If
        End If

        If outcome.HasValue Then
            Return outcome.Value
        End If
        Return False
    End Function

    ''' <summary>
    ''' A set ResultSink replaces the details dialog and receives the same five values.
    ''' </summary>
    Private Sub ReportResult(ByVal isLicensed As Boolean, ByVal productName As String, ByVal loadStatus As Nullable(Of LicenceStatus), ByVal activation As Nullable(Of ActivationResult), ByVal timestamp As DateTime)
        If ResultSink Is Nothing Then
            _dialogs.ShowDetails(isLicensed, productName, loadStatus, activation, timestamp)
        Else
            ResultSink.Invoke(isLicensed, productName, loadStatus, activation, timestamp)
        End If
    End Sub

    ''' <summary>
    ''' Without a LicenceFileSource, the file picked in the licence-file dialog is what LoadLicence
    ''' receives.
    ''' </summary>
    Private Function RequestLicenceFile() As String
        Dim licenceFile As String = Nothing
        If LicenceFileSource Is Nothing Then
            licenceFile = _dialogs.PickLicenceFile()
        Else
            ' The delegate's return value goes straight to LoadLicence, including on the retry.
            licenceFile = LicenceFileSource.Invoke()
        End If
        Return licenceFile
    End Function

    ''' <summary>
    ''' Callers save and apply the returned value unchanged, whichever source supplied it.
    ''' </summary>
    Private Function RequestCredential() As NetworkCredential
        Dim credential As NetworkCredential = Nothing
        If CredentialSource Is Nothing Then
            credential = _dialogs.AskProxyCredentials()
        Else
            credential = CredentialSource.Invoke()
        End If
        Return credential
    End Function

    Friend Delegate Function LicenceFileProvider() As String
    Friend Delegate Function CredentialProvider() As NetworkCredential
    ''' <summary>
    ''' Matches the arguments that ReportResult passes to the dialog, so a handler sees exactly what
    ''' the dialog would show.
    ''' </summary>
    Friend Delegate Sub ResultHandler(ByVal isLicensed As Boolean, ByVal productName As String, ByVal loadStatus As Nullable(Of LicenceStatus), ByVal activation As Nullable(Of ActivationResult), ByVal timestamp As DateTime)

End Class
