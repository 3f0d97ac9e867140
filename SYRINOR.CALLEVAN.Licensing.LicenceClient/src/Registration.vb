''' <summary>
''' How the add-in is registered on this machine, for a 64-bit or a 32-bit Windows. Read once at
''' start into Program.CurrentRegistration; CreateDiagnosticsReport passes its flag on to
''' RegistryChecker.CollectMissingEntries.
''' </summary>
Friend NotInheritable Class Registration

	Private ReadOnly _is64Bit As Boolean

	Private Sub New(ByVal is64Bit As Boolean)
		_is64Bit = is64Bit
	End Sub

	Friend ReadOnly Property Is64Bit() As Boolean
		Get
			Return _is64Bit
		End Get
	End Property

	Friend Shared Function GetCurrent() As Registration
		Return New Registration(Environment.Is64BitOperatingSystem)
	End Function

End Class

Partial Friend Module Program

	''' <summary>
	''' The registration read by Main before the licence dialog.
	''' </summary>
	Friend CurrentRegistration As Registration

End Module
