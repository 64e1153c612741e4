Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Small helpers grouped by subject: XML text, formatting, files, a JSON web client and e-mail.
''' </summary>
Namespace cFuncoes

    Public Class cXML

        ''' <summary>
        ''' Inner text of the first element with that name, in document order. "" when the tag is
        ''' absent or the text is not XML.
        ''' </summary>
        Public Shared Function Get_InnerText(varXML As String, varTag As String) As String
            Try
                Dim varElemento = XDocument.Parse(varXML).Descendants().FirstOrDefault(Function(e) e.Name.LocalName = varTag)
                If varElemento IsNot Nothing Then Return varElemento.Value
            Catch ex As Exception
            End Try
            Return ""
        End Function

    End Class

    Public Class cFormat

        ''' <summary>
        ''' The digits of the value's text, plus any character listed in varExtra.
        ''' </summary>
        Public Shared Function Somente_Numero(varValor As Object, varExtra As String) As String
            Dim varRetorno As New StringBuilder
            For Each c As Char In CStr(varValor)
                If Char.IsDigit(c) OrElse varExtra.IndexOf(c) >= 0 Then varRetorno.Append(c)
            Next
            Return varRetorno.ToString
        End Function

        ''' <summary>
        ''' dd/MM/yyyy. Text is read as ISO 8601 (as in dhEmi), keeping the date as written.
        ''' </summary>
        Public Shared Function Data(varValor As Object) As String
            If TypeOf varValor Is Date Then Return CDate(varValor).ToString("dd/MM/yyyy")
            If CStr(varValor) = "" Then Return ""
            Return DateTimeOffset.Parse(CStr(varValor), Globalization.CultureInfo.InvariantCulture).ToString("dd/MM/yyyy")
        End Function

        ''' <summary>
        ''' Two decimals, grouped when varAgrupa is TriState.True (-1), with the symbol in front
        ''' when one is given. Text is read with the invariant culture, as XML writes numbers.
        ''' </summary>
        Public Shared Function Moeda(varValor As Object, varSimbolo As String, varAgrupa As TriState) As String
            Dim varNumero As Double
            If TypeOf varValor Is String Then
                If CStr(varValor) = "" Then Return ""
                varNumero = Double.Parse(CStr(varValor), Globalization.CultureInfo.InvariantCulture)
            Else
                varNumero = CDbl(varValor)
            End If
            Dim varTexto = FormatNumber(varNumero, 2, TriState.True, TriState.False, varAgrupa)
            If varSimbolo <> "" Then varTexto = varSimbolo & " " & varTexto
            Return varTexto
        End Function

    End Class

    Public Class cFile

        Public Shared Function Exists(varArquivo As String) As Boolean
            Return File.Exists(varArquivo)
        End Function

        Public Shared Function ReadAll(varArquivo As String, varEncoding As Encoding) As String
            Return File.ReadAllText(varArquivo, varEncoding)
        End Function

        Public Shared Sub SaveText(varArquivo As String, varTexto As String)
            File.WriteAllText(varArquivo, varTexto)
        End Sub

    End Class

    ''' <summary>
    ''' Posts a JSON object built from name/value pairs to URLWSDL.
    ''' </summary>
    Public Class cConsomeWSAPI

        Public URLWSDL As String
        Public ConteudoBody As String
        Private _varCampos As New List(Of KeyValuePair(Of String, String))

        Public Sub AddJSon(varNome As String, varValor As String)
            _varCampos.Add(New KeyValuePair(Of String, String)(varNome, varValor))
        End Sub

        Public Function GetJSonStr() As String
            Return "{" & String.Join(",", _varCampos.Select(Function(p) TextoJSon(p.Key) & ":" & TextoJSon(p.Value))) & "}"
        End Function

        Private Shared Function TextoJSon(varTexto As String) As String
            Dim varRetorno As New StringBuilder("""")
            For Each c As Char In varTexto
                Select Case c
                    Case """"c : varRetorno.Append("\""")
                    Case "\"c : varRetorno.Append("\\")
                    Case vbCr : varRetorno.Append("\r")
                    Case vbLf : varRetorno.Append("\n")
                    Case vbTab : varRetorno.Append("\t")
                    Case Else
                        If AscW(c) < 32 Then varRetorno.Append("\u" & AscW(c).ToString("x4")) Else varRetorno.Append(c)
                End Select
            Next
            Return varRetorno.Append("""").ToString
        End Function

        ''' <summary>
        ''' Returns the reply text, or the error text when the request fails.
        ''' </summary>
        Public Function SendRequestPOST(varContentType As String, varTimeOut As Integer) As String
            Try
                Dim varRequest = CType(WebRequest.Create(URLWSDL), HttpWebRequest)
                varRequest.Method = "POST"
                varRequest.ContentType = varContentType
                varRequest.Timeout = varTimeOut
                Dim varBytes = Encoding.UTF8.GetBytes(ConteudoBody)
                varRequest.ContentLength = varBytes.Length
                Using varStream = varRequest.GetRequestStream()
                    varStream.Write(varBytes, 0, varBytes.Length)
                End Using
                Using varResposta = varRequest.GetResponse(), varLeitor As New StreamReader(varResposta.GetResponseStream())
                    Return varLeitor.ReadToEnd()
                End Using
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

    ''' <summary>
    ''' E-mail sender; EnviaEmail only creates it, the message is written as an .eml file.
    ''' </summary>
    Public Class cEmail
    End Class

End Namespace
