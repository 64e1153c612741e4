' Sends the caller's XML document to a SOAP web service's ConsultaDocXML operation to query it, in
' one HTTP POST with no retry. The flow runs from ConsultaNotaXml through EnviarRequisição to
' ExecutaWS, which wraps VarXmlDoc in a SOAP envelope and posts it. The request is built by
' CreateWebRequest, and the unparsed response body is stored in VarSoapRet. On any exception
' ExecutaWS sets VarCodErro to 999 and VarDescErro to the message followed by the stack trace,
' then returns False.
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.IO


Public Class c_Fazenda_Consulta

    Private _varXmlDoc As String
    Private _varSoapRet As String
    Private _varCodErro As Integer
    Private _varDescErro As String

    Public Property VarXmlDoc() As String
        Get
            Return _varXmlDoc
        End Get
        Set(value As String)
            _varXmlDoc = value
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


    Public Function ConsultaNotaXml() As Boolean
        If EnviarRequisição() = True Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Because ExecutaWS handles its own exceptions, this catch is reached only by errors that
    ''' escape it, and it adds no error details.
    ''' </summary>
    Private Function EnviarRequisição() As Boolean
        Try
            ''--consulta um doc pela Chave

            If ExecutaWS() = False Then
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function ExecutaWS() As Boolean
        Try

            Dim request As HttpWebRequest = CreateWebRequest()
            Dim SoapEnvelopeXml As New XmlDocument()
            ' The caller's XML becomes child markup of varXML rather than escaped text. Invalid or
            ' declaration-bearing input makes LoadXml throw, which ends in the catch with code
            ' 999.
            SoapEnvelopeXml.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf &
                "                <soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" & vbCrLf &
                "                  <soap:Body>" & vbCrLf &
                "                    <ConsultaDocXML xmlns=""http://tempuri.org/""><varXML>" + _varXmlDoc & "</varXML></ConsultaDocXML>" & vbCrLf &
                "                  </soap:Body>" & vbCrLf &
                "                </soap:Envelope>")

            Using reqStream As Stream = request.GetRequestStream()
                ' The envelope is written in the encoding its declaration names, utf-8, consistent
                ' with the content type header. Using closes the stream before the response is
                ' read.
                SoapEnvelopeXml.Save(reqStream)
            End Using

            ''--chama webservice
            Using response As WebResponse = request.GetResponse()
                Using rd As StreamReader = New StreamReader(response.GetResponseStream())

                    ' The reply is kept verbatim as a string, SOAP envelope and all. HTTP error
                    ' statuses raise from GetResponse and do not reach this line.
                    _varSoapRet = rd.ReadToEnd()

                End Using
            End Using
        Catch ex As Exception

            ' These are set only here and never cleared, so after a success they may still show an
            ' older failure.
            _varCodErro = 999
            _varDescErro = ex.Message + ex.StackTrace

            Return False
        End Try

        Return True

    End Function

    Public Function CreateWebRequest() As HttpWebRequest
        ' The SOAPAction header and the ConsultaDocXML body element must name the same operation,
        ' or the service cannot route the call.
        Dim varRequest As HttpWebRequest = DirectCast(WebRequest.Create("http://nfe.servidor.example/WSRecebeXML.asmx?op=ConsultaDocXML"), HttpWebRequest)

        varRequest.Headers.Add("SOAPAction", """http://tempuri.org/ConsultaDocXML""")
        varRequest.ContentType = "text/xml;charset=""utf-8"""
        varRequest.Accept = "text/xml"
        varRequest.Method = "POST"
        Return varRequest
    End Function

End Class
