''' <summary>
''' ProxyAuthenticator and LicenceManager. The hidden strings are placeholders here, so a licence
''' file never names the nodes the manager looks for, and no registration is ever stored.
''' </summary>
Public Class LicenceManagerTests
    Implements IDisposable

    ''' <summary>
    ''' A product name of its own for each manager, so no state is shared; all below one folder.
    ''' </summary>
    Private Shared Function NewName() As String
        Return Path.Combine("SYRINORPart.Tests", Guid.NewGuid().ToString("N"))
    End Function

    Private Shared Function NewManager() As LicenceManager
        Return New LicenceManager(New Version(1, 2, 3, 4), NewName())
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SYRINORPart.Tests")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub TryLoadAndActivate_MissingLicenceFile_ReportsItsErrorAndSkipsActivation()
        Dim reported As New List(Of Object)
        Dim authenticator As New ProxyAuthenticator(NewManager())
        authenticator.LicenceFileSource = Function() Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        authenticator.ResultSink = Sub(isLicensed, productName, loadStatus, activation, timestamp) reported.AddRange({isLicensed, loadStatus, activation.HasValue})
        Assert.False(authenticator.TryLoadAndActivate())
        Assert.Equal(New Object() {False, LicenceStatus.ErrorCouldNotReadLicence, False}, reported.ToArray())
    End Sub

    <Fact>
    Public Sub TryAuthenticate_NothingRegistered_ProbesOnceWithoutAskingForCredentials()
        Dim asked As Integer = 0
        Dim authenticator As New ProxyAuthenticator(NewManager())
        authenticator.CredentialSource = Function()
                                             asked += 1
                                             Return Nothing
                                         End Function
        Assert.False(authenticator.TryAuthenticate())
        Assert.Equal(0, asked)
    End Sub

    <Fact>
    Public Sub TryAuthenticate_ProxyDemand_SavesNewCredentialAndProbesAgain()
        Dim service As New ScriptedService()
        service.Probes.Enqueue(RegistrationStatus.ErrorProxyAuthenticationRequired)
        service.Probes.Enqueue(RegistrationStatus.Okay)
        Dim authenticator As New ProxyAuthenticator(service)
        authenticator.CredentialSource = Function() New NetworkCredential("probe-user", "pw")
        Assert.True(authenticator.TryAuthenticate())
        Assert.Equal("probe-user", service.Used.Last().UserName)
        Assert.Equal("probe-user", StoredUser())
        CredentialStore2.ClearCredentials()
    End Sub

    <Fact>
    Public Sub TryAuthenticate_SecondProxyDemand_EndsFalseAfterOneRetry()
        Dim service As New ScriptedService()
        service.Probes.Enqueue(RegistrationStatus.ErrorProxyAuthenticationRequired)
        service.Probes.Enqueue(RegistrationStatus.ErrorProxyAuthenticationRequired)
        Dim asked As Integer = 0
        Dim authenticator As New ProxyAuthenticator(service)
        authenticator.CredentialSource = Function()
                                             asked += 1
                                             Return New NetworkCredential("u", "p")
                                         End Function
        Assert.False(authenticator.TryAuthenticate())
        Assert.Equal(1, asked)
        Assert.Equal(2, service.Calls.Count)
    End Sub

    <Fact>
    Public Sub TryLoadAndActivate_ProxyDemandOnLoad_RetriesWithSameLicenceFileThenForcesActivation()
        Dim service As New ScriptedService()
        service.Loads.Enqueue(LicenceStatus.ErrorProxyAuthenticationRequired)
        service.Loads.Enqueue(LicenceStatus.Okay)
        service.Activations.Enqueue(ActivationResult.ErrorMachineChanged)
        service.Activations.Enqueue(ActivationResult.Okay)
        Dim authenticator As New ProxyAuthenticator(service)
        authenticator.LicenceFileSource = Function() "lic.xml"
        authenticator.CredentialSource = Function() New NetworkCredential("load-user", "p")
        Assert.True(authenticator.TryLoadAndActivate())
        Assert.Equal({"Load lic.xml", "Load lic.xml", "Activate False", "Activate True"}, service.Calls.ToArray())
    End Sub

    <Fact>
    Public Sub TryLoadAndActivate_LoadedLicenceFailingActivation_ReportsLastResultWithoutLoadStatus()
        Dim service As New ScriptedService() With {.Loaded = True}
        service.Activations.Enqueue(ActivationResult.ErrorProxyAuthenticationRequired)
        service.Activations.Enqueue(ActivationResult.ErrorLocked)
        Dim reported As New List(Of Object)
        Dim authenticator As New ProxyAuthenticator(service)
        authenticator.CredentialSource = Function() New NetworkCredential("act-user", "p")
        authenticator.ResultSink = Sub(isLicensed, productName, loadStatus, activation, timestamp) reported.AddRange({productName, loadStatus.HasValue, activation})
        Assert.False(authenticator.TryLoadAndActivate())
        Assert.Equal(New Object() {"product", False, ActivationResult.ErrorLocked}, reported.ToArray())
        Assert.Equal("act-user", service.Used.Single().UserName)
    End Sub

    <Fact>
    Public Sub New_StoredReferenceCount_IsIncrementedByEachManager()
        Dim name As String = NewName()
        Dim version As New Version(2, 0, 0, 0)
        Assert.Null(New LicenceManager(version, name).ReferenceCount)
        Dim state As New LicenceState(New TraceLogger(), version, name)
        state.ReferenceCount = 2
        Dim second As New LicenceManager(version, name)
        Assert.Equal(3, state.ReferenceCount)
    End Sub

    <Fact>
    Public Sub Validate_WithoutRegistration_ReportsNotYetRegistered()
        Dim manager As LicenceManager = NewManager()
        Assert.Equal(ActivationResult.ErrorNotYetRegistered, manager.Validate(True))
        Assert.False(manager.SelectedServerOnline)
        Assert.Null(manager.ValidationRecords)
        Assert.False(manager.JustRegisteredOrReregistered)
    End Sub

    <Fact>
    Public Sub RegisterWithKey_MapsFileProblemsToTheirResults()
        Dim manager As LicenceManager = NewManager()
        Dim notXml As String = Path.GetTempFileName()
        File.WriteAllText(notXml, "not a licence")
        Dim missing As String = notXml & ".missing"
        Assert.Equal(LicenceStatus.ErrorLicenceFilenameNullOrEmpty, manager.RegisterWithKey(""))
        Assert.Equal(LicenceStatus.ErrorCouldNotReadLicence, manager.RegisterWithKey(missing))
        Assert.Equal(LicenceStatus.ErrorCouldNotReadLicence, manager.RegisterWithKey(notXml, missing))
        Assert.Equal(LicenceStatus.ErrorTampered, manager.RegisterWithKey(notXml))
        ' A well-formed file without the licence nodes.
        File.WriteAllText(notXml, "<licence><key>ABC</key></licence>")
        Assert.Equal(LicenceStatus.ErrorUnspecified, manager.RegisterWithKey(notXml, notXml))
        Assert.False(manager.JustRegisteredOrReregistered)
    End Sub

    <Fact>
    Public Sub BuildRequest_StoresTheLicenceFileBeforeFormingTheRequest()
        Dim name As String = NewName()
        Dim version As New Version(1, 0, 0, 0)
        Dim manager As New LicenceManager(version, name)
        Dim licence As String = Path.GetTempFileName()
        File.WriteAllText(licence, "<licence />")
        ' The licence data names no product, so escaping it fails.
        Assert.Throws(Of ArgumentNullException)(Function() manager.BuildRequest(licence))
        Assert.Equal("<licence />", New LicenceState(New TraceLogger(), version, name).LicenceData)
        Assert.Null(manager.CustomerCompany)
        Assert.Null(manager.SelectedServerVersion)
    End Sub

End Class
