' Invoicy.vb — part of StandIn.exe: the stand-in for Invoicy (Migrate), reached over https
' (CONNECT) at app|web|homolog.invoicy.com.br/arecepcao.aspx, SOAP operation recepcao.Execute,
' namespace "InvoiCy". It takes the envelope built by c_Migrate_Envio, c_Migrate_Cancelamento,
' c_Migrate_CartaCorrecao, c_Migrate_Inutilizacao and c_WSConsulta: checks the header (EmpPK present,
' EmpCK a 32-hex MD5; when the document carries <ChaveAcesso>, EmpCK must be MD5(ChaveAcesso &
' document)), unescapes inv:Documento (and inv:Parametros), does the work over its own register
' (STANDIN_DIR/invoicy/docs, see Fiscal.vb) and answers the way c_ExecutaWS reads it:
'   <Codigo>100</Codigo><Descricao>…</Descricao> and, in the first CDATA section, a <Documento> with
'   DocModelo, DocNumero, DocSerie, DocChaAcesso, DocProtocolo, DocEvenSeq, DocDhAut,
'   Situacao (SitCodigo, SitDescricao), DocXMLBase64 and DocPDFBase64 (authorized documents);
'   another Codigo with <Descricao> (no CDATA) for a bad header or a document it cannot read.
' Documents by root: Envio (NFe/NFCe/NFSe), EnvioEvento (EveDesc Cancelamento / Carta de Correcao),
' a root naming Inutilizacao, a root naming Consulta (with Parametros XML/PDF = S to get the files).
' The unescaped documents received are kept in STANDIN_DIR/invoicy/documentos/.

