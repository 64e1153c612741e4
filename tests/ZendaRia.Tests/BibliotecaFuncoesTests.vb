Imports System.Globalization
Imports System.Threading

''' <summary>Helpers of the Biblioteca* tests.</summary>
Friend Module Biblioteca

    ''' <summary>Runs the check in the culture the program is written for.</summary>
    Sub EmPtBR(verifica As Action)
        ' Saves the thread's culture before switching to pt-BR. The Finally block then restores it
        ' even when an assertion inside verifica throws, so the next test on this thread does not
        ' inherit pt-BR number and date formats.
        Dim anterior = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
        Try
            verifica()
        Finally
            Thread.CurrentThread.CurrentCulture = anterior
        End Try
    End Sub

End Module

''' <summary>AFuncoes, Mascara and Validador_NumeroTelefone.</summary>
Public Class BibliotecaFuncoesTests

    ''' <summary>
    ''' The assertions read results from this Linux path. They rely on the Windows-style
    ''' C:\VeltaTia\TesteBiblioteca paths passed to AFuncoes ending up in this same folder.
    ''' </summary>
    Const Pasta As String = "/VeltaTia/TesteBiblioteca/"

    ''' <summary>
    ''' The expected values follow the standard check-digit rule. For the CPF 111444777, weights 10
    ''' down to 2 sum to 162, and 162 mod 11 = 8, so the first digit is 11-8 = 3. Weights 11 down to
    ''' 2 over 1114447773 sum to 204, and 204 mod 11 = 6, so the second digit is 5. That gives -35.
    ''' A wrong digit in either place fails, as does a 10-digit input.
    ''' </summary>
    <Fact>
    Sub Confere_CPF_e_CNPJ_pelos_digitos_verificadores()
        Assert.True(AFuncoes.Confere_CPF("111.444.777-35"))
        Assert.False(AFuncoes.Confere_CPF("111.444.777-45"))
        Assert.False(AFuncoes.Confere_CPF("111.444.777-36"))
        Assert.False(AFuncoes.Confere_CPF("1114447773"))
        ' For the CNPJ 112223330001, weights 5,4,3,2,9..2 sum to 102, giving check digit 8. Adding
        ' that 8 with weights 6,5,4,3,2,9..2 sums to 120, giving 1. That makes -81; punctuation is
        ' ignored, and 13 digits fail.
        Assert.True(AFuncoes.Confere_CNPJ("11.222.333/0001-81"))
        Assert.False(AFuncoes.Confere_CNPJ("11222333000191"))
        Assert.False(AFuncoes.Confere_CNPJ("11222333000182"))
        Assert.False(AFuncoes.Confere_CNPJ("1122233300018"))
    End Sub

    ''' <summary>
    ''' Only the digits count. Eight become a local number, nine put the leading digit before a dot,
    ''' and ten or eleven add the area code in parentheses. The +55 country code is dropped. A
    ''' five-digit input comes back unchanged.
    ''' </summary>
    <Fact>
    Sub Formata_Telefone_por_quantidade_de_digitos()
        Assert.Equal("1234-5678", AFuncoes.Formata_Telefone("12345678"))
        Assert.Equal("9.1234-5678", AFuncoes.Formata_Telefone("912345678"))
        Assert.Equal("(11) 1234-5678", AFuncoes.Formata_Telefone("11 1234 5678"))
        Assert.Equal("(11) 9.1234-5678", AFuncoes.Formata_Telefone("+55 (11) 91234-5678"))
        Assert.Equal("123-45", AFuncoes.Formata_Telefone("123-45"))
    End Sub

    <Fact>
    Sub FormataCPFCNPJ_mascara_pelo_tamanho()
        ' The mask is chosen by digit count: 11 digits get the CPF mask and 14 the CNPJ mask. With
        ' an empty second argument the dots are left out, but the slash and hyphen stay. Text with
        ' no digits gives an empty string.
        Assert.Equal("111.444.777-35", AFuncoes.FormataCPFCNPJ("11144477735"))
        Assert.Equal("11.222.333/0001-81", AFuncoes.FormataCPFCNPJ("11222333000181"))
        Assert.Equal("11222333/0001-81", AFuncoes.FormataCPFCNPJ("11.222.333/0001-81", ""))
        Assert.Equal("", AFuncoes.FormataCPFCNPJ("sem numero"))
    End Sub

    <Fact>
    Sub PNFormataSubGrupo_completa_os_segmentos()
        ' Separators such as -, / , and . split the input into segments. The first segment is
        ' zero-padded to three places and later ones to two. In 1,234.5 the middle segment keeps
        ' only two characters (234 gives 23). A trailing empty segment is dropped. Letters are
        ' upper-cased, and in ab.1 no segment is padded.
        Assert.Equal("001.02.03", AFuncoes.PNFormataSubGrupo("1-2/3"))
        Assert.Equal("001.23.05", AFuncoes.PNFormataSubGrupo("1,234.5"))
        Assert.Equal("001", AFuncoes.PNFormataSubGrupo("1."))
        Assert.Equal("007", AFuncoes.PNFormataSubGrupo("7"))
        Assert.Equal("AB.1", AFuncoes.PNFormataSubGrupo("ab.1"))
    End Sub

    <Fact>
    Sub FormatMoeda_e_Converte_Data_em_ptBR()
        ' Run under pt-BR because FormatMoeda and Converte_Data depend on the thread culture. In
        ' that culture 1234,5 parses as 1234.5 and prints with a dot for thousands and a comma for
        ' decimals.
        EmPtBR(Sub()
                   Assert.Equal("1.234,50", AFuncoes.FormatMoeda("1234,5"))
                   Assert.Equal("", AFuncoes.FormatMoeda("abc"))
                   ' Dots in the date become slashes, and six digits are read as day, month and
                   ' two-digit year. Blank input gives an empty string, and an impossible date
                   ' such as 31 February gives an empty or null result.
                   Assert.Equal("15/12/2026", AFuncoes.Converte_Data("15.12.2026"))
                   Assert.Equal("05/01/2026", AFuncoes.Converte_Data("050126"))
                   Assert.Equal("", AFuncoes.Converte_Data("  "))
                   Assert.True(String.IsNullOrEmpty(AFuncoes.Converte_Data("31022026")))
               End Sub)
    End Sub

    <Fact>
    Sub ASCII_Puro_troca_acentos_e_descarta_o_resto()
        ' ã, ç and à map to plain letters and º becomes a dot. The line break is removed, but the
        ' space after it stays. Both ~ and ü come out as question marks.
        Assert.Equal("Acao CAO n.1 ??", AFuncoes.ASCII_Puro("Ação ÇÃO" & vbCrLf & " nº1 ~ü"))
        Assert.Equal("pagamento a vista, A VISTA", AFuncoes.ASCII_Puro("pagamento à vista, À VISTA"))
    End Sub

    <Fact>
    Sub Verifica_Email_confere_cada_endereco_da_lista()
        ' The list is split on ; and every entry must pass. A trailing ; leaves an empty entry
        ' that fails, and empty input fails too. EmailAddressCheck also rejects a local part
        ' starting with a digit and a domain without a dot.
        Assert.True(AFuncoes.Verifica_Email("ana.silva@example.com; b_2@loja.example.com.br"))
        Assert.False(AFuncoes.Verifica_Email("ana@example.com;"))
        Assert.False(AFuncoes.Verifica_Email(""))
        Assert.False(AFuncoes.EmailAddressCheck("1ana@example.com"))
        Assert.False(AFuncoes.EmailAddressCheck("ana@example"))
    End Sub

    <Fact>
    Sub XML_SelectNode_busca_em_profundidade_sem_caixa()
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<a><b><C>1</C></b><c>2</c></a>")
        ' The search is depth-first and ignores case. It returns the <C> nested in <b> before the
        ' later sibling <c>, so descendants are searched before following siblings. A missing name
        ' or a Nothing node gives Nothing.
        Assert.Equal("1", AFuncoes.XML_SelectNode(doc.DocumentElement, "c").InnerText)
        Assert.Null(AFuncoes.XML_SelectNode(doc.DocumentElement, "d"))
        Assert.Null(AFuncoes.XML_SelectNode(Nothing, "c"))
    End Sub

    <Fact>
    Sub PNet_ConfigINI_grava_o_padrao_le_e_sobrescreve()
        Dim ini = "C:\VeltaTia\TesteBiblioteca\teste.ini"
        AFuncoes.MKDirSub("C:\VeltaTia\TesteBiblioteca")
        ' Deleting the file first ensures the key is absent. The first call then writes the
        ' default and returns it. Later calls return the stored value and ignore a new default,
        ' unless the last argument is True, which overwrites it.
        IO.File.Delete(Pasta & "teste.ini")
        Assert.Equal("padrao", AFuncoes.PNet_ConfigINI("Secao", "Chave", "padrao", ini))
        Assert.Contains("Chave=padrao", IO.File.ReadAllText(Pasta & "teste.ini"))
        Assert.Equal("padrao", AFuncoes.PNet_ConfigINI("Secao", "Chave", "outro", ini))
        Assert.Equal("novo", AFuncoes.PNet_ConfigINI("Secao", "Chave", "novo", ini, True))
        Assert.Equal("novo", AFuncoes.PNet_ConfigINI("Secao", "Chave", "outro", ini))
    End Sub

    <Fact>
    Sub GravaLogTXT_acrescenta_linhas_e_falha_sem_pasta()
        ' A bare file name is written under App_Path. Each call appends the text followed by CRLF.
        ' A full path is used as given. A missing folder is not created: the call returns False.
        Dim arquivo = Path.Combine(AFuncoes.App_Path(), "teste-biblioteca.txt")
        IO.File.Delete(arquivo)
        Assert.True(AFuncoes.GravaLogTXT("teste-biblioteca.txt", "linha 1"))
        Assert.True(AFuncoes.GravaLogTXT("teste-biblioteca.txt", "linha 2"))
        Assert.Equal("linha 1" & vbCrLf & "linha 2" & vbCrLf, IO.File.ReadAllText(arquivo))
        Directory.CreateDirectory(Pasta)
        IO.File.Delete(Pasta & "log.txt")
        Assert.True(AFuncoes.GravaLogTXT("C:\VeltaTia\TesteBiblioteca\log.txt", "linha 3"))
        Assert.Equal("linha 3" & vbCrLf, IO.File.ReadAllText(Pasta & "log.txt"))
        Assert.False(AFuncoes.GravaLogTXT("C:\VeltaTia\NaoExiste\x.txt", "linha"))
    End Sub

    <Fact>
    Sub TempoMilisec_espera_o_tempo_pedido_na_virada_do_minuto()
        ' Waits until second 59 with under 500 ms left. This way the one-second wait always
        ' crosses the minute boundary, which is the case this test pins down. The upper bound of
        ' 3000 ms leaves room for scheduling delays.
        Assert.True(Conector.Espera(Function() Date.Now.Second = 59 AndAlso Date.Now.Millisecond < 500, 62))
        Dim inicio = Date.Now
        AFuncoes.TempoMilisec(1000)
        Assert.InRange((Date.Now - inicio).TotalMilliseconds, 1000, 3000)
    End Sub

    <Fact>
    Sub MKDirSub_cria_os_niveis_e_para_no_que_falha()
        Directory.CreateDirectory(Pasta)
        ' Removing the a folder first ensures every level is new when MKDirSub creates it.
        ' Afterwards a plain file named arquivo blocks the next level, and the call reports False
        ' instead of throwing.
        If Directory.Exists(Pasta & "a") Then Directory.Delete(Pasta & "a", True)
        Assert.True(AFuncoes.MKDirSub("C:\VeltaTia\TesteBiblioteca\a\b\c"))
        Assert.True(Directory.Exists(Pasta & "a/b/c"))
        IO.File.WriteAllText(Pasta & "a/arquivo", "")
        Assert.False(AFuncoes.MKDirSub("C:\VeltaTia\TesteBiblioteca\a\arquivo\d"))
    End Sub

    <Fact>
    Sub Pesquisa_CEP_preenche_o_endereco_e_ignora_CEP_vazio()
        AFuncoes.Pesquisa_CEP("01001-000")
        Assert.Equal("São Paulo", AFuncoes.CEP_resultado.Municipio)
        Assert.Equal("SP", AFuncoes.CEP_resultado.UF)
        Assert.Equal("Sé", AFuncoes.CEP_resultado.Bairro)
        Assert.Contains("da Sé", AFuncoes.CEP_resultado.Endereco)
        ' An empty CEP leaves CEP_resultado as the previous lookup set it, so Municipio still
        ' holds São Paulo.
        AFuncoes.Pesquisa_CEP("")
        Assert.Equal("São Paulo", AFuncoes.CEP_resultado.Municipio)
    End Sub

    <Fact>
    Sub PDF_Print2_entrega_a_copia_ao_PDFView()
        Const Visor = "/VeltaTia/P.Auxiliares/SumatraPDF/"
        Assert.True(IO.File.Exists(Visor & "PDFView.exe"))
        Dim fila = Visor & "Spool/Impressora Teste/"
        ' Clearing this printer's spool folder first means Single() later sees only the copy made
        ' by this call.
        If Directory.Exists(fila) Then Directory.Delete(fila, True)
        ' PDF_Print2 lower-cases the path when it swaps .html for .pdf: a lower-case folder, as Linux
        ' tells case apart.
        Directory.CreateDirectory("/tmp/zendaria-impressao")
        IO.File.WriteAllText("/tmp/zendaria-impressao/doc.pdf", "%PDF-1.4 teste")
        ' The path names an .html file, but what reaches the spool is the .pdf beside it.
        Assert.True(AFuncoes.PDF_Print2("C:\tmp\zendaria-impressao\doc.html", "Impressora Teste"))
        Assert.True(Conector.Espera(Function() Directory.Exists(fila) AndAlso Directory.GetFiles(fila).Length > 0, 20), "nada impresso em " & fila)
        Dim impresso = Directory.GetFiles(fila).Single()
        ' Short pause so the copy has finished writing before it is read back.
        Thread.Sleep(300)
        Assert.Equal("%PDF-1.4 teste", IO.File.ReadAllText(impresso))
    End Sub

    <Fact>
    Sub Mascara_valida_CPF_CNPJ_e_email()
        ' The type argument is compared with case: cnpj is not accepted as CNPJ. The test also
        ' pins that ValidaCPF throws IndexOutOfRangeException on a too-short input rather than
        ' returning False. It also pins that ValidaCNPJ returns False for the punctuated CNPJ that
        ' Confere_CNPJ accepts.
        Assert.True(Mascara.ValidaCPFCNPJ("529.982.247-25", "CPF"))
        Assert.True(Mascara.ValidaCPFCNPJ("11222333000181", "CNPJ"))
        Assert.False(Mascara.ValidaCPFCNPJ("11222333000181", "cnpj"))
        Assert.False(Mascara.ValidaCPF("529.982.247-35"))
        Assert.False(Mascara.ValidaCPF("529.982.247-24"))
        Assert.Throws(Of IndexOutOfRangeException)(Function() Mascara.ValidaCPF("529.982"))
        Assert.False(Mascara.ValidaCNPJ("11.222.333/0001-81"))
        Assert.False(Mascara.ValidaCNPJ("11222333000191"))
        Assert.False(Mascara.ValidaCNPJ(" "))
        ' ValidarCpfX rejects CPFs made of one repeated digit even where the check-digit rule
        ' would pass. ValidarCNPJ2 accepts the number written with a hyphen in place of the slash
        ' but not with the slash. ValidarEmail accepts an IP address as domain but not a host name
        ' without a dot.
        Assert.True(Mascara.ValidarCpfX("529.982.247-25"))
        Assert.False(Mascara.ValidarCpfX("111.111.111-11"))
        Assert.False(Mascara.ValidarCpfX("000.000.000-00"))
        Assert.False(Mascara.ValidarCpfX("5299822472"))
        Assert.False(Mascara.ValidarCpfX("529.982.247-26"))
        Assert.True(Mascara.ValidarCNPJ2("11.222.333-0001-81"))
        Assert.False(Mascara.ValidarCNPJ2("11.222.333/0001-81"))
        Assert.False(Mascara.ValidarCNPJ2("11222333000191"))
        Assert.False(Mascara.ValidarCNPJ2("11222333000182"))
        Assert.True(Mascara.ValidarEmail("Nome.Sobrenome@empresa.com.br"))
        Assert.True(Mascara.ValidarEmail("nfe@192.168.0.1"))
        Assert.False(Mascara.ValidarEmail("nfe@empresa"))
    End Sub

    <Fact>
    Sub Validador_NumeroTelefone_aceita_so_o_numero()
        ' The whole string must be a phone number: the same number surrounded by words fails, as
        ' do seven local digits and text with no digits.
        Assert.True(Validador_NumeroTelefone.IsValid("(11) 91234-5678"))
        Assert.False(Validador_NumeroTelefone.IsValid("ligar 11 1234-5678 hoje"))
        Assert.False(Validador_NumeroTelefone.IsValid("1234-567"))
        Assert.False(Validador_NumeroTelefone.IsValid("(a definir)"))
    End Sub

End Class
