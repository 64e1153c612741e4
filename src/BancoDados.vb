Imports MySql.Data.MySqlClient
Imports ZendaRia.AFuncoes


''' <summary>
''' Every routine here shares the single connection ADOCom, so ConectaBanco must run before
''' Config_VeltaTia, Confere_Hora_Servidor or Comando_SQL.
''' </summary>
Module BancoDados
    'Modulo com funções para acesso ao banco dados
    Dim WithEvents httpClient As System.Net.WebClient
    Public varGSerieNFCe As String
    Public varSistemaVersao As String
    Public varVG_Terminal As String = ""
    Public varVG_RegistroPN As String = "L"
    Public varVG_RegistroTAviso As String = "N"
    Public varVGAviso1 As String = "Existe uma situação pendente com a VeltaTia." & vbNewLine & _
        "Ligue informando o código : FA-1" & vbNewLine & "Telefone : (00) 5555-0100"
    Public varVGAviso2 As String = "Seu sistema está funcionando em modo parcial," & vbNewLine & _
    "e poderá ter algumas funções desabilitadas." & vbNewLine & _
    "Ligue informando o código : FA-2" & vbNewLine & _
    "Telefone : (00) 5555-0100"
    Public varVGAvisoB As String = "Não foi possível executar esta função." & vbNewLine & _
        "Ligue informando o código : FB-1" & vbNewLine & "Telefone : (00) 5555-0100"

    Public varVG_Empresa As tyEmpresa = Nothing
    Public ADOCom As MySql.Data.MySqlClient.MySqlConnection = New MySql.Data.MySqlClient.MySqlConnection
    Public ADOComNet As MySql.Data.MySqlClient.MySqlConnection = New MySql.Data.MySqlClient.MySqlConnection
    Public varServidorPNMySql As String = "localhost"
    Public varServidorPNWeb As String = "localhost"
    Public varServidorPNFTP As String = "localhost"
    Public varServidorFTPLoginU As String = "app_user"
    Public varServidorFTPLoginS As String = "SENHA_FTP_AQUI"
    Public varServidorPNWebTabModelo As String = "#modelo"
    Public varServidorPNWebLogin As String = "app_user"
    Public varServidorPNWebSenha As String = "SENHA_AQUI"
    Public varVeltaTiaLocal As Boolean = False

    Structure tyEmpresa
        Dim CodigoLoja As String
        Dim Nome As String
        Dim NomeFantasia As String
        Dim Telefone As String
        Dim CNPJ As String
        Dim InscEst As String
        Dim InsMunicipal As String
        Dim Endereco As String
        Dim End_Numero As String
        Dim End_Complemento As String
        Dim End_Bairro As String
        Dim End_Municipio As String
        Dim Municipio_Cod As String
        Dim End_UF As String
        Dim End_CEP As String
        Dim E_mail As String
        Dim Site As String
        Dim CRT As String
        Dim RegimeApuracao As String
        Dim TipoFranquia As String


    End Structure
    ''' <summary>
    ''' Returns at once when ADOCom is already open. Otherwise it opens a new connection from the
    ''' Gestor INI values, which default to localhost and veltatia, and the login in the BDUsuario and
    ''' BDSenha settings of the program's .config, with pooling off and varTimeOut in seconds. It
    ''' then checks the server clock. On a MySqlException it shows a message and ends
    ''' the whole application.
    ''' </summary>
    Public Sub ConectaBanco(Optional varTimeOut As Integer = 15)

        'Conecta Banco de dados do vendas
        If (ADOCom.State = ConnectionState.Open) Then Exit Sub
        If (ADOCom IsNot Nothing) Then
            ADOCom.Close()
        End If
        Dim varServidor, varBanco, varStr As String
        varServidor = PNet_ConfigINI("Gestor", "IPServidor", "localhost", "", False)
        varBanco = PNet_ConfigINI("Gestor", "BDCliente", "veltatia", "", False)
        varStr = String.Format("server={0};user id={1}; password={2}; database=" & varBanco & "; pooling=false; Connect Timeout=" & varTimeOut & "; ", varServidor, System.Configuration.ConfigurationManager.AppSettings("BDUsuario"), System.Configuration.ConfigurationManager.AppSettings("BDSenha"))
        'Conexão com banco dados servidor
        Dim varHoraServidor As String
        Try
            ' The new object replaces ADOCom, so any code holding the earlier reference keeps the
            ' closed connection.
            ADOCom = New MySql.Data.MySqlClient.MySqlConnection(varStr)
            ADOCom.Open()
            ' A clock mismatch only warns and the connection stays open. Passing True makes the
            ' check open the Windows date/time panel.
            If (Not Confere_Hora_Servidor(varHoraServidor, True)) Then
                MsgBox("A data/hora do servidor está diferente deste terminal." & vbNewLine & "Servidor : " & varHoraServidor, MsgBoxStyle.Critical, "Aviso")
            End If

        Catch ex As MySqlException
            MsgBox("Erro ao conectar o servidor." & vbNewLine & vbNewLine & "   1 - Confirme se o servidor está ligado." & vbNewLine & "   2 - Verifique se ele está disponível na rede.", MsgBoxStyle.Information, "Aviso")
            End
        End Try

    End Sub

    Function ConectaBancoWebPN(ByVal varBancoDados As String, Optional varPreConfigurado As Boolean = False) As Boolean
        'Conecta banco de dados das contas , licença e equipamentos
    End Function
    ''' <summary>
    ''' Reads one setting from configpn by terminal, code and store, and returns the stored Valor as
    ''' text. A missing row is created with ValorDefault. With varSET the row is overwritten with
    ''' ValorDefault. The row is written back on every call.
    ''' </summary>
    Function Config_VeltaTia(ByVal varCodigo As String,
                     ByVal ValorDefault As String,
                     Optional varCfgLocal As Boolean = False, Optional varSET As Boolean = False,
                        Optional varEmpresa As String = "*") As Object
        'Codigo de configuração | valor a inserir caso ele não exista na tab
        If IsNothing(varEmpresa) Then varEmpresa = "*"
        Dim varModulo As String
        Dim varDescricaoCfg As String
        ' Only this code sets a module and description.
        If varCodigo = "Email-Contador" Then varModulo = "Geral" : varDescricaoCfg = "E-mail do escritório contábil"


        Dim varTerm As String

        ' Both branches give "*", so the row is shared by all terminals.
        If varCfgLocal = True Then
            varTerm = "*"
        Else
            varTerm = "*"
        End If
        Dim varCampLoja As String = " and CodigoLoja = @CodigoLoja "

        '1 - verifica se existe a configuração buscada, se não criar com o valor a insert
        Dim varComandoSql2 As String = "SELECT * FROM configpn Where N_Terminal = @N_Terminal" _
        & " and Codigo = @Codigo " & varCampLoja

        Dim ADOTAB2 = New MySql.Data.MySqlClient.MySqlDataAdapter(varComandoSql2, ADOCom)
        ADOTAB2.SelectCommand.Parameters.AddWithValue("@N_Terminal", varTerm)
        ADOTAB2.SelectCommand.Parameters.AddWithValue("@Codigo", varCodigo)
        ADOTAB2.SelectCommand.Parameters.AddWithValue("@CodigoLoja", varEmpresa)
        Dim RStab2 As DataTable = New DataTable
        ' The builder derives the INSERT and UPDATE for Update from this SELECT, so the SELECT
        ' must return the table's key column.
        Dim ADOTAB2cb = New MySql.Data.MySqlClient.MySqlCommandBuilder(ADOTAB2)
        ADOTAB2.Fill(RStab2)
        Dim RStab2Rows As DataRow
        If RStab2.Rows.Count > 0 Then 'já existe a config, dá update com o valor buscado
            RStab2Rows = RStab2.Rows(0)
            Config_VeltaTia = RStab2.Rows(0)("Valor").ToString
        Else 'insere a nova config obtida
            RStab2Rows = RStab2.NewRow
            RStab2.Rows.Add(RStab2Rows)
            RStab2Rows("CodigoLoja") = varEmpresa
            RStab2Rows("N_Terminal") = varTerm
            RStab2Rows("Codigo") = varCodigo
            RStab2Rows("Valor") = ValorDefault 'obtido, qdo existe na tab
            Config_VeltaTia = ValorDefault 'padrão insere aqui
        End If

        ' Stamped on every call, so a plain read also rewrites the row with today's date as eight
        ' digits, year then month then day.
        RStab2Rows("DataUsuIND") = Format(Date.Now, "yyyyMMdd")
        ' Only a code with its own description and module writes them, so a plain read keeps the
        ' stored ones.
        If Not IsNothing(varModulo) Then
            RStab2Rows("Descricao") = varDescricaoCfg
            RStab2Rows("Modulo") = varModulo
        End If

        If varSET = True Then Config_VeltaTia = ValorDefault : RStab2Rows("Valor") = ValorDefault

        Dim ADOTAB2_Upd As System.Data.Common.DbCommand = ADOTAB2cb.GetUpdateCommand
        ' Update inserts the row when it was added above, and updates it when it was read.
        ADOTAB2.Update(RStab2)

    End Function

    ''' <summary>
    ''' Uses the latest UPDATE_TIME among the schema's tables as the server time. It returns True
    ''' when no table has one. It returns False only when the server is more than 2 hours ahead. For
    ''' example, terminal 10:00 and server 13:30 gives 3, so False. A terminal ahead of the server
    ''' gives a negative value and passes.
    ''' </summary>
    Public Function Confere_Hora_Servidor(Optional ByRef varHoraServidor As String = "", Optional varCorrigeSistema As Boolean = False) As Boolean
        'Confere se a hora no servidor está de acordo com o terminal
        'Caso esteja diferente significa algo incorreto com SO
        Dim varBancoPN As String = PNet_ConfigINI("Gestor", "BDCliente", "veltatia", "", False)
        Dim varComandoSql As String = _
        "SELECT max(UPDATE_TIME) as hora FROM information_schema.tables WHERE  TABLE_SCHEMA = @Schema"
        Dim AdoTab As MySqlDataAdapter = New MySqlDataAdapter(varComandoSql, ADOCom)
        AdoTab.SelectCommand.Parameters.AddWithValue("@Schema", varBancoPN)
        Dim RSTab As DataTable = New DataTable
        Try
            AdoTab.Fill(RSTab)
        Catch ex As Exception
            ' A lost connection ends the application. Any other error only shows a message, leaves
            ' RSTab empty, and the function then returns True.
            If (InStr(ex.Message.ToLower, "unable to connect to any of the specified mysql hosts") <> 0) Then
                MsgBox("Houve perda na conexão com o servidor." & vbNewLine & "Verifique os equipamentos da rede : cabos, switch's, etc.", MsgBoxStyle.Critical, "Aviso de erro")
                End
            Else
                MsgBox("Erro com servidor : " & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Aviso de erro")
            End If
        End Try

        If RSTab.Rows.Count > 0 Then
            If RSTab.Rows(0).Item("Hora").ToString = "" Then Return True
            Dim varHoraServer As Date = CDate(RSTab.Rows(0).Item("Hora").ToString)
            ' The Date is turned into text using the current culture's format.
            varHoraServidor = varHoraServer
            If DateDiff(DateInterval.Hour, Date.Now, varHoraServer) > 2 Then
                'diferenca de hora entre o servidor e este terminal
                'acima de 02 horas será erro
                If varCorrigeSistema = True Then
                    System.Diagnostics.Process.Start("timedate.cpl")
                End If
                Try
                Catch ex As Exception
                End Try
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs a non-query up to three times and returns the rows affected. It reconnects with a
    ''' 300-second timeout only when the connection is closed. If all three attempts fail, the last
    ''' error reaches the caller.
    ''' </summary>
    Public Function Comando_SQL(ByVal varComandoSql As String) As Long
        Dim varErro As Integer = 0

        For varErro = 0 To 2
            Try
                Dim Cmd As MySqlCommand = New MySqlCommand(varComandoSql, ADOCom)
                Comando_SQL = Cmd.ExecuteNonQuery
            Catch ex As Exception
                If ADOCom.State = ConnectionState.Closed Then ConectaBanco(300)
                If varErro = 2 Then Throw
                Continue For
            End Try
            Exit For
        Next

    End Function

End Module
