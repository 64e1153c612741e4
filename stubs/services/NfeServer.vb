' NfeServer.vb — part of StandIn.exe: the stand-in for the maker's authorizer at
' http://nfe.servidor.example (a plain authorizer in front of SEFAZ, which is not rebuilt), and for
' the NFC-e PDF downloads at http://nfce-downloads.example/fiscal/<key>.pdf.
' SOAP 1.1, namespace http://tempuri.org/, routed as ASMX does (the SOAPAction header must name the
' operation in the body), over one store (STANDIN_DIR/nfe):
'   CalsaRex (any path): EnviaDocXMLPNACBr, ConsultaNFe_Chave, CancelaNFe_Chave, DFe_XML, Recebe_Log
'   WSRecebeXML.asmx:    EnviaDocXML, EnviaDocXMLBHACBr, ConsultaDocXML, CancelDocXML, HelloWorld
'   WSArquivoXML.asmx:   ConsultaChaveArqXML
' Results are <OpResponse><OpResult><retorno xmlns="">…</retorno></OpResult></OpResponse>, retorno =
' Codigo ("00" processed, "01" DFe_XML found, "02" DFe_XML not found, "99" unreadable) + Descricao
' + cStat/xMotivo/chNFe/nProt + nfeProc (authorized or requested document) / procEventoNFe (cancel).
' Authorized NFC-e (model 65) also get a PDF in STANDIN_DIR/nfe/pdf/<key>.pdf for the downloads.

