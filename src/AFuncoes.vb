' Shared helpers for a Windows Forms application: INI settings, XML node search, PDF printing
' through an external viewer, date, number and text formatting, Brazilian CPF/CNPJ checks, CEP
' lookup, and grid and tree helpers. Most functions stand alone, but many first reduce input to
' digits with Somente_Numero. PDF_Print2 builds its spool name from Randomize and prepares its
' folder with MKDirSub. Pesquisa_CEP writes into the module-level CEP_resultado instead of
' returning a value, so callers read that field after the call. Several functions show message
' boxes directly and therefore expect to run on the UI thread.
Imports System.ServiceModel.Description

Partial Module AFuncoes
	Private varAcessoUsuUltimo As String
	Private varAcessoUsuUltimoHora As Date

	Public Declare Function GetActiveWindow Lib "user32" () As IntPtr

	Private Declare Auto Function SetComputerName Lib "kernel32.dll" (ByVal lpComputerName As String) As Boolean

	Public Enum varSNO
		S
		N
		O
	End Enum

	Public Structure CEP_structure
		Dim Endereco As String
		Dim Bairro As String
		Dim Municipio As String
		Dim UF As String
	End Structure
	''' <summary>
	''' Filled by Pesquisa_CEP. A lookup that is skipped because the CEP has no digits, or that
	''' fails before the first assignment, leaves the previous values in place.
	''' </summary>
	Public CEP_resultado As CEP_structure

	''' <summary>
	''' Returns the folder with no trailing backslash, so callers append "\" themselves before a
	''' file name.
	''' </summary>
	Public Function App_Path() As String
		Dim varData As String = System.Reflection.Assembly.GetExecutingAssembly.Location
		Dim varPath As String = System.IO.Path.GetDirectoryName(varData)

		Return varPath
	End Function

	''' <summary>
	''' An empty or missing value, or varWrite = True, writes ValorDefault into the file and returns
	''' it, so the first read of a key seeds the file. A key that is stored as empty is overwritten
	''' with the default on every read.
	''' </summary>
	Public Function PNet_ConfigINI(varTitulo As String, varCampo As String, ValorDefault As String, _
								   Optional varPath As String = "", Optional ByVal varWrite As Boolean = False) As String

		' With no path given, VeltaTia.ini in the assembly folder is used.
		If varPath = "" Then varPath = App_Path() & "\" & "VeltaTia.ini"

		Dim objDadosIni As New Config_Ini(varPath)
		Dim varRetorno = objDadosIni.ReadValue(varTitulo, varCampo)
		If varRetorno = "" Or varWrite Then
			objDadosIni.WriteValue(varTitulo, varCampo, ValorDefault)
			Return ValorDefault
		Else
			Return varRetorno
		End If

	End Function

	''' <summary>
	''' Depth-first pre-order search with a case-insensitive name compare, where varNode itself is
	''' not tested. Each child is tested before its descendants, so the first match in document
	''' order wins: for &lt;a&gt;&lt;b&gt;&lt;c/&gt;&lt;/b&gt;&lt;c/&gt;&lt;/a&gt;, searching "c"
	''' from a returns the c inside b.
	''' </summary>
	Public Function XML_SelectNode(varNode As Xml.XmlNode, varNome As String) As Xml.XmlNode
		If IsNothing(varNode) Then Return Nothing

		With varNode
			For i = 0 To .ChildNodes.Count - 1
				If .ChildNodes.Item(i).Name.ToLower = varNome.ToLower Then
					Return .ChildNodes.Item(i)
				End If
				If .ChildNodes.Item(i).HasChildNodes Then
					Dim varprocura = XML_SelectNode(.ChildNodes.Item(i), varNome)
					If Not IsNothing(varprocura) Then Return varprocura
				End If
			Next
		End With

		Return Nothing
	End Function

	''' <summary>
	''' Returns True as soon as the viewer process starts, not when printing ends. If Process.Start
	''' throws, a message is shown and the function falls through to return False.
	''' </summary>
	Public Function PDF_Print2(varArquivoPDF As String, Optional varImpressora As String = "") As Boolean
		If Not System.IO.File.Exists("C:\VeltaTia\P.Auxiliares\SumatraPDF\PDFView.exe") Then
			MsgBox("Faltando sistema auxiliar PDFView.exe", vbInformation, "Aviso")
			Return False
		End If

		' A path ending in "html" is swapped for the same-named .pdf only when that file exists,
		' and the path is lowercased in that case.
		If Microsoft.VisualBasic.Right((varArquivoPDF.ToLower), 4) = "html" Then
			If System.IO.File.Exists(varArquivoPDF.ToLower.Replace(".html", ".pdf")) Then
				varArquivoPDF = varArquivoPDF.ToLower.Replace(".html", ".pdf")
			End If
		End If

		If Not System.IO.File.Exists(varArquivoPDF) Then Return False

		Dim varDirTemp As String = "C:\VeltaTia\Sistema\Relatorios\PDFs"
		If MKDirSub(varDirTemp) = False Then Return False
		Dim di As New System.IO.DirectoryInfo(varDirTemp)
		Dim arraquivos() As System.IO.FileInfo
		Dim rq As System.IO.FileInfo
		' Earlier spool copies are deleted first. A file still locked by a running print throws,
		' the error is swallowed, and that file is left in place.
		arraquivos = di.GetFiles("*.pdf")
		For Each rq In arraquivos
			Try
				Kill(rq.FullName)
			Catch ex As Exception

			End Try
		Next
		' Random.Next excludes its upper bound, so the suffix is 100 to 998. Appended to the
		' 14-digit timestamp, it gives a 17-character name that stays distinct for jobs started
		' within the same second.
		Dim varArqNew As String = Format(Date.Now, "yyyyMMddHHmmss") & Randomize(100, 999)
		FileCopy(varArquivoPDF, varDirTemp & "\Imprimir-" & varArqNew & ".PDF")
		varArqNew = varDirTemp & "\Imprimir-" & varArqNew & ".PDF"

		Application.DoEvents()
		Try
			Dim pStart As New System.Diagnostics.ProcessStartInfo
			pStart.FileName = "C:\VeltaTia\P.Auxiliares\SumatraPDF\PDFView.exe"
			' Both arguments are quoted, so an empty varImpressora still reaches the viewer as an
			' empty quoted argument.
			pStart.Arguments = " """ & varArqNew & """ """ & varImpressora & """"
			pStart.WindowStyle = ProcessWindowStyle.Hidden
			' Using releases only this process handle; the viewer keeps running after the block
			' ends.
			Using p As System.Diagnostics.Process = System.Diagnostics.Process.Start(pStart)
				Application.DoEvents()
			End Using
			Return True
		Catch ex As Exception
			MsgBox("Problemas ao imprimir PDF." & vbNewLine & ex.Message & vbNewLine & varArquivoPDF, vbInformation, "Aviso")
		End Try

		Application.DoEvents()

	End Function

	''' <summary>
	''' varOld is a regular expression, not literal text: characters such as "." or "(" must be
	''' escaped, and varNew may use $1-style group references.
	''' </summary>
	Public Function ReplaceRegex(varInput As String, varOld As String, varNew As String) As String
		Dim regex As New System.Text.RegularExpressions.Regex(varOld)
		Return regex.Replace(varInput, varNew)
	End Function

	''' <summary>
	''' Takes the first day of the following month and subtracts one day, which handles month length
	''' and leap years. For any day in February of a leap year the result is the 29th. The time of
	''' day is dropped.
	''' </summary>
	Public Function UltimoDia(ByVal datax As Date) As Date
		UltimoDia = DateAdd("m", 1, DateSerial(Year(datax), Month(datax), 1))
		UltimoDia = DateAdd("d", -1, UltimoDia)
	End Function

	''' <summary>
	''' Returns a value from varINI to varFIM - 1. The loop draws 1 to 1000 extra values, the count
	''' taken from the current millisecond, and the last draw is the result. The Long arguments
	''' narrow to Integer for Random.Next, so values outside Integer range throw.
	''' </summary>
	Public Function Randomize(ByVal varINI As Long, varFIM As Long) As Long
		Dim varLimite As Integer = Date.Now.Millisecond
		Dim rgn As New Random
		Randomize = rgn.Next(varINI, varFIM)
		For i = 0 To varLimite
			Randomize = rgn.Next(varINI, varFIM)
		Next

	End Function
	Public Function GravaLogTXT(varArquivoTXT As String, varLinhaTXT As String) As Boolean
		Dim varLogOp As String
		' A path with neither "\\" nor ":" is taken as relative to the assembly folder.
		' "sub\log.txt" becomes App_Path\sub\log.txt, while "C:\x\log.txt" is used as given.
		If InStr(varArquivoTXT, "\\") = 0 And InStr(varArquivoTXT, ":") = 0 Then
			varLogOp = App_Path() & "\" & varArquivoTXT
		Else
			varLogOp = varArquivoTXT
		End If

		' Each call appends one line plus a line break. Any I/O error returns False instead of
		' throwing.
		Try
			Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(varLogOp)
			sw.Write(varLinhaTXT & vbNewLine)
			sw.Flush()
			sw.Close()
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
	''' <summary>
	''' Keeps only the digits and reshapes them as dd/MM/yyyy, so eight digits ddMMyyyy parse
	''' directly, and six digits give dd/MM/yy for IsDate to parse. If nothing parses, the result is
	''' "" when the date is optional. When it is required, a message is shown and the original text
	''' is returned.
	''' </summary>
	Public Function Converte_Data(Texto As String, Optional Diferenca_Meses_Para_Aviso As Integer = 9999, _
								  Optional Data_Obrigatoria As Boolean = False) As String

		Dim varResposta As String
		Dim varTextoOrig As String = Texto
		If Microsoft.VisualBasic.Trim(varTextoOrig) = "" And Not Data_Obrigatoria Then Return ""
		Texto = Somente_Numero(Texto)
		' Mid past the end returns "", so short input gives partial text such as "12//" for two
		' digits, which then fails IsDate.
		Texto = Mid(Texto, 1, 2) & "/" & Mid(Texto, 3, 2) & "/" & Mid(Texto, 5, 4)
		If Not Microsoft.VisualBasic.Trim(Texto) = "" Then
			If IsDate(Texto) Then
				Converte_Data = Microsoft.VisualBasic.Format(CDate(Texto), "dd/MM/yyyy")
			Else
				If IsDate(Microsoft.VisualBasic.Format(Texto, "##/##/##")) Then
					Converte_Data = Microsoft.VisualBasic.Format(Microsoft.VisualBasic.Format(Texto, "##/##/##"), "dd/MM/yyyy")
				Else
					If IsDate(Microsoft.VisualBasic.Format(Texto, "##/##/####")) Then
						Converte_Data = Microsoft.VisualBasic.Format(Microsoft.VisualBasic.Format(Texto, "##/##/####"), "dd/MM/yyyy")
					End If
				End If
			End If
		End If
		If Converte_Data = "" And Not Texto = "" And Data_Obrigatoria Then
			Converte_Data = Texto
			MsgBox("Erro ao converter data, texto inválido.", vbInformation, "Aviso")
			Converte_Data = varTextoOrig
			Exit Function
		End If
		If IsDate(Converte_Data) Then
			' Months are approximated as 30 days. The default 9999 spans about 820 years each way,
			' which in practice disables the warning.
			If CDate(Converte_Data) > Date.Now.AddDays(30 * Diferenca_Meses_Para_Aviso) OrElse CDate(Converte_Data) < Date.Now.AddDays(-30 * Diferenca_Meses_Para_Aviso) Then
				' The prompt repeats until the user answers Yes. The date is returned unchanged
				' either way.
				Do
					varResposta = MsgBox("A data " & Converte_Data & " parece muito distante, verifique-a." & vbNewLine & "Confirma a leitura deste aviso ?" _
									 , MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Aviso")
				Loop While varResposta = vbNo
				Exit Function
			End If
		End If

	End Function
	''' <summary>
	''' Keeps only ASCII 0-9 and returns "" when there are none. Leading zeros survive because the
	''' result is text: "(011) 4.567-89" gives "01145678 9" without the space, i.e. "0114567889".
	''' </summary>
	Public Function Somente_Numero(Numero As String)
		Dim I As Integer
		Dim parte As String, varValor As Object = ""
		For I = 1 To Len(Numero)
			parte = Mid(Numero, I, 1)
			If Asc(parte) > 47 And Asc(parte) < 58 Then
				varValor = varValor & parte
			End If
		Next
		Return varValor
	End Function

	''' <summary>
	''' Walks the path one backslash at a time and creates each missing level. "C:\A\B" becomes
	''' "C:\A\B\", giving the prefixes "C:\", "C:\A\" and "C:\A\B\". It returns False at the first
	''' level that cannot be created. varCurDir starts as Nothing, whose length is 0, so the first
	''' search starts at position 1.
	''' </summary>
	Public Function MKDirSub(varPathCriar As String) As Boolean
		Dim varCurDir As String

		If System.IO.Directory.Exists(varPathCriar) Then Return True

		If Microsoft.VisualBasic.Right(varPathCriar, 1) <> "\" Then
			varPathCriar = varPathCriar & "\"
		End If

		Do While Not varCurDir = varPathCriar
			varCurDir = Mid(varPathCriar, 1, InStr(Len(varCurDir) + 1, varPathCriar, "\"))
			If System.IO.Directory.Exists(varCurDir) = True Then
			Else
				Try
					MkDir(varCurDir)
				Catch ex As Exception
					Return False
				End Try
			End If
		Loop

		Return True
	End Function

	''' <summary>
	''' Turns ",", "-" and "/" into "." and pads the first numeric segment to three digits and the
	''' later ones to two: "1-2-3" gives "001.02.03". If the first segment is not numeric, the
	''' uppercased, normalized text is returned as is ("AB.1"). Text with no dot, such as "7", gives
	''' "007".
	''' </summary>
	Public Function PNFormataSubGrupo(varTXT As String)
		Dim varResp As Object

		varTXT = UCase(varTXT)
		varTXT = Replace(varTXT, ",", ".")
		varTXT = Replace(varTXT, "-", ".")
		varTXT = Replace(varTXT, "/", ".")

		If InStr(varTXT, ".") Then
			Do While InStr(varTXT, ".") And Len(varTXT) > 1
				If varResp = "" Then
					If IsNumeric(Mid(varTXT, 1, InStr(varTXT, ".") - 1)) Then
						varResp = Format(CDbl(Mid(varTXT, 1, InStr(varTXT, ".") - 1)), "000") & "."
					Else
						varResp = varTXT
						Return varResp
					End If
				Else
					' A later segment longer than two characters keeps only its first two:
					' "1.234.5" gives "001.23.05".
					If InStr(varTXT, ".") > 2 Then
						varResp = varResp & Format(CDbl(Mid(varTXT, 1, 2)), "00") & "."
					Else
						varResp = varResp & Format(CDbl(Mid(varTXT, 1, InStr(varTXT, ".") - 1)), "00") & "."
					End If
				End If

				varTXT = Mid(varTXT, InStr(varTXT, ".") + 1, Len(varTXT))

			Loop

			If IsNumeric(varTXT) Then
				varResp = varResp & Format(CDbl(varTXT), "00")
			Else
				varResp = varResp & varTXT
			End If
			' Input ending in a separator, such as "1.", leaves an empty last segment. The
			' trailing "." is then trimmed, giving "001".
			If Microsoft.VisualBasic.Right(varResp, 1) = "." Then
				varResp = Mid(varResp, 1, Len(varResp) - 1)
			End If

		Else
			If IsNumeric(varTXT) Then
				varResp = Format(CDbl(varTXT), "000")
			Else
				varResp = varTXT
			End If


		End If

		PNFormataSubGrupo = varResp

	End Function

	''' <summary>
	''' After the listed accents are mapped, every character below 32 or above 125 becomes "?". This
	''' includes tab, "~" (126) and any accented letter not in the list. Each replacement is one
	''' character for one, so the text length and the loop indexes stay valid.
	''' </summary>
	Public Function ASCII_Puro(Texto As String) As String
		Dim I As Long
		Dim ASCIIOrig As Integer

		Texto = Replace(Texto, vbCr, "")
		Texto = Replace(Texto, vbLf, "")
		'toda a acentuação é substituída por submitir então letras sem acento
		Texto = Replace(Texto, "á", "a")
		Texto = Replace(Texto, "à", "a")
		Texto = Replace(Texto, "ã", "a")
		Texto = Replace(Texto, "â", "a")
		Texto = Replace(Texto, "é", "e")
		Texto = Replace(Texto, "ê", "e")
		Texto = Replace(Texto, "í", "i")
		Texto = Replace(Texto, "ó", "o")
		Texto = Replace(Texto, "ô", "o")
		Texto = Replace(Texto, "õ", "o")
		Texto = Replace(Texto, "ú", "u")
		Texto = Replace(Texto, "ç", "c")

		Texto = Replace(Texto, "º", ".")

		Texto = Replace(Texto, "Á", "A")
		Texto = Replace(Texto, "À", "A")
		Texto = Replace(Texto, "Ã", "A")
		Texto = Replace(Texto, "Â", "A")
		Texto = Replace(Texto, "É", "E")
		Texto = Replace(Texto, "Ê", "E")
		Texto = Replace(Texto, "Í", "I")
		Texto = Replace(Texto, "Ó", "O")
		Texto = Replace(Texto, "Ô", "O")
		Texto = Replace(Texto, "Õ", "O")
		Texto = Replace(Texto, "Ú", "U")
		Texto = Replace(Texto, "Ç", "C")

		For I = 1 To Len(Texto)
			'Loca manipular a letra
			ASCIIOrig = Asc(Mid(Texto, CInt(I), 1))
			If ASCIIOrig < 32 Or ASCIIOrig > 125 Then Texto = Replace(Texto, Chr(ASCIIOrig), "?")
			'Loop recomeça enquanto I é menor que o tamanho da string
		Next I
		Return Texto
	End Function
	''' <summary>
	''' Only the first occurrence is replaced. An empty search is found at position 0, so replace is
	''' prefixed to the text.
	''' </summary>
	Public Function ReplaceFirst(ByVal text As String, ByVal search As String, ByVal replace As String) As String
		Dim pos As Integer = text.IndexOf(search)
		If pos < 0 Then
			Return text
		Else
			Return text.Substring(0, pos) & replace & text.Substring(pos + search.Length)
		End If
	End Function

	''' <summary>
	''' Returns the number of pieces minus one, so "1,2,3" with "," gives 2. An empty Texto splits
	''' into one empty piece and gives 0. caracter may be a longer substring.
	''' </summary>
	Function ContaCaracteres(ByVal Texto As String, ByVal caracter As String) As Long
		Dim varTexto As Object

		varTexto = Split(Texto, caracter)
		ContaCaracteres = UBound(varTexto)
	End Function
	''' <summary>
	''' Drops characters other than digits, comma and period, turns "." into ",", and removes the
	''' first comma when more than one remains, so the last comma typed stays as the decimal mark:
	''' "1.234,5" gives "1234,5". The caret goes back to its old index, which after removals may sit
	''' by a different character.
	''' </summary>
	Public Sub TextBoxMoeda(ByRef txt As TextBox)
		Dim strChar As String, I As Integer
		Dim picStart As Integer
		Dim varLimitesMoeda As String = "0123456789,."

		picStart = txt.SelectionStart

		For I = Len(txt.Text) To 1 Step -1
			strChar = Mid(txt.Text, I, 1)
			If InStr(varLimitesMoeda, strChar) = 0 Then
				txt.Text = txt.Text.Replace(strChar, "")
			End If
		Next I
		txt.Text = Replace(txt.Text, ".", ",")

		If ContaCaracteres(txt.Text, ",") > 1 Then txt.Text = ReplaceFirst(txt.Text, ",", "")

		' Retorna o apontador do mouse para a sua posição original
		txt.SelectionStart = picStart

	End Sub
	''' <summary>
	''' Uses the current culture's currency format and strips "R$ ", leaving just the grouped
	''' number, e.g. 1234.5 gives "1.234,50" under pt-BR. Under another culture the symbol stays.
	''' </summary>
	Function FormatMoeda(varValor As String, Optional varPadrao As String = "") As Object
		If Not IsNumeric(varValor) Then Return ""

		Return FormatCurrency(varValor, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault).Replace("R$ ", "")

	End Function

	''' <summary>
	''' Reads the XML answer of an HTTP CEP service into a DataSet and copies the first row of the
	''' first table into CEP_resultado. varCEP is inserted as given, not in its digits-only form.
	''' Network errors or a missing table or column show the message and return.
	''' </summary>
	Public Sub Pesquisa_CEP(varCEP As String)
		If Somente_Numero(varCEP) = "" Then Exit Sub
		Try
			Dim ds_resultado As New DataSet
			Dim link As String = "http://cep.republicavirtual.com.br/web_cep.php?cep=@cep&formato=xml"
			link = link.Replace("@cep", varCEP)
			Dim xmlSettings As New Xml.XmlReaderSettings
			' Ignore lets a response that carries a DOCTYPE load, where the default setting would
			' throw.
			xmlSettings.DtdProcessing = Xml.DtdProcessing.Ignore
			Using xmlLeitor As Xml.XmlReader = Xml.XmlReader.Create(link, xmlSettings)
				ds_resultado.ReadXml(xmlLeitor)
			End Using
			CEP_resultado.Endereco = ds_resultado.Tables(0).Rows(0)("logradouro").ToString
			CEP_resultado.Bairro = ds_resultado.Tables(0).Rows(0)("bairro").ToString
			CEP_resultado.Municipio = ds_resultado.Tables(0).Rows(0)("cidade").ToString
			CEP_resultado.UF = ds_resultado.Tables(0).Rows(0)("uf").ToString
		Catch ex As Exception
			MessageBox.Show(ex.Message, "Erro")
		End Try
	End Sub

	''' <summary>
	''' Two mod-11 check digits. Pass 0 weights digits 1-9 by 10 down to 2; pass 1 weights digits
	''' 1-10 by 11 down to 2. A result of 10 or 11 becomes 0. For "11144477735": 162 mod 11 = 8
	''' gives 3, and 204 mod 11 = 6 gives 5, so it passes.
	''' </summary>
	Public Function Confere_CPF(CPF As String) As Boolean

		Dim i As Integer
		Dim tot As Integer
		Dim digito As Integer

		CPF = Somente_Numero(CPF)
		' With more than 11 digits, only the first 11 are checked.
		If CPF.Length < 11 Then Return False

		For i = 0 To 1
			tot = 0
			For i2 = 0 To 8 + i
				tot = tot + Val(CPF.Substring(i2, 1)) * (10 + i - i2)
			Next i2

			digito = 11 - (tot - Int(tot / 11) * 11)

			If digito = 10 Or digito = 11 Then digito = 0

			If digito <> Val(CPF.Substring(9 + i, 1)) Then Return False

		Next i
		Return True

	End Function

	''' <summary>
	''' Needs exactly 14 digits. Weights are 5..2 then 9..2 for the 13th digit and 6..2 then 9..2
	''' for the 14th; a remainder of 0 or 1 gives 0. For "11222333000181": 102 mod 11 = 3 gives 8,
	''' and 120 mod 11 = 10 gives 1.
	''' </summary>
	Public Function Confere_CNPJ(cnpj As String) As Boolean

		cnpj = Somente_Numero(cnpj)
		If cnpj.Length <> 14 Then Return False

		Dim num(13) As Integer
		Dim i As Integer, dig13 As Integer, dig14 As Integer

		For i = 0 To num.Length - 1
			num(i) = CInt(cnpj.Substring(i, 1))
		Next

		'As duas linhas a seguir calculam o 13o. dígito

		Dim tot As Integer = num(0) * 5 + num(1) * 4 + num(2) * 3 + num(3) * 2 + num(4) * 9 + num(5) * 8 + num(6) * 7 + num(7) * 6 + num(8) * 5 + num(9) * 4 + num(10) * 3 + num(11) * 2

		' Leaves tot mod 11.
		tot -= 11 * Int(tot / 11)

		If tot = 0 Or tot = 1 Then
			dig13 = 0
		Else
			dig13 = 11 - tot
		End If

		'Verifica o 13o.digito
		If dig13 = num(12) Then

			'As duas linhas a seguir calculam o 14o. dígito
			tot = num(0) * 6 + num(1) * 5 + num(2) * 4 + num(3) * 3 + num(4) * 2 + num(5) * 9 + num(6) * 8 + num(7) * 7 + num(8) * 6 + num(9) * 5 + num(10) * 4 + num(11) * 3 + num(12) * 2

			tot -= 11 * Int(tot / 11)

			If tot = 0 Or tot = 1 Then
				dig14 = 0
			Else
				dig14 = 11 - tot
			End If

			'Verifica o 14o. Digito
			If dig14 = num(13) Then
				Return True
			Else
				Return False
			End If
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Fewer than 8 digits returns the original text; more than 11 keeps the last 11. Lengths 8 to
	''' 11 map to "4567-8901", "9.4567-8901", "(11) 4567-8901" and "(11) 9.4567-8901".
	''' </summary>
	Public Function Formata_Telefone(varNumero As String)

		Dim varTelefone As String = Somente_Numero(varNumero)

		If varTelefone.Length < 8 Then Return varNumero
		If varTelefone.Length > 11 Then
			varTelefone = Microsoft.VisualBasic.Right(varTelefone, 11)
		End If

		If varTelefone.Length = 8 Then
			Return Mid(varTelefone, 1, 4) & "-" & Mid(varTelefone, 5, 4)
		End If
		If varTelefone.Length = 9 Then
			Return Mid(varTelefone, 1, 1) & "." & Mid(varTelefone, 2, 4) & "-" & Mid(varTelefone, 6, 4)
		End If
		If varTelefone.Length = 10 Then
			Return "(" & Mid(varTelefone, 1, 2) & ") " & Mid(varTelefone, 3, 4) & "-" & Mid(varTelefone, 7, 4)
		End If

		If varTelefone.Length = 11 Then
			Return "(" & Mid(varTelefone, 1, 2) & ") " & Mid(varTelefone, 3, 1) & "." & Mid(varTelefone, 4, 4) & "-" & Mid(varTelefone, 8, 4)
		End If

	End Function

	Public Function FormataCPFCNPJ(varCPFCNPJ As String, Optional varTipoPV As String = ".") As String
		varCPFCNPJ = Somente_Numero(varCPFCNPJ)
		If varCPFCNPJ = "" Then Return ""

		' Exactly 11 digits use the CPF mask; any other non-empty length uses the CNPJ mask, and
		' short input leaves empty pieces between separators. varTipoPV replaces the dots, so ""
		' gives "111444777-35".
		If Len(varCPFCNPJ) = 11 Then
			' CPF
			varCPFCNPJ = Mid(varCPFCNPJ, 1, 3) & varTipoPV & Mid(varCPFCNPJ, 4, 3) & varTipoPV & Mid(varCPFCNPJ, 7, 3) & "-" & Mid(varCPFCNPJ, 10, 2)

		Else
			' CNPJ
			varCPFCNPJ = Mid(varCPFCNPJ, 1, 2) & varTipoPV & Mid(varCPFCNPJ, 3, 3) & varTipoPV & Mid(varCPFCNPJ, 6, 3) & _
					 "/" & Mid(varCPFCNPJ, 9, 4) & "-" & Mid(varCPFCNPJ, 13, 2)
		End If

		Return varCPFCNPJ

	End Function

	Public Sub TempoMilisec(varTempoMiliSegundos As Long, Optional varDoEvents As Boolean = False)
		Dim varInicio As Date
		' The elapsed time is measured, so the wait holds across a minute or midnight. The loop
		' busy-waits on the calling thread.
		varInicio = Date.Now
		Do
			If (Date.Now - varInicio).TotalMilliseconds > varTempoMiliSegundos Then Exit Sub
			' DoEvents lets the form repaint and handle input during the wait, so event handlers
			' can run in the middle of the caller.
			If varDoEvents Then Application.DoEvents()
		Loop
	End Sub

	''' <summary>
	''' Matches the column Name, not its header text, and returns -1 when it is absent. With
	''' varAcrescentaFim, a column is added with varTituloCol as its header, and its index is
	''' returned.
	''' </summary>
	Public Function Find_Col(ByRef varGrid As DataGridView, varNomeCol As String, varTituloCol As String, Optional varAcrescentaFim As Boolean = False)
		Dim I As Integer
		Find_Col = -1
		For I = 0 To varGrid.Columns.Count - 1
			If varGrid.Columns.Item(I).Name = varNomeCol Then
				Find_Col = I
				Exit Function
			End If
		Next
		If varAcrescentaFim Then
			varGrid.Columns.Add(varNomeCol, varTituloCol)
			Find_Col = varGrid.Columns.Count - 1
		End If
	End Function

	''' <summary>
	''' Compares each cell's Value.ToString with varValor exactly, and skips empty cells. With
	''' varAcrescentaFim, it appends a row, makes that cell current and sets the value.
	''' </summary>
	Public Function Find_Row(ByRef varGrid As DataGridView, varColuna As String, varValor As String, Optional varAcrescentaFim As Boolean = False)
		Find_Row = -1
		For Each r As DataGridViewRow In varGrid.Rows
			If Not IsNothing(r.Cells(varColuna).Value) AndAlso r.Cells(varColuna).Value.ToString.Equals(varValor) Then
				Find_Row = r.Index
				Exit Function
			End If
		Next

		If varAcrescentaFim Then
			' The added row comes before the new-entry row of a grid that lets the user add rows.
			Find_Row = varGrid.Rows.Add()
			' A failure to move the current cell is ignored so that the value is still written.
			Try
				varGrid.CurrentCell = varGrid.Rows.Item(Find_Row).Cells(varColuna)
			Catch ex As Exception

			End Try
			varGrid.Rows.Item(Find_Row).Cells(varColuna).Value = varValor

		End If

	End Function
	''' <summary>
	''' Wraps by character count: words are added with a trailing space, and once the length reaches
	''' varLength, that chunk and a line break are output. The font settings do not move the breaks.
	''' With varLength 10, "aaa bbb ccc ddd" gives "aaa bbb ccc " + newline + "ddd ".
	''' </summary>
	Public Function FormataEnterObservacao(ByVal varTexto As String, ByVal varLength As Integer, Optional ByVal varTamanhoFonte As Integer = 10, Optional ByVal varNomeFonte As String = "Calibri") As String
		Dim varResposta As String
		Dim parte() As String = Split(varTexto, " ")
		Dim tb As New System.Windows.Forms.TextBox
		tb.Font = New Font(varNomeFonte, varTamanhoFonte)
		For i = 0 To parte.Count - 1
			tb.Text += parte(i) & " "
			' A word that carries its own line feed flushes the chunk without adding another
			' break.
			If InStr(tb.Text, vbLf) Then
				varResposta += tb.Text
				tb.Text = ""
			End If
			If tb.TextLength >= varLength Then
				varResposta = varResposta & tb.Text & vbNewLine
				tb.Text = ""
			End If
		Next
		varResposta += tb.Text

		Return varResposta
	End Function

	Public Function Verifica_Email(varEmail As String) As Boolean
		If varEmail = "" Then Return False
		' Each semicolon-separated entry is trimmed and must pass, so a trailing ";" leaves an
		' empty entry and the whole list fails.
		Dim varEmails As String() = varEmail.Split(New Char() {";"c})
		For Each varem As String In varEmails
			If Not EmailAddressCheck(varem.Trim) Then Return False
		Next

		Return True

	End Function
	Public Function EmailAddressCheck(ByVal emailAddress As String) As Boolean
		' Each part must start and end with a letter or digit (the local part must start with a
		' letter), so a one-character local part, or a one-character domain label before the last
		' dot, does not match. The final label must be at least two letters.
		Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
		Dim emailAddressMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(emailAddress, pattern)
		If emailAddressMatch.Success Then
			EmailAddressCheck = True
		Else
			EmailAddressCheck = False
		End If
	End Function
	''' <summary>
	''' Cents are truncated, not rounded. The small epsilon absorbs binary error: 0.29 * 100 is
	''' 28.999999999999996, which would otherwise truncate to 28, and the error grows with the
	''' reais (123456.78 leaves 77.9999999998836 cents). With zero reais no REAL label is
	''' written, and ", " joins the two parts only when both are present.
	''' </summary>
	Public Function Numero_Extenso_Moeda(X As Double)
		Dim centavos, reais As Double
		Dim reais_label, centavos_label As String

		reais = Int(X)
		centavos = Int(((X - Int(X)) * 100) + 0.0001)
		reais_label = ""
		centavos_label = ""

		If reais > 1 Then reais_label = " REAIS"
		If reais = 1 Then reais_label = " REAL"

		If Int(centavos) > 1 Then
			centavos_label = " CENTAVOS"
			If reais_label <> "" Then reais_label = reais_label & ", "
		End If

		If Int(centavos) = 1 Then
			centavos_label = " CENTAVO"
			If reais_label <> "" Then reais_label = reais_label & ", "
		End If

		Numero_Extenso_Moeda = Numero_Extenso(reais) & reais_label & Numero_Extenso(centavos) & centavos_label
	End Function
	''' <summary>
	''' Setting Checked in code raises BeforeCheck and AfterCheck with action Unknown for each node,
	''' so a check handler that calls this should ignore those events to avoid recursion.
	''' </summary>
	Sub CheckAllChildNodes(ByVal treeNode As TreeNode, ByVal nodeChecked As Boolean)
		Dim node As TreeNode
		For Each node In treeNode.Nodes
			node.Checked = nodeChecked
			If node.Nodes.Count > 0 Then
				' If the current node has child nodes, call the CheckAllChildsNodes method recursively.
				CheckAllChildNodes(node, nodeChecked)
			End If
		Next node
	End Sub
	''' <summary>
	''' Sets every ancestor up to the root to the same state, whatever the state of that ancestor's
	''' other children.
	''' </summary>
	Sub CheckAllPaiNodes(ByVal treeNode As TreeNode, ByVal nodeChecked As Boolean)
		Dim varPai As TreeNode
		varPai = treeNode.Parent
		If varPai Is Nothing Then Exit Sub

		varPai.Checked = nodeChecked

		CheckAllPaiNodes(varPai, nodeChecked)

	End Sub

End Module
