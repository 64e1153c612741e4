' Sends an XML document to a remote reception web service over SOAP and records the reply. A
' caller sets the client key, the XML and the environment, then calls EnviaNotaXml. That call
' compacts the XML, hashes it with the client key, escapes it, wraps it in an envelope and posts
' it. The outcome is then read from VarSoapRet, VarCodErro and VarDescErro, which keep whatever
' the last call that set them left there.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Security.Cryptography

Public Class c_Migrate_Envio
    Private _varSoap As String
    Private _varChaveCliente As String
    Private _varXmlDoc As String
    Private _varAmbiente As String

    ''' <summary>
    ''' Result fields are filled only by ExecutaWS: 100 when a reply is read, 801 when the server
    ''' answers with an HTTP error, and 999 on any other failure. None of them is reset before a new
    ''' send.
    ''' </summary>
    Private _varSoapRet As String
    Private _varCodErro As Integer
    Private _varDescErro As String

    Public Property VarChaveCliente As String
        Get
            Return _varChaveCliente
        End Get
        Set(value As String)
            _varChaveCliente = value
        End Set
    End Property

    Public ReadOnly Property VarSoapRet As String
        Get
            Return _varSoapRet
        End Get
    End Property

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

    Public Property VarXmlDoc As String
        Get
            Return _varXmlDoc
        End Get
        Set(value As String)
            _varXmlDoc = value
        End Set
    End Property

    Public Property VarAmbiente As String
        Get
            Return _varAmbiente
        End Get
        Set(value As String)
            _varAmbiente = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when any step fails. Failures before the post, such as malformed XML, leave
    ''' the error fields from earlier calls unchanged.
    ''' </summary>
    Public Function EnviaNotaXml() As Boolean
        If EnviarRequisicao() Then
            Return True
        Else
            Return False
        End If
    End Function



    ''' <summary>
    ''' Envia a requisição de envio do documento eletrônico para o site da invoicy
    ''' </summary>

    Private Function EnviarRequisicao() As Boolean

        Try

            ' Parsing throws on malformed XML, which the Catch below turns into False.
            ' DisableFormatting drops the indentation whitespace between elements.
            VarXmlDoc = XElement.Parse(VarXmlDoc).ToString(SaveOptions.DisableFormatting)
            VarXmlDoc = VarXmlDoc.Replace("\", "&#92;")
            ' The hash is taken right after this, on the compact unescaped form. The escaping
            ' further down comes later, so it does not change the digest.
            VarXmlDoc = VarXmlDoc.Replace("&gt;", ">")

            'Pega o hashgerado pela chave do cliente configurada + a requisição
            Dim ChaveHashMD5 As String = GeraHashMD5()

            VarXmlDoc = VarXmlDoc.Replace("(?ism)(?<=>)[^a-z|0-9]*(?=<)", "")

            ' Escapes the markup so the whole document travels as text inside inv:Documento
            ' instead of as child elements. "&" goes first, so every entity already in the text
            ' is escaped again, e.g. "&lt;" becomes "&amp;lt;".
            VarXmlDoc = VarXmlDoc.Replace("&", "&amp;")
            VarXmlDoc = VarXmlDoc.Replace("<", "&lt;")
            VarXmlDoc = VarXmlDoc.Replace(">", "&gt;")
            VarXmlDoc = VarXmlDoc.Replace("\", "&#92;")


            'Monta e configura o soap que vai ser enviado ao serviço
            Dim pk As String = "YOUR_EMP_PK"

            ' EscreveSoap reads VarXmlDoc, so it must run after the escaping above. The finished
            ' envelope is stored in _varSoap for ExecutaWS.
            EscreveSoap(pk, ChaveHashMD5)

            If Not ExecutaWS(_varSoap) Then
                'Retorna o erro 
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Concatenates the envelope around the current VarXmlDoc without escaping it. Callers must
    ''' escape the document first, or its markup would become child elements of inv:Documento.
    ''' </summary>
    Public Sub EscreveSoap(EmpPK As String, HashGerado As String)

        Dim txtSoap As String = ""

        txtSoap &= "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:inv=""InvoiCy"">"
        txtSoap &= "<soapenv:Header/>"
        txtSoap &= "<soapenv:Body>"
        txtSoap &= "<inv:recepcao.Execute>"
        txtSoap &= "<inv:Invoicyrecepcao>"
        txtSoap &= "<inv:Cabecalho>"
        txtSoap &= "<inv:EmpPK>" & EmpPK & "</inv:EmpPK>"
        txtSoap &= "<inv:EmpCK>" & HashGerado & "</inv:EmpCK>"
        txtSoap &= "<inv:EmpCO></inv:EmpCO>"
        txtSoap &= "</inv:Cabecalho>"
        txtSoap &= "<inv:Informacoes>"
        txtSoap &= "<inv:Texto></inv:Texto>"
        txtSoap &= "</inv:Informacoes>"
        txtSoap &= "<inv:Dados>"
        txtSoap &= "<inv:DadosItem>"
        txtSoap &= "<inv:Documento>" & VarXmlDoc & "</inv:Documento>"
        txtSoap &= "</inv:DadosItem>"
        txtSoap &= "</inv:Dados>"
        txtSoap &= "</inv:Invoicyrecepcao>"
        txtSoap &= "</inv:recepcao.Execute>"
        txtSoap &= "</soapenv:Body>"
        txtSoap &= "</soapenv:Envelope>"

        _varSoap = txtSoap
    End Sub

    ''' <summary>
    ''' Envia o Request para o serviço da Invoicy
    ''' </summary>

    Private Function ExecutaWS(varSoap As String) As Boolean
        Dim hwr As HttpWebRequest = Nothing

        Try

            ' Any value other than "1" (production host) or "2" (homolog host) leaves hwr as
            ' Nothing. The next line then throws, and the outer Catch records code 999.
            If _varAmbiente = "1" Then

                hwr = WebRequest.Create("https://app.invoicy.com.br/arecepcao.aspx?wsdl")
            ElseIf _varAmbiente = "2" Then

                hwr = WebRequest.Create("https://homolog.invoicy.com.br/arecepcao.aspx?wsdl")

            End If

            hwr.Method = "POST"
            Dim stream As Stream = hwr.GetRequestStream()
            Dim stw As StreamWriter = New StreamWriter(stream)

            stw.Write(_varSoap)

            ' Closing the writer flushes the body into the request stream, so GetResponse is
            ' reached only after the whole body is written.
            stw.Close()
            stw.Dispose()

            stream.Close()
            stream.Dispose()

            Try
                Dim iwr As WebResponse = hwr.GetResponse()
                Dim tr As StreamReader = New StreamReader(iwr.GetResponseStream())

                ' Only line feeds and tabs are stripped, so carriage returns inside the reply
                ' stay.
                _varSoapRet = tr.ReadToEnd().Trim()
                _varSoapRet = _varSoapRet.Replace(vbLf, "")
                _varSoapRet = _varSoapRet.Replace(vbTab, "")

                _varCodErro = 100

                tr.Close()
                tr.Dispose()

            Catch Ex As System.Net.WebException
                ' Ex.Response is Nothing when no reply arrived. The exception then thrown here
                ' falls through to the outer Catch, giving 999 instead of 801.
                Dim httpResponse As HttpWebResponse = Ex.Response
                Dim tr As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _varSoapRet = tr.ReadToEnd()

                _varDescErro = "Falha na comunicação: " & VarSoapRet
                _varCodErro = 801
                tr.Close()
                tr.Dispose()

                Return False
            End Try
        Catch ex As Exception
            _varCodErro = 999
            _varDescErro = ex.Message & ex.StackTrace
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Gera o hash com base nos dados do arquivo xml
    ''' </summary>

    Private Function GeraHashMD5() As String
        Dim hasher As MD5 = MD5.Create()
        ' The digest covers the UTF-8 bytes of the client key followed directly by the trimmed
        ' XML, with no separator between them.
        Dim dbytes As Byte() = hasher.ComputeHash(Encoding.UTF8.GetBytes(_varChaveCliente & VarXmlDoc.Trim()))
        Dim hash As New StringBuilder()

        Dim i As Integer
        For i = 0 To dbytes.Length - 1
            ' "x2" writes each byte as two lowercase hex digits, for example 10 becomes "0a", so
            ' the 16 MD5 bytes give a 32-character string.
            hash.Append(dbytes(i).ToString("x2"))
        Next

        Return hash.ToString()
    End Function

End Class
