<System.Runtime.InteropServices.ComVisible(False)>
Friend Enum UnregisterStatus As Integer
	''' <summary>
	''' Errors start at 5376 (0x1500). Success stays zero, as in the other status enums.
	''' </summary>
	UsOkay = 0
	UsErrorUnspecified = 5376
	UsErrorLicenceResponseTampered = 5377
	UsErrorNoSuchLicence = 5378
End Enum
