Imports System.Text.RegularExpressions

<CLSCompliantAttribute(False)> Module Validador_NumeroTelefone
    Public Function IsValid(ByVal varTelefone As String) As Boolean
        ' Anchored, so the whole text must be the number.
        Dim patternTelefone As String = "^[(]?[0-9]{2}[)]?\s?9?[0-9]{4}[-]?[0-9]{4}$"
        Return Regex.IsMatch(varTelefone, patternTelefone)
    End Function
End Module
