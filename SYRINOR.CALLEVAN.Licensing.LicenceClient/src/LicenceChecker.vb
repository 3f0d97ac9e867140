''' <summary>
''' The licence section of the diagnostics report: the licence server's reply stored in the data
''' file (PathHelper.GetDataPath) is read as a LicenceRequest and its signature checked. valid is
''' True only for a stored reply whose signature verifies.
''' </summary>
Friend NotInheritable Class LicenceChecker

	Private Shared _instance As LicenceChecker

	Private ReadOnly _logger As Logger = New TraceLogger()

	Private Sub New()
	End Sub

	Friend Shared Function GetInstance() As LicenceChecker
		If (_instance Is Nothing) Then
			_instance = New LicenceChecker()
		End If
		Return _instance
	End Function

	Friend Function GetReport(ByRef valid As Boolean) As String
		Dim fileName As String = PathHelper.GetDataPath(StringTable.GetString(-1795887360))
		Dim reply As LicenceRequest
		Dim report As String

		valid = False
		If (Not IO.File.Exists(fileName)) Then
			Return "No stored licence: " & fileName
		End If

		reply = CType(SerializableRecord.FromXml(IO.File.ReadAllText(fileName), _logger, GetType(LicenceRequest)), LicenceRequest)
		valid = reply.VerifySignature()
		report = "Licence: " & reply.GetLicenceKey() & Environment.NewLine & "Signature valid: " & valid.ToString()
		For Each item As ProductItem In reply.GetItems()
			report += Environment.NewLine & item.GetProductName() & ": " & item.GetExpiry().ToString()
		Next

		Return report
	End Function

End Class
