' Manages a product licence on this machine. It loads a licence file and registers it in one of
' three ways: from the file itself, from a saved registration, or online through LicenceApiClient.
' Later it validates the stored signed response and turns it into status codes and per-product
' records. All persisted state lives in the LicenceStore: the licence XML, the response, a
' reference count and the machine identity. Each construction increments that count, and Validate
' compares it with the response's seat count to decide whether to re-register. RegisterWithKey,
' Validate and Unregister log failures and return enum results instead of throwing.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml

Imports SYRINOR.CALLEVAN.Licensing.LicenceClient._Private.Models

''' <summary>
''' Kept out of COM; callers reach it through the IProxyService members it implements or through its
''' Friend members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend NotInheritable Class LicenceManager
    Implements IProxyService

    ' Logging
    Private mobjLogger As Logger

    ' Component to interact with the LRS
    Private mobjWebRequestClient As LicenceApiClient

    ''' <summary>
    ''' Holds every piece of persisted licence state that the members below read and write, so
    ''' values survive between instances.
    ''' </summary>
    Private mobjRegistrationPersistence As LicenceStore

    ''' <summary>
    ''' Stays Nothing until Validate reaches the LrsOkay branch of its signature check, which
    ''' replaces it with a new collection on each such call.
    ''' </summary>
    Private mobjValidationRecords As ValidationRecordCollection
    ''' <summary>
    ''' The client version given to or inferred by the constructor; it is sent when registering and
    ''' compared with the licence's client version in RegisterWithKey.
    ''' </summary>
    Private mLPM_TMVERSION As System.Version
    ''' <summary>
    ''' Only ever set to True, in the single-product path of PerformLocalLicenceRegistration;
    ''' Validate then takes days remaining from each item's quantity instead of computing them from
    ''' its expiry.
    ''' </summary>
    Private mbUsingCachedLic As Boolean
    ''' <summary>
    ''' Set to True after registrations and after HTTP protocol errors; no code here sets it back to
    ''' False.
    ''' </summary>
    Private mbJustRegisteredOrReregistered As Boolean

    Friend Sub New()
        Dim assemblyName As System.Reflection.AssemblyName
        ' The assembly that called this constructor supplies both the version and the name passed
        ' to Setup.
        assemblyName = System.Reflection.Assembly.GetCallingAssembly().GetName() ' grab the calling assembly's version number as a suggestion for the client version in case one hasn't been specified.
        Call MyClass.Setup(assemblyName.Version, assemblyName.Name)
    End Sub

    Friend Sub New(ByVal version As System.Version, ByVal name As String)
        Call MyClass.Setup(version, name)
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no store or when the store holds no count, so callers must
    ''' check HasValue.
    ''' </summary>
    Friend ReadOnly Property ReferenceCount() As Nullable(Of Integer)
        Get
            Dim rc As Nullable(Of Integer)
            rc = Nothing
            If mobjRegistrationPersistence IsNot Nothing Then
                rc = mobjRegistrationPersistence.ReferenceCount
            End If
            Return rc
        End Get
    End Property

    ''' <summary>
    ''' The credentials are handed straight to the web client and apply to later registration and
    ''' unregistration requests.
    ''' </summary>
    Friend WriteOnly Property Credentials() As NetworkCredential
        Set(ByVal value As NetworkCredential)
            mobjWebRequestClient.SetCredentials(value)
        End Set
    End Property

    Private Sub UseCredential(ByVal credential As NetworkCredential) Implements IProxyService.UseCredential
        Credentials = credential
    End Sub

    ''' <summary>
    ''' Runs once per instance. The store must exist before the version is logged and before the web
    ''' client is created, because later members use all three fields without null checks.
    ''' </summary>
    Private Sub Setup(ByVal version As System.Version, ByVal name As String)
        mLPM_TMVERSION = version
        mobjLogger = New TraceLogger

        mobjRegistrationPersistence = New LicenceState(mobjLogger, version, name)
        Dim rc As Nullable(Of Integer)
        ' Each new manager bumps a persisted count by one, but only once a count exists;
        ' registration resets it to 0. For example, after three constructions since the last
        ' registration the count is 3, and a seat count of 3 then makes Validate re-register.
        rc = mobjRegistrationPersistence.ReferenceCount
        If rc IsNot Nothing Then
            mobjRegistrationPersistence.ReferenceCount = rc + 1
        End If

        Call LogClientVersion(mLPM_TMVERSION)
        mobjWebRequestClient = New LicenceApiClient(mobjLogger, StringTable.nq(1478120651))
        ' This is a process-wide ServicePointManager setting, so it also affects every other HTTP
        ' request made in the process.
        ServicePointManager.Expect100Continue = False ' some proxy servers (e.g. smoothwall) have problems with Expect100Continue
    End Sub

    ''' <summary>
    ''' True only when a response is stored and its GetDaysRemaining value is 0; Validate casts that
    ''' same value to LicenceServiceStatus.
    ''' </summary>
    Friend ReadOnly Property SelectedServerOnline() As Boolean Implements IProxyService.IsLicenceLoaded, IProxyService.IsLicensed
        Get
            Dim rQMlicence As LicenceRequest
            rQMlicence = mobjRegistrationPersistence.LicenceResponse
            If rQMlicence Is Nothing OrElse rQMlicence.GetDaysRemaining() <> 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    Friend ReadOnly Property ValidationRecords() As ValidationRecordCollection
        Get
            Return mobjValidationRecords
        End Get
    End Property

    ''' <summary>
    ''' This and the three properties that follow re-parse the stored licence XML on every read and
    ''' return Nothing while no licence data is stored; an unreadable document surfaces as an
    ''' XmlException to the caller.
    ''' </summary>
    Friend ReadOnly Property SelectedServerVersion() As System.Version
        Get
            Dim qmLicence As LicenceDetails

            SelectedServerVersion = Nothing

            If mobjRegistrationPersistence.LicenceData IsNot Nothing Then
                qmLicence = DirectCast(SerializableRecord.FromXml(mobjRegistrationPersistence.LicenceData, mobjLogger, GetType(LicenceDetails)), LicenceDetails)
                SelectedServerVersion = qmLicence.GetClientVersion()
            End If

        End Get
    End Property

    Friend ReadOnly Property SelectedServerCompany() As String
        Get
            Dim qmLicence As LicenceDetails

            SelectedServerCompany = Nothing

            If mobjRegistrationPersistence.LicenceData IsNot Nothing Then
                qmLicence = DirectCast(SerializableRecord.FromXml(mobjRegistrationPersistence.LicenceData, mobjLogger, GetType(LicenceDetails)), LicenceDetails)
                SelectedServerCompany = qmLicence.GetCustomerName()
            End If
        End Get
    End Property

    ''' <summary>
    ''' Despite its name, the value returned is the licence's product code.
    ''' </summary>
    Friend ReadOnly Property SelectedServerContactEmail() As String
        Get
            Dim qmLicence As LicenceDetails

            SelectedServerContactEmail = Nothing

            If mobjRegistrationPersistence.LicenceData IsNot Nothing Then
                qmLicence = DirectCast(SerializableRecord.FromXml(mobjRegistrationPersistence.LicenceData, mobjLogger, GetType(LicenceDetails)), LicenceDetails)
                SelectedServerContactEmail = qmLicence.GetProductCode()
            End If
        End Get
    End Property

    ''' <summary>
    ''' Despite its name, the value returned is the licence's customer e-mail; BuildRequest sends it
    ''' as the first escaped field.
    ''' </summary>
    Friend ReadOnly Property CustomerCompany() As String Implements IProxyService.GetProductName
        Get
            Dim qmLicence As LicenceDetails

            CustomerCompany = Nothing

            If mobjRegistrationPersistence.LicenceData IsNot Nothing Then
                qmLicence = DirectCast(SerializableRecord.FromXml(mobjRegistrationPersistence.LicenceData, mobjLogger, GetType(LicenceDetails)), LicenceDetails)
                CustomerCompany = qmLicence.GetCustomerEmail()
            End If

        End Get
    End Property

    Friend ReadOnly Property JustRegisteredOrReregistered() As Boolean
        Get
            Return mbJustRegisteredOrReregistered
        End Get
    End Property

    ''' <summary>
    ''' Builds but does not send a request string. As a side effect it replaces the stored licence
    ''' data with the file's contents.
    ''' </summary>
    Friend Function BuildRequest(ByVal licenceFilename As String) As String
        Dim requestFormat As String
        Dim requestText As String

        mobjRegistrationPersistence.LicenceData = File.ReadAllText(licenceFilename)
        ' CustomerCompany is read after the stored data has been replaced, so it reflects the file
        ' just read; the order of these steps matters.
        requestFormat = StringTable.nq(1478120511)

        ' Each text field is escaped with Uri.EscapeDataString, which throws ArgumentNullException
        ' if a store value is Nothing. The version, the constant 6 and the two flags are formatted
        ' as they are. The same constant 6 is sent by RegisterLicence and checked against
        ' GetMaxUsers.
        requestText = String.Format(requestFormat, _
            StringTable.nq(1478120651), _
            Uri.EscapeDataString(CustomerCompany), _
            Uri.EscapeDataString(mobjRegistrationPersistence.MachineId), _
            Uri.EscapeDataString(mobjRegistrationPersistence.MachineName), _
            Uri.EscapeDataString(mobjRegistrationPersistence.UserName), _
            Uri.EscapeDataString(mobjRegistrationPersistence.DomainName), _
            mLPM_TMVERSION.ToString(), _
            6, _
            Uri.EscapeDataString(mobjRegistrationPersistence.LicenceData), _
            mobjRegistrationPersistence.IsVirtualMachine, _
            mobjRegistrationPersistence.IsTerminalServer, _
            StringTable.nq(1478119861))

        mobjLogger.Info(StringTable.nq(1478120710), requestText.Length, requestText)
        BuildRequest = requestText

    End Function

    ''' <summary>
    ''' Checks the stored registration and may first re-register online. A network failure is
    ''' recorded in validateStatus, and each later status case only overwrites a status that is
    ''' still ErrorUnspecified, so a connection or proxy error outlives an otherwise good cached
    ''' response. A failed signature check or an unknown status code still overrides it.
    ''' </summary>
    Friend Function Validate(ByVal forceCheck As Boolean) As ActivationResult Implements IProxyService.Activate
        Dim daysSinceServerTime As Integer
        Dim validateStatus As ActivationResult = ActivationResult.ErrorUnspecified
        Dim daysRemaining As Integer
        Dim failuresExceeded As Boolean
        Dim retryExpired As Boolean
        Dim info As LicenceDetails
        Dim response As HttpWebResponse
        Dim entries As IList(Of LicenceEntry)
        Dim licence As ProductItem
        Dim referenceCount As Nullable(Of Integer)
        Dim span As TimeSpan
        Dim status As LicenceServiceStatus

        Try
            ' Without a stored response there is nothing to validate, so no network call is made.
            If mobjRegistrationPersistence.LicenceResponse Is Nothing Then
                validateStatus = ActivationResult.ErrorNotYetRegistered
                GoTo FinishedValidate
            End If

            ' An upgrade response depends on a persisted reference count; a missing count is
            ' treated as tampering.
            If mobjRegistrationPersistence.LicenceResponse.GetIsUpgrade() Then
                referenceCount = mobjRegistrationPersistence.ReferenceCount
                If Not referenceCount.HasValue Then
                    validateStatus = ActivationResult.ErrorTampered
                    GoTo FinishedValidate
                End If
            End If

            info = DirectCast(SerializableRecord.FromXml(mobjRegistrationPersistence.LicenceData, mobjLogger, GetType(LicenceDetails)), LicenceDetails)
            ' This gives the whole days from the response's expiry date to the current time. For
            ' example, an expiry date 5 days ago gives 5, and if the response is offline and
            ' GetUserCount returns 5, retryExpired becomes True.
            span = mobjRegistrationPersistence.CurrentTime - mobjRegistrationPersistence.LicenceResponse.GetExpiryDate()
            daysSinceServerTime = span.Days
            retryExpired = mobjRegistrationPersistence.LicenceResponse.GetIsOffline() AndAlso daysSinceServerTime >= mobjRegistrationPersistence.LicenceResponse.GetUserCount()
            failuresExceeded = mobjRegistrationPersistence.LicenceResponse.GetIsUpgrade() AndAlso _
                (mobjRegistrationPersistence.ReferenceCount.HasValue And mobjRegistrationPersistence.ReferenceCount.Value >= mobjRegistrationPersistence.LicenceResponse.GetSeatCount())

            Try
                ' An activated licence is never re-registered here; otherwise a forced check, an
                ' expired offline period or an exceeded reference count triggers re-registration
                ' using the stored licence data.
                If Not info.GetIsActivated() AndAlso (forceCheck OrElse retryExpired OrElse failuresExceeded) Then
                    Call MyClass.PerformLocalLicenceRegistration(mobjRegistrationPersistence.LicenceData, mLPM_TMVERSION)
                End If
            Catch ex As WebException
                mobjLogger.Info(StringTable.nq(1478120765), ex.Message, ex.InnerException)
                ' A protocol error means the server answered. Its body is logged, and the result
                ' is either a proxy-authentication error or no such licence. Any other
                ' WebException status means the server could not be reached.
                If ex.Status = WebExceptionStatus.ProtocolError Then
                    response = TryCast(ex.Response, HttpWebResponse)
                    If response IsNot Nothing Then
                        Using mobjWebResponseStreamReader As New StreamReader(response.GetResponseStream())
                            mobjLogger.Info(StringTable.nq(1478120807), mobjWebResponseStreamReader.ReadToEnd())
                        End Using
                    End If

                    If response IsNot Nothing AndAlso response.StatusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                        validateStatus = ActivationResult.ErrorProxyAuthenticationRequired
                    Else
                        validateStatus = ActivationResult.ErrorNoSuchLicence
                    End If
                    mbJustRegisteredOrReregistered = True
                Else
                    validateStatus = ActivationResult.ErrorCouldNotConnect
                End If
            Catch ex As SocketException
                mobjLogger.Info(StringTable.nq(1478120819), ex.Message)
                validateStatus = ActivationResult.ErrorCouldNotConnect
            End Try

            ' Runs even after a network failure, so the response checked may be the one cached
            ' before this call.
            If mobjRegistrationPersistence.LicenceResponse.VerifySignature() Then
                status = CType(mobjRegistrationPersistence.LicenceResponse.GetDaysRemaining(), LicenceServiceStatus)
                Select Case status
                    Case LicenceServiceStatus.LrsOkay
                        ' An unactivated licence whose response names a different machine ID
                        ' yields an empty record collection, so callers never see records that
                        ' belong to another machine.
                        If Not info.GetIsActivated() AndAlso mobjRegistrationPersistence.LicenceResponse.GetProductCode() <> mobjRegistrationPersistence.MachineId Then
                            mobjValidationRecords = New ValidationRecordCollection(New List(Of LicenceEntry)())
                            If validateStatus = ActivationResult.ErrorUnspecified Then
                                validateStatus = ActivationResult.ErrorMachineChanged
                            End If
                        Else
                            entries = New List(Of LicenceEntry)()
                            For Each licence In mobjRegistrationPersistence.LicenceResponse.GetItems()
                                ' In the computed case, TimeSpan.Days truncates toward zero and
                                ' one is added. An expiry 3 days and 2 hours ahead gives 4; an
                                ' expiry 5 hours past gives 0 + 1 = 1; only expiries a full day or
                                ' more in the past give 0 or less.
                                If mbUsingCachedLic Then
                                    daysRemaining = licence.GetQuantity()
                                Else
                                    span = licence.GetExpiry() - mobjRegistrationPersistence.CurrentTime.ToUniversalTime()
                                    daysRemaining = span.Days + 1
                                End If
                                ' The item's seats value is cast to LicenceType with no range
                                ' check.
                                entries.Add(New ValidationRecord(licence.GetProductName(), daysRemaining, CType(licence.GetSeats(), LicenceType), licence.GetExpiry(), licence.GetEdition(), licence.GetIsTrial()))
                            Next
                            mobjValidationRecords = New ValidationRecordCollection(entries)
                            If validateStatus = ActivationResult.ErrorUnspecified Then
                                validateStatus = ActivationResult.Okay
                            End If
                        End If
                    Case LicenceServiceStatus.LrsErrorLicenceTampered
                        If validateStatus = ActivationResult.ErrorUnspecified Then
                            validateStatus = ActivationResult.ErrorTampered
                        End If
                    Case LicenceServiceStatus.LrsLocked
                        If validateStatus = ActivationResult.ErrorUnspecified Then
                            validateStatus = ActivationResult.ErrorLocked
                        End If
                    Case LicenceServiceStatus.LrsNoClientsRemaining
                        If validateStatus = ActivationResult.ErrorUnspecified Then
                            validateStatus = ActivationResult.ErrorNoClientsRemaining
                        End If
                    Case LicenceServiceStatus.LrsWrongVersion
                        If validateStatus = ActivationResult.ErrorUnspecified Then
                            validateStatus = ActivationResult.ErrorWrongVersion
                        End If
                    Case LicenceServiceStatus.LrsWrongProduct
                        If validateStatus = ActivationResult.ErrorUnspecified Then
                            validateStatus = ActivationResult.ErrorWrongProduct
                        End If
                    Case LicenceServiceStatus.LrsErrorNotTSLicence
                        If validateStatus = ActivationResult.ErrorUnspecified Then
                            validateStatus = ActivationResult.ErrorNotTSLicence
                        End If
                    Case LicenceServiceStatus.LrsErrorNotVirtualLicence
                        If validateStatus = ActivationResult.ErrorUnspecified Then
                            validateStatus = ActivationResult.ErrorNotVirtualLicence
                        End If
                    ' An unrecognised status discards any earlier network result.
                    Case Else
                        validateStatus = ActivationResult.ErrorUnspecified
                End Select
            Else
                validateStatus = ActivationResult.ErrorTampered
            End If

        Catch ex As XmlException
            mobjLogger.Info(StringTable.nq(1478121147), ex.Message)
            validateStatus = ActivationResult.ErrorTampered
        Catch ex As ProxyAuthException
            mobjLogger.Info(StringTable.nq(1478121185), ex.Message)
            validateStatus = ActivationResult.ErrorNoWmi
        Catch ex As Exception
            mobjLogger.Info(StringTable.nq(1478120981), ex.Message)
            mobjLogger.Info(ex.StackTrace)
            validateStatus = ActivationResult.ErrorUnspecified
        End Try

