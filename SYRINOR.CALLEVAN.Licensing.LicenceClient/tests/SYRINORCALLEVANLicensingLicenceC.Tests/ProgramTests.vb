''' <summary>
''' The start of the tool and its diagnostics report, with the install folder registered (as the
''' toolkit looks for it) and the HKCU key that the write probe opens, both removed afterwards.
''' </summary>
Public Class ProgramTests
	Implements IDisposable

	Private Class RecordingReporter
		Implements IProgressReporter
		Public ReadOnly Steps As New List(Of Integer)
		Public Sub ReportProgress(ByVal percent As Integer) Implements IProgressReporter.ReportProgress
			Steps.Add(percent)
		End Sub
	End Class

	Private ReadOnly _install As String = Path.Combine(Path.GetTempPath(), "licencec-install-" & Guid.NewGuid().ToString("N"))
	Private ReadOnly _licenceFile As String = PathHelper.GetDataPath("S-1795887360")

	Public Sub New()
		Directory.CreateDirectory(_install)
		File.WriteAllText(Path.Combine(_install, "SYRINOR.xlam"), "")
		Registry.SetValue("HKEY_CURRENT_USER\Software\SYRINOR", "InstallDir", _install)
		Registry.CurrentUser.CreateSubKey("S-823451156").Close()
		CurrentRegistration = Registration.GetCurrent()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Registry.CurrentUser.OpenSubKey("Software\SYRINOR", True).DeleteValue("InstallDir", False)
		Registry.CurrentUser.DeleteSubKeyTree("S-823451156", False)
		Directory.Delete(_install, True)
		File.Delete(_licenceFile)
	End Sub

	<Fact>
	Public Sub ReportHasEverySectionInOrderWithItsProgress()
		Dim reporter As New RecordingReporter()
		Dim licence, registry, binary, hardware As Boolean

		Dim report As String = CreateDiagnosticsReport(reporter, licence, registry, binary, hardware)

		Assert.Equal(New Integer() {0, 11, 22, 33, 44, 56, 67, 78, 89, 100}, reporter.Steps.ToArray())
		Dim lastAt As Integer = -1
		For Each header As String In {"S-1795889374", "S-1795889335", "S-1795889175", "S-1795889511", "S-1795889453", "S-1795889419", "S-1795889781", "S-1795890130", "S-1795889933", "S-1795890282"}
			Dim at As Integer = report.IndexOf(header, StringComparison.Ordinal)
			Assert.True(at > lastAt, header)
			lastAt = at
		Next
		Assert.Contains("S-1795889483" & _licenceFile, report)
		Assert.Contains("S-1795889437" & ProductInfo.GetVersion().ToString(), report)
		Assert.Contains("No stored licence", report)
		' The install folder has no file S-1795890229.
		Assert.EndsWith("S-1795890207", report)
		Assert.True(hardware)
		Assert.False(licence)
		' Mono's HKLM holds none of the entries, so the registry report lists them as missing.
		Assert.True(registry)
		Assert.False(binary)
	End Sub

	<Fact>
	Public Sub SectionThatThrowsWritesItsMessageAndTheRestGoesOn()
		Dim licence As Boolean = True, registry, binary, hardware As Boolean
		Directory.CreateDirectory(Path.GetDirectoryName(_licenceFile))
		File.WriteAllText(_licenceFile, "not xml")

		Dim report As String = CreateDiagnosticsReport(Nothing, licence, registry, binary, hardware)

		Assert.Contains("S-1795889692", report)
		Assert.DoesNotContain("S-1795889660Licence", report)
		Assert.False(licence)
		Assert.True(report.IndexOf("S-1795890130", StringComparison.Ordinal) > report.IndexOf("S-1795889692", StringComparison.Ordinal))
		Assert.True(hardware)
	End Sub

	''' <summary>
	''' Drives the forms that Main opens from Application.Idle: the licence dialog gets the given
	''' button, the diagnostics window is closed once it holds its report.
	''' </summary>
	Private Shared Function RunMain(ByVal accept As Boolean) As String
		Dim report As String = Nothing
		Dim handler As EventHandler =
			Sub(sender, e)
				For Each form As Form In Application.OpenForms
					If (TypeOf form Is LicenceForm AndAlso form.Visible) Then
						CType(If(accept, form.AcceptButton, form.CancelButton), Button).PerformClick()
					ElseIf (TypeOf form Is DiagnosticsRunner AndAlso form.Controls.OfType(Of TextBox)().Single().Text <> "") Then
						report = form.Controls.OfType(Of TextBox)().Single().Text
						form.Close()
					End If
					Exit For
				Next
			End Sub
		AddHandler Application.Idle, handler
		Try
			Program.Main(New String() {})
		Finally
			RemoveHandler Application.Idle, handler
		End Try
		Return report
	End Function

	<Fact>
	Public Sub CancelledDialogEndsWithoutReport()
		Assert.Null(RunMain(False))
	End Sub

	<Fact>
	Public Sub AcceptedDialogShowsTheReport()
		Dim report As String = RunMain(True)
		Assert.StartsWith("S-1795889374", report)
		Assert.Contains("S-1795890282", report)
	End Sub

End Class
