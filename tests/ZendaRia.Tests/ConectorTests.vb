Imports System.Threading
Imports System.Text.RegularExpressions

''' <summary>
''' What the Conector does, each run through ZendaRia.exe as the start command runs it, with the
''' service stand-ins behind http_proxy.
''' </summary>
Public Class ConectorTests

    Private Const Pasta = Conector.Pasta
    Private Const Desconhecida = "35261299888777000106550010000000011000000015"

    Private Shared Function Evento(chave As String) As String
        Return "<EnvioEvento><ModeloDocumento>NFe</ModeloDocumento><Versao>4.00</Versao><Evento><CNPJ_emit>11222333000181</CNPJ_emit>" &
               "<DocChaAcesso>" & chave & "</DocChaAcesso><EveDesc>Cancelamento</EveDesc><EvexJust>Erro de digitação</EvexJust></Evento></EnvioEvento>"
    End Function

    ''' <summary>Sends a new document and returns the key the authorizer gave it.</summary>
    Private Shared Function Autoriza(c As Conector, modelo As String) As String
        ' Uses the fixed name autoriza.xml; Solta removes earlier results first, so each call
        ' waits for a fresh reply.
        Dim retorno = c.Processa("autoriza.xml", Conector.Envio(modelo), "Saida/autoriza.xml")
        Assert.Contains("<cStat>100</cStat>", retorno)
        Return XDocument.Parse(retorno).Root.Element("chNFe").Value
    End Function

    <Fact>
    Sub Inicio_cria_as_pastas_e_poe_as_sobras_em_Ignorados()
        ' The file placed in Entrada before start-up must be moved to Ignorados, not processed.
        Directory.CreateDirectory(Pasta & "Entrada")
        File.WriteAllText(Pasta & "Entrada/sobra.xml", "<Versao/>")
        Using c As New Conector()
            For Each p In {"Entrada/OK", "Entrada/Erros", "Entrada/Processados", "Arquivos/PDF", "Arquivos/XML/Rejeitados", "Ignorados", "Logs", "Saida", "Schemas"}
                Assert.True(Directory.Exists(Pasta & p), p)
            Next
            Assert.True(File.Exists(Pasta & "Ignorados/sobra.xml"))
            Assert.False(c.Processo.HasExited)
        End Using
    End Sub

    <Fact>
    Sub XML_malformado_ou_fora_do_schema_vai_para_Erros_com_log()
        Using c As New Conector()
            ' A malformed file and one outside the schema both get a log in Saida and end up in
            ' Entrada/Erros.
            Dim malformado = c.Processa("malformado.xml", "<Envio><ide>", "Saida/malformado.log")
            Assert.Contains("<Codigo>PNWS</Codigo>", malformado)
            Assert.Contains("Falha no schema XML!", malformado)
            Dim fora = c.Processa("foraschema.xml", "<Envio><ModeloDocumento>NFCe</ModeloDocumento></Envio>", "Saida/foraschema.log")
            Assert.Contains("Falha no schema XML!", fora)
            Assert.True(File.Exists(Pasta & "Entrada/Erros/malformado.xml"))
            Assert.True(File.Exists(Pasta & "Entrada/Erros/foraschema.xml"))
            Assert.Contains("Documento não processado: Falha na estrutura do XML", c.LogNovo())
        End Using
    End Sub

    <Fact>
    Sub Versao_registra_a_versao_e_Fechar_so_fecha_com_a_data_de_hoje()
        Using c As New Conector()
            Conector.Solta("versao.xml", "<Versao/>")
            ' The logged version must match the assembly version of the running build.
            Dim versao = GetType(c_ExecutaWS).Assembly.GetName().Version.ToString
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("Versão do Conector: " & versao)))

            ' A Fechar with another day's date is only marked as processed. WaitForExit(2000)
            ' returning False shows the process is still running. Only today's date closes it.
            Conector.Solta("fechar1.xml", "<Fechar><Data>2001-01-01</Data></Fechar>")
            Assert.True(Conector.Espera(Function() File.Exists(Pasta & "Entrada/Processados/fechar1.xml")))
            Assert.False(c.Processo.WaitForExit(2000))

            Conector.Solta("fechar2.xml", "<Fechar><Data>" & Date.Now.ToString("yyyy-MM-dd") & "</Data></Fechar>")
            Assert.True(c.Processo.WaitForExit(30000))
            Assert.Contains("O Conector foi fechado por comando XML.", c.LogNovo())
        End Using
    End Sub

    <Fact>
    Sub Pausa_mostra_LblParado_e_para_o_laco_e_retomar_o_reinicia()
        ' On this thread only (Mono's X11 driver wants one UI thread): pause is pressed each time
        ' the loop logs that it has (re)started. No timer: Mono stops this thread's timer ticks
        ' once another thread has run a modal message box.
        Dim f = Global.ZendaRia.My.MyProject.Forms.f_ConectorLog
        ' Counts matches in the form's log text. The handler presses pause only when starts
        ' outnumber pauses and the stopped label is hidden, so each (re)start is paused exactly
        ' once.
        Dim vezes = Function(texto As String) Regex.Matches(f.txtLog.Text, texto).Count
        Dim pausa As EventHandler = Sub()
                                        If vezes("Conector Iniciado") > vezes("Conector Pausado") And Not f.LblParado.Visible Then f.cmdPausa.PerformClick()
                                    End Sub
        AddHandler f.txtLog.TextChanged, pausa
        f.Show()
        ' DoEvents pumps this thread's messages, since the form runs on the test thread with no
        ' timer.
        Assert.True(Conector.Espera(Function()
                                        Application.DoEvents()
                                        Return vezes("Conector Pausado") = 1
                                    End Function))
        Assert.True(f.LblParado.Visible)
        Dim hora = f.LblHora.Text
        ' Pumps for two seconds; an unchanged LblHora shows the loop stays stopped while paused.
        Conector.Espera(Function()
                            Application.DoEvents()
                            Return False
                        End Function, 2)
        Assert.Equal(hora, f.LblHora.Text)

        ' Resume restarts the loop, and the handler pauses it again. That second cycle is why both
        ' counts end at 2.
        f.cmdPausa.PerformClick()
        RemoveHandler f.txtLog.TextChanged, pausa
        f.Hide()
        Assert.Equal(2, vezes("Conector Iniciado"))
        Assert.Equal(2, vezes("Conector Pausado"))
    End Sub

    ''' <summary>Whether the stand-in of that service received, since the given moment, a request holding the text.</summary>
    Private Shared Function Recebido(servico As String, texto As String, desde As Date) As Boolean
        Dim recebidos = Path.Combine(Environment.GetEnvironmentVariable("STANDIN_DIR"), servico, "received")
        ' Only files written since desde count, so requests from earlier runs do not match.
        Return Directory.Exists(recebidos) AndAlso Directory.GetFiles(recebidos).Any(Function(f) File.GetLastWriteTime(f) >= desde AndAlso File.ReadAllText(f).Contains(texto))
    End Function

    <Fact>
    Sub Envio_NFCe_autorizado_e_o_mesmo_reenviado_traz_o_registrado()
        ' The same document, number included, is kept so that the second drop is recognised as
        ' already registered.
        Dim documento = Conector.Envio("NFCe")
        Using c As New Conector()
            Dim retorno = c.Processa("nfce.xml", documento, "Saida/nfce.xml")
            Assert.Contains("<cStat>100</cStat>", retorno)
            Dim chave = XDocument.Parse(retorno).Root.Element("chNFe").Value
            Assert.Contains("Id=""NFe" & chave & """", File.ReadAllText(Pasta & "Arquivos/XML/nfce.xml"))
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("MeuXML.com : {")))
            Assert.True(Recebido("xmlservice", Convert.ToBase64String(File.ReadAllBytes(Pasta & "Arquivos/XML/" & chave & "-nfe.xml")), Date.Today))

            Dim registrado = c.Processa("nfce2.xml", documento, "Saida/nfce2.xml")
            ' The resent copy returns code 01 with the original key, and the XML it writes still
            ' holds the same Id.
            Assert.Contains("<Codigo>01</Codigo>", registrado)
            Assert.Contains(chave, registrado)
            Assert.Contains("Id=""NFe" & chave & """", File.ReadAllText(Pasta & "Arquivos/XML/nfce2.xml"))
        End Using
    End Sub

    <Fact>
    Sub AutoEmail_escreve_o_eml_com_os_valores_do_documento()
        Dim pastaEmail = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Email")
        Dim abertos = Environment.GetEnvironmentVariable("WINHOST_OPENED")
        ' Earlier .eml files are removed from both folders so Single() and the opener check only
        ' see this run's message.
        For Each eml In Directory.GetFiles(pastaEmail, "mailSend-*.eml").Concat(If(Directory.Exists(abertos), Directory.GetFiles(abertos, "mailSend-*.eml"), {}))
            File.Delete(eml)
        Next
        Using c As New Conector("AutoEmail=1")
            Dim retorno = c.Processa("email.xml", Conector.Envio("NFe", email:="cliente@example.com"), "Saida/email.xml")
            Dim chave = XDocument.Parse(retorno).Root.Element("chNFe").Value
            Assert.True(Conector.Espera(Function() Directory.GetFiles(pastaEmail, "mailSend-*.eml").Any()))
            Thread.Sleep(300)
            Dim email = File.ReadAllText(Directory.GetFiles(pastaEmail, "mailSend-*.eml").Single())
            Assert.Contains("To: cliente@example.com", email)
            Assert.Contains("Loja Exemplo Ltda emitiu em 15/12/2026", email)
            ' The amount is formatted under the test's current culture, matching what the program
            ' writes.
            Assert.Contains("R$ " & FormatNumber(1234.5, 2, TriState.True, TriState.False, TriState.True), email)
            Assert.Contains("Chave=" & chave & "&Senha=" & New NFe_Chave(chave).Calcula_Senha, email)
            ' Opened with the program of its type: the opener of the Windows host stand-in.
            Dim aberto = Path.Combine(abertos, Path.GetFileName(Directory.GetFiles(pastaEmail, "mailSend-*.eml").Single()))
            Assert.True(Conector.Espera(Function() File.Exists(aberto), 10), "o .eml não chegou ao abridor")
            Assert.Equal(email, File.ReadAllText(aberto))
            ' A second document after the email must still be authorised, with no error logged.
            Dim seguinte = c.Processa("email2.xml", Conector.Envio("NFe"), "Saida/email2.xml")
            Assert.Contains("<cStat>100</cStat>", seguinte)
            Assert.DoesNotContain("Erro no Conector", c.LogNovo())
        End Using
    End Sub

    <Fact>
    Sub Consultar_chave_autorizada_desconhecida_e_de_tamanho_errado()
        Using c As New Conector()
            Dim chave = Autoriza(c, "NFe")
            Dim retorno = c.Processa("consulta.xml", "<Consultar><DocChaAcesso>" & chave & "</DocChaAcesso></Consultar>", "Saida/consulta.xml")
            Assert.Contains("<DocChaAcesso>" & chave & "</DocChaAcesso>", retorno)
            Assert.Contains("<SitCodigo>100</SitCodigo>", retorno)
            Assert.True(File.Exists(Pasta & "Entrada/OK/consulta.xml"))

            retorno = c.Processa("consulta2.xml", "<Consultar><DocChaAcesso>" & Desconhecida & "</DocChaAcesso></Consultar>", "Saida/consulta2.xml")
            Assert.Contains("<SitCodigo>217</SitCodigo>", retorno)

            ' A key of the wrong length gets no file in Saida, only a log line, so the test waits
            ' on the log.
            Conector.Solta("consulta3.xml", "<Consultar><DocChaAcesso>3512</DocChaAcesso></Consultar>")
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("Consulta - ERRO na chave DFe")))
        End Using
    End Sub

    <Fact>
    Sub Cancelamento_de_chave_autorizada_e_de_chave_desconhecida()
        Using c As New Conector()
            Dim chave = Autoriza(c, "NFe")
            Dim retorno = c.Processa("cancela.xml", Evento(chave), "Saida/cancela.xml")
            Assert.Contains("<cStat>135</cStat>", retorno)

            ' A refused cancellation writes nothing to Saida and only logs the 217 code.
            Conector.Solta("cancela2.xml", Evento(Desconhecida))
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("Erro no retorno do cancelamento - 217")))
            Assert.False(File.Exists(Pasta & "Saida/cancela2.xml"))
        End Using
    End Sub

    <Fact>
    Sub NFSe_pela_Migrate_autorizada_rejeitada_e_sem_resposta_e_o_log_enviado_depois()
        Dim inicio = Date.Now
        Using c As New Conector()
            Dim autorizada = c.Processa("nfse.xml", Conector.Envio("NFSe"), "Saida/nfse.xml")
            Assert.Contains("<SitCodigo>100</SitCodigo>", autorizada)
            ' The saved PDF and XML are found by the document number padded to six digits plus -1.
            Dim nome = XDocument.Parse(autorizada).Root.Element("DocNumero").Value.PadLeft(6, "0"c) & "-1"
            Assert.True(File.Exists(Pasta & "Entrada/OK/nfse.xml"))
            Assert.Single(Directory.GetFiles(Pasta & "Arquivos/PDF", "*-" & nome & ".pdf"))
            Assert.Single(Directory.GetFiles(Pasta & "Arquivos/XML", "*-" & nome & ".xml"))
            ' Auto- with the CNPJ marks the log the program sends after an authorisation.
            Assert.True(Conector.Espera(Function() Recebido("nfe", "Auto-11222333000181", inicio)))

            ' A CNPJ with wrong check digits is rejected with 207, yet the input still goes to
            ' Entrada/OK, since a reply was received.
            Dim rejeitada = c.Processa("nfser.xml", Conector.Envio("NFSe", cnpj:="11222333000182"), "Saida/nfser.xml")
            Assert.Contains("<SitCodigo>207</SitCodigo>", rejeitada)
            Assert.True(File.Exists(Pasta & "Entrada/OK/nfser.xml"))

            ' tpAmb 9 gets no reply, so the result is a log naming a communication failure, and
            ' the input goes to Erros.
            Dim semResposta = c.Processa("nfsen.xml", Conector.Envio("NFSe", tpAmb:="9"), "Saida/nfsen.log")
            Assert.Contains("Falha de comunicação!", semResposta)
            Assert.True(File.Exists(Pasta & "Entrada/Erros/nfsen.xml"))
        End Using
    End Sub

    <Fact>
    Sub Envio_recusado_pelo_ACBr_segue_pela_Migrate()
        Using c As New Conector()
            Dim retorno = c.Processa("recusado.xml", Conector.Envio("NFCe", cnpj:="11222333000182"), "Saida/recusado.xml")
            Assert.Contains("<SitCodigo>207</SitCodigo>", retorno)
            ' A rejection from the first route is followed by a second send through the next one.
            ' Both attempts appear in the log.
            Assert.Contains("- Enviando DF-e para (Migrate-c)", c.LogNovo())
            Assert.Contains("- Enviando DF-e para (Migrate)", c.LogNovo())
            Assert.True(File.Exists(Pasta & "Entrada/OK/recusado.xml"))
        End Using
    End Sub

    <Fact>
    Sub LogEnviar_envia_o_log_do_mes()
        Dim inicio = Date.Now
        Using c As New Conector()
            ' After an Envio, whose operation must not carry over to the command.
            Autoriza(c, "NFCe")
            Conector.Solta("logenviar.xml", "<LogEnviar/>")
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("Log enviar.")))
            Assert.True(Conector.Espera(Function() Recebido("nfe", "Log enviar.", inicio) AndAlso Recebido("nfe", "LogEnv-", inicio)))
            ' The command file must be removed, not left in Processados. The later Versao drop
            ' proves the loop moved on, and the absent envio header proves LogEnviar was not
            ' treated as an Envio.
            Assert.True(Conector.Espera(Function() Not File.Exists(Pasta & "Entrada/Processados/logenviar.xml")))
            Conector.Solta("versao2.xml", "<Versao/>")
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("Versão do Conector")))
            Assert.DoesNotContain("[XML de envio - logenviar.xml]", c.LogNovo())
            Assert.DoesNotContain("Erro no Conector", c.LogNovo())
        End Using
    End Sub

    Private Shared Sub Clipboard_Texto(texto As String)
        ' Feeds the text to xclip's standard input; closing it lets xclip take the selection and
        ' exit.
        Dim xclip = Process.Start(New ProcessStartInfo("xclip", "-selection clipboard") With {.UseShellExecute = False, .RedirectStandardInput = True})
        xclip.StandardInput.Write(texto)
        xclip.StandardInput.Close()
        xclip.WaitForExit()
    End Sub

    <Fact>
    Sub Link_de_NFCe_do_emissor_baixa_e_imprime_sem_impressora_avisa_e_de_outro_CNPJ_descarta()
        Dim spool = "/VeltaTia/P.Auxiliares/SumatraPDF/Spool/Caixa 1/"
        ' Counts files already in the Caixa 1 spool so only a new print counts.
        Dim impressos = If(Directory.Exists(spool), Directory.GetFiles(spool).Length, 0)
        Using c As New Conector("ImpressoraNFCe=Caixa 1")
            Dim chave = Autoriza(c, "NFCe")
            Clipboard_Texto("http://nfce-downloads.example/fiscal/" & chave & ".pdf")
            Assert.True(Conector.Espera(Function() Directory.Exists(spool) AndAlso Directory.GetFiles(spool).Length > impressos), c.LogNovo())
            Assert.StartsWith("%PDF", File.ReadAllText(Pasta & "Arquivos/PDF/" & chave & ".pdf"))

            ' Characters 6 to 19 of an NF-e access key are the emitter CNPJ. Replacing them with
            ' another CNPJ makes a link the program must discard.
            Clipboard_Texto("http://nfce-downloads.example/fiscal/" & chave.Substring(0, 6) & "99888777000106" & chave.Substring(20) & ".pdf")
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("Link descartado por CNPJ diferente.")))
        End Using
        ' Without ImpressoraNFCe configured, the same link only produces the prompt to configure a
        ' default printer.
        Using c As New Conector()
            Dim chave = Autoriza(c, "NFCe")
            Clipboard_Texto("http://nfce-downloads.example/fiscal/" & chave & ".pdf")
            Assert.True(Conector.Espera(Function() c.LogNovo().Contains("--- Configurar impressora padrão ---")))
        End Using
    End Sub

End Class
