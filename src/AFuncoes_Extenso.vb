Partial Module AFuncoes

	''' <summary>
	''' Whole number in upper-case Brazilian Portuguese words, up to the billions; "" for zero.
	''' Groups are joined with " E " when the group after them is below 100 or whole hundreds
	''' ("MIL E CEM", "MIL E VINTE"), otherwise with a space ("MIL DUZENTOS E TRINTA").
	''' </summary>
	Public Function Numero_Extenso(X As Double) As String
		Dim varSingular() As String = {"", "MIL", "MILHÃO", "BILHÃO"}
		Dim varPlural() As String = {"", "MIL", "MILHÕES", "BILHÕES"}
		Dim varNumero As Long = CLng(Int(X))
		Dim varTexto As String = ""
		Dim varGrupoSeguinte As Integer = 0

		For varNivel = 0 To 3
			Dim varGrupo As Integer = CInt(varNumero Mod 1000)
			varNumero \= 1000
			If varGrupo > 0 Then
				Dim varParte As String
				If varNivel = 1 And varGrupo = 1 Then
					varParte = "MIL"
				Else
					varParte = Extenso_Centena(varGrupo)
					If varNivel > 0 Then varParte &= " " & If(varGrupo = 1, varSingular(varNivel), varPlural(varNivel))
				End If
				If varTexto <> "" Then varTexto = If(varGrupoSeguinte < 100 Or varGrupoSeguinte Mod 100 = 0, " E ", " ") & varTexto
				varTexto = varParte & varTexto
				varGrupoSeguinte = varGrupo
			End If
		Next

		Return varTexto
	End Function

	Private Function Extenso_Centena(varNumero As Integer) As String
		If varNumero = 100 Then Return "CEM"

		Dim varUnidades() As String = {"", "UM", "DOIS", "TRÊS", "QUATRO", "CINCO", "SEIS", "SETE", "OITO", "NOVE", "DEZ",
									   "ONZE", "DOZE", "TREZE", "QUATORZE", "QUINZE", "DEZESSEIS", "DEZESSETE", "DEZOITO", "DEZENOVE"}
		Dim varDezenas() As String = {"", "", "VINTE", "TRINTA", "QUARENTA", "CINQUENTA", "SESSENTA", "SETENTA", "OITENTA", "NOVENTA"}
		Dim varCentenas() As String = {"", "CENTO", "DUZENTOS", "TREZENTOS", "QUATROCENTOS", "QUINHENTOS", "SEISCENTOS", "SETECENTOS", "OITOCENTOS", "NOVECENTOS"}

		Dim varPartes As New List(Of String)
		If varNumero >= 100 Then varPartes.Add(varCentenas(varNumero \ 100))
		Dim varResto As Integer = varNumero Mod 100
		If varResto >= 20 Then
			varPartes.Add(varDezenas(varResto \ 10))
			varResto = varResto Mod 10
		End If
		If varResto > 0 Then varPartes.Add(varUnidades(varResto))

		Return String.Join(" E ", varPartes)
	End Function

End Module
