''' <summary>
''' The hardware section of the diagnostics report: processors and the ready drives with their
''' free space. readOk is True once every fact has been read.
''' </summary>
Friend NotInheritable Class HardwareInfo

	Friend Shared Function GetReport(ByRef readOk As Boolean) As String
		Dim report As String

		readOk = False
		report = "Processors: " & Environment.ProcessorCount
		For Each drive As IO.DriveInfo In IO.DriveInfo.GetDrives()
			If (drive.IsReady) Then
				report += Environment.NewLine & "Drive " & drive.Name & ": " & (drive.AvailableFreeSpace \ 1048576) & " of " & (drive.TotalSize \ 1048576) & " MB free"
			End If
		Next
		readOk = True

		Return report
	End Function

End Class
