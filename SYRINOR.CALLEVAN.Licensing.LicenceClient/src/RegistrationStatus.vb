<System.Runtime.InteropServices.ComVisible(False)>
Friend Enum RegistrationStatus As Integer
	''' <summary>
	''' Errors start at 4608 (0x1200), apart from licence codes at 4096.
	''' </summary>
	Okay = 0
	ErrorUnspecified = 4608
	ErrorCouldNotConnect = 4609
	ErrorNoSuchLicence = 4610
	ErrorNotYetRegistered = 4611
	ErrorTampered = 4612
	ErrorProxyAuthenticationRequired = 4613
End Enum
