Friend Module PathHelper

	''' <summary>
	''' Returns an empty string instead of throwing when Path.Combine rejects its arguments, such as
	''' Nothing or invalid path characters.
	''' </summary>
	Friend Function CombinePaths(ByVal firstPath As String, ByVal secondPath As String) As String
		Dim combined As String
		Try
			combined = IO.Path.Combine(firstPath, secondPath)
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795887808) + ex.Message + StringTable.GetString(-1795885822))
			combined = String.Empty
		End Try
		Return combined
	End Function

	''' <summary>
	''' The folder of this program.
	''' </summary>
	Friend Function GetApplicationFolder() As String
		Return IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
	End Function

	''' <summary>
	''' The path of a data file in the licensing data folder of the toolkit (SYRINOR).
	''' </summary>
	Friend Function GetDataPath(ByVal fileName As String) As String
		Return CombinePaths(Folders.LicensingDataDirectory(), fileName)
	End Function

End Module
