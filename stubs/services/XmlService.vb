' XmlService.vb — part of StandIn.exe: the stand-in for the xml-service (MeuXML),
' POST http://xml-service.example/RecebeXML with the JSON body sent by cConsomeWSAPI:
'   {"Senha":…, "ArquivoXML": <Base64 of the XML file>, "GravarDFe":"1", "Origem":…}
' It decodes ArquivoXML, checks that it is XML and, with GravarDFe "1", keeps it in
' STANDIN_DIR/xmlservice/ (named by the access key when the XML has one, beside a .json with
' Origem and the time). Answers JSON {"Codigo":"100","Descricao":…,"Chave":…}; refuses with
' HTTP 400/401 and another Codigo what has no password, is not Base64 or is not XML.
Imports System.Web.Script.Serialization

Public Module XmlService

    Private ReadOnly Json As New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}

    Private Function Answer(status As Integer, codigo As String, descricao As String, Optional chave As String = "") As HttpResponse
        Dim o As New Dictionary(Of String, String) From {{"Codigo", codigo}, {"Descricao", descricao}}
        If chave <> "" Then o("Chave") = chave
        Return HttpResponse.Text(status, Json.Serialize(o), "application/json; charset=utf-8")
    End Function

    Public Function Handle(req As HttpRequest) As HttpResponse
        If Not req.Path.Equals("/RecebeXML", StringComparison.OrdinalIgnoreCase) Then Return Answer(404, "404", "Servico nao encontrado: " & req.Path)
        If req.Method <> "POST" Then Return Answer(405, "405", "Use POST com corpo JSON")

        Dim body As Dictionary(Of String, Object)
        Try
            body = TryCast(Json.DeserializeObject(req.BodyText.TrimStart(ChrW(&HFEFF))), Dictionary(Of String, Object))
        Catch ex As ArgumentException
            body = Nothing
        Catch ex As InvalidOperationException
            body = Nothing
        End Try
        If body Is Nothing Then Return Answer(400, "400", "Corpo JSON ilegivel")
        Dim field = Function(n As String) As String
                        Dim v As Object = Nothing
                        If body.TryGetValue(n, v) AndAlso v IsNot Nothing Then Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
                        Return ""
                    End Function

        If field("Senha") = "" Then Return Answer(401, "401", "Senha nao informada")
        Dim bytes As Byte()
        Try
            bytes = Convert.FromBase64String(field("ArquivoXML"))
        Catch ex As FormatException
            Return Answer(400, "402", "ArquivoXML nao esta em Base64")
        End Try
        If bytes.Length = 0 Then Return Answer(400, "402", "ArquivoXML vazio")

        Dim xml As New XmlDocument() With {.XmlResolver = Nothing}
        Try
            Using ms As New MemoryStream(bytes)
                Using r = XmlReader.Create(ms, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
                    xml.Load(r)
                End Using
            End Using
        Catch ex As XmlException
            Return Answer(400, "403", "ArquivoXML nao e um XML: " & ex.Message)
        End Try

        Dim root = XElement.Parse(xml.OuterXml)
        Dim chave = FiscalDoc.Digits(FiscalDoc.Value(root, "chNFe"))
        If chave.Length <> 44 Then
            Dim inf = FiscalDoc.Find(root, "infNFe")
            chave = If(inf Is Nothing, "", FiscalDoc.Digits(If(CStr(inf.Attribute("Id")), "")))
        End If
        If chave.Length <> 44 Then chave = ""

        If field("GravarDFe") <> "1" Then Return Answer(200, "100", "XML valido (GravarDFe diferente de 1: nao gravado)", chave)

        Dim dir = Store.Folder("xmlservice")
        Dim name = If(chave <> "", chave, Date.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & Store.SafeName(root.Name.LocalName))
        Dim existed As Boolean
        SyncLock Store.Gate
            existed = File.Exists(Path.Combine(dir, name & ".xml"))
            File.WriteAllBytes(Path.Combine(dir, name & ".xml"), bytes)
            File.WriteAllText(Path.Combine(dir, name & ".json"),
                              Json.Serialize(New Dictionary(Of String, String) From {{"Origem", field("Origem")}, {"GravarDFe", field("GravarDFe")},
                                                                                     {"Recebido", Fiscal.Now3()}, {"Bytes", bytes.Length.ToString()}}))
        End SyncLock
        Return Answer(200, "100", If(existed, "XML recebido e armazenado (substituiu o anterior)", "XML recebido e armazenado"), chave)
    End Function
End Module