' Every path, including the early GoTo jumps, logs the final status here before returning it.
FinishedValidate:
        mobjLogger.Warning(StringTable.nq(1478121031), validateStatus)
        Validate = validateStatus

    End Function

    ''' <summary>
    ''' The single-argument form has no saved registration, so a single-product licence is
    ''' registered online.
    ''' </summary>
    Friend Function RegisterWithKey(ByVal licenceFilename As String) As LicenceStatus Implements IProxyService.LoadLicence
        Return MyClass.RegisterWithKey(licenceFilename, Nothing)
    End Function

    Friend Function RegisterWithKey(ByVal licenceFilename As String, ByVal registrationFilename As String) As LicenceStatus
        Dim rawRegistrationFile As String, rawLicenceFile As String, loadStatus As LicenceStatus
        Dim info As LicenceDetails
        Dim response As HttpWebResponse
        Dim status As LicenceServiceStatus

        loadStatus = LicenceStatus.ErrorUnspecified
        rawRegistrationFile = Nothing
        ' On the Win32Windows platform, minor versions 0 and 10 are rejected before any file is
        ' read.
        If System.Environment.OSVersion.Platform = PlatformID.Win32Windows Then
            If System.Environment.OSVersion.Version.Minor = 0 OrElse System.Environment.OSVersion.Version.Minor = 10 Then
                loadStatus = LicenceStatus.ErrorUnsupportedOS
                GoTo FinishedRegister
            End If
        End If

        If String.IsNullOrEmpty(licenceFilename) Then
            loadStatus = LicenceStatus.ErrorLicenceFilenameNullOrEmpty
            GoTo FinishedRegister
        End If

        Try
            If Not String.IsNullOrEmpty(registrationFilename) Then
                ' With a saved registration the stored response comes from this file, with no
                ' network request, provided its expiry date is no more than 10 days old.
                rawRegistrationFile = File.ReadAllText(registrationFilename)
            End If
            rawLicenceFile = File.ReadAllText(licenceFilename)
            Call MyClass.PerformLocalLicenceRegistration(rawLicenceFile, mLPM_TMVERSION, rawRegistrationFile)
            If mobjRegistrationPersistence.LicenceResponse.VerifySignature() Then
                status = CType(mobjRegistrationPersistence.LicenceResponse.GetDaysRemaining(), LicenceServiceStatus)
                If status = LicenceServiceStatus.LrsOkay Then
                    info = DirectCast(SerializableRecord.FromXml(mobjRegistrationPersistence.LicenceData, mobjLogger, GetType(LicenceDetails)), LicenceDetails)
                    ' Only activated licences are checked against the client version. For example,
                    ' running 2.1 against a licence for 2.0 gives ErrorWrongVersion, while running
                    ' 1.9 passes.
                    If info.GetIsActivated() AndAlso mLPM_TMVERSION > info.GetClientVersion() Then
                        loadStatus = LicenceStatus.ErrorWrongVersion
                        GoTo FinishedRegister
                    End If
                    If info.GetIsActivated() AndAlso 6 <> info.GetMaxUsers() Then
                        loadStatus = LicenceStatus.ErrorWrongProduct
                        GoTo FinishedRegister
                    End If
                    ' Resetting the count here also covers multi-product licences, whose
                    ' registration path does not touch the count.
                    mobjRegistrationPersistence.ReferenceCount = 0
                    loadStatus = LicenceStatus.Okay
                    GoTo FinishedRegister
                ElseIf status = LicenceServiceStatus.LrsNoClientsRemaining Then
                    loadStatus = LicenceStatus.ErrorNoClientsRemaining
                    GoTo FinishedRegister
                ElseIf status = LicenceServiceStatus.LrsLocked Then
                    loadStatus = LicenceStatus.ErrorLocked
                    GoTo FinishedRegister
                ElseIf status = LicenceServiceStatus.LrsErrorLicenceTampered Then
                    loadStatus = LicenceStatus.ErrorTampered
                    GoTo FinishedRegister
                ElseIf status = LicenceServiceStatus.LrsWrongVersion Then
                    loadStatus = LicenceStatus.ErrorWrongVersion
                    GoTo FinishedRegister
                ElseIf status = LicenceServiceStatus.LrsWrongProduct Then
                    loadStatus = LicenceStatus.ErrorWrongProduct
                    GoTo FinishedRegister
                ElseIf status = LicenceServiceStatus.LrsErrorNotTSLicence Then
                    loadStatus = LicenceStatus.ErrorNotTSLicence
                    GoTo FinishedRegister
                ElseIf status = LicenceServiceStatus.LrsErrorNotVirtualLicence Then
                    loadStatus = LicenceStatus.ErrorNotVirtualLicence
                    GoTo FinishedRegister
                Else
                    mobjLogger.Info(StringTable.nq(1478121085), CType(mobjRegistrationPersistence.LicenceResponse.GetDaysRemaining(), LicenceServiceStatus))
                    loadStatus = LicenceStatus.ErrorUnspecified
                    GoTo FinishedRegister
                End If
            End If
            loadStatus = LicenceStatus.ErrorTampered
        Catch ex As IOException
            mobjLogger.Info(StringTable.nq(1478121405), ex.Message)
            loadStatus = LicenceStatus.ErrorCouldNotReadLicence
        Catch ex As SocketException
            mobjLogger.Info(StringTable.nq(1478121440), ex.Message)
            loadStatus = LicenceStatus.ErrorCouldNotConnect
        Catch ex As WebException
            mobjLogger.Info(StringTable.nq(1478121253), ex.Message, ex.InnerException)
            If ex.Status = WebExceptionStatus.ProtocolError Then ' if we get a 400 Bad Request error it often means we are trying to register a licence against the wrong server
                response = TryCast(ex.Response, HttpWebResponse)
                If response IsNot Nothing Then
                    Using mobjWebResponseStreamReader As New StreamReader(response.GetResponseStream())
                        mobjLogger.Info(StringTable.nq(1478120807), mobjWebResponseStreamReader.ReadToEnd())
                    End Using
                End If

                ' Check if proxy authentication is required
                If response IsNot Nothing AndAlso response.StatusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                    loadStatus = LicenceStatus.ErrorProxyAuthenticationRequired
                Else
                    loadStatus = LicenceStatus.ErrorNoSuchLicence
                End If
                mbJustRegisteredOrReregistered = True
            Else
                loadStatus = LicenceStatus.ErrorCouldNotConnect
            End If
        Catch ex As XmlException
            mobjLogger.Info(StringTable.nq(1478121327), ex.Message)
            loadStatus = LicenceStatus.ErrorTampered
        Catch ex As ProxyAuthException
            mobjLogger.Info(StringTable.nq(1478121185), ex.Message)
            loadStatus = LicenceStatus.ErrorNoWmi
        Catch ex As Exception
            mobjLogger.Info(StringTable.nq(1478117526), ex.Message)
            mobjLogger.Info(ex.StackTrace)
            loadStatus = LicenceStatus.ErrorUnspecified
        End Try

