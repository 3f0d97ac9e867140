' Stand-in for the missing string table of this assembly (the obfuscator's hidden strings): it
' decodes nothing and returns the placeholder "S" followed by the id, e.g.
' StringTable.cTxt(1478129324) returns "S1478129324".
Friend Module StringTable

    Friend Function GetString(ByVal id As Integer) As String
        Return "S" & id
    End Function

    Friend Function cTxt(ByVal id As Integer) As String
        Return "S" & id
    End Function

    Friend Function nq(ByVal id As Integer) As String
        Return "S" & id
    End Function

End Module
