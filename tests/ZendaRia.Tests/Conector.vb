Imports System.Threading

''' <summary>
''' Runs the Conector as the start command does (mono ZendaRia.exe, with the environment of
''' scripts/env.sh), drops files into its Entrada folder and waits for what it writes.
''' </summary>
Friend Class Conector
    Implements IDisposable

    Public Const Pasta As String = "/VeltaTia/Conector/"
    Public Shared ReadOnly Programa As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZendaRia.exe")
    Public Shared ReadOnly Log As String = Pasta & "Logs/" & Date.Now.ToString("yyyy-MM") & ".txt"
    Public Processo As Process
    Private _inicioLog As Long

    ''' <param name="config">lines of the [Conector] section of Conector.dll</param>
    Sub New(ParamArray config() As String)
        IO.File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Conector.dll"),
                             "[Conector]" & vbLf & String.Join(vbLf, config) & vbLf)
        _inicioLog = If(IO.File.Exists(Log), New FileInfo(Log).Length, 0)
        Processo = Process.Start(New ProcessStartInfo("mono", """" & Programa & """") With {.UseShellExecute = False})
        Assert.True(Espera(Function() LogNovo().Contains("Conector Iniciado")), "o Conector não iniciou")
    End Sub

    ''' <summary>What the Conector logged since it started.</summary>
    Function LogNovo() As String
        If Not IO.File.Exists(Log) Then Return ""
        Using s As New FileStream(Log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            s.Position = _inicioLog
            Return New StreamReader(s).ReadToEnd()
        End Using
    End Function

    ''' <summary>Writes the file beside Entrada and moves it in whole.</summary>
    Shared Sub Solta(nome As String, conteudo As String)
        For Each destino In {"Entrada/OK/", "Entrada/Erros/", "Saida/", "Arquivos/XML/"}
            IO.File.Delete(Pasta & destino & nome)
        Next
        IO.File.Delete(Pasta & "Saida/" & Path.ChangeExtension(nome, "log"))
        IO.File.WriteAllText(Pasta & nome, conteudo)
        IO.File.Move(Pasta & nome, Pasta & "Entrada/" & nome)
    End Sub

    Shared Function Espera(condicao As Func(Of Boolean), Optional segundos As Integer = 40) As Boolean
        Dim limite = Date.Now.AddSeconds(segundos)
        Do Until condicao()
            If Date.Now > limite Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>Drops the file and waits until the Conector has written the given result.</summary>
    Function Processa(nome As String, conteudo As String, resultado As String) As String
        Solta(nome, conteudo)
        Assert.True(Espera(Function() IO.File.Exists(Pasta & resultado)), "sem " & resultado & vbLf & LogNovo())
        Thread.Sleep(300)
        Return IO.File.ReadAllText(Pasta & resultado)
    End Function

    Sub Dispose() Implements IDisposable.Dispose
        If Not Processo.HasExited Then Processo.Kill()
        Processo.WaitForExit()
    End Sub

    ''' <summary>
    ''' An Envio in the ERP layout; a number of its own for each call, so each is a new document.
    ''' </summary>
    Shared Function Envio(modelo As String, Optional cnpj As String = "11222333000181", Optional tpAmb As String = "2",
                          Optional email As String = "") As String
        Static numero As Integer = CInt(Date.Now.Ticks \ 10000000 Mod 90000000)
        numero += 1
        Dim modCodigo = If(modelo = "NFe", "55", "65")
        Return "<Envio><ModeloDocumento>" & modelo & "</ModeloDocumento><Versao>4.00</Versao><ChaveAcesso>cliente-teste</ChaveAcesso>" &
               "<ide><cUF>35</cUF><cNF>00001234</cNF><mod>" & modCodigo & "</mod><serie>1</serie><nNF>" & numero & "</nNF>" &
               "<dhEmi>2026-12-15T10:00:00-03:00</dhEmi><tpEmis>1</tpEmis><tpAmb>" & tpAmb & "</tpAmb></ide>" &
               "<emit><CNPJ_emit>" & cnpj & "</CNPJ_emit><xNome>Loja Exemplo Ltda</xNome></emit>" &
               "<dest><xNome>Cliente Exemplo</xNome>" & If(email = "", "", "<email>" & email & "</email>") & "</dest>" &
               "<total><vNF>1234.50</vNF></total></Envio>"
    End Function

End Class
