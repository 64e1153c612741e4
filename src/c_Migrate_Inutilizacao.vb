Imports System
Imports System.Data
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Net
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Xml.Linq

''' <summary>
''' Sends one document to the reception service. Set VarXmlDoc, call InutilizacaoXML, then read
''' VarSoapRet, VarCodErro and VarDescErro.
''' </summary>
Public Class c_Migrate_Inutilizacao

    Dim _varSoap As String

#Region "Inicializando Variáveis"
    Dim _varChaveCliente As String
    Dim _varXmlDoc As String
    Dim _varSoapRet As String
    Dim _varCodErro As Integer
    Dim _varDescErro As String

#End Region


#Region "Propriedades"
    Public Property VarChaveCliente As String
        Get
            Return _varChaveCliente
        End Get
        Set(ByVal value As String)
            _varChaveCliente = value
        End Set
    End Property

    Public Property VarXmlDoc As String
        Get
            Return _varXmlDoc
        End Get
        Set(ByVal value As String)
            _varXmlDoc = value
        End Set
    End Property

    Public ReadOnly Property VarSoapRet As String
        Get
            Return _varSoapRet
        End Get
    End Property

    ''' <summary>
    ''' 100 after a reply was read, 801 when the service answered with an HTTP error, 999 for any
    ''' other failure inside ExecutaWS. Nothing resets it between calls.
    ''' </summary>
    Public ReadOnly Property VarCodErro As Integer
        Get
            Return _varCodErro
        End Get
    End Property

    Public ReadOnly Property VarDescErro As String
        Get
            Return _varDescErro
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Also True for code 801, so callers must check VarCodErro and not just the result.
    ''' </summary>
    Public Function InutilizacaoXML() As Boolean
        If EnviarRequisição() Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Overwrites _varXmlDoc in place, so VarXmlDoc holds the escaped text afterwards and must be
    ''' set again before each call. A failure here returns False and leaves VarCodErro and
    ''' VarDescErro unchanged.
    ''' </summary>
    Private Function EnviarRequisição() As Boolean

        ' Parse with default options drops whitespace-only text between elements, and
        ' DisableFormatting writes no indentation. For example, "<a>", a line break, "  <b>1</b>",
        ' a line break and "</a>" becomes "<a><b>1</b></a>". Invalid or Nothing input throws, and
        ' the call returns False.
        Try
            'converte XML para Soap
            '==========================
            _varXmlDoc = XElement.Parse(_varXmlDoc).ToString(SaveOptions.DisableFormatting)

            _varXmlDoc = _varXmlDoc.Replace("\", "&#92;")
            ' Runs before GeraHashMD5, so the hash sees ">" where the serializer wrote "&gt;".
            _varXmlDoc = _varXmlDoc.Replace("&gt;", ">")

            'Gera HASH
            '==========================
            Dim ChaveHashMD5 As String = GeraHashMD5()

            'converte XML para Soap
            'Removendo possíveis espaços em branco
            _varXmlDoc = _varXmlDoc.Replace("(?ism)(?<=>)[^a-z|0-9]*(?=<)", "")

            ' The document travels as text inside inv:Documento, so its markup is escaped: "<a>"
            ' becomes "&lt;a&gt;".
            ' "&" goes first, so an entity already in the text arrives one level deeper: "A&lt;B"
            ' is sent as "A&amp;lt;B" and still reads "A&lt;B" once the envelope is decoded.
            _varXmlDoc = _varXmlDoc.Replace("&", "&amp;")
            _varXmlDoc = _varXmlDoc.Replace("<", "&lt;")
            _varXmlDoc = _varXmlDoc.Replace(">", "&gt;")
            _varXmlDoc = _varXmlDoc.Replace("\", "&#92;") 'codificação para barra invertida, que pode ser ignorada por outro codificador

            Dim pk As String = "YOUR_EMP_PK"

            EscreveSoap(pk, ChaveHashMD5)

            If Not ExecutaWS(_varSoap) Then
                Return False
            End If

        Catch ex As Exception
            'Se der merda
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Builds the envelope by concatenation. Only _varXmlDoc is escaped beforehand, so EmpPK and
    ''' HashGerado must not contain "&lt;" or "&amp;". EmpCO and Texto are sent empty.
    ''' </summary>
    Sub EscreveSoap(ByVal EmpPK As String, ByVal HashGerado As String)

        Dim Soap As String = ""

        Soap += "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:inv=""InvoiCy"">"
        Soap += "<soapenv:Header/>"
        Soap += "<soapenv:Body>"
        Soap += "<inv:recepcao.Execute>"
        Soap += "<inv:Invoicyrecepcao>"
        Soap += "<inv:Cabecalho>"
        Soap += "<inv:EmpPK>" & EmpPK & "</inv:EmpPK>"
        Soap += "<inv:EmpCK>" & HashGerado & "</inv:EmpCK>"
        Soap += "<inv:EmpCO></inv:EmpCO>"
        Soap += "</inv:Cabecalho>"
        Soap += "<inv:Informacoes>"
        Soap += "<inv:Texto></inv:Texto>"
        Soap += "</inv:Informacoes>"
        Soap += "<inv:Dados>"
        Soap += "<inv:DadosItem>"
        Soap += "<inv:Documento>" & _varXmlDoc & "</inv:Documento>"
        Soap += "</inv:DadosItem>"
        Soap += "</inv:Dados>"
        Soap += "</inv:Invoicyrecepcao>"
        Soap += "</inv:recepcao.Execute>"
        Soap += "</soapenv:Body>"
        Soap += "</soapenv:Envelope>"

        _varSoap = Soap

    End Sub

    Private Function ExecutaWS(ByVal varSoap As String) As Boolean

        Try

            ' This class always posts to this one address and has no VarAmbiente.
            Dim httpWebRequest As HttpWebRequest = DirectCast(WebRequest.Create("https://homolog.invoicy.com.br/arecepcao.aspx?wsdl"), HttpWebRequest)
            httpWebRequest.Method = "POST"

            With httpWebRequest
                ' The body must be written and the stream closed before GetResponse. StreamWriter
                ' writes UTF-8 without a byte order mark.
                Dim stream As Stream = .GetRequestStream
                Dim writer As StreamWriter = New StreamWriter(stream)

                writer.Write(_varSoap)
                writer.Close()
                writer.Dispose()

                stream.Close()
                stream.Dispose()
            End With

            Try

                Dim HttpWResp As WebResponse = httpWebRequest.GetResponse
                Dim Answer As StreamReader = New StreamReader(HttpWResp.GetResponseStream)

                _varSoapRet = Answer.ReadToEnd.Trim.Replace(vbLf, "").Replace(vbTab, "")
                _varCodErro = 100

                Answer.Close()
                Answer.Dispose()

            Catch Wex As WebException

                ' Wex.Response is Nothing when no reply arrived, as with a timeout or a failed
                ' name lookup. The exception then thrown here reaches the outer Catch and gives
                ' 999.
                Dim httpResponse As HttpWebResponse = CType(Wex.Response, HttpWebResponse)
                Dim streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())

                _varSoapRet = streamReader.ReadToEnd()
                _varDescErro = "Falha na comunicação: " & VarSoapRet
                _varCodErro = 801

                streamReader.Close()
                streamReader.Dispose()

            End Try

        Catch ex As Exception
            _varCodErro = 999
            _varDescErro = ex.Message & ex.StackTrace
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns 32 lowercase hex digits: 16 MD5 bytes at two digits each, so byte 10 gives "0a".
    ''' </summary>
    Private Function GeraHashMD5() As String

        ' Create a new instance of the MD5 object.
        Dim md5Hasher As MD5 = MD5.Create()
        Dim strChaveCliente As String

        ' Convert the input string to a byte array and compute the hash.
        strChaveCliente = "YOUR_EMP_CK_KEY"
        ' Hashes the key prefix joined to the document as it is at this point, minified but not
        ' yet entity-escaped. Here the prefix comes from strChaveCliente.
        Dim data As Byte() = md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(strChaveCliente & VarXmlDoc.Trim))

        ' Create a new Stringbuilder to collect the bytes and create a string.
        Dim sBuilder As New StringBuilder()

        ' Loop through each byte of the hashed data and format each one as a hexadecimal string.
        Dim i As Integer
        For i = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("x2"))
        Next i

        ' Return the hexadecimal string.
        Return sBuilder.ToString()

    End Function

End Class
