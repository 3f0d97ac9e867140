Imports System.Net

''' <summary>
''' The licence service as ProxyAuthenticator drives it. LicenceManager implements it.
''' </summary>
Friend Interface IProxyService

    Sub UseCredential(ByVal credential As NetworkCredential)

    Function Probe() As RegistrationStatus

    ReadOnly Property IsLicenceLoaded() As Boolean

    Function LoadLicence(ByVal licenceFilename As String) As LicenceStatus

    ReadOnly Property IsLicensed() As Boolean

    ReadOnly Property GetProductName() As String

    Function Activate(ByVal forceCheck As Boolean) As ActivationResult

End Interface

''' <summary>
''' Result of LicenceManager.Validate. Okay is zero; errors count up from 4352 (0x1100).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Friend Enum ActivationResult As Integer
    Okay = 0
    ErrorUnspecified = 4352
    ErrorCouldNotConnect = 4353
    ErrorLocked = 4354
    ErrorNotTSLicence = 4355
    ErrorNotYetRegistered = 4356
    ErrorTampered = 4357
    ErrorNoSuchLicence = 4358
    ErrorNoWmi = 4359
    ErrorNotVirtualLicence = 4360
    ErrorMachineChanged = 4361
    ErrorNoClientsRemaining = 4362
    ErrorWrongVersion = 4363
    ErrorWrongProduct = 4364
    ErrorProxyAuthenticationRequired = 4365
End Enum

''' <summary>
''' Status code of a licence server reply (its priority). Lock and limit codes count up from 1024,
''' error codes from 5120.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Friend Enum LicenceServiceStatus As Integer
    LrsOkay = 0
    LrsLocked = 1024
    LrsNoClientsRemaining = 1025
    LrsWrongVersion = 1026
    LrsWrongProduct = 1027
    LrsErrorUnspecified = 5120
    LrsErrorInvalidVersion = 5121
    LrsErrorLicenceTampered = 5122
    LrsErrorNotTSLicence = 5123
    LrsErrorNotVirtualLicence = 5124
End Enum

<System.Runtime.InteropServices.ComVisible(False)>
Friend Enum LicenceType As Integer
    Periodic = 0
    Purchase = 1
    Demo = 2
    None = 3
End Enum
