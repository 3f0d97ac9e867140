' Stand-in for the obfuscator's string table, which is missing from this part. It decodes
' nothing: each accessor returns the placeholder "S" followed by the id.
Friend NotInheritable Class StringTable

  Friend Shared Function Localize(id As Integer) As String
    Return "S" & id
  End Function

  Friend Shared Function ds(id As Integer) As String
    Return "S" & id
  End Function
End Class
