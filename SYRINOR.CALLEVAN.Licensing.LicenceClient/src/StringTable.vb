' Stand-in for the missing string table of this assembly (the obfuscator's hidden strings): it
' decodes nothing and returns the placeholder "S" followed by the id, e.g.
' StringTable.GetString(-1795889406) returns "S-1795889406".
Friend Module StringTable

	Friend Function GetString(ByVal id As Integer) As String
		Return "S" & id
	End Function

	Friend Function nw(ByVal id As Integer) As String
		Return "S" & id
	End Function

End Module
