<System.Runtime.InteropServices.ComVisible(False)>
Friend Enum LicenceStatus As Integer
	''' <summary>
	''' Okay is zero. Licence errors use the 4096 (0x1000) block, apart from registration (4608) and
	''' unregister (5376) codes.
	''' </summary>
	Okay = 0
	ErrorUnspecified = 4096
	ErrorCouldNotConnect = 4097
	ErrorCouldNotReadLicence = 4098
	ErrorLicenceFilenameNullOrEmpty = 4099
	ErrorLocked = 4100
	ErrorNoClientsRemaining = 4101
	ErrorNotTSLicence = 4102
	ErrorWrongVersion = 4103
	ErrorTampered = 4104
	ErrorNoSuchLicence = 4105
	ErrorWrongProduct = 4106
	ErrorUnsupportedOS = 4107
	ErrorNoWmi = 4108
	ErrorNotVirtualLicence = 4109
	ErrorProxyAuthenticationRequired = 4110
End Enum