Public Module NfeServer

    Private Const Tempuri As String = "http://tempuri.org/"
    Private ReadOnly Auth As New Authorizer("nfe")

    Private ReadOnly CalsaRexOps As String() = {"EnviaDocXMLPNACBr:varXMLMigr", "ConsultaNFe_Chave:varChave", "CancelaNFe_Chave:varChave",
                                                "DFe_XML:varChave", "Recebe_Log:varCNPJ,varLogTXT"}
    Private ReadOnly RecebeOps As String() = {"EnviaDocXML:varXML", "EnviaDocXMLBHACBr:varXMLMigr", "ConsultaDocXML:varXML",
                                              "CancelDocXML:varXML", "HelloWorld:"}
    Private ReadOnly ArquivoOps As String() = {"ConsultaChaveArqXML:CNPJ,TipoDoc,DocNumero,DocSerie"}

    Private Function OpsFor(path As String) As String()
        If path.IndexOf("WSRecebeXML", StringComparison.OrdinalIgnoreCase) >= 0 Then Return RecebeOps
        If path.IndexOf("WSArquivoXML", StringComparison.OrdinalIgnoreCase) >= 0 Then Return ArquivoOps
        Return CalsaRexOps
    End Function

    Public Function Handle(req As HttpRequest) As HttpResponse
        Dim ops = OpsFor(req.Path)
        If req.Method <> "POST" Then Return HttpResponse.Text(405, "StandIn nfe.servidor.example: SOAP service, POST only")

        Dim env As XElement
        Try
            env = XElement.Parse(req.BodyText.TrimStart(ChrW(&HFEFF)))
        Catch ex As XmlException
            Return Fault("http://schemas.xmlsoap.org/soap/envelope/", "soap:Client", "Envelope SOAP ilegivel: " & ex.Message)
        End Try
        Dim soapNs = env.Name.Namespace
        Dim body = env.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "Body")
        Dim op = If(body Is Nothing, Nothing, body.Elements().FirstOrDefault())
        If env.Name.LocalName <> "Envelope" OrElse op Is Nothing Then Return Fault(soapNs.NamespaceName, "soap:Client", "Sem operacao no corpo SOAP")

        Dim name = op.Name.LocalName
        ' Only the SOAPAction header is read, with its surrounding quotes trimmed, even when the
        ' envelope is SOAP 1.2, unlike ASMX, which takes a SOAP 1.2 request's action from the
        ' action parameter of its Content-Type; a SOAP 1.2 client that sends no SOAPAction header
        ' gets a fault here.
        Dim action = req.Header("SOAPAction").Trim(""""c)
        If action <> Tempuri & name Then
            Return Fault(soapNs.NamespaceName, "soap:Client", "SOAPAction '" & action & "' nao confere com a operacao " & name)
        End If
        If Not ops.Any(Function(o) o.Split(":"c)(0) = name) Then
            Return Fault(soapNs.NamespaceName, "soap:Client", "Operacao nao atendida por este servico: " & name)
        End If

        Dim result As XElement
        Select Case name
            Case "EnviaDocXMLPNACBr", "EnviaDocXMLBHACBr"
                result = Envia(Param(op, "varXMLMigr"))
            Case "EnviaDocXML"
                result = Envia(Param(op, "varXML"))
            Case "ConsultaNFe_Chave"
                result = Consulta(ParamText(op, "varChave"))
            Case "ConsultaDocXML"
                result = Consulta(KeyIn(Param(op, "varXML")))
            Case "CancelaNFe_Chave"
                result = Cancela(ParamText(op, "varChave"), "")
            Case "CancelDocXML"
                result = CancelaDoc(Param(op, "varXML"))
            Case "DFe_XML"
                result = DFeXml(ParamText(op, "varChave"))
            Case "ConsultaChaveArqXML"
                result = ConsultaArq(ParamText(op, "CNPJ"), ParamText(op, "TipoDoc"), ParamText(op, "DocNumero"), ParamText(op, "DocSerie"))
            Case "Recebe_Log"
                RecebeLog(ParamText(op, "varCNPJ"), ParamText(op, "varLogTXT"))
                result = Nothing
            Case Else ' HelloWorld
                Return SoapReply(soapNs, New XElement(XName.Get(name & "Response", Tempuri),
                                                      New XElement(XName.Get(name & "Result", Tempuri), "Hello World")))
        End Select

        Dim response As New XElement(XName.Get(name & "Response", Tempuri))
        If result IsNot Nothing Then response.Add(New XElement(XName.Get(name & "Result", Tempuri), result))
        Return SoapReply(soapNs, response)
    End Function

    ' ---------------------------------------------------------------- operations

    ''' <summary>Authorizes the Envio document found in the parameter.</summary>
    Private Function Envia(param As XElement) As XElement
        Dim envio = If(param Is Nothing, Nothing, param.DescendantsAndSelf().FirstOrDefault(Function(e) e.Name.LocalName = "Envio"))
        Dim d As FiscalDoc
        Try
            If envio Is Nothing Then Throw New FiscalException("documento Envio nao encontrado no parametro")
            d = FiscalDoc.FromEnvio(envio)
            If d.Kind = "NFSe" Then Throw New FiscalException("NFS-e nao e atendida por este servico")
        Catch ex As FiscalException
            Return Retorno("99", "Documento ilegivel: " & ex.Message)
        End Try
        Dim o = Auth.Authorize(d)
        If o.CStat = "100" AndAlso d.Modelo = "65" Then
            File.WriteAllBytes(Path.Combine(Store.Folder("nfe", "pdf"), o.Key & ".pdf"), DocumentPdf(d, o.Key, o.NProt))
        End If
        Return Retorno("00", "Documento processado", o, o.CStat = "100")
    End Function

    Private Function CheckKey(chave As String, ByRef key As String) As XElement
        key = FiscalDoc.Digits(If(chave, ""))
        If key.Length <> 44 Then Return Retorno("99", "Chave de acesso invalida: deve ter 44 digitos ('" & chave & "')")
        Return Nothing
    End Function

    Private Function Consulta(chave As String) As XElement
        Dim key As String = Nothing
        Dim bad = CheckKey(chave, key)
        If bad IsNot Nothing Then Return bad
        Return Retorno("00", "Consulta processada", Auth.Lookup(key), False)
    End Function

    Private Function Cancela(chave As String, xJust As String) As XElement
        Dim key As String = Nothing
        Dim bad = CheckKey(chave, key)
        If bad IsNot Nothing Then Return bad
        Dim o = Auth.Cancel(key, xJust)
        Return Retorno("00", "Cancelamento processado", o, o.CStat = "135")
    End Function

    Private Function CancelaDoc(param As XElement) As XElement
        If param Is Nothing Then Return Retorno("99", "Documento ilegivel: parametro varXML ausente")
        Dim desc = FiscalDoc.Value(param, "EveDesc")
        If desc <> "" AndAlso Not desc.StartsWith("Cancel", StringComparison.OrdinalIgnoreCase) Then
            Return Retorno("99", "Documento ilegivel: evento '" & desc & "' nao e cancelamento")
        End If
        Return Cancela(KeyIn(param), FiscalDoc.Value(param, "EvexJust", "xJust"))
    End Function

    Private Function DFeXml(chave As String) As XElement
        Dim key As String = Nothing
        Dim bad = CheckKey(chave, key)
        If bad IsNot Nothing Then Return bad
        Dim o = Auth.Lookup(key)
        If o.CStat = "100" OrElse o.CStat = "101" Then Return Retorno("01", "Documento encontrado", o, True)
        Return Retorno("02", "Documento nao encontrado para a chave", o, False)
    End Function

    Private Function ConsultaArq(cnpj As String, tipoDoc As String, numero As String, serie As String) As XElement
        cnpj = FiscalDoc.Digits(cnpj)
        Dim modelo = If(tipoDoc = "NFCe", "65", If(tipoDoc = "NFe", "55", tipoDoc))
        If cnpj.Length <> 14 OrElse (modelo <> "55" AndAlso modelo <> "65") OrElse
           FiscalDoc.Digits(numero) <> numero OrElse numero = "" OrElse numero.Length > 9 OrElse
           FiscalDoc.Digits(serie) <> serie OrElse serie = "" OrElse serie.Length > 3 Then
            Return Retorno("99", "Parametros invalidos: CNPJ (14 digitos), TipoDoc (55/65), DocNumero e DocSerie numericos")
        End If
        Dim key = Auth.FindByNumber(cnpj, modelo, serie, numero)
        If key = "" Then
            Return Retorno("00", "Consulta processada", New Authorizer.Outcome With {.CStat = "217", .XMotivo = "Rejeicao: NF-e nao consta na base de dados da SEFAZ"}, False)
        End If
        Return Retorno("00", "Consulta processada", Auth.Lookup(key), True)
    End Function

    Private Sub RecebeLog(cnpj As String, texto As String)
        Dim name = Date.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & Store.SafeName(If(cnpj, "")) & ".txt"
        File.WriteAllText(Path.Combine(Store.Folder("nfe", "logs"), name), If(texto, ""), New UTF8Encoding(False))
    End Sub

    ' ---------------------------------------------------------------- NFC-e PDF downloads

    Public Function HandlePdfDownload(req As HttpRequest) As HttpResponse
        If req.Method <> "GET" AndAlso req.Method <> "HEAD" Then Return HttpResponse.Text(405, "GET only")
        Dim m = Text.RegularExpressions.Regex.Match(req.Path, "^/fiscal/(\d{44})\.pdf$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If m.Success Then
            Dim f = Path.Combine(Store.Folder("nfe", "pdf"), m.Groups(1).Value & ".pdf")
            If File.Exists(f) Then
                Dim r = HttpResponse.Bytes(200, File.ReadAllBytes(f), "application/pdf")
                If req.Method = "HEAD" Then r.Body = New Byte() {}
                Return r
            End If
        End If
        Return HttpResponse.Text(404, "NFC-e nao encontrada: " & req.Path)
    End Function

    ' ---------------------------------------------------------------- helpers

    Private Function Param(op As XElement, name As String) As XElement
        Return op.Elements().FirstOrDefault(Function(e) e.Name.LocalName = name)
    End Function

    Private Function ParamText(op As XElement, name As String) As String
        Dim p = Param(op, name)
        Return If(p Is Nothing, "", p.Value.Trim())
    End Function

    ''' <summary>The access key inside a request document: DocChaAcesso, chNFe, or any 44-digit text.</summary>
    Private Function KeyIn(param As XElement) As String
        If param Is Nothing Then Return ""
        Dim k = FiscalDoc.Value(param, "DocChaAcesso", "chNFe", "ChaveAcesso")
        If k <> "" Then Return k
        Dim m = Text.RegularExpressions.Regex.Match(param.Value, "\d{44}")
        Return If(m.Success, m.Value, param.Value.Trim())
    End Function

    ''' <summary>The retorno element of the plan's layout.</summary>
    Private Function Retorno(codigo As String, descricao As String, Optional o As Authorizer.Outcome = Nothing, Optional withXml As Boolean = False) As XElement
        Dim r As New XElement("retorno", New XElement("Codigo", codigo), New XElement("Descricao", descricao))
        If o IsNot Nothing Then
            r.Add(New XElement("cStat", o.CStat), New XElement("xMotivo", o.XMotivo))
            If o.Key <> "" Then r.Add(New XElement("chNFe", o.Key))
            If o.NProt <> "" Then r.Add(New XElement("nProt", o.NProt))
            If withXml AndAlso o.Xml IsNot Nothing Then r.Add(New XElement(o.Xml))
        End If
        Return r
    End Function

    Private Function SoapReply(soapNs As XNamespace, content As XElement) As HttpResponse
        Dim env As New XElement(soapNs + "Envelope",
                                New XAttribute(XNamespace.Xmlns + "soap", soapNs.NamespaceName),
                                New XAttribute(XNamespace.Xmlns + "xsi", "http://www.w3.org/2001/XMLSchema-instance"),
                                New XAttribute(XNamespace.Xmlns + "xsd", "http://www.w3.org/2001/XMLSchema"),
                                New XElement(soapNs + "Body", content))
        Dim text = "<?xml version=""1.0"" encoding=""utf-8""?>" & env.ToString(SaveOptions.DisableFormatting)
        Dim r = HttpResponse.Xml(200, text)
        If soapNs.NamespaceName = "http://www.w3.org/2003/05/soap-envelope" Then r.ContentType = "application/soap+xml; charset=utf-8"
        Return r
    End Function

    Private Function Fault(soapNs As String, code As String, text As String) As HttpResponse
        Dim ns As XNamespace = If(soapNs = "", "http://schemas.xmlsoap.org/soap/envelope/", soapNs)
        ' The fault always has the SOAP 1.1 shape, with faultcode and faultstring and the code
        ' soap:Client, even inside a SOAP 1.2 envelope; SOAP 1.2, as ASMX writes it for 1.2
        ' requests, uses Code/Value (soap:Sender) and Reason/Text instead.
        Dim env As New XElement(ns + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", ns.NamespaceName),
                                New XElement(ns + "Body", New XElement(ns + "Fault",
                                    New XElement("faultcode", code), New XElement("faultstring", text))))
        Return HttpResponse.Xml(500, "<?xml version=""1.0"" encoding=""utf-8""?>" & env.ToString(SaveOptions.DisableFormatting))
    End Function
End Module
