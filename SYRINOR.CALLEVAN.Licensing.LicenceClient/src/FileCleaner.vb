Friend Module FileCleaner

	''' <summary>
	''' A missing file is a no-op. Delete failures are traced and swallowed, so the caller gets no
	''' signal.
	''' </summary>
	Friend Sub DeleteFileIfExists(ByVal fileName As String)
		Try
			If (IO.File.Exists(fileName)) Then
				IO.File.Delete(fileName)
			End If
		Catch ex As Exception
			Trace.WriteLine(StringTable.GetString(-1795891183) + ex.Message + StringTable.GetString(-1795885822))
		End Try
	End Sub

End Module