FinishedRegister:
        mobjLogger.Warning(StringTable.nq(1478117597), loadStatus)
        RegisterWithKey = loadStatus

    End Function


    ''' <summary>
    ''' Releases the licence online, but only when it is not activated; an activated licence skips
    ''' the request and reports Okay. Unregister results without a matching case leave
    ''' ErrorUnspecified.
    ''' </summary>
    Friend Function Unregister() As RegistrationStatus Implements IProxyService.Probe
        Dim info As LicenceDetails
        Dim response As HttpWebResponse
        Dim probeStatus As RegistrationStatus = RegistrationStatus.ErrorUnspecified
        Dim unregisterClientStatus As UnregisterStatus
        unregisterClientStatus = UnregisterStatus.UsOkay

        Try
            ' Without a stored response nothing is sent, and the result is ErrorNotYetRegistered.
            If mobjRegistrationPersistence.LicenceResponse IsNot Nothing Then
                info = DirectCast(SerializableRecord.FromXml(mobjRegistrationPersistence.LicenceData, mobjLogger, GetType(LicenceDetails)), LicenceDetails)
                If Not info.GetIsActivated() Then
                    unregisterClientStatus = mobjWebRequestClient.Unregister(mobjRegistrationPersistence.LicenceResponse)
                    mbJustRegisteredOrReregistered = True
                End If

                Select Case unregisterClientStatus
                    Case UnregisterStatus.UsOkay
                        probeStatus = RegistrationStatus.Okay
                    Case UnregisterStatus.UsErrorLicenceResponseTampered
                        probeStatus = RegistrationStatus.ErrorTampered
                    Case UnregisterStatus.UsErrorNoSuchLicence
                        probeStatus = RegistrationStatus.ErrorNoSuchLicence
                    Case UnregisterStatus.UsErrorUnspecified
                        probeStatus = RegistrationStatus.ErrorUnspecified
                End Select
                mbJustRegisteredOrReregistered = True
            Else
                probeStatus = RegistrationStatus.ErrorNotYetRegistered
            End If
        Catch ex As SocketException
            mobjLogger.Info(StringTable.nq(1478117620), ex.Message)
            probeStatus = RegistrationStatus.ErrorCouldNotConnect
        Catch ex As WebException
            ' A WebException with no HTTP response, such as a DNS or timeout failure, is reported
            ' as ErrorCouldNotConnect.
            response = TryCast(ex.Response, HttpWebResponse)
            If response IsNot Nothing AndAlso response.StatusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                probeStatus = RegistrationStatus.ErrorProxyAuthenticationRequired
            Else
                probeStatus = RegistrationStatus.ErrorCouldNotConnect
            End If
            mobjLogger.Info(StringTable.nq(1478117620), ex.Message)
        Catch ex As Exception
            mobjLogger.Info(StringTable.nq(1478117620), ex.Message)
            mobjLogger.Info(ex.StackTrace)
            probeStatus = RegistrationStatus.ErrorUnspecified
        Finally
        End Try

        mobjLogger.Warning(StringTable.nq(1478117437), probeStatus)
        Unregister = probeStatus

    End Function

    Private Sub LogClientVersion(ByVal version As System.Version)
        mobjLogger.Warning(StringTable.nq(1478117462), version)
    End Sub

    ''' <summary>
    ''' Used by Validate, which re-registers from the stored licence data, so a single-product
    ''' licence always goes online on this path.
    ''' </summary>
    Private Sub PerformLocalLicenceRegistration(ByVal rawLicence As String, ByVal LPM_TMVERSION As System.Version)
        Call MyClass.PerformLocalLicenceRegistration(rawLicence, LPM_TMVERSION, Nothing)
    End Sub

    ' raw registration can be null if there is no existing registration to make use of
    Private Sub PerformLocalLicenceRegistration(ByVal rawLicence As String, ByVal LPM_TMVERSION As System.Version, ByVal rawRegistration As String)
        ' The raw licence must be XML containing the key node and a multi-product flag.
        ' SelectSingleNode returns Nothing for a missing node, which makes the following InnerText
        ' access throw. Boolean.Parse accepts only "True" or "False", ignoring case and
        ' surrounding white space. Callers turn either failure into ErrorUnspecified.
        Dim isMultiProductLicence As Boolean
        Dim response As LicenceRequest = Nothing
        Dim licenseNodeText As String
        Dim serverInfoText As String
        Dim licenceKeyText As String
        Dim XmlDom As XmlDocument
        XmlDom = New XmlDocument()
        ' With no resolver, external entities and DTDs referenced by the licence file are not
        ' fetched.
        XmlDom.XmlResolver = Nothing

        XmlDom.LoadXml(rawLicence)

        licenceKeyText = XmlDom.SelectSingleNode(String.Format(StringTable.nq(1478117492), StringTable.nq(1478117768))).InnerText
        isMultiProductLicence = Boolean.Parse(XmlDom.SelectSingleNode(String.Format(StringTable.nq(1478117492), StringTable.nq(1478117781))).InnerText)

        ' A multi-product licence carries its own signed response, which is stored directly. Only
        ' the licence node is kept as licence data, and the reference count, mbUsingCachedLic and
        ' mbJustRegisteredOrReregistered are left unchanged.
        If isMultiProductLicence Then
            licenseNodeText = XmlDom.SelectSingleNode(String.Format(StringTable.nq(1478117492), StringTable.nq(1478117799))).OuterXml
            serverInfoText = XmlDom.SelectSingleNode(String.Format(StringTable.nq(1478117492), StringTable.nq(1478117812))).OuterXml
            mobjRegistrationPersistence.LicenceResponse = DirectCast(SerializableRecord.FromXml(serverInfoText, mobjLogger, GetType(LicenceRequest)), LicenceRequest)
            mobjRegistrationPersistence.LicenceData = licenseNodeText
        Else
            If rawRegistration Is Nothing Then
                ' The version is rebuilt from its four components before sending; the constant 6
                ' matches the GetMaxUsers check in RegisterWithKey.
                response = mobjWebRequestClient.RegisterLicence(licenceKeyText, _
                    mobjRegistrationPersistence.MachineId, _
                    mobjRegistrationPersistence.MachineName, _
                    mobjRegistrationPersistence.UserName, _
                    mobjRegistrationPersistence.DomainName, _
                    New System.Version(LPM_TMVERSION.Major, LPM_TMVERSION.Minor, LPM_TMVERSION.Build, LPM_TMVERSION.Revision), _
                    6, _
                    rawLicence, _
                    mobjRegistrationPersistence.IsVirtualMachine, _
                    mobjRegistrationPersistence.IsTerminalServer)
            Else

                response = DirectCast(SerializableRecord.FromXml(rawRegistration, mobjLogger, GetType(LicenceRequest)), LicenceRequest)
                Dim registerAt As Date
                registerAt = mobjRegistrationPersistence.CurrentTime

                Dim duration As TimeSpan
                ' A saved registration is refused when its expiry date is more than 10 whole days
                ' before now in UTC. For example, 12 days gives Days = 12 and throws, while 10
                ' days and 20 hours gives Days = 10 and is accepted.
                duration = registerAt.ToUniversalTime - response.GetExpiryDate()
                If duration.Days > 10 Then
                    Throw New Exception(StringTable.nq(1478117853))
                End If
            End If

            ' The single-product path resets the count to 0 and stores the full raw licence,
            ' whether the response came from the server or from a saved registration.
            mbJustRegisteredOrReregistered = True
            mobjRegistrationPersistence.ReferenceCount = 0
            mobjRegistrationPersistence.LicenceResponse = response
            mobjRegistrationPersistence.LicenceData = rawLicence

            mbUsingCachedLic = True

        End If
    End Sub


End Class
