Imports System.Text.RegularExpressions

<CLSCompliantAttribute(False)> Module Validador_NumeroTelefone
    Public Function IsValid(ByVal varTelefone As String) As Boolean
        Dim patternTelefone As String = "[(]?[0-9]{2}[)]?\s?9?[0-9]{4}[-]?[0-9]{4}"
        ' IsMatch is unanchored, so text surrounding a matching number still returns True.
        Return Regex.IsMatch(varTelefone, patternTelefone)
    End Function
End Module
