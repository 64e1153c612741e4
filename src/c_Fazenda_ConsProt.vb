' Asks a SOAP web service's ConsultaChaveArqXML operation about a document identified by CNPJ,
' document model, number and series, in one HTTP POST. The caller sets VarCnpj, VarTipoDoc,
' VarDocNumero and VarDocSerie, then calls ConsultaProtXml, which goes through EnviarRequisição to
' the private ExecutaWS. ExecutaWS first maps the document type to a model code, then builds the
' envelope from the four values. It posts the envelope with the request from CreateWebRequest and
' keeps the raw reply in VarSoapRet. Any failure sets VarCodErro to 999, puts the message plus
' stack trace in VarDescErro, and returns False.
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.IO


Public Class c_Fazenda_ConsProt

    ''' <summary>
    ''' These four inputs are sent as element text. One that was never set is Nothing and becomes an
    ''' empty element.
    ''' </summary>
    Private _varCnpj As String
    Private _varTipoDoc As String
    Private _varDocNumero As String
    Private _varDocSerie As String

    Private _varSoapRet As String
    Private _varCodErro As Integer
    Private _varDescErro As String

    Public Property VarCnpj() As String
        Get
            Return _varCnpj
        End Get
        Set(value As String)
            _varCnpj = value
        End Set
    End Property

    Public Property VarTipoDoc() As String
        Get
            Return _varTipoDoc
        End Get
        Set(value As String)
            _varTipoDoc = value
        End Set
    End Property

    Public Property VarDocNumero() As String
        Get
            Return _varDocNumero
        End Get
        Set(value As String)
            _varDocNumero = value
        End Set
    End Property

    Public Property VarDocSerie() As String
        Get
            Return _varDocSerie
        End Get
        Set(value As String)
            _varDocSerie = value
        End Set
    End Property

    Public ReadOnly Property VarSoapRet() As String
        Get
            Return _varSoapRet
        End Get
    End Property

    Public ReadOnly Property VarCodErro() As Integer
        Get
            Return _varCodErro
        End Get
    End Property
    Public ReadOnly Property VarDescErro() As String
        Get
            Return _varDescErro
        End Get

    End Property

    Public Function ConsultaProtXml() As Boolean
        If EnviarRequisição() = True Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' ExecutaWS already catches its own errors and fills VarCodErro and VarDescErro, so this
    ''' wrapper only adds a final False for anything that still escapes.
    ''' </summary>
    Private Function EnviarRequisição() As Boolean

        Try
            ''--consulta um doc pela Chave e Número

            If ExecutaWS() = False Then
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Private Function ExecutaWS() As Boolean

        ''--formata tipo de doc
        Dim varModelo As String
        If VarTipoDoc = "NFCe" Then
            ' Only the exact text "NFCe" maps to 65; anything else, Nothing included, sends 55.
            ' The property keeps what the caller set, so a repeat call sends the same model.
            varModelo = "65"
        Else
            varModelo = "55"
        End If

        Try

            Dim request As HttpWebRequest = CreateWebRequest()
            Dim SoapEnvelopeXml As New XmlDocument()
            ' Values are concatenated without escaping, so an & or < in CNPJ, number or series
            ' makes LoadXml throw and the call fails with 999. For example, VarTipoDoc NFCe,
            ' number 10 and series 1 give TipoDoc 65, DocNumero 10 and DocSerie 1.
            SoapEnvelopeXml.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                    "<soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
                                     "<soap:Body>" &
                                      "<ConsultaChaveArqXML xmlns=""http://tempuri.org/"">" &
                                       "<CNPJ>" & _varCnpj & "</CNPJ>" &
                                       "<TipoDoc>" & varModelo & "</TipoDoc>" &
                                       "<DocNumero>" & _varDocNumero & "</DocNumero>" &
                                       "<DocSerie>" & _varDocSerie & "</DocSerie>" &
                                      "</ConsultaChaveArqXML>" &
                                     "</soap:Body>" &
                                    "</soap:Envelope>")

            ' The request stream is closed by Using before GetResponse, which completes the POST
            ' and waits for the reply.
            Using reqStream As Stream = request.GetRequestStream()
                SoapEnvelopeXml.Save(reqStream)
            End Using

            Using response As WebResponse = request.GetResponse()
                Using rd As StreamReader = New StreamReader(response.GetResponseStream())

                    ' The full response text is stored, envelope included, for the caller to
                    ' parse. A non-success HTTP status throws from GetResponse instead.
                    _varSoapRet = rd.ReadToEnd()

                End Using
            End Using
        Catch ex As Exception

            ' The message and stack trace are joined with no separator between them.
            _varCodErro = 999
            _varDescErro = ex.Message + ex.StackTrace

            Return False
        End Try

        Return True

    End Function

    Public Function CreateWebRequest() As HttpWebRequest
        ' This request targets the WSArquivoXML service rather than WSRecebeXML. The SOAPAction
        ' below must name the same ConsultaChaveArqXML operation as the body element.
        Dim varRequest As HttpWebRequest = DirectCast(WebRequest.Create("http://nfe.servidor.example/WSArquivoXML.asmx?op=ConsultaChaveArqXML"), HttpWebRequest)


        varRequest.Headers.Add("SOAPAction", """http://tempuri.org/ConsultaChaveArqXML""")
        varRequest.ContentType = "text/xml;charset=""utf-8"""
        varRequest.Accept = "text/xml"
        varRequest.Method = "POST"
        Return varRequest
    End Function

End Class
