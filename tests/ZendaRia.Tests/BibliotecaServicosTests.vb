Imports ZendaRia.cFuncoes

''' <summary>
''' The web-service clients nobody in the program calls, each run once against the
''' stand-ins of the maker's server (nfe.servidor.example) and of Invoicy.
''' </summary>
Public Class BibliotecaServicosTests

    ''' <summary>
    ''' 11222333000181 carries valid CNPJ check digits, so documents fail only where a test wants
    ''' them to.
    ''' </summary>
    Const Cnpj As String = "11222333000181"

    ''' <summary>A number of its own for each document, so each run sends new ones.</summary>
    Shared Function Numero() As String
        ' The Static value is set once per process, from seconds since year 1 kept below 900000000
        ' so it fits nine digits. Each call adds one, so documents within a run never share a
        ' number, and a later run starts from a later second.
        Static n As Long = Date.Now.Ticks \ 10000000 Mod 900000000
        n += 1
        Return n.ToString()
    End Function

    Shared Function Envio(nNF As String, Optional modelo As String = "NFCe") As String
        ' mod is 55 for NFe and 65 otherwise. dhEmi uses the current local time with a fixed
        ' -03:00 offset. tpAmb 2 marks the document as a test issue.
        Return "<Envio><ModeloDocumento>" & modelo & "</ModeloDocumento><Versao>4.00</Versao><ide><cUF>35</cUF><cNF>00004321</cNF>" &
               "<mod>" & If(modelo = "NFe", "55", "65") & "</mod><serie>1</serie><nNF>" & nNF & "</nNF>" &
               "<dhEmi>" & Date.Now.ToString("yyyy-MM-ddTHH:mm:ss") & "-03:00</dhEmi><tpEmis>1</tpEmis><tpAmb>2</tpAmb></ide>" &
               "<emit><CNPJ_emit>" & Cnpj & "</CNPJ_emit><xNome>Loja Exemplo Ltda</xNome></emit><total><vNF>10.50</vNF></total></Envio>"
    End Function

    Shared Function Evento(chave As String, descricao As String, Optional extra As String = "") As String
        ' extra is inserted before <Evento>. The justification and correction texts carry escaped
        ' < and a backslash so the tests can check they arrive unchanged.
        Return "<EnvioEvento><ModeloDocumento>NFe</ModeloDocumento><Versao>4.00</Versao>" & extra & "<Evento><CNPJ_emit>" & Cnpj &
               "</CNPJ_emit><DocChaAcesso>" & chave & "</DocChaAcesso><EveDesc>" & descricao & "</EveDesc>" &
               "<EvexJust>Teste da biblioteca de servicos &lt;1&gt;</EvexJust><EvexCorrecao>Correcao do endereco: Rua A\B n &lt; 10</EvexCorrecao></Evento></EnvioEvento>"
    End Function

    ''' <summary>The last document with that root that the Invoicy stand-in received.</summary>
    Shared Function Recebido(raiz As String) As String
        Dim pasta = Path.Combine(Environment.GetEnvironmentVariable("STANDIN_DIR"), "invoicy", "documentos")
        Return IO.File.ReadAllText(Directory.GetFiles(pasta, "*-" & raiz & ".xml").Max())
    End Function

    ''' <summary>The Documento that Invoicy carries in the CDATA section of its reply.</summary>
    Shared Function Situacao(soapRet As String, Optional campo As String = "SitCodigo") As String
        ' The outer call takes the text of Documento, the XML inside the CDATA section. The inner
        ' call then reads campo from that text.
        Return cXML.Get_InnerText(cXML.Get_InnerText(soapRet, "Documento"), campo)
    End Function

    <Fact>
    Sub Fazenda_envia_consulta_protocolo_e_cancela()
        Dim n = Numero()
        Dim envia As New c_Fazenda_Envio With {.VarXmlDoc = Envio(n)}
        Assert.True(envia.EnviaNotaXml(), envia.VarDescErro)
        Assert.Equal("100", cXML.Get_InnerText(envia.VarSoapRet, "cStat"))
        Dim chave = cXML.Get_InnerText(envia.VarSoapRet, "chNFe")
        ' An access key is 44 digits, and later steps reuse it.
        Assert.Equal(44, chave.Length)

        Dim consulta As New c_Fazenda_Consulta With {.VarXmlDoc = "<Consultar><DocChaAcesso>" & chave & "</DocChaAcesso></Consultar>"}
        Assert.True(consulta.ConsultaNotaXml(), consulta.VarDescErro)
        Assert.Equal("100", cXML.Get_InnerText(consulta.VarSoapRet, "cStat"))

        Dim protocolo As New c_Fazenda_ConsProt With {.VarCnpj = Cnpj, .VarTipoDoc = "NFCe", .VarDocNumero = n, .VarDocSerie = "1"}
        ' Run twice on the same object to show that a repeated call returns the same key and does
        ' not depend on state left by the first call.
        For vez = 1 To 2
            Assert.True(protocolo.ConsultaProtXml(), protocolo.VarDescErro)
            Assert.Equal(chave, cXML.Get_InnerText(protocolo.VarSoapRet, "chNFe"))
        Next
        ' The protocol found by number must match the one returned when the note was sent.
        Assert.Equal(cXML.Get_InnerText(envia.VarSoapRet, "nProt"), cXML.Get_InnerText(protocolo.VarSoapRet, "nProt"))

        Dim cancela As New c_Fazenda_Cancelamento With {.VarXmlDoc = Evento(chave, "Cancelamento")}
        Assert.True(cancela.CancelaNotaXml(), cancela.VarDescErro)
        Assert.Equal("135", cXML.Get_InnerText(cancela.VarSoapRet, "cStat"))
    End Sub

    <Fact>
    Sub Fazenda_falha_com_999_sem_enviar_documento_malformado()
        Dim envia As New c_Fazenda_Envio With {.VarXmlDoc = "<Envio><ide>"}
        ' The malformed XML fails before anything is sent: code 999 and VarSoapRet still Nothing.
        ' A lookup for an unknown number still returns True, with the service's 217 status in the
        ' reply.
        Assert.False(envia.EnviaNotaXml())
        Assert.Equal(999, envia.VarCodErro)
        Assert.Null(envia.VarSoapRet)
        Dim protocolo As New c_Fazenda_ConsProt With {.VarCnpj = Cnpj, .VarTipoDoc = "NFe", .VarDocNumero = "999999999", .VarDocSerie = "7"}
        Assert.True(protocolo.ConsultaProtXml())
        Assert.Equal("NFe", protocolo.VarTipoDoc)
        Assert.Equal("217", cXML.Get_InnerText(protocolo.VarSoapRet, "cStat"))
    End Sub

    <Fact>
    Sub wsBH_cliente_do_App_config_envia_documento()
        ' The parameterless constructor takes the endpoint from App.config, which this line
        ' checks.
        Dim cliente As New wsBH.WSRecebeXMLSoapClient()
        Assert.Equal("http://nfe.servidor.example/WSRecebeXML.asmx", cliente.Endpoint.Address.Uri.ToString())
        Assert.Equal("Hello World", cliente.HelloWorld())
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(Envio(Numero(), "NFe"))
        Dim resposta = cliente.EnviaDocXML(doc.DocumentElement)
        Assert.Equal("100", cXML.Get_InnerText(resposta.OuterXml, "cStat"))
        cliente.Close()
    End Sub

    <Fact>
    Sub Migrate_carta_consulta_cancela_e_inutiliza()
        ' Texts with "<" and "\", which must reach the service as written.
        Dim autoriza As New c_Migrate_Envio With {.VarAmbiente = "2", .VarChaveCliente = "cliente-teste",
            .VarXmlDoc = Envio(Numero(), "NFe").Replace("Loja Exemplo Ltda", "Loja A\B &lt;Matriz&gt;")}
        Assert.True(autoriza.EnviaNotaXml(), autoriza.VarDescErro)
        Dim chave = Situacao(autoriza.VarSoapRet, "DocChaAcesso")
        Assert.Equal(44, chave.Length)
        Assert.Contains("<xNome>Loja A\B &lt;Matriz&gt;</xNome>", Recebido("Envio"))

        Dim carta As New c_Migrate_CartaCorrecao With {.VarAmbiente = "2", .VarChaveCliente = "cliente-teste", .VarXmlDoc = Evento(chave, "Carta de Correcao")}
        Assert.True(carta.CartaCorrecaoXML(), carta.VarDescErro)
        Assert.Equal(100, carta.VarCodErro)
        Assert.Equal("135", Situacao(carta.VarSoapRet))
        Assert.Contains("Rua A\B n &lt; 10", Recebido("EnvioEvento"))

        Dim consulta As New c_WSConsulta With {.VarAmbiente = "1", .VarChaveCliente = "cliente-teste",
            .VarXmlDoc = "<Consulta><DocChaAcesso>" & chave & "</DocChaAcesso></Consulta>", .VarXmlParametros = "<Parametros><XML>S</XML></Parametros>"}
        Assert.True(consulta.ConsultaResumoXML(), consulta.VarDescErro)
        Assert.Equal("100", Situacao(consulta.VarSoapRet))
        Assert.Contains(chave, Text.Encoding.UTF8.GetString(Convert.FromBase64String(Situacao(consulta.VarSoapRet, "DocXMLBase64"))))

        Dim cancela As New c_Migrate_Cancelamento With {.VarAmbiente = "2", .VarChaveCliente = "cliente-teste",
            .VarXmlDoc = Evento(chave, "Cancelamento", "<ChaveAcesso>cliente-teste</ChaveAcesso>")}
        Assert.True(cancela.CancelaNotaXml(), cancela.VarDescErro)
        Assert.Equal("135", Situacao(cancela.VarSoapRet))

        Dim n = Numero()
        ' Start and end are the same fresh number, so exactly one number is voided. 102 is the
        ' status the assertion expects.
        Dim inutiliza As New c_Migrate_Inutilizacao With {.VarXmlDoc = "<Inutilizacao><CNPJ_emit>" & Cnpj & "</CNPJ_emit><cUF>35</cUF><mod>55</mod>" &
            "<serie>9</serie><nNFIni>" & n & "</nNFIni><nNFFin>" & n & "</nNFFin><tpAmb>2</tpAmb><xJust>Numeracao pulada no teste &lt;2&gt;</xJust></Inutilizacao>"}
        Assert.True(inutiliza.InutilizacaoXML(), inutiliza.VarDescErro)
        Assert.Equal("102", Situacao(inutiliza.VarSoapRet))
    End Sub

    <Fact>
    Sub Migrate_recusa_ambiente_desconhecido_e_documento_malformado()
        ' Ambiente 3 is refused with code 999, as is consulta's unclosed <Parametros>.
        Dim cancela As New c_Migrate_Cancelamento With {.VarAmbiente = "3", .VarChaveCliente = "x", .VarXmlDoc = Evento(New String("1"c, 44), "Cancelamento")}
        Assert.False(cancela.CancelaNotaXml())
        Assert.Equal(999, cancela.VarCodErro)
        Dim consulta As New c_WSConsulta With {.VarAmbiente = "2", .VarXmlDoc = "<Consulta/>", .VarXmlParametros = "<Parametros>"}
        Assert.False(consulta.ConsultaResumoXML())
        Assert.Equal(999, consulta.VarCodErro)
    End Sub

End Class
