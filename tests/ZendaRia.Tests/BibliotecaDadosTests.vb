Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports MySql.Data.MySqlClient

''' <summary>BancoDados on the local MariaDB and Downloads.</summary>
Public Class BibliotecaDadosTests

    ''' <summary>
    ''' The Unix form of the C:\VeltaTia\TesteBiblioteca\ paths the tests hand to the program. File
    ''' checks read the results here.
    ''' </summary>
    Const Pasta As String = "/VeltaTia/TesteBiblioteca/"

    ''' <summary>VeltaTia.ini next to the program, as ConectaBanco reads it.</summary>
    Shared Sub Conecta()
        IO.File.WriteAllText(Path.Combine(AFuncoes.App_Path(), "VeltaTia.ini"), "[Gestor]" & vbLf & "IPServidor=127.0.0.1" & vbLf & "BDCliente=veltatia" & vbLf)
        BancoDados.ConectaBanco()
    End Sub

    Shared Function PortaLivre() As Integer
        ' Port 0 lets the system pick a free port. Stop releases it again for the FTP server to
        ' bind.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        PortaLivre = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>
    ''' Returns True once a TCP connection succeeds. It is polled through Conector.Espera to wait
    ''' for a server to start listening.
    ''' </summary>
    Shared Function Aceita(porta As Integer) As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", porta)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    <Fact>
    Sub ConectaBanco_abre_o_servidor_do_VeltaTia_ini()
        ' Closing first ensures the Open state checked below comes from this ConectaBanco call.
        BancoDados.ADOCom.Close()
        Conecta()
        Assert.Equal(ConnectionState.Open, BancoDados.ADOCom.State)
        Assert.Equal("127.0.0.1", BancoDados.ADOCom.DataSource)
        Assert.Equal("veltatia", BancoDados.ADOCom.Database)
    End Sub

    <Fact>
    Sub Config_VeltaTia_cria_le_e_sobrescreve()
        Conecta()
        BancoDados.Comando_SQL("DELETE FROM configpn WHERE Codigo = 'Teste-Biblioteca'")
        ' The first call stores the missing key with its default. A later call with a different
        ' default still returns the stored value. varSET overwrites the value. Another varEmpresa
        ' keeps a separate row with its own default, so two rows result, both dated today in the
        ' yyyyMMdd form of DataUsuIND.
        Assert.Equal("padrao", BancoDados.Config_VeltaTia("Teste-Biblioteca", "padrao"))
        Assert.Equal("padrao", BancoDados.Config_VeltaTia("Teste-Biblioteca", "outro"))
        Assert.Equal("novo", BancoDados.Config_VeltaTia("Teste-Biblioteca", "novo", varSET:=True))
        Assert.Equal("novo", BancoDados.Config_VeltaTia("Teste-Biblioteca", "outro"))
        Assert.Equal("outro", BancoDados.Config_VeltaTia("Teste-Biblioteca", "outro", varEmpresa:="7"))
        Dim c As New MySqlCommand("SELECT CONCAT(COUNT(*), '-', MIN(DataUsuIND)) FROM configpn WHERE Codigo = 'Teste-Biblioteca'", BancoDados.ADOCom)
        Assert.Equal("2-" & Date.Now.ToString("yyyyMMdd"), c.ExecuteScalar())
    End Sub

    <Fact>
    Sub Confere_Hora_Servidor_aceita_o_relogio_do_servidor()
        Conecta()
        ' Stores the local clock's Ticks under Teste-Hora before the check. Confere_Hora_Servidor
        ' must return True and fill hora with a time within 5 minutes of now.
        BancoDados.Comando_SQL("REPLACE INTO configpn (CodigoLoja, N_Terminal, Codigo, Valor) VALUES ('*', '*', 'Teste-Hora', '" & Date.Now.Ticks & "')")
        Dim hora As String = ""
        Assert.True(BancoDados.Confere_Hora_Servidor(hora))
        Assert.InRange(CDate(hora), Date.Now.AddMinutes(-5), Date.Now.AddMinutes(5))
    End Sub

    <Fact>
    Sub ConectaBanco_com_o_relogio_atrasado_abre_o_painel_de_data_e_avisa()
        Conecta()
        Dim alteracao As New MySqlCommand("REPLACE INTO configpn (CodigoLoja, N_Terminal, Codigo, Valor) VALUES ('*', '*', 'Teste-Hora', @Valor)", BancoDados.ADOCom)
        alteracao.Parameters.AddWithValue("@Valor", Date.Now.Ticks.ToString())
        alteracao.ExecuteNonQuery()
        BancoDados.ADOCom.Close()
        ' The final wait expects files the program opens to appear in the folder named by
        ' WINHOST_OPENED. Deleting timedate.cpl first means any copy found at the end comes from
        ' this run.
        Dim painel = Path.Combine(Environment.GetEnvironmentVariable("WINHOST_OPENED"), "timedate.cpl")
        IO.File.Delete(painel)
        Dim aviso As String = Nothing
        Dim relogio As New Windows.Forms.Timer With {.Interval = 200}
        ' The warning box blocks ConectaBanco, so a WinForms timer on the same thread looks every
        ' 200 ms for a form titled "Aviso". It copies the form's private msgbox_text field and
        ' closes the form so ConectaBanco can go on.
        AddHandler relogio.Tick, Sub()
                                     Dim caixa = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.Text = "Aviso")
                                     If caixa Is Nothing Then Return
                                     aviso = caixa.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(caixa)
                                     caixa.Close()
                                 End Sub
        ' The terminal's clock 5 hours behind the server's.
        Dim fuso = Environment.GetEnvironmentVariable("TZ")
        ' Etc/GMT+5 means five hours behind UTC, since the POSIX sign is inverted. ClearCachedData
        ' makes the runtime reread the zone. Finally restores TZ and clears the cache again so
        ' later tests see the normal clock.
        Environment.SetEnvironmentVariable("TZ", "Etc/GMT+5")
        TimeZoneInfo.ClearCachedData()
        relogio.Start()
        Try
            BancoDados.ConectaBanco()
        Finally
            relogio.Stop()
            Environment.SetEnvironmentVariable("TZ", fuso)
            TimeZoneInfo.ClearCachedData()
        End Try
        Assert.StartsWith("A data/hora do servidor está diferente deste terminal.", aviso)
        Assert.Equal(ConnectionState.Open, BancoDados.ADOCom.State)
        Assert.True(Conector.Espera(Function() IO.File.Exists(painel), 10), "timedate.cpl não chegou ao abridor")
    End Sub

    <Fact>
    Sub Comando_SQL_conta_linhas_reconecta_e_devolve_o_erro()
        Conecta()
        BancoDados.Comando_SQL("DELETE FROM configpn WHERE Codigo = 'Teste-SQL'")
        Assert.Equal(1L, BancoDados.Comando_SQL("INSERT INTO configpn (CodigoLoja, N_Terminal, Codigo, Valor) VALUES ('*', '*', 'Teste-SQL', '1')"))
        ' A failing statement reaches the caller as a MySqlException.
        Assert.Throws(Of MySqlException)(Function() BancoDados.Comando_SQL("UPDATE tabela_que_nao_existe SET a = 1"))
        ' After the connection is closed, Comando_SQL reopens it, deletes the one row and leaves
        ' the connection open.
        BancoDados.ADOCom.Close()
        Assert.Equal(1L, BancoDados.Comando_SQL("DELETE FROM configpn WHERE Codigo = 'Teste-SQL'"))
        Assert.Equal(ConnectionState.Open, BancoDados.ADOCom.State)
    End Sub

    <Fact>
    Sub Web_Down_baixa_e_apaga_o_arquivo_sem_resposta_ou_cortado()
        ' Removing the folder first means the Down folder and its files must be created by
        ' Web_Down itself.
        If Directory.Exists(Pasta & "Down") Then Directory.Delete(Pasta & "Down", True)
        Dim endereco = "http://cep.republicavirtual.com.br/web_cep.php?cep=20040020&formato=xml"
        Assert.True(Downloads.Web_Down(endereco, "C:\VeltaTia\TesteBiblioteca\Down\cep.xml"))
        ' The saved file must match, byte for byte, a second direct download of the same address.
        Assert.Equal(New WebClient().DownloadData(endereco), IO.File.ReadAllBytes(Pasta & "Down/cep.xml"))
        ' Web_Down may return at 100% before the client's completion event, which would then mark
        ' the next download complete: let it arrive first.
        Thread.Sleep(1000)
        Application.DoEvents()
        ' This listener accepts connections but never replies. Web_Down must return False and
        ' leave no file behind.
        Dim mudo As New TcpListener(IPAddress.Loopback, 0)
        mudo.Start()
        Try
            Dim porta = CType(mudo.LocalEndpoint, IPEndPoint).Port
            Assert.False(Downloads.Web_Down("http://127.0.0.1:" & porta & "/nfce.pdf", "C:\VeltaTia\TesteBiblioteca\Down\nfce.pdf"))
            Assert.False(IO.File.Exists(Pasta & "Down/nfce.pdf"))
            ' A reply that fails after its first 100 bytes have been written (a broken chunk).
            Dim servidor As New TcpListener(IPAddress.Loopback, 0)
            servidor.Start()
            porta = CType(servidor.LocalEndpoint, IPEndPoint).Port
            ' The server reads the request headers up to the blank line, then sends two parts one
            ' second apart. The first part is a valid chunk: hex 64 is 100 bytes of "x". The
            ' second, "ZZ", is not a chunk size, so the reply breaks after 100 bytes.
            Dim corta = Tasks.Task.Run(Sub()
                                           Using c = servidor.AcceptTcpClient(), s = c.GetStream()
                                               Dim r As New StreamReader(s)
                                               Do Until r.ReadLine() = ""
                                               Loop
                                               For Each parte In {"HTTP/1.1 200 OK" & vbCrLf & "Transfer-Encoding: chunked" & vbCrLf & vbCrLf & "64" & vbCrLf & New String("x"c, 100) & vbCrLf, "ZZ" & vbCrLf}
                                                   s.Write(Text.Encoding.ASCII.GetBytes(parte), 0, parte.Length)
                                                   Thread.Sleep(1000)
                                               Next
                                           End Using
                                       End Sub)
            Assert.False(Downloads.Web_Down("http://127.0.0.1:" & porta & "/cortado.pdf", "C:\VeltaTia\TesteBiblioteca\Down\cortado.pdf"))
            Assert.False(IO.File.Exists(Pasta & "Down/cortado.pdf"))
            ' The server task must finish within a second of Web_Down returning.
            Assert.True(corta.Wait(1000))
            servidor.Stop()
        Finally
            mudo.Stop()
        End Try
    End Sub

    <Fact>
    Sub UploadFile_envia_ao_FTP()
        Dim raiz = Path.Combine(Path.GetTempPath(), "zendaria-ftp")
        If Directory.Exists(raiz) Then Directory.Delete(raiz, True)
        Directory.CreateDirectory(raiz)
        Directory.CreateDirectory(Pasta)
        IO.File.WriteAllText(Pasta & "envio.txt", "conteudo do envio")
        Dim porta = PortaLivre()
        ' Starts pyftpdlib under Python on the chosen port, serving raiz with write access (-w)
        ' for the user teste with the password senha.
        Dim ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & porta & " -w -d " & raiz & " -u teste -P senha") With {.UseShellExecute = False})
        Try
            Assert.True(Conector.Espera(Function() Aceita(porta), 15), "o servidor FTP não abriu")
            ' The upload runs on another task, bounded by Wait(30000), so that an error box
            ' waiting for input cannot hang the test.
            Dim envio = Tasks.Task.Run(Sub() Downloads.UploadFile("C:\VeltaTia\TesteBiblioteca\envio.txt", "ftp://127.0.0.1:" & porta & "/recebido.txt", "teste", "senha"))
            Assert.True(envio.Wait(30000), "UploadFile não terminou (caixa de erro?)")
            ' Waits until the whole text has arrived: "conteudo do envio" is 17 bytes.
            Assert.True(Conector.Espera(Function() IO.File.Exists(raiz & "/recebido.txt") AndAlso New FileInfo(raiz & "/recebido.txt").Length = 17, 10))
            Assert.Equal("conteudo do envio", IO.File.ReadAllText(raiz & "/recebido.txt"))
        Finally
            ftp.Kill()
            ftp.WaitForExit()
        End Try
    End Sub

End Class
