Partial Friend Module Program
	''' <summary>
	''' The main entry point for the application.
	''' </summary>
	<STAThread()> _
	Public Sub Main(ByVal args As String())
		Dim form As New LicenceForm
		Dim accepted As Boolean = False

		Trace.WriteLine(StringTable.GetString(-1795889406))
		Trace.WriteLine(System.Reflection.Assembly.GetExecutingAssembly.FullName)

		' The registration is read once, before the dialog. CreateDiagnosticsReport later passes
		' it to CollectMissingEntries.
		CurrentRegistration = Registration.GetCurrent()

		form.ShowDialog()

		' Diagnostics run only when the dialog reports acceptance. Otherwise Main returns and no
		' report is built.
		accepted = form.Accepted
		If (accepted) Then
			DiagnosticsRunner.Run()
		End If

	End Sub


	''' <summary>
	''' Builds the report in a fixed section order and reports progress 0, 11, 22, 33, 44, 56, 67,
	''' 78, 89, 100 (about 100/9 per step). Each ByRef result is set only by the callee it is passed
	''' to. If a section throws, its message goes into the report and the remaining sections still
	''' run.
	''' </summary>
	Friend Function CreateDiagnosticsReport(ByVal reporter As IProgressReporter, ByRef licenceResult As Boolean, ByRef registryResult As Boolean, ByRef binaryResult As Boolean, ByRef hardwareResult As Boolean) As String
		Dim canWrite As Boolean
		Dim report As String = String.Empty
		Dim installFolder As String
		installFolder = Folders.GetInstallDirectory(Folders.DirectoryType.Install)

		' Write access is probed once and shared by both registry calls in the registry section.
		canWrite = RegistryChecker.CheckUserRegistryAccess(True)

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(0)
		End If
		report += StringTable.GetString(-1795889374) + Now.ToString + StringTable.GetString(-1795889343)

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(11)
		End If
		report += StringTable.GetString(-1795889335)
		Try
			report += StringTable.GetString(-1795889309) + PathHelper.GetApplicationFolder()
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795889291) + ex.Message + StringTable.GetString(-1795885822))
			report += StringTable.GetString(-1795889230) + ex.Message + StringTable.GetString(-1795885822)
		End Try

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(22)
		End If
		report += StringTable.GetString(-1795889175)
		Try
			report += StringTable.GetString(-1795889660) + SystemInfo.GetReport()
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795889651) + ex.Message + StringTable.GetString(-1795885822))
			report += StringTable.GetString(-1795889578) + ex.Message + StringTable.GetString(-1795885822)
		End Try

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(33)
		End If
		report += StringTable.GetString(-1795889511)
		' The data path and version lines are not wrapped in Try. An exception here leaves the
		' function, and no report is returned.
		report += StringTable.GetString(-1795889483) + PathHelper.GetDataPath(StringTable.GetString(-1795887360))

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(44)
		End If
		report += StringTable.GetString(-1795889453)
		report += StringTable.GetString(-1795889437) + ProductInfo.GetVersion().ToString

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(56)
		End If
		report += StringTable.GetString(-1795889419)
		Try
			report += StringTable.GetString(-1795889660) + HardwareInfo.GetReport(hardwareResult)
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795889907) + ex.Message + StringTable.GetString(-1795885822))
			report += StringTable.GetString(-1795889847) + ex.Message + StringTable.GetString(-1795885822)
		End Try

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(67)
		End If
		report += StringTable.GetString(-1795889781)
		Try
			report += StringTable.GetString(-1795889660) + LicenceChecker.GetInstance().GetReport(licenceResult)
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795889760) + ex.Message + StringTable.GetString(-1795885822))
			report += StringTable.GetString(-1795889692) + ex.Message + StringTable.GetString(-1795885822)
		End Try


		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(78)
		End If
		report += StringTable.GetString(-1795890130)
		Try
			report += StringTable.GetString(-1795889660) + RegistryChecker.CollectMissingEntries(canWrite, CurrentRegistration.Is64Bit, registryResult)
			report += StringTable.GetString(-1795890115) + Folders.GetInstallDirectory(Folders.DirectoryType.Install)
			report += StringTable.GetString(-1795890095) + RegistryChecker.GetEditionName(canWrite)
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795890077) + ex.Message + StringTable.GetString(-1795885822))
			report += StringTable.GetString(-1795890006) + ex.Message + StringTable.GetString(-1795885822)
		End Try


		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(89)
		End If
		report += StringTable.GetString(-1795889933)
		Try
			report += StringTable.GetString(-1795889660) + RegistryChecker.FindSuspiciousKeys(binaryResult)
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795890424) + ex.Message + StringTable.GetString(-1795885822))
			report += StringTable.GetString(-1795890356) + ex.Message + StringTable.GetString(-1795885822)
		End Try

		If (reporter IsNot Nothing) Then
			reporter.ReportProgress(100)
		End If
		report += StringTable.GetString(-1795890282)

		report += StringTable.GetString(-1795890271) + installFolder + StringTable.GetString(-1795890249)
		' Only the presence of this file in the install folder is reported, not its contents.
		If (IO.File.Exists(IO.Path.Combine(installFolder, StringTable.GetString(-1795890229)))) Then
			report += StringTable.GetString(-1795890219)
		Else
			report += StringTable.GetString(-1795890207)
		End If

		Return report
	End Function

End Module