Public Module Invoicy

    Private Const InvNs As String = "InvoiCy"
    Private ReadOnly Auth As New Authorizer("invoicy")

    Public Function Handle(req As HttpRequest) As HttpResponse
        If Not req.Path.Equals("/arecepcao.aspx", StringComparison.OrdinalIgnoreCase) Then
            Return HttpResponse.Text(404, "StandIn Invoicy: only /arecepcao.aspx")
        End If
        If req.Method <> "POST" Then Return HttpResponse.Text(405, "StandIn Invoicy: recepcao.Execute is POST only")

        Dim env As XElement
        Try
            env = XElement.Parse(req.BodyText.TrimStart(ChrW(&HFEFF)))
        Catch ex As XmlException
            Return Reply("201", "Requisicao SOAP ilegivel: " & ex.Message)
        End Try
        Dim exec = env.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "recepcao.Execute")
        If exec Is Nothing Then Return Reply("201", "Operacao recepcao.Execute nao encontrada no corpo SOAP")

        Dim empPK = FiscalDoc.Value(exec, "EmpPK")
        Dim empCK = FiscalDoc.Value(exec, "EmpCK")
        If empPK = "" Then Return Reply("102", "Cabecalho invalido: EmpPK nao informado")
        If Not Text.RegularExpressions.Regex.IsMatch(empCK, "^[0-9a-fA-F]{32}$") Then
            Return Reply("103", "Cabecalho invalido: EmpCK deve ser o hash MD5 (32 hexadecimais)")
        End If

        Dim docText = FiscalDoc.Value(exec, "Documento")
        Dim parText = FiscalDoc.Value(exec, "Parametros")
        If docText = "" Then Return Reply("202", "Documento nao informado")
        Dim doc As XElement, par As XElement = Nothing
        Try
            doc = XElement.Parse(docText)
            If parText <> "" Then par = XElement.Parse(parText)
        Catch ex As XmlException
            Return Reply("202", "Documento ilegivel: " & ex.Message)
        End Try
        Keep(doc, par)

        Dim clientKey = FiscalDoc.Value(doc, "ChaveAcesso")
        If clientKey <> "" AndAlso Not String.Equals(Md5Hex(clientKey & docText.Trim()), empCK, StringComparison.OrdinalIgnoreCase) Then
            Return Reply("104", "Cabecalho invalido: EmpCK nao confere com a chave do cliente e o documento")
        End If

        Dim root = doc.Name.LocalName
        If root = "Envio" Then Return Envio(doc)
        If root = "EnvioEvento" OrElse FiscalDoc.Find(doc, "EveDesc") IsNot Nothing Then Return Evento(doc)
        If root.IndexOf("Inutiliza", StringComparison.OrdinalIgnoreCase) >= 0 Then Return Inutiliza(doc)
        If root.IndexOf("Consulta", StringComparison.OrdinalIgnoreCase) >= 0 Then Return Consulta(doc, par)
        Return Reply("203", "Tipo de documento nao atendido: " & root & "")
    End Function

    ' ---------------------------------------------------------------- documents

    Private Function Envio(doc As XElement) As HttpResponse
        Dim d As FiscalDoc
        Try
            d = FiscalDoc.FromEnvio(doc)
        Catch ex As FiscalException
            Return Reply("202", "Documento ilegivel: " & ex.Message)
        End Try
        Dim o = Auth.Authorize(d)
        Dim xmlB64 = "", pdfB64 = ""
        If o.CStat = "100" Then
            xmlB64 = XmlBase64(o.Xml)
            pdfB64 = Convert.ToBase64String(DocumentPdf(d, o.Key, o.NProt))
        End If
        Return Reply("100", "Requisicao processada", Documento(If(d.Kind = "NFSe", "NFSe", d.Modelo), d.nNF, d.Serie, o, "", xmlB64, pdfB64))
    End Function

    Private Function Evento(doc As XElement) As HttpResponse
        Dim key = FiscalDoc.Digits(FiscalDoc.Value(doc, "DocChaAcesso", "chNFe"))
        Dim desc = FiscalDoc.Value(doc, "EveDesc")
        If key.Length <> 44 Then Return Reply("202", "Documento ilegivel: DocChaAcesso deve ter 44 digitos")
        Dim o As Authorizer.Outcome
        If desc.StartsWith("Cancel", StringComparison.OrdinalIgnoreCase) Then
            o = Auth.Cancel(key, FiscalDoc.Value(doc, "EvexJust", "xJust"))
        ElseIf desc.IndexOf("Corre", StringComparison.OrdinalIgnoreCase) >= 0 OrElse desc.Equals("CCe", StringComparison.OrdinalIgnoreCase) Then
            o = Auth.CorrectionLetter(key, FiscalDoc.Value(doc, "EvexCorrecao", "xCorrecao", "EveCorrecao"))
        Else
            Return Reply("203", "Evento nao atendido: '" & desc & "'")
        End If
        Dim xmlB64 = If(o.CStat = "135", XmlBase64(o.Xml), "")
        Return Reply("100", "Requisicao processada", Documento(key.Substring(20, 2), CLng(key.Substring(25, 9)).ToString(), CInt(key.Substring(22, 3)).ToString(),
                                                              o, If(o.Seq > 0, o.Seq.ToString(), ""), xmlB64, ""))
    End Function

    Private Function Inutiliza(doc As XElement) As HttpResponse
        Dim cnpj = FiscalDoc.Digits(FiscalDoc.Value(doc, "CNPJ_emit", "CNPJ", "CnpjEmissor"))
        Dim modelo = FiscalDoc.Value(doc, "mod")
        Dim kind = FiscalDoc.Value(doc, "ModeloDocumento")
        If modelo = "" Then modelo = If(kind = "NFCe", "65", "55")
        Dim serie = FiscalDoc.Value(doc, "serie", "DocSerie")
        Dim ini = FiscalDoc.Value(doc, "nNFIni", "NumeroInicial")
        Dim fin = FiscalDoc.Value(doc, "nNFFin", "NumeroFinal")
        Dim cUF = FiscalDoc.Value(doc, "cUF")
        Dim tpAmb = FiscalDoc.Value(doc, "tpAmb")
        Dim num = Function(s As String, n As Integer) s <> "" AndAlso s.Length <= n AndAlso FiscalDoc.Digits(s) = s
        If cnpj.Length <> 14 OrElse Not num(serie, 3) OrElse Not num(ini, 9) OrElse Not num(fin, 9) OrElse
           (modelo <> "55" AndAlso modelo <> "65") OrElse (cUF <> "" AndAlso Not num(cUF, 2)) Then
            Return Reply("202", "Documento ilegivel: inutilizacao pede CNPJ_emit, mod (55/65), serie, nNFIni e nNFFin numericos")
        End If
        Dim o = Auth.Void(cnpj, If(cUF = "", "00", cUF.PadLeft(2, "0"c)), modelo, serie, CLng(ini), CLng(fin), If(tpAmb = "", "2", tpAmb),
                          FiscalDoc.Value(doc, "xJust", "EvexJust", "Justificativa"))
        Dim xmlB64 = If(o.CStat = "102", XmlBase64(o.Xml), "")
        Return Reply("100", "Requisicao processada", Documento(modelo, ini, serie, o, "", xmlB64, ""))
    End Function

    Private Function Consulta(doc As XElement, par As XElement) As HttpResponse
        Dim key = FiscalDoc.Digits(FiscalDoc.Value(doc, "DocChaAcesso", "chNFe"))
        If key = "" Then
            Dim cnpj = FiscalDoc.Digits(FiscalDoc.Value(doc, "CNPJ_emit", "CnpjEmissor", "CNPJ"))
            Dim modelo = FiscalDoc.Value(doc, "DocModelo", "mod")
            Dim serie = FiscalDoc.Value(doc, "DocSerie", "serie")
            Dim numero = FiscalDoc.Value(doc, "DocNumero", "nNF")
            If cnpj.Length <> 14 OrElse modelo = "" OrElse serie = "" OrElse numero = "" OrElse FiscalDoc.Digits(serie & numero) <> serie & numero Then
                Return Reply("202", "Documento ilegivel: consulta pede DocChaAcesso ou CNPJ, DocModelo, DocSerie e DocNumero")
            End If
            key = Auth.FindByNumber(cnpj, modelo, serie, numero)
            If key = "" Then
                Dim nf As New Authorizer.Outcome With {.CStat = "217", .XMotivo = "Rejeicao: NF-e nao consta na base de dados da SEFAZ"}
                Return Reply("100", "Requisicao processada", Documento(modelo, numero, serie, nf, "", "", ""))
            End If
        End If
        If key.Length <> 44 Then Return Reply("202", "Documento ilegivel: DocChaAcesso deve ter 44 digitos")
        Dim o = Auth.Lookup(key)
        Dim wants = Function(n As String)
                        Dim v = If(par Is Nothing, "", FiscalDoc.Value(par, n).ToUpperInvariant())
                        Return v = "S" OrElse v = "1" OrElse v = "SIM" OrElse v = "TRUE"
                    End Function
        Dim xmlB64 = "", pdfB64 = ""
        If o.Doc IsNot Nothing Then
            If wants("XML") Then xmlB64 = XmlBase64(o.Xml)
            If wants("PDF") Then pdfB64 = Convert.ToBase64String(DocumentPdf(o.Doc, key, o.NProt))
        End If
        Return Reply("100", "Requisicao processada", Documento(key.Substring(20, 2), CLng(key.Substring(25, 9)).ToString(), CInt(key.Substring(22, 3)).ToString(),
                                                              o, "", xmlB64, pdfB64))
    End Function

    ' ---------------------------------------------------------------- helpers

    Private Sub Keep(doc As XElement, par As XElement)
        Dim name = Date.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & Store.SafeName(doc.Name.LocalName)
        Dim dir = Store.Folder("invoicy", "documentos")
        doc.Save(Path.Combine(dir, name & ".xml"))
        If par IsNot Nothing Then par.Save(Path.Combine(dir, name & ".parametros.xml"))
    End Sub

    Private Function Md5Hex(s As String) As String
        Using md5 = Security.Cryptography.MD5.Create()
            Return String.Concat(md5.ComputeHash(Encoding.UTF8.GetBytes(s)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    Private Function XmlBase64(x As XElement) As String
        Dim text = "<?xml version=""1.0"" encoding=""UTF-8""?>" & x.ToString(SaveOptions.DisableFormatting)
        Return Convert.ToBase64String(New UTF8Encoding(False).GetBytes(text))
    End Function

    ''' <summary>The Documento carried in the CDATA section.</summary>
    Private Function Documento(modelo As String, numero As String, serie As String, o As Authorizer.Outcome, evenSeq As String,
                               xmlB64 As String, pdfB64 As String) As String
        Dim d As New XElement("Documento",
                              New XElement("DocModelo", modelo), New XElement("DocNumero", numero), New XElement("DocSerie", serie),
                              New XElement("DocChaAcesso", o.Key), New XElement("DocProtocolo", o.NProt), New XElement("DocEvenSeq", evenSeq),
                              New XElement("DocDhAut", o.DhRecbto),
                              New XElement("Situacao", New XElement("SitCodigo", o.CStat), New XElement("SitDescricao", o.XMotivo)))
        If xmlB64 <> "" Then d.Add(New XElement("DocXMLBase64", xmlB64))
        If pdfB64 <> "" Then d.Add(New XElement("DocPDFBase64", pdfB64))
        Return d.ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>The SOAP answer: Codigo + Descricao, and the document in a CDATA section when given.</summary>
    Private Function Reply(codigo As String, descricao As String, Optional documentoCData As String = Nothing) As HttpResponse
        Dim soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim inv As XNamespace = InvNs
        Dim item As New XElement(inv + "MensagemItem", New XElement(inv + "Codigo", codigo), New XElement(inv + "Descricao", descricao))
        If documentoCData IsNot Nothing Then
            item.Add(New XElement(inv + "Documentos", New XElement(inv + "DocumentosItem", New XElement(inv + "Documento", New XCData(documentoCData)))))
        End If
        Dim env As New XElement(soap + "Envelope", New XAttribute(XNamespace.Xmlns + "SOAP-ENV", soap.NamespaceName),
                                New XElement(soap + "Body",
                                    New XElement(inv + "recepcao.ExecuteResponse", New XAttribute("xmlns", InvNs),
                                        New XElement(inv + "Invoicyretorno", New XElement(inv + "Mensagem", item)))))
        Return HttpResponse.Xml(200, "<?xml version=""1.0"" encoding=""utf-8""?>" & env.ToString(SaveOptions.DisableFormatting))
    End Function
End Module
