' Fiscal.vb — part of StandIn.exe (the stand-in for the outside services): what both authorizer
' stand-ins (the maker's server nfe.servidor.example and Invoicy) share, in place of SEFAZ, which
' is not rebuilt: reading the ERP "Envio" document, the 44-digit access key with its mod-11 check
' digit, the CNPJ check digits, protocol numbers, the SEFAZ-layout XML of an authorized document,
' of an event and of a number range made void, and a register of documents kept in a folder
' (Authorizer). Answers follow SEFAZ codes: 100 authorized, 101 cancelled, 102 range voided,
' 135 event registered, 204 duplicate, 206 number voided, 207 bad issuer CNPJ, 217 unknown key,
' 218 already cancelled, 236 bad key check digit, 241 number of the range already used,
' 539 same number with another key.

Public Class FiscalException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>The fields of an ERP Envio document (layout in the project notes).</summary>
Public Class FiscalDoc
    Public Kind As String = ""       ' NFe | NFCe | NFSe
    Public Versao As String = "4.00"
    Public cUF, cNF, Modelo, Serie, nNF, dhEmi, tpEmis, tpAmb As String
    Public Emissao As DateTimeOffset
    Public CNPJ, EmitNome, DestNome, DestEmail, vNF As String

    ''' <summary>First element (any namespace) named name under root, root included.</summary>
    Public Shared Function Find(root As XElement, name As String) As XElement
        Return root.DescendantsAndSelf().FirstOrDefault(Function(e) e.Name.LocalName = name)
    End Function

    Public Shared Function Value(root As XElement, ParamArray names As String()) As String
        For Each n In names
            Dim e = Find(root, n)
            If e IsNot Nothing Then Return e.Value.Trim()
        Next
        Return ""
    End Function

    Public Shared Function Digits(s As String) As String
        Return New String(s.Where(Function(c) c >= "0"c AndAlso c <= "9"c).ToArray())
    End Function

    Private Shared Function Numeric(root As XElement, name As String, maxLen As Integer, required As Boolean) As String
        Dim v = Value(root, name)
        If v = "" AndAlso Not required Then Return ""
        If v = "" Then Throw New FiscalException("campo " & name & " ausente")
        If v.Length > maxLen OrElse Digits(v) <> v Then Throw New FiscalException("campo " & name & " invalido: '" & v & "'")
        Return v
    End Function

    ''' <summary>Reads an Envio document; FiscalException says what cannot be read.</summary>
    Public Shared Function FromEnvio(root As XElement) As FiscalDoc
        If root Is Nothing Then Throw New FiscalException("documento ausente")
        If root.Name.LocalName <> "Envio" Then Throw New FiscalException("raiz " & root.Name.LocalName & " no lugar de Envio")
        Dim d As New FiscalDoc()
        d.Kind = Value(root, "ModeloDocumento")
        If Value(root, "Versao") <> "" Then d.Versao = Value(root, "Versao")
        If Find(root, "ide") Is Nothing Then Throw New FiscalException("grupo ide ausente")
        d.Modelo = Numeric(root, "mod", 2, False)
        If d.Kind = "" Then d.Kind = If(d.Modelo = "65", "NFCe", "NFe")
        Select Case d.Kind
            Case "NFe" : If d.Modelo = "" Then d.Modelo = "55"
            Case "NFCe" : If d.Modelo = "" Then d.Modelo = "65"
            Case "NFSe"
            Case Else : Throw New FiscalException("ModeloDocumento desconhecido: '" & d.Kind & "'")
        End Select
        If d.Kind <> "NFSe" AndAlso d.Modelo <> "55" AndAlso d.Modelo <> "65" Then Throw New FiscalException("modelo " & d.Modelo & " nao atendido")
        d.cUF = Numeric(root, "cUF", 2, d.Kind <> "NFSe")
        If d.cUF <> "" Then d.cUF = d.cUF.PadLeft(2, "0"c)
        d.cNF = Numeric(root, "cNF", 8, d.Kind <> "NFSe")
        d.Serie = Numeric(root, "serie", 3, True)
        d.nNF = Numeric(root, "nNF", 9, True)
        If CLng(d.nNF) = 0 Then Throw New FiscalException("campo nNF zerado")
        d.tpEmis = Numeric(root, "tpEmis", 1, False)
        If d.tpEmis = "" Then d.tpEmis = "1"
        d.tpAmb = Numeric(root, "tpAmb", 1, False)
        If d.tpAmb = "" Then d.tpAmb = "2"
        d.dhEmi = Value(root, "dhEmi")
        If d.dhEmi = "" Then Throw New FiscalException("campo dhEmi ausente")
        If Not DateTimeOffset.TryParse(d.dhEmi, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d.Emissao) Then
            Throw New FiscalException("campo dhEmi invalido: '" & d.dhEmi & "'")
        End If
        d.CNPJ = Digits(Value(root, "CNPJ_emit", "CNPJ", "CnpjEmissor"))
        If d.CNPJ.Length <> 14 Then Throw New FiscalException("CNPJ do emitente ausente ou sem 14 digitos")
        d.EmitNome = Value(If(Find(root, "emit"), root), "xNome")
        Dim dest = Find(root, "dest")
        If dest IsNot Nothing Then
            d.DestNome = Value(dest, "xNome")
            d.DestEmail = Value(dest, "email")
        End If
        d.vNF = Value(root, "vNF")
        If d.vNF <> "" Then
            Dim v As Decimal
            If Not Decimal.TryParse(d.vNF, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, v) Then
                Throw New FiscalException("campo vNF invalido: '" & d.vNF & "'")
            End If
        End If
        Return d
    End Function

    ''' <summary>The 44-digit access key built from the document's own fields.</summary>
    Public Function AccessKey() As String
        Dim k43 = cUF & Emissao.ToString("yyMM") & CNPJ & Modelo & Serie.PadLeft(3, "0"c) &
                  nNF.PadLeft(9, "0"c) & tpEmis & cNF.PadLeft(8, "0"c)
        Return k43 & Fiscal.CheckDigit(k43)
    End Function
End Class

Public Module Fiscal

    Public Const NfeNs As String = "http://www.portalfiscal.inf.br/nfe"

    ''' <summary>Mod-11 check digit of the first 43 digits: weights 2..9 from the right; rest 0 or 1 gives 0.</summary>
    Public Function CheckDigit(k43 As String) As Integer
        Dim sum = 0, w = 2
        For i = k43.Length - 1 To 0 Step -1
            sum += (AscW(k43(i)) - 48) * w
            w = If(w = 9, 2, w + 1)
        Next
        Dim r = sum Mod 11
        Return If(r < 2, 0, 11 - r)
    End Function

    Public Function KeyIsWellFormed(key As String) As Boolean
        Return key.Length = 44 AndAlso FiscalDoc.Digits(key) = key
    End Function

    Public Function KeyCheckDigitOk(key As String) As Boolean
        Return KeyIsWellFormed(key) AndAlso CheckDigit(key.Substring(0, 43)) = AscW(key(43)) - 48
    End Function

    ''' <summary>CNPJ check digits (mod 11, weights 2..9 from the right); all-equal digits are invalid.</summary>
    Public Function CnpjOk(cnpj As String) As Boolean
        If cnpj.Length <> 14 OrElse FiscalDoc.Digits(cnpj) <> cnpj Then Return False
        If cnpj.Distinct().Count() = 1 Then Return False
        For Each n In {12, 13}
            Dim sum = 0, w = 2
            For i = n - 1 To 0 Step -1
                sum += (AscW(cnpj(i)) - 48) * w
                w = If(w = 9, 2, w + 1)
            Next
            Dim r = sum Mod 11
            If (If(r < 2, 0, 11 - r)) <> AscW(cnpj(n)) - 48 Then Return False
        Next
        Return True
    End Function

    ''' <summary>SEFAZ time (UTC-3) in the yyyy-MM-ddTHH:mm:ss-03:00 form.</summary>
    Public Function Now3() As String
        Return DateTimeOffset.UtcNow.ToOffset(TimeSpan.FromHours(-3)).ToString("yyyy-MM-dd'T'HH:mm:sszzz", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>15-digit protocol: 1 + cUF + year + a 10-digit sequence kept in the service's store.</summary>
    Public Function NewProtocol(service As String, cUF As String) As String
        Dim seq = Store.NextNumber(service, "protocolo")
        Return "1" & If(cUF = "", "00", cUF) & DateTime.Now.ToString("yy") & seq.ToString("0000000000")
    End Function

    Private Function El(name As String, Optional content As Object = Nothing) As XElement
        Return New XElement(XName.Get(name, NfeNs), content)
    End Function

    ''' <summary>nfeProc (SEFAZ layout) holding the document and its authorization protocol.</summary>
    Public Function NfeProc(d As FiscalDoc, key As String, nProt As String, dhRecbto As String) As XElement
        Dim ide = El("ide", {El("cUF", d.cUF), El("cNF", d.cNF.PadLeft(8, "0"c)), El("mod", d.Modelo), El("serie", d.Serie),
                            El("nNF", d.nNF), El("dhEmi", d.dhEmi), El("tpEmis", d.tpEmis), El("tpAmb", d.tpAmb)})
        Dim emit = El("emit", {El("CNPJ", d.CNPJ), El("xNome", d.EmitNome)})
        Dim parts As New List(Of Object) From {ide, emit}
        If d.DestNome <> "" OrElse d.DestEmail <> "" Then
            Dim dest = El("dest")
            If d.DestNome <> "" Then dest.Add(El("xNome", d.DestNome))
            If d.DestEmail <> "" Then dest.Add(El("email", d.DestEmail))
            parts.Add(dest)
        End If
        parts.Add(El("total", El("ICMSTot", El("vNF", If(d.vNF = "", "0.00", d.vNF)))))
        Dim infNFe = El("infNFe", parts.ToArray())
        infNFe.SetAttributeValue("Id", "NFe" & key)
        infNFe.SetAttributeValue("versao", "4.00")
        Dim prot = El("protNFe", El("infProt", {El("tpAmb", d.tpAmb), El("chNFe", key), El("dhRecbto", dhRecbto), El("nProt", nProt),
                                                El("cStat", "100"), El("xMotivo", "Autorizado o uso da NF-e")}))
        prot.SetAttributeValue("versao", "4.00")
        Dim proc = El("nfeProc", {El("NFe", infNFe), prot})
        proc.SetAttributeValue("versao", "4.00")
        Return proc
    End Function

    ''' <summary>procEventoNFe (SEFAZ layout) of a registered event: 110111 cancel, 110110 correction letter.</summary>
    Public Function ProcEvento(key As String, tpAmb As String, tpEvento As String, seq As Integer, descEvento As String,
                               detail As XElement(), nProt As String, dh As String) As XElement
        Dim det = El("detEvento", New Object() {El("descEvento", descEvento), detail})
        det.SetAttributeValue("versao", "1.00")
        Dim inf = El("infEvento", {El("cOrgao", key.Substring(0, 2)), El("tpAmb", tpAmb), El("CNPJ", key.Substring(6, 14)), El("chNFe", key),
                                  El("dhEvento", dh), El("tpEvento", tpEvento), El("nSeqEvento", seq.ToString()), El("verEvento", "1.00"), det})
        inf.SetAttributeValue("Id", "ID" & tpEvento & key & seq.ToString("00"))
        Dim ev = El("evento", inf)
        ev.SetAttributeValue("versao", "1.00")
        Dim ret = El("retEvento", El("infEvento", {El("tpAmb", tpAmb), El("cOrgao", key.Substring(0, 2)), El("cStat", "135"),
                                                   El("xMotivo", "Evento registrado e vinculado a NF-e"), El("chNFe", key), El("tpEvento", tpEvento),
                                                   El("nSeqEvento", seq.ToString()), El("dhRegEvento", dh), El("nProt", nProt)}))
        ret.SetAttributeValue("versao", "1.00")
        Dim proc = El("procEventoNFe", {ev, ret})
        proc.SetAttributeValue("versao", "1.00")
        Return proc
    End Function

    ''' <summary>A one-page PDF describing an authorized document (DANFE / DANFE NFC-e summary).</summary>
    Public Function DocumentPdf(d As FiscalDoc, key As String, nProt As String) As Byte()
        Dim title As String
        Select Case d.Kind
            Case "NFCe" : title = "DANFE NFC-e - Documento Auxiliar da Nota Fiscal de Consumidor Eletronica"
            Case "NFSe" : title = "NFS-e - Nota Fiscal de Servicos Eletronica"
            Case Else : title = "DANFE - Documento Auxiliar da Nota Fiscal Eletronica"
        End Select
        Dim lines As New List(Of String) From {
            title,
            If(d.tpAmb = "2", "EMITIDA EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL", ""),
            "Emitente: " & d.EmitNome & "  CNPJ " & d.CNPJ,
            "Numero " & d.nNF & "  Serie " & d.Serie & "  Emissao " & d.dhEmi}
        If d.DestNome <> "" Then lines.Add("Destinatario: " & d.DestNome)
        lines.Add("Valor total: R$ " & If(d.vNF = "", "0.00", d.vNF))
        If key <> "" Then
            lines.Add("Chave de acesso:")
            lines.Add(key)
        End If
        lines.Add("Protocolo de autorizacao: " & nProt)
        Return Pdf.Make(lines)
    End Function
End Module

''' <summary>
''' A register of documents in place of SEFAZ, kept in STANDIN_DIR/&lt;service&gt;/docs:
''' &lt;key&gt;.xml (nfeProc), &lt;key&gt;.cancel.xml, &lt;key&gt;.cce-&lt;n&gt;.xml (events),
''' nfse-&lt;cnpj&gt;-&lt;serie&gt;-&lt;n&gt;.xml, inut-&lt;cnpj&gt;-&lt;mod&gt;-&lt;serie&gt;-&lt;from&gt;-&lt;to&gt;.xml.
''' </summary>
Public Class Authorizer

    Public Class Outcome
        Public CStat As String = ""
        Public XMotivo As String = ""
        Public Key As String = ""
        Public NProt As String = ""
        Public DhRecbto As String = ""
        Public Xml As XElement          ' nfeProc / procEventoNFe / void range, when there is one
        Public Doc As FiscalDoc         ' the document, when known
        Public Seq As Integer           ' event sequence
    End Class

    Public ReadOnly Service As String

    Public Sub New(service As String)
        Me.Service = service
    End Sub

    Private ReadOnly Property Docs As String
        Get
            Return Store.Folder(Service, "docs")
        End Get
    End Property

    Private Function Pth(name As String) As String
        Return Path.Combine(Docs, name)
    End Function

    Private Shared Function Res(cStat As String, xMotivo As String, Optional key As String = "") As Outcome
        Return New Outcome With {.CStat = cStat, .XMotivo = xMotivo, .Key = key}
    End Function

    ''' <summary>Key of an authorized document with this issuer, model, series and number; "" if none.</summary>
    Public Function FindByNumber(cnpj As String, modelo As String, serie As String, nNF As String) As String
        Dim s3 = serie.PadLeft(3, "0"c), n9 = nNF.PadLeft(9, "0"c)
        For Each f In Directory.GetFiles(Docs, "*.xml")
            Dim k = Path.GetFileNameWithoutExtension(f)
            If KeyIsWellFormed(k) AndAlso k.Substring(6, 14) = cnpj AndAlso k.Substring(20, 2) = modelo AndAlso
               k.Substring(22, 3) = s3 AndAlso k.Substring(25, 9) = n9 Then Return k
        Next
        Return ""
    End Function

    Private Function IsVoided(cnpj As String, modelo As String, serie As String, nNF As Long) As Boolean
        For Each f In Directory.GetFiles(Docs, "inut-*.xml")
            Dim p = Path.GetFileNameWithoutExtension(f).Split("-"c)
            If p.Length = 6 AndAlso p(1) = cnpj AndAlso p(2) = modelo AndAlso CInt(p(3)) = CInt(serie) AndAlso
               CLng(p(4)) <= nNF AndAlso nNF <= CLng(p(5)) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Authorizes a new document: 100, or 207 / 204 / 539 / 206.</summary>
    Public Function Authorize(d As FiscalDoc) As Outcome
        ' Unlike SEFAZ, which also validates the XML schema and the digital signature of each
        ' document it receives, this stub checks only the issuer CNPJ, a duplicate key or number
        ' and a voided number before it authorizes.
        SyncLock Store.Gate
            If Not CnpjOk(d.CNPJ) Then Return Res("207", "Rejeicao: CNPJ do emitente invalido")
            If d.Kind = "NFSe" Then Return AuthorizeNfse(d)
            Dim key = d.AccessKey()
            If File.Exists(Pth(key & ".xml")) Then
                Return New Outcome With {.CStat = "204", .XMotivo = "Rejeicao: Duplicidade de NF-e [chNFe:" & key & "]", .Key = key, .Doc = d}
            End If
            Dim other = FindByNumber(d.CNPJ, d.Modelo, d.Serie, d.nNF)
            If other <> "" Then
                Return New Outcome With {.CStat = "539", .XMotivo = "Rejeicao: Duplicidade de NF-e com diferenca na Chave de Acesso [chNFe:" & other & "]", .Key = other, .Doc = d}
            End If
            If IsVoided(d.CNPJ, d.Modelo, d.Serie, CLng(d.nNF)) Then Return Res("206", "Rejeicao: NF-e ja esta inutilizada na Base de dados da SEFAZ", key)
            Dim o As New Outcome With {.CStat = "100", .XMotivo = "Autorizado o uso da NF-e", .Key = key, .Doc = d,
                                       .NProt = NewProtocol(Service, d.cUF), .DhRecbto = Now3()}
            o.Xml = NfeProc(d, key, o.NProt, o.DhRecbto)
            o.Xml.Save(Pth(key & ".xml"))
            Return o
        End SyncLock
    End Function

    Private Function AuthorizeNfse(d As FiscalDoc) As Outcome
        Dim name = "nfse-" & d.CNPJ & "-" & CInt(d.Serie) & "-" & CLng(d.nNF) & ".xml"
        If File.Exists(Pth(name)) Then Return Res("204", "Rejeicao: Duplicidade de NFS-e [Numero:" & d.nNF & " Serie:" & d.Serie & "]")
        Dim o As New Outcome With {.CStat = "100", .XMotivo = "Autorizado o uso da NFS-e", .Doc = d,
                                   .NProt = NewProtocol(Service, d.cUF), .DhRecbto = Now3()}
        Dim code = FiscalDoc.Digits(o.NProt).Substring(5) ' verification code from the protocol sequence
        o.Xml = New XElement("NFSe",
                    New XElement("Numero", d.nNF), New XElement("Serie", d.Serie), New XElement("CodigoVerificacao", code),
                    New XElement("DataEmissao", d.dhEmi), New XElement("Prestador", New XElement("CNPJ", d.CNPJ), New XElement("xNome", d.EmitNome)),
                    New XElement("Tomador", New XElement("xNome", If(d.DestNome, "")), New XElement("email", If(d.DestEmail, ""))),
                    New XElement("ValorServicos", If(d.vNF = "", "0.00", d.vNF)), New XElement("tpAmb", d.tpAmb),
                    New XElement("Protocolo", o.NProt), New XElement("DataAutorizacao", o.DhRecbto))
        o.Xml.Save(Pth(name))
        Return o
    End Function

    ''' <summary>A key's state: 100 authorized, 101 cancelled, 217 unknown, 236 bad check digit.</summary>
    Public Function Lookup(key As String) As Outcome
        SyncLock Store.Gate
            If Not KeyCheckDigitOk(key) Then Return Res("236", "Rejeicao: Chave de Acesso invalida (digito verificador)", key)
            If Not File.Exists(Pth(key & ".xml")) Then Return Res("217", "Rejeicao: NF-e nao consta na base de dados da SEFAZ", key)
            Dim proc = XElement.Load(Pth(key & ".xml"))
            Dim o As New Outcome With {.Key = key, .Xml = proc, .Doc = DocOf(proc),
                                       .NProt = FiscalDoc.Value(proc, "nProt"), .DhRecbto = FiscalDoc.Value(proc, "dhRecbto")}
            If File.Exists(Pth(key & ".cancel.xml")) Then
                o.CStat = "101" : o.XMotivo = "Cancelamento de NF-e homologado"
            Else
                o.CStat = "100" : o.XMotivo = "Autorizado o uso da NF-e"
            End If
            Return o
        End SyncLock
    End Function

    ''' <summary>Rebuilds the document fields from a stored nfeProc.</summary>
    Private Shared Function DocOf(proc As XElement) As FiscalDoc
        Dim v = Function(n As String) FiscalDoc.Value(proc, n)
        Dim d As New FiscalDoc With {.cUF = v("cUF"), .cNF = v("cNF"), .Modelo = v("mod"), .Serie = v("serie"), .nNF = v("nNF"),
                                     .dhEmi = v("dhEmi"), .tpEmis = v("tpEmis"), .tpAmb = v("tpAmb"), .CNPJ = v("CNPJ"), .vNF = v("vNF")}
        d.Kind = If(d.Modelo = "65", "NFCe", "NFe")
        d.EmitNome = FiscalDoc.Value(If(FiscalDoc.Find(proc, "emit"), proc), "xNome")
        Dim dest = FiscalDoc.Find(proc, "dest")
        If dest IsNot Nothing Then d.DestNome = FiscalDoc.Value(dest, "xNome") : d.DestEmail = FiscalDoc.Value(dest, "email")
        Return d
    End Function

    ''' <summary>Cancels an authorized key: 135, or 217 / 218 / 236.</summary>
    Public Function Cancel(key As String, xJust As String) As Outcome
        ' SEFAZ accepts a cancel only within a time limit after authorization and requires a
        ' justification of at least 15 characters; this stub sets no time limit and fills in a
        ' default text when the justification is empty.
        SyncLock Store.Gate
            Dim st = Lookup(key)
            If st.CStat = "101" Then Return Res("218", "Rejeicao: NF-e ja esta cancelada na base de dados da SEFAZ", key)
            If st.CStat <> "100" Then Return st
            Dim o As New Outcome With {.CStat = "135", .XMotivo = "Evento registrado e vinculado a NF-e", .Key = key, .Doc = st.Doc,
                                       .NProt = NewProtocol(Service, key.Substring(0, 2)), .DhRecbto = Now3(), .Seq = 1}
            o.Xml = ProcEvento(key, st.Doc.tpAmb, "110111", 1, "Cancelamento",
                               {New XElement(XName.Get("nProt", NfeNs), st.NProt), New XElement(XName.Get("xJust", NfeNs), If(xJust = "", "Cancelamento solicitado pelo emitente", xJust))},
                               o.NProt, o.DhRecbto)
            o.Xml.Save(Pth(key & ".cancel.xml"))
            Return o
        End SyncLock
    End Function

    ''' <summary>Registers a correction letter on an authorized key: 135 with the next sequence.</summary>
    Public Function CorrectionLetter(key As String, xCorrecao As String) As Outcome
        SyncLock Store.Gate
            Dim st = Lookup(key)
            If st.CStat = "101" Then Return Res("218", "Rejeicao: NF-e ja esta cancelada na base de dados da SEFAZ", key)
            If st.CStat <> "100" Then Return st
            If xCorrecao.Length < 15 Then Return Res("225", "Rejeicao: Falha no Schema XML (xCorrecao com menos de 15 caracteres)", key)
            ' The sequence is the count of correction letters already stored plus one, with no
            ' upper bound, while SEFAZ accepts at most 20 correction letters for one key.
            Dim seq = Directory.GetFiles(Docs, key & ".cce-*.xml").Length + 1
            Dim o As New Outcome With {.CStat = "135", .XMotivo = "Evento registrado e vinculado a NF-e", .Key = key, .Doc = st.Doc,
                                       .NProt = NewProtocol(Service, key.Substring(0, 2)), .DhRecbto = Now3(), .Seq = seq}
            o.Xml = ProcEvento(key, st.Doc.tpAmb, "110110", seq, "Carta de Correcao",
                               {New XElement(XName.Get("xCorrecao", NfeNs), xCorrecao)}, o.NProt, o.DhRecbto)
            o.Xml.Save(Pth(key & ".cce-" & seq & ".xml"))
            Return o
        End SyncLock
    End Function

    ''' <summary>Voids a range of unused numbers: 102, or 207 / 241 (a number already used).</summary>
    Public Function Void(cnpj As String, cUF As String, modelo As String, serie As String, nIni As Long, nFin As Long, tpAmb As String, xJust As String) As Outcome
        SyncLock Store.Gate
            If Not CnpjOk(cnpj) Then Return Res("207", "Rejeicao: CNPJ do emitente invalido")
            If nFin < nIni Then Return Res("242", "Rejeicao: Numero final menor que o inicial")
            For n = nIni To nFin
                If FindByNumber(cnpj, modelo, serie, n.ToString()) <> "" Then Return Res("241", "Rejeicao: Um numero da faixa ja foi utilizado")
                If IsVoided(cnpj, modelo, serie, n) Then Return Res("256", "Rejeicao: Uma NF-e da faixa ja esta inutilizada na Base de dados da SEFAZ")
            Next
            Dim o As New Outcome With {.CStat = "102", .XMotivo = "Inutilizacao de numero homologado",
                                       .NProt = NewProtocol(Service, cUF), .DhRecbto = Now3()}
            Dim x = Function(n As String, v As String) New XElement(XName.Get(n, NfeNs), v)
            o.Xml = New XElement(XName.Get("procInutNFe", NfeNs), New XAttribute("versao", "4.00"),
                        New XElement(XName.Get("retInutNFe", NfeNs), New XAttribute("versao", "4.00"),
                            New XElement(XName.Get("infInut", NfeNs), x("tpAmb", tpAmb), x("cStat", "102"), x("xMotivo", o.XMotivo), x("cUF", cUF),
                                x("CNPJ", cnpj), x("mod", modelo), x("serie", serie), x("nNFIni", nIni.ToString()), x("nNFFin", nFin.ToString()),
                                x("xJust", xJust), x("dhRecbto", o.DhRecbto), x("nProt", o.NProt))))
            o.Xml.Save(Pth("inut-" & cnpj & "-" & modelo & "-" & CInt(serie) & "-" & nIni & "-" & nFin & ".xml"))
            Return o
        End SyncLock
    End Function
End Class
