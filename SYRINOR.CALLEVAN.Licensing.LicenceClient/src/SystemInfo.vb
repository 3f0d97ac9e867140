''' <summary>
''' The system section of the diagnostics report: one line per fact.
''' </summary>
Friend NotInheritable Class SystemInfo

	Friend Shared Function GetReport() As String
		Return String.Join(Environment.NewLine, New String() {
			"OS: " & Environment.OSVersion.ToString() & If(Environment.Is64BitOperatingSystem, " (64-bit)", " (32-bit)"),
			"CLR: " & Environment.Version.ToString() & If(Environment.Is64BitProcess, " (64-bit process)", " (32-bit process)"),
			"Machine: " & Environment.MachineName,
			"User: " & Environment.UserDomainName & "\" & Environment.UserName,
			"Culture: " & Globalization.CultureInfo.CurrentCulture.Name,
			"Remote session: " & SystemInformation.TerminalServerSession.ToString()})
	End Function

End Class
