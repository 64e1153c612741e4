Imports ZendaRia.cFuncoes

''' <summary>
''' Exercises the NF-e reading and helper routines with xUnit facts: reading XML from a file and
''' from the connector's already-loaded document, the key-derived password, first-element text
''' lookup, number, date and currency formatting, JSON escaping and POST, and amounts in words. Each
''' fact builds its own objects. NfeProc is the shared piece, producing a minimal nfeProc document
''' whose Id attribute, dest fragment and protocol key vary per case. The POST fact needs the HTTP
''' service at the given URL to be reachable.
''' </summary>
Public Class ModeloTests

    Const Chave As String = "35261211222333000181650010000012341000043217"

    ''' <summary>
    ''' The id text is spliced right after "infNFe", so a non-empty value must start with a space.
    ''' dest is raw XML and may be empty, and chNFe fills the protocol key, so passing "" for id
    ''' leaves the key available only from protNFe.
    ''' </summary>
    Shared Function NfeProc(id As String, dest As String, chNFe As String) As String
        Return "<nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""4.00""><NFe><infNFe" & id & " versao=""4.00""><ide><cUF>35</cUF>" &
               "<nNF>1234</nNF><dhEmi>2026-12-15T10:00:00-03:00</dhEmi></ide><emit><CNPJ>11222333000181</CNPJ><xNome>Loja Exemplo Ltda</xNome></emit>" &
               dest & "<total><ICMSTot><vNF>10.50</vNF></ICMSTot></total></infNFe></NFe><protNFe versao=""4.00""><infProt><chNFe>" & chNFe &
               "</chNFe><cStat>100</cStat></infProt></protNFe></nfeProc>"
    End Function

    <Fact>
    Sub LeiaXML_le_o_arquivo_e_o_documento_do_conector()
        Dim arquivo = Path.Combine(Path.GetTempPath(), "nfeProc-teste.xml")
        ' Here the key comes from the Id attribute, while protNFe's chNFe is left empty.
        IO.File.WriteAllText(arquivo, NfeProc(" Id=""NFe" & Chave & """", "<dest><xNome>Cliente Exemplo</xNome><email>cliente@example.com</email></dest>", ""))
        Dim nfe As New NFe_VeltaTia
        nfe.LeiaXML(arquivo)
        Assert.Equal({Chave, "1234", "2026-12-15T10:00:00-03:00", "Loja Exemplo Ltda", "Cliente Exemplo", "cliente@example.com", "10.50"},
                     {nfe.NFeIDE.ChaveDocumento, nfe.NFeIDE.NumeroNFe, nfe.NFeIDE.DataHoraEmissao, nfe.NFeEmitente.Nome,
                      nfe.NFeDestinatario.Nome, nfe.NFeDestinatario.E_mail, nfe.NFeTotalizador.ValorTotalNota})
        ' This second read uses an empty path, so it takes the connector's parsed document instead
        ' of a file. That document has no Id and no dest, so the asserts show the key falling back
        ' to chNFe and the recipient from the first read being cleared rather than kept.
        nfe.Conector.Retorno_DocumentoXML = XDocument.Parse(NfeProc("", "", "35261211222333000181650010000012351000043212"))
        nfe.LeiaXML("")
        Assert.Equal("35261211222333000181650010000012351000043212", nfe.NFeIDE.ChaveDocumento)
        Assert.Equal("", nfe.NFeDestinatario.Nome & nfe.NFeDestinatario.E_mail)
        Assert.Equal("10.50", nfe.NFeTotalizador.ValorTotalNota)
    End Sub

    <Fact>
    Sub Calcula_Senha_soma_os_quatro_grupos_da_chave()
        ' The expected values are fixed outputs, and the second input shows that spaces inside the
        ' key are accepted.
        Assert.Equal("27300722", New NFe_Chave("NFe" & Chave).Calcula_Senha())
        Assert.Equal("99004699", New NFe_Chave("99999999999 00000000000 12345678901 99999999999").Calcula_Senha())
    End Sub

    <Fact>
    Sub cXML_Get_InnerText_do_primeiro_elemento()
        ' The match is by local name despite the urn:x namespace, and the outer b wins over the
        ' nested one. Empty or malformed input yields an empty string rather than an exception.
        Assert.Equal("1", cXML.Get_InnerText("<a xmlns=""urn:x""><b>1</b><c><b>2</b></c></a>", "b"))
        Assert.Equal("", cXML.Get_InnerText("<a/>", "b"))
        Assert.Equal("", cXML.Get_InnerText("isto não é XML", "b"))
    End Sub

    <Fact>
    Sub cFormat_numero_data_e_moeda()
        ' The second argument keeps that separator character, and an empty one keeps digits only.
        Assert.Equal("1234,50", cFormat.Somente_Numero("R$ 1.234,50", ","))
        Assert.Equal("11912345678", cFormat.Somente_Numero("(11) 9.1234-5678", ""))
        Assert.Equal("15/12/2026", cFormat.Data("2026-12-15T23:30:00-03:00"))
        Assert.Equal("02/01/2026", cFormat.Data(New Date(2026, 1, 2)))
        Assert.Equal("", cFormat.Data(""))
        ' The expected strings use comma decimals and dot grouping, so these asserts run inside
        ' EmPtBR.
        EmPtBR(Sub()
                   Assert.Equal("R$ 1.234,50", cFormat.Moeda("1234.5", "R$", TriState.True))
                   Assert.Equal("1234,50", cFormat.Moeda(1234.5, "", TriState.False))
                   Assert.Equal("", cFormat.Moeda("", "R$", TriState.True))
               End Sub)
    End Sub

    <Fact>
    Sub cConsomeWSAPI_escapa_o_JSON()
        Dim api As New cConsomeWSAPI
        api.AddJSon("Texto", "a""b\c" & vbCrLf & vbTab & ChrW(1))
        api.AddJSon("Vazio", "")
        Assert.Equal("{""Texto"":""a\""b\\c\r\n\t\u0001"",""Vazio"":""""}", api.GetJSonStr())
    End Sub

    <Fact>
    Sub cConsomeWSAPI_SendRequestPOST_aceito_e_recusado()
        Dim envia = Function(arquivo As String)
                        Dim api As New cConsomeWSAPI With {.URLWSDL = "http://xml-service.example/RecebeXML"}
                        api.AddJSon("Senha", "teste")
                        api.AddJSon("ArquivoXML", arquivo)
                        api.AddJSon("GravarDFe", "1")
                        api.AddJSon("Origem", "Teste")
                        api.ConteudoBody = api.GetJSonStr()
                        Return api.SendRequestPOST("application/json", 10000)
                    End Function
        Dim aceito = envia(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(NfeProc(" Id=""NFe" & Chave & """", "", ""))))
        Assert.Contains("""Codigo"":""100""", aceito)
        Assert.Contains(Chave, aceito)
        ' The service rejects invalid Base64, and the status code shows up in the returned text.
        Assert.Contains("(400)", envia("isto não é Base64"))
    End Sub

    <Fact>
    Sub Numero_Extenso_Moeda_cobre_reais_e_centavos()
        Assert.Equal("UM REAL", AFuncoes.Numero_Extenso_Moeda(1))
        Assert.Equal("UM CENTAVO", AFuncoes.Numero_Extenso_Moeda(0.01))
        Assert.Equal("VINTE E NOVE CENTAVOS", AFuncoes.Numero_Extenso_Moeda(0.29))
        Assert.Equal("CEM REAIS", AFuncoes.Numero_Extenso_Moeda(100))
        ' Thousands are joined with E, and the million case has no DE before REAIS.
        Assert.Equal("MIL E UM REAIS, CINQUENTA CENTAVOS", AFuncoes.Numero_Extenso_Moeda(1001.5))
        Assert.Equal("UM MILHÃO REAIS", AFuncoes.Numero_Extenso_Moeda(1000000))
        Assert.EndsWith(" REAIS, SETENTA E OITO CENTAVOS", AFuncoes.Numero_Extenso_Moeda(123456.78))
    End Sub

End Class
