Imports System.IO
Imports ZendaRia.cFuncoes

''' <summary>
''' The connector behind NFe_VeltaTia.Conector. It sends, queries, cancels and requests documents
''' through the ACBr classes (the maker's server), or sends through c_Migrate_Envio, and keeps what
''' came back in the Retorno_ fields.
''' Reply of the maker's server (Retorno_WS), one root element:
''' &lt;retorno&gt;
'''   &lt;Codigo&gt;     "00" send, query or cancel processed; "01" document returned by DFe_XML;
'''                  any other code: not processed, with the reason in &lt;Descricao&gt;
'''   &lt;Descricao&gt;
'''   &lt;cStat&gt;, &lt;xMotivo&gt;  situation of the document: 100 authorized, 204 duplicate (xMotivo
'''                  carries "[chNFe:key]"), 135 cancel registered, 217 unknown key
'''   &lt;chNFe&gt;, &lt;nProt&gt;
'''   &lt;nfeProc&gt;    the authorized or requested document (SEFAZ layout), when there is one
''' &lt;/retorno&gt;
''' A Migrate reply is read into the same fields from its CDATA Documento: Codigo 100 gives "00",
''' SitCodigo and SitDescricao the situation, DocXMLBase64 the document.
''' When a call fails, Retorno_WS_Codigo holds the class's VarCodErro.
''' </summary>
Public Class c_Conector

    Public Doc_PNxml As XDocument
    Public varDestinoWS As String = "ACBr"

    Public Retorno_WS As XDocument
    Public Retorno_WS_Codigo As String = ""
    Public Retorno_Situacao_Codigo As String = ""
    Public Retorno_Situacao_Mensagem As String = ""
    Public Retorno_DocumentoXML As XDocument
    Public Path_DocumentoXML As String = ""

    Private _varPastaXML As String = "C:\VeltaTia\Conector\Arquivos\XML\"

    ''' <summary>
    ''' varDestino "Migrate" sends through c_Migrate_Envio; anything else (1) through ACBr.
    ''' </summary>
    Public Sub Envia_DFe(varDestino As String)
        Limpa_Retorno()

        If varDestino = "Migrate" Then
            varDestinoWS = "Migrate"
            Dim varMigrate As New c_Migrate_Envio
            varMigrate.VarChaveCliente = cXML.Get_InnerText(Doc_PNxml.ToString, "ChaveAcesso")
            varMigrate.VarAmbiente = cXML.Get_InnerText(Doc_PNxml.ToString, "tpAmb")
            varMigrate.VarXmlDoc = Doc_PNxml.ToString
            If varMigrate.EnviaNotaXml Then Le_RetornoMigrate(varMigrate.VarSoapRet) Else Retorno_WS_Codigo = varMigrate.VarCodErro
        Else
            Dim varACBr As New c_ACBr_Envio
            varACBr.VarXmlDoc = Doc_PNxml.ToString
            If varACBr.EnviaNotaXml Then Le_Retorno(varACBr.VarSoapRet) Else Retorno_WS_Codigo = varACBr.VarCodErro
        End If
    End Sub

    Public Function Consulta_DFe(varChave As String) As Boolean
        Limpa_Retorno()
        Dim varACBr As New c_ACBr_Consulta
        varACBr.VarXmlDoc = Pedido_Chave("Consultar", varChave)
        If Not varACBr.ConsultaNotaXml Then
            Retorno_WS_Codigo = varACBr.VarCodErro
            Return False
        End If
        Le_Retorno(varACBr.VarSoapRet)
        Return True
    End Function

    Public Sub Cancela_DFe(varChave As String)
        Limpa_Retorno()
        Dim varACBr As New c_ACBr_Cancelamento
        varACBr.VarXmlDoc = Pedido_Chave("EnvioEvento", varChave)
        If varACBr.CancelaNotaXml Then Le_Retorno(varACBr.VarSoapRet) Else Retorno_WS_Codigo = varACBr.VarCodErro
    End Sub

    ''' <summary>
    ''' Requests an already registered document by its key (DFe_XML); "01" when it came back.
    ''' </summary>
    Public Sub Solicita_DFe(varChave As String)
        Limpa_Retorno()
        Try
            Dim varCliente As New CalsaRex.CalsaRexSoapClient
            varCliente.Open()
            Dim varResultado As Xml.XmlNode = varCliente.DFe_XML(varChave)
            varCliente.Close()
            Le_Retorno(varResultado.OuterXml)
        Catch ex As Exception
            c_ExecutaWS.GeraLogWS("Err DFe : " & Mid(ex.Message, 1, 50))
            Retorno_WS_Codigo = "999"
        End Try
    End Sub

    Private Sub Limpa_Retorno()
        Retorno_WS = Nothing
        Retorno_WS_Codigo = ""
        Retorno_Situacao_Codigo = ""
        Retorno_Situacao_Mensagem = ""
        Retorno_DocumentoXML = Nothing
        Path_DocumentoXML = ""
    End Sub

    Private Function Pedido_Chave(varRaiz As String, varChave As String) As String
        Return New XElement(varRaiz, New XElement("DocChaAcesso", varChave)).ToString
    End Function

    Private Sub Le_Retorno(varRetorno As String)
        Retorno_WS = XDocument.Parse(varRetorno)
        Retorno_WS_Codigo = cXML.Get_InnerText(varRetorno, "Codigo")
        Retorno_Situacao_Codigo = cXML.Get_InnerText(varRetorno, "cStat")
        Retorno_Situacao_Mensagem = cXML.Get_InnerText(varRetorno, "xMotivo")

        Dim varProc = Retorno_WS.Root.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "nfeProc")
        If varProc IsNot Nothing Then Guarda_Documento(New XDocument(varProc), cXML.Get_InnerText(varRetorno, "chNFe"))
    End Sub

    Private Sub Le_RetornoMigrate(varSoapRet As String)
        Dim varResposta = XDocument.Parse(varSoapRet)
        Dim varCData = varResposta.DescendantNodes().OfType(Of XCData)().FirstOrDefault()

        If cXML.Get_InnerText(varSoapRet, "Codigo") <> "100" Or varCData Is Nothing Then
            Retorno_WS = varResposta
            Retorno_WS_Codigo = cXML.Get_InnerText(varSoapRet, "Codigo")
            Retorno_Situacao_Mensagem = cXML.Get_InnerText(varSoapRet, "Descricao")
            Exit Sub
        End If

        Retorno_WS = XDocument.Parse(varCData.Value)
        Retorno_WS_Codigo = "00"
        Retorno_Situacao_Codigo = cXML.Get_InnerText(varCData.Value, "SitCodigo")
        Retorno_Situacao_Mensagem = cXML.Get_InnerText(varCData.Value, "SitDescricao")

        Dim varXMLBase64 = cXML.Get_InnerText(varCData.Value, "DocXMLBase64")
        If varXMLBase64 <> "" Then
            Dim varDocumento = XDocument.Parse(Text.Encoding.UTF8.GetString(Convert.FromBase64String(varXMLBase64)))
            Guarda_Documento(varDocumento, cXML.Get_InnerText(varCData.Value, "DocChaAcesso"))
        End If
    End Sub

    ''' <summary>
    ''' Keeps the document and writes it to the XML folder as "key-nfe.xml".
    ''' </summary>
    Private Sub Guarda_Documento(varDocumento As XDocument, varChave As String)
        Retorno_DocumentoXML = varDocumento
        Directory.CreateDirectory(_varPastaXML)
        Path_DocumentoXML = _varPastaXML & varChave & "-nfe.xml"
        varDocumento.Save(Path_DocumentoXML)
    End Sub

End Class
