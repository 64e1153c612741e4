' Runs a folder-polling connector that picks up XML command files from an input folder, checks
' them against XSD schemas and sends fiscal documents to a web service. ExecutaWS creates the
' folders, clears leftovers through VerificaArquivos and then enters Executa_ConsultasXML. That
' loop watches the clipboard for NFC-e PDF links, moves each input XML to Processados, checks it
' with Valida_XML and hands it to ProcessaDocumento. Valida_XML sets _varTipoOperacao, and
' ProcessaDocumento reads it to choose between send, cancel, query and automation commands.
' Results go to the Saida, XML, PDF, OK and Erros folders, and every step is written through
' GeraLogWS to the form log and to a monthly text file.
Imports System.IO
Imports System.Xml
Imports ZendaRia.cFuncoes
Imports System.Xml.Schema
Imports System.Xml.Linq
Imports ZendaRia.AFuncoes

Public Class c_ExecutaWS

    ''' <summary>
    ''' Set by Valida_XML for each file and read right after by ProcessaDocumento, so the two calls
    ''' must stay paired per file. The value is "Envio", the EveDesc text of an event (for example
    ''' "Cancelamento"), or Nothing.
    ''' </summary>
    Private _varTipoOperacao As String

    'Schemas de validação
    Private _varPastaSchemas As String = "C:\VeltaTia\Conector\Schemas\"
    ''' <summary>
    ''' Files handed back to the caller land in Saida: service replies under the input file's name,
    ''' and failure reports as .log files.
    ''' </summary>
    Private _varPastaSaida As String = "C:\VeltaTia\Conector\Saida\"
    ''' <summary>
    ''' Parent of the PDF and XML folders. Cria_Diretorios does not create it directly; it comes
    ''' into being when those children are created.
    ''' </summary>
    Private _varPastaArquivos As String = "C:\VeltaTia\Conector\Arquivos\"
    ''' <summary>
    ''' Target of both the clipboard PDF downloads and the PDFs decoded by salvaPDF_XML.
    ''' </summary>
    Private _varPastaPDF As String = "C:\VeltaTia\Conector\Arquivos\PDF\"
    ''' <summary>
    ''' Authorized document XMLs are saved here, under the input file name on the default route and
    ''' under model-number-series names by salvaPDF_XML.
    ''' </summary>
    Private _varPastaXML As String = "C:\VeltaTia\Conector\Arquivos\XML\"
    ''' <summary>
    ''' Used by salvaPDF_XML only when it is called with nuvem = True.
    ''' </summary>
    Private _varPastaRejeitados As String = "C:\VeltaTia\Conector\Arquivos\XML\Rejeitados\"
    ''' <summary>
    ''' Input files whose send or query got a reply from the service are moved here from
    ''' Processados.
    ''' </summary>
    Private _varPastaOK As String = "C:\VeltaTia\Conector\Entrada\OK\"
    ''' <summary>
    ''' Polled every cycle. Only names ending in lowercase ".xml" are processed; anything else stays
    ''' until the next restart, when VerificaArquivos moves it to Ignorados.
    ''' </summary>
    Private _varPastaEntrada As String = "C:\VeltaTia\Conector\Entrada\"
    ''' <summary>
    ''' Holds input files that failed the schema check or the send. Each one gets a matching .log in
    ''' Saida.
    ''' </summary>
    Private _varPastaErros As String = "C:\VeltaTia\Conector\Entrada\Erros\"
    ''' <summary>
    ''' Each input file is moved here before it is validated, and all later steps read it from this
    ''' folder.
    ''' </summary>
    Private _varPastaProcessados As String = "C:\VeltaTia\Conector\Entrada\Processados\"
    ''' <summary>
    ''' Emptied and refilled by VerificaArquivos at the start of every cycle.
    ''' </summary>
    Private _varPastaIgnorados As String = "C:\VeltaTia\Conector\Ignorados\"
    Private _varPastaLogs As String = "C:\VeltaTia\Conector\Logs\"

    'atributos para verificação de erro no XML
    Private diretorio
    ''' <summary>
    ''' Counts schema errors. validatingReader_ValidationEventHandler raises it, and Verifica_XSD
    ''' reads it and resets it to zero only when it is above zero.
    ''' </summary>
    Private varContadorErros As Integer = 0

    ''' <summary>
    ''' When False, Valida_XML skips the XSD checks, so a file is rejected only if it cannot be
    ''' loaded.
    ''' </summary>
    Public varVerificarSchema = True    'verifica o Schema pela Par. API
    Public varRetornoNuvem As XDocument 'xml de retorno da nuvem

    ''' <summary>
    ''' Start time shared by the move and rename retry loops. Each loop gives up and throws once
    ''' more than 10 whole seconds have passed.
    ''' </summary>
    Private varHoraini As DateTime  'verifica envio anterior de XML
    ''' <summary>
    ''' Shared by the retry loops: True after a failed attempt, which keeps the loop going.
    ''' </summary>
    Private varVerificaErro As Boolean  'verifica envio anterior de XML

    ''' <summary>
    ''' Read once, when the type is first used, from the Conector section (key AutoEmail, default
    ''' "0") of Conector.dll in the application folder. Only the value "1" turns on the email in
    ''' Meuxml_EnviaXML.
    ''' </summary>
    Private Shared vEnviaEmail As String = PNet_ConfigINI("Conector", "AutoEmail", "0", App_Path() & "\Conector.dll", False)

    'se o campo for preenchido substitui o padrao
    Public varDestinoINI As String
    ''' <summary>
    ''' Makes ProcessaDocumento read the CNPJ and Chave settings only for the first document handled
    ''' by this instance.
    ''' </summary>
    Public varPrimeiroDoc = True

    ''' <summary>
    ''' Any exception from the loop is logged and the whole cycle starts again, in the same call,
    ''' including VerificaArquivos, which moves unprocessed files to Ignorados. The cycle returns
    ''' normally only when the pause label stops the loop.
    ''' </summary>
    Sub ExecutaWS()

        Do
            Try
                ' Reset at the start of every cycle, including the restarts that follow an
                ' exception.
                varDestinoINI = "ACBr"

                ' Runs before VerificaArquivos because that method opens the Entrada, Processados
                ' and Ignorados folders, which must exist.
                Cria_Diretorios()

                ' VerificaArquivos always returns True, so the polling loop always starts. Control
                ' comes back here only when the loop stops for the pause label.
                If VerificaArquivos() = True Then Executa_ConsultasXML()
                Return
            Catch ex As Exception
                GeraLogWS("Erro no Conector" & vbCrLf & ex.ToString & vbCrLf)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Polling loop that runs until the pause label is visible. Each pass checks the clipboard,
    ''' then the input folder, then refreshes the clock, runs DoEvents so the form stays responsive,
    ''' and uploads the log when asked. An exception from any step leaves the method and goes to
    ''' ExecutaWS.
    ''' </summary>
    Private Sub Executa_ConsultasXML()

        GeraLogWS("----- Conector Iniciado -----" & vbCrLf)

        Do

            Threading.Thread.Sleep(50)  '15-05-2023 a resposta mais rapida fica 50ms (v2.9.1)

            '----- Download de PDF manual -----
            Dim varClip As String = ""
            Try
                ' Reading the clipboard can fail, for example when another process holds it; the
                ' text then stays empty and the link check simply finds no match.
                varClip = Clipboard.GetText().ToLower
            Catch ex As Exception
            End Try


            '14-05-2022 Download com URL
            If InStr(varClip, "nfce-downloads.example/fiscal/") <> 0 Then

                ' The last link handled is kept in lblClipboard. Without this check, a link left
                ' on the clipboard would be downloaded again every 50 ms pass.
                If f_ConectorLog.lblClipboard.Text <> varClip Then

                    f_ConectorLog.lblClipboard.Text = varClip

                    GeraLogWS("----- Download Identificado -----")

                    'ALTERACAO: we need validate chave para verificar do tipo 65 (NFC-e)
                    Dim URL_Chave = Right(varClip, 48).Replace(".pdf", "")

                    ' Right(varClip, 48) takes the 44-digit access key plus ".pdf" from the end of
                    ' the link. In the standard 44-digit key, positions 21–22 hold the document
                    ' model (65 is NFC-e) and positions 7–20 hold the issuer CNPJ, which must
                    ' match the CNPJ shown on the form.
                    If URL_Chave.Length = 44 Then
                        If Mid(URL_Chave, 21, 2) = "65" Then
                            Dim URL_CNPJ = Mid(URL_Chave, 7, 14)

                            If Somente_Numero(f_ConectorLog.lblCNPJ.Text) = URL_CNPJ Then

                                GeraLogWS("Iniciando Down : " & varClip)

                                Dim FileName = _varPastaPDF & URL_Chave & ".pdf"

                                Downloads.Web_Down(varClip, FileName)

                                GeraLogWS("Arquivo salvo em : " & FileName)

                                Dim vImpressora = PNet_ConfigINI("Conector", "ImpressoraNFCe", "", App_Path() & "\Conector.dll", False)

                                If vImpressora <> "" Then

                                    ' Polls for the file up to 11 times, calling TempoMilisec(250,
                                    ' True) between checks, before it decides the download failed.
                                    Dim nTentativas As Integer = 0

                                    Do
                                        If File.Exists(FileName) Then Exit Do
                                        TempoMilisec(250, True)
                                        nTentativas += 1
                                        If nTentativas > 10 Then Exit Do
                                    Loop

                                    If File.Exists(FileName) Then
                                        GeraLogWS("Enviando documento para impressora : " & vImpressora)
                                        PDF_Print2(FileName, vImpressora)
                                        GeraLogWS("--OK--")
                                    Else
                                        GeraLogWS("Erro ao baixar arquivo PDF : " & FileName)
                                    End If
                                Else
                                    ' With no ImpressoraNFCe setting, the PDF stays saved but is
                                    ' not printed; the log form is brought to the front so the
                                    ' warning can be seen.
                                    GeraLogWS(" ")
                                    GeraLogWS(" ** AVISO ** ")
                                    GeraLogWS(" --- Configurar impressora padrão --- ")

                                    f_ConectorLog.Show()
                                    f_ConectorLog.WindowState = FormWindowState.Normal
                                    f_ConectorLog.Select()

                                End If
                            Else

                                GeraLogWS("Link descartado por CNPJ diferente.")

                                Try
                                    ' Clearing the clipboard stops a link for another CNPJ from
                                    ' being looked at again. lblClipboard was already set, so it
                                    ' would be skipped either way.
                                    Clipboard.Clear()
                                Catch ex As Exception
                                End Try

                            End If
                        End If
                    End If
                End If
            End If

            diretorio = New DirectoryInfo(_varPastaEntrada)

            For Each arquivo As FileInfo In diretorio.GetFiles

                ' The extension check is case-sensitive: a file named "A.XML" is never processed.
                If arquivo.ToString.Substring(arquivo.ToString.Length - 4, 4) = ".xml" Then

                    GeraLogWS("----- Documento Identificado -----")

                    ' Starts the 10-second window for the move below. A file still being written
                    ' by another program fails File.Move and is retried until it becomes free.
                    varHoraini = Date.Now

                    Do
                        Try
                            If File.Exists(_varPastaProcessados & arquivo.Name) Then
                                File.Delete(_varPastaProcessados & arquivo.Name)
                            End If
                            File.Move(arquivo.FullName, _varPastaProcessados & arquivo.Name)
                            varVerificaErro = False
                        Catch ex As Exception
                            ' Once the window passes, the exception leaves this method, and
                            ' ExecutaWS logs it and restarts the whole cycle.
                            varVerificaErro = True
                            'Estes 2 linhas garantem a saida por +10 segundos
                            If (Int(DateDiff(DateInterval.Second, varHoraini, Date.Now))) > 10 Then
                                Throw New Exception("Excessão gerada")
                            End If
                        End Try

                        If varVerificaErro = False Then Exit Do

                    Loop

                    ' A file that fails validation goes to Erros. The caller receives a .log in
                    ' Saida instead of a reply.
                    If Valida_XML(_varPastaProcessados & arquivo.Name) = True Then
                        ProcessaDocumento(arquivo.Name)
                    Else

                        ' When the schema check is on, validatingReader_ValidationEventHandler has
                        ' already logged the failure, so this message is written only when the
                        ' check is off.
                        If varVerificarSchema = False Then _
                        GeraLogWS("Documento não processado: Falha na estrutura do XML" & vbCrLf)

                        If File.Exists(_varPastaErros & arquivo.Name) Then File.Delete(_varPastaErros & arquivo.Name)
                        File.Move(_varPastaProcessados & arquivo.Name, _varPastaErros & arquivo.Name)

                        ' Builds the temporary name by swapping the last three characters. For
                        ' "nota.xml" that gives "nota.tmp", and Substring(0, Length - 4) plus
                        ' ".log" gives "nota.log".
                        Dim varNomeTempArquivo As String = arquivo.Name.Substring(0, arquivo.Name.Length - 3) & "tmp"

                        If File.Exists(_varPastaSaida & varNomeTempArquivo) Then File.Delete(_varPastaSaida & varNomeTempArquivo)

                        GravaLogTXT(_varPastaSaida & varNomeTempArquivo, "<Codigo>PNWS</Codigo>" & vbCrLf &
                                                                         "<Descricao>Falha no schema XML!</Descricao>")
                        varHoraini = Date.Now

                        Do
                            Try
                                ' The report is written under the .tmp name and then renamed, so
                                ' the .log name shows up in Saida only after its content has been
                                ' written. An existing .log of the same name is replaced.
                                If File.Exists(_varPastaSaida & varNomeTempArquivo.Substring(0, arquivo.Name.Length - 4) & ".log") Then
                                    File.Delete(_varPastaSaida & varNomeTempArquivo.Substring(0, arquivo.Name.Length - 4) & ".log")
                                End If
                                My.Computer.FileSystem.RenameFile(_varPastaSaida & varNomeTempArquivo, varNomeTempArquivo.Substring(0, arquivo.Name.Length - 4) & ".log")
                                varVerificaErro = False

                            Catch ex As Exception
                                varVerificaErro = True
                                'Estes 2 linhas garantem a saida por +10 segundos
                                If (Int(DateDiff(DateInterval.Second, varHoraini, Date.Now))) > 10 Then
                                    Throw New Exception("Excessão gerada")
                                End If
                            End Try

                            If varVerificaErro = False Then Exit Do
                        Loop

                    End If
                End If

            Next
            '----- Atualiza Horario -----

            f_ConectorLog.LblHora.Text = Date.Now.ToLongTimeString


            '----- Executa eventos Formualario -----

            Application.DoEvents()

            ' The pause is seen only here, after the whole input folder has been handled. The
            ' method then returns to ExecutaWS, which ends the cycle.
            If f_ConectorLog.LblParado.Visible = True Then
                GeraLogWS("----- Conector Pausado -----" & vbCrLf)
                Exit Sub
            End If


            '----- Envia o log do dia -----

            If f_ConectorLog.lblLog.Visible = True Then
                ' lblLog works as a one-shot flag. The route handled by c_Migrate_Envio in
                ' ProcessaDocumento turns it on, and here it is turned off before the form log is
                ' uploaded, tagged with the current CNPJ.
                f_ConectorLog.lblLog.Visible = False

                Dim webConector As New ZendaRia.CalsaRex.CalsaRexSoapClient

                webConector.Open()
                webConector.Recebe_Log("Auto-" & Af_PDF.varG_CNPJ, f_ConectorLog.txtLog.Text)
                webConector.Close()

            End If

        Loop

    End Sub

    ''' <summary>
    ''' Returns False when the file cannot be loaded or fails its schema. Other roots, including
    ''' commands such as Fechar, Versao and Consultar, pass unchecked and leave _varTipoOperacao
    ''' empty, so an earlier document's operation never applies to them.
    ''' </summary>
    Private Function Valida_XML(varCaminhoXML As String) As Boolean

        ' Cleared first so that a root which matches no branch leaves no operation behind.
        _varTipoOperacao = Nothing
        Try

            Dim varDoc = XDocument.Load(varCaminhoXML)
            Dim varRoot As XElement = varDoc.Root

            'Identifica se é XML de Envio
            If varRoot.Name.ToString = "Envio" Then

                ' The Versao element picks the schema: "3.10" selects the v310 XSD, and any other
                ' value, including a missing element (empty string), selects v400.
                If varVerificarSchema = True Then

                    If SeparaXML_String(varDoc, "<Versao>", "</Versao>") = "3.10" Then

                        If Verifica_XSD("C:\VeltaTia\Conector\Schemas\InvoicyNFeNFCe_v310.xsd", varCaminhoXML) = False Then
                            Return False
                        End If

                    Else

                        If Verifica_XSD("C:\VeltaTia\Conector\Schemas\InvoicyNFeNFCe_v400.xsd", varCaminhoXML) = False Then
                            Return False
                        End If

                    End If

                End If

                _varTipoOperacao = "Envio"
                Return True
            End If

            'Identifica se é XML de Envio de Evento
            If varRoot.Name.ToString = "EnvioEvento" Then

                If varVerificarSchema = True Then
                    If Verifica_XSD("C:\VeltaTia\Conector\Schemas\EventosNFe.xsd", varCaminhoXML) = False Then
                        Return False
                    End If
                End If

                ' For events, the operation is the EveDesc text, so ProcessaDocumento runs the
                ' cancel path only when that text is exactly "Cancelamento".
                _varTipoOperacao = SeparaXML_String(varDoc, "<EveDesc>", "</EveDesc>")

                Return True

            End If

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Carries out one file that has already been validated and sits in Processados. It picks a
    ''' route, stores the issuer CNPJ, then branches on the root name (Fechar, LogEnviar, Versao,
    ''' Consultar) or on _varTipoOperacao (Envio, Cancelamento). It returns True when the service
    ''' answered, and False on a bad key, exhausted retries, a communication failure or an unknown
    ''' command.
    ''' </summary>
    Private Function ProcessaDocumento(varNomeArquivo As String) As Boolean

        Dim varDoc = XDocument.Load(_varPastaProcessados & varNomeArquivo)
        Dim varRoot As XElement = varDoc.Root

        Dim varWS As String = "ACBr"
        Dim varRoot_Lower = varRoot.Name.ToString.ToLower

        'controle para evento
        If IsNothing(_varTipoOperacao) Then
            ' Applies when Valida_XML set no operation. A root in the tempuri.org namespace then
            ' also counts as Envio.
            Select Case varRoot.Name.ToString.Replace("{http://tempuri.org/}", "")
                ' Used only when Valida_XML left the operation empty. With the namespace removed,
                ' a root in the tempuri.org namespace is also treated as a send.
                Case "Envio"
                    _varTipoOperacao = "Envio"
            End Select
        End If

        If varRoot_Lower <> "envio" And varRoot.Name.ToString = "Envio" Then
            varWS = "Fazenda"
        End If

        Select Case _varTipoOperacao
            Case "Cancelamento"
                varWS = "ACBr"
        End Select

        'Forçado, resolve qualquer dúvida que haja no padrão escolhido no aplicativo
        If varRoot_Lower = "Envio" Then
            varWS = "Fazenda"
        End If

        'Caso encoutre o texto chave para WebService da Migrate, mudada o padrão
        'Para que o TipoOperacao tenha Modo Fazenda, mas seja enviado para Migrate
        If InStr(varRoot.ToString, "<ModeloDocumento>NFSe</ModeloDocumento>") <> 0 Then
            ' A ModeloDocumento of NFSe anywhere in the document sends it straight to the
            ' c_Migrate_Envio route, skipping the default service.
            varWS = "Migrate"
        End If

        If varPrimeiroDoc = True Then

            ' Reads the CNPJ and Chave settings from the Conector section of Conector.dll, giving
            ' the document's CnpjEmissor and ChaveAcesso as default values. If no CNPJ comes back,
            ' the read is repeated with CNPJ_emit as the default.
            Dim varCNPJ As String = PNet_ConfigINI("Conector", "CNPJ", SeparaXML_String(varDoc, "<CnpjEmissor>", "</CnpjEmissor>"), App_Path() & "\Conector.dll", True)

            'ALTERACAO: insere chave conjunta com o CNPJ
            Dim varChave As String = PNet_ConfigINI("Conector", "Chave", SeparaXML_String(varDoc, "<ChaveAcesso>", "</ChaveAcesso>"), App_Path() & "\Conector.dll", True)

            'Tag alternativa
            If varCNPJ = "" Then
                varCNPJ = PNet_ConfigINI("Conector", "CNPJ", SeparaXML_String(varDoc, "<CNPJ_emit>", "</CNPJ_emit>"), App_Path() & "\Conector.dll", True)
            End If

            varPrimeiroDoc = False

        End If

        ' The issuer CNPJ is shared through Af_PDF.varG_CNPJ and set only once. It is taken from
        ' the first node found among CNPJ_emit, NtfCnpjEmissor and CnpjEmissor. The clipboard
        ' check and the log uploads then depend on it.
        If Af_PDF.varG_CNPJ = "" Then
            Try
                Dim varXML_CNPJ_DOC = New XmlDocument()
                ' With XmlResolver set to Nothing, the load does not fetch external DTDs or
                ' entities.
                varXML_CNPJ_DOC.XmlResolver = Nothing
                varXML_CNPJ_DOC.Load(_varPastaProcessados & varNomeArquivo)

                Dim varNode = XML_SelectNode(varXML_CNPJ_DOC, "CNPJ_emit")
                If Not IsNothing(varNode) Then
                    Af_PDF.varG_CNPJ = varNode.InnerText
                Else
                    varNode = XML_SelectNode(varXML_CNPJ_DOC, "NtfCnpjEmissor")
                    If Not IsNothing(varNode) Then
                        Af_PDF.varG_CNPJ = varNode.InnerText
                    Else
                        varNode = XML_SelectNode(varXML_CNPJ_DOC, "CnpjEmissor")
                        If Not IsNothing(varNode) Then
                            Af_PDF.varG_CNPJ = varNode.InnerText
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        f_ConectorLog.lblCNPJ.Text = Af_PDF.varG_CNPJ

        '-------------------- COMANDOS DE AUTOMACAO --------------------

        'FECHAR
        If varRoot.Name.ToString = "Fechar" Then

            ' Builds today's date as year-month-day with a two-digit month and day. A Fechar file
            ' with any other Data is not acted on and falls through to the unrecognized-command
            ' branch.
            Dim varDataHojeS As String = Date.Now.Year & "-" & Date.Now.Month.ToString("00") & "-" & Date.Now.Day.ToString("00")

            If SeparaXML_String(varDoc, "<Data>", "</Data>") = varDataHojeS Then
                My.Computer.FileSystem.DeleteFile(_varPastaProcessados & varNomeArquivo)
                GeraLogWS("O Conector foi fechado por comando XML." & vbCrLf)
                ' End stops the whole process right away, after the command file has been deleted
                ' so it is not read again on the next start.
                f_ConectorLog.Dispose()
                End
            End If

        End If

        'LOG
        If varRoot.Name.ToString = "LogEnviar" Then
            ' Uploads the current month's log file. Any failure is swallowed and the command file
            ' stays in Processados. LogEnviar then also reaches the final Else below and is logged
            ' as unrecognized.
            GeraLogWS("Log enviar." & vbCrLf)

            Dim vDirLog = "C:\VeltaTia\Conector\Logs\" & Format(Date.Now, "yyyy-MM") & ".txt"

            Try


                Dim vConteudo = System.IO.File.ReadAllText(vDirLog)

                Dim webConector As New ZendaRia.CalsaRex.CalsaRexSoapClient
                webConector.Open()
                webConector.Recebe_Log("LogEnv-" & Af_PDF.varG_CNPJ, vConteudo)
                webConector.Close()

                My.Computer.FileSystem.DeleteFile(_varPastaProcessados & varNomeArquivo)

            Catch ex As Exception
            End Try


        End If

        'VERSAO
        If varRoot.Name.ToString = "Versao" Then

            ' Versao only writes the version to the log and deletes the command.
            GeraLogWS("Versão do Conector: " & f_ConectorLog.LblVersao.Text & vbCrLf)
            My.Computer.FileSystem.DeleteFile(_varPastaProcessados & varNomeArquivo)

        ElseIf varRoot.Name.ToString = "Consultar" Then
            '----- TRADUZ E ENVIA ARQUIVO XML CONSULTA -----

            GeraLogWS("[XML de consulta - " & varNomeArquivo & "]")

            ' The key must contain exactly 44 digits once non-digits are removed; otherwise the
            ' query is not sent and the file stays in Processados.
            Dim varDocChaAcesso As String = cXML.Get_InnerText(varDoc.ToString, "DocChaAcesso")

            If cFormat.Somente_Numero(varDocChaAcesso, "").Length <> 44 Then
                GeraLogWS("Consulta - ERRO na chave DFe - <DocChaAcesso>")
                Return False
            End If

            ' The document is given to the NFe_VeltaTia connector, and the query is tried at most
            ' twice.
            Dim varNFeSaida As New NFe_VeltaTia
            varNFeSaida.Conector.Doc_PNxml = varDoc

            Dim z As Integer
            For z = 1 To 2

                GeraLogWS(varNFeSaida.Conector.varDestinoWS & "- Enviando Consulta para (ACBr-c)")

                If varNFeSaida.Conector.Consulta_DFe(varDocChaAcesso) = True Then

                    Dim retornoXML = varNFeSaida.Conector.Retorno_WS

                    ' The reply is parsed again as an XmlDocument so that XML_SelectNode can read
                    ' chNFe, cStat and xMotivo.
                    Dim varRetorXML = New XmlDocument()
                    varRetorXML.XmlResolver = Nothing
                    varRetorXML.LoadXml(varNFeSaida.Conector.Retorno_WS.ToString)

                    Dim varCodigo_Consulta = 100
                    Dim varMotivo_Consulta As String = cXML.Get_InnerText(retornoXML.ToString, "xMotivo")
                    Dim varSatCod As String = cXML.Get_InnerText(retornoXML.ToString, "cSat")

                    If varCodigo_Consulta = "100" Then

                        If File.Exists(_varPastaOK & varNomeArquivo) Then
                            File.Delete(_varPastaOK & varNomeArquivo)
                        End If

                        File.Move(_varPastaProcessados & varNomeArquivo, _varPastaOK & varNomeArquivo)

                        Dim varValue As String = ""

                        ' Builds the Documento reply the caller expects. Only the access key and
                        ' the situation code and text come from the service; the other elements
                        ' stay empty.
                        Dim varXMLNew As String = "<Documento>"
                        varXMLNew &= "<DocModelo></DocModelo>"
                        varXMLNew &= "<DocNumero></DocNumero>"
                        varXMLNew &= "<DocSerie></DocSerie>"

                        ' Each lookup sits in its own Try because reading InnerText on a node that
                        ' is not found throws. A missing node becomes an empty element.
                        Try
                            varValue = XML_SelectNode(varRetorXML, "chNFe").InnerText
                        Catch ex As Exception
                            varValue = ""
                        End Try

                        varXMLNew &= "<DocChaAcesso>" & varValue & "</DocChaAcesso>"
                        varXMLNew &= "<DocProtocolo></DocProtocolo>"
                        varXMLNew &= "<DocEvenSeq></DocEvenSeq>"
                        varXMLNew &= "<DocDhAut></DocDhAut>"
                        varXMLNew &= "<Situacao>"

                        Try
                            varValue = XML_SelectNode(varRetorXML, "cStat").InnerText
                        Catch ex As Exception
                            varValue = ""
                        End Try

                        varXMLNew &= "<SitCodigo>" & varValue & "</SitCodigo>"

                        Try
                            varValue = XML_SelectNode(varRetorXML, "xMotivo").InnerText
                        Catch ex As Exception
                            varValue = ""
                        End Try

                        varXMLNew &= "<SitDescricao>" & varValue & "</SitDescricao>"
                        varXMLNew &= "</Situacao>"
                        varXMLNew &= "</Documento>"

                        Dim varXMLSaida = New XmlDocument()

                        varXMLSaida.LoadXml(varXMLNew)
                        ' The reply is saved in Saida under the name of the input file.
                        varXMLSaida.Save(_varPastaSaida & "\" & varNomeArquivo)

                        GeraLogWS(varNFeSaida.Conector.varDestinoWS & "- Concluído: OK (" & varMotivo_Consulta & ")" & vbCrLf)

                        Return True

                    Else
                        GeraLogWS("Erro no retorno consulta - " & varCodigo_Consulta & vbCrLf)
                    End If

                Else
                    GeraLogWS("Falha na consulta - " & vbCrLf)
                End If

            Next

            Return False

        Else

            ' Sending has two stages. The default route gets two tries and then one more try
            ' through the same connector with Envia_DFe("Migrate"). After that, the
            ' c_Migrate_Envio client is used.
            If _varTipoOperacao = "Envio" Then
                '----- TRADUZ E ENVIA ARQUIVO XML -----

                GeraLogWS("[XML de envio - " & varNomeArquivo & "]")

                If varWS = "ACBr" Then

                    Dim varNFeSaida As New NFe_VeltaTia
                    varNFeSaida.Conector.Doc_PNxml = varDoc

                    Dim z As Integer
                    ' On each try, success means a web-service code of "00" and a situation code
                    ' of "100". The authorized XML goes to the XML folder, the raw reply goes to
                    ' Saida, and Meuxml_EnviaXML forwards the saved document.
                    For z = 1 To 2

                        GeraLogWS(varNFeSaida.Conector.varDestinoWS & "- Enviando DF-e para (ACBr-c)")
                        varNFeSaida.Conector.Envia_DFe(1)

                        If varNFeSaida.Conector.Retorno_WS_Codigo = "00" Then

                            If varNFeSaida.Conector.Retorno_Situacao_Codigo = "100" Then
                                varNFeSaida.LeiaXML("")
                                varNFeSaida.Conector.Retorno_DocumentoXML.Save(_varPastaXML & varNomeArquivo)
                                varNFeSaida.Conector.Retorno_WS.Save(_varPastaSaida & varNomeArquivo)
                                GeraLogWS("Concluído: Retorno POSITIVO (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                                Application.DoEvents()
                                Meuxml_EnviaXML(varNFeSaida.Conector.Path_DocumentoXML)
                                Return True
                            End If

                            'Consumo Indevido
                            If varNFeSaida.Conector.Retorno_Situacao_Codigo = "204" Then

                                ' For situation 204, the key of the document already on file is
                                ' taken from the message text. All digits in the 99 characters
                                ' starting at "[chNFe:" are kept, and the document is requested
                                ' with Solicita_DFe; success there is shown by code "01".
                                Dim varPosiChaDFe = InStr(varNFeSaida.Conector.Retorno_Situacao_Mensagem, "[chNFe:")

                                If varPosiChaDFe > 0 Then

                                    Dim varChaDFe = cFormat.Somente_Numero(Mid(varNFeSaida.Conector.Retorno_Situacao_Mensagem, varPosiChaDFe, 99), "")

                                    varNFeSaida.Conector.Solicita_DFe(varChaDFe)

                                    If varNFeSaida.Conector.Retorno_WS_Codigo = "01" Then
                                        varNFeSaida.LeiaXML("")
                                        varNFeSaida.Conector.Retorno_DocumentoXML.Save(_varPastaXML & varNomeArquivo)
                                        varNFeSaida.Conector.Retorno_WS.Save(_varPastaSaida & varNomeArquivo)
                                        GeraLogWS("Concluído: Retorno POSITIVO (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                                        Application.DoEvents()
                                        Meuxml_EnviaXML(varNFeSaida.Conector.Path_DocumentoXML)
                                        Return True
                                    End If

                                End If

                            Else
                                GeraLogWS("Concluído: Retorno NEGATIVO (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                            End If

                        Else
                            GeraLogWS("Concluído: Retorno NEGATIVO (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                        End If

                    Next

                    ' Reached only after both tries on the default route have failed.
                    GeraLogWS(varNFeSaida.Conector.varDestinoWS & "- Enviando DF-e para (Migrate-c)")
                    varNFeSaida.Conector.Envia_DFe("Migrate")

                    If varNFeSaida.Conector.Retorno_WS_Codigo = "00" Then

                        If varNFeSaida.Conector.Retorno_Situacao_Codigo = "100" Then
                            varNFeSaida.LeiaXML("")
                            varNFeSaida.Conector.Retorno_DocumentoXML.Save(_varPastaXML & varNomeArquivo)
                            varNFeSaida.Conector.Retorno_WS.Save(_varPastaSaida & varNomeArquivo)
                            GeraLogWS("Concluído: Retorno POSITIVO (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                            Application.DoEvents()
                            Meuxml_EnviaXML(varNFeSaida.Conector.Path_DocumentoXML)
                            Return True
                        Else
                            GeraLogWS("Concluído: Retorno NEGATIVO (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                        End If

                    Else
                        GeraLogWS("Concluído: Retorno NEGATIVO (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                    End If

                    ' Falls through to the c_Migrate_Envio block below, so a file that failed on
                    ' the default route is still sent once more.
                    varWS = "Migrate"

                End If

                If varWS = "Migrate" Then
                    ' Asks the polling loop to upload the form log on its next pass.
                    f_ConectorLog.lblLog.Visible = True

                    ' Declared as Object, so the properties and EnviaNotaXml are bound late, at
                    ' run time, and are not checked at compile time.
                    Dim varClienteMigrate As Object = Nothing
                    varClienteMigrate = New c_Migrate_Envio
                    varClienteMigrate.VarChaveCliente = SeparaXML_String(varDoc, "<ChaveAcesso>", "</ChaveAcesso>")
                    varClienteMigrate.VarAmbiente = SeparaXML_String(varDoc, "<tpAmb>", "</tpAmb>")
                    varClienteMigrate.VarXmlDoc = varDoc.ToString

                    GeraLogWS("- Enviando DF-e para (Migrate)")

                    If varClienteMigrate.EnviaNotaXml = True Then

                        Dim varSoapRetorno As XDocument

                        If varWS = "Migrate" Then
                            varSoapRetorno = XDocument.Parse(varClienteMigrate.VarSoapRet)
                        Else
                            varSoapRetorno = XDocument.Parse(varClienteMigrate.VarSoapRet.ToString.Replace("&lt;", "<").Replace("&gt;", ">"))
                        End If

                        ' The reply is read by plain text search on tags. Codigo is the transport
                        ' result and SitCodigo is the document's situation. Both must be "100" for
                        ' a positive result.
                        Dim varRetCodigo = SeparaXML_String(varSoapRetorno, "<Codigo>", "</Codigo>")
                        Dim varSitCodigo = SeparaXML_String(varSoapRetorno, "<SitCodigo>", "</SitCodigo>")
                        Dim varSitDescricao = SeparaXML_String(varSoapRetorno, "<SitDescricao>", "</SitDescricao>")

                        If varRetCodigo = "100" Then

                            If varSitCodigo = "100" Then

                                If File.Exists(_varPastaOK & varNomeArquivo) Then
                                    File.Delete(_varPastaOK & varNomeArquivo)
                                End If

                                File.Move(_varPastaProcessados & varNomeArquivo, _varPastaOK & varNomeArquivo)

                                GeraLogWS("Concluído: Retorno POSITIVO (" & varSitDescricao & ")" & vbCrLf)

                                ' salvaPDF_XML writes any base64 PDF and XML found in the reply
                                ' and always returns True. After it, the first CDATA section is
                                ' parsed as XML and saved to Saida under the input file name.
                                If salvaPDF_XML(varSoapRetorno) = True Then

                                    Dim varDocCorrigido = XDocument.Parse(SeparaXML_String(varSoapRetorno, "CDATA", "CDATA"))

                                    If File.Exists(_varPastaSaida & varNomeArquivo) Then File.Delete(_varPastaSaida & varNomeArquivo)
                                    varDocCorrigido.Save(_varPastaSaida & varNomeArquivo)

                                End If

                            Else

                                ' A document the service answered but refused is still moved to
                                ' OK, and its CDATA payload is returned in Saida just as on
                                ' success.
                                GeraLogWS("Concluído: Retorno NEGATIVO (Descrição: " & varSitDescricao & ")" & vbCrLf)

                                Dim varIgnorar As Boolean = False

                                Select Case varSitCodigo
                                    Case "204"
                                        varIgnorar = True
                                    Case "539"
                                        varIgnorar = True
                                End Select

                                ' File.Delete does not throw when the file is missing. Any other
                                ' failure here is ignored and the file stays in Processados.
                                Try
                                    File.Delete(_varPastaOK & varNomeArquivo)
                                    File.Move(_varPastaProcessados & varNomeArquivo, _varPastaOK & varNomeArquivo)
                                Catch ex As Exception

                                End Try

                                Dim varDocCorrigido = XDocument.Parse(SeparaXML_String(varSoapRetorno, "CDATA", "CDATA"))

                                If File.Exists(_varPastaSaida & varNomeArquivo) Then File.Delete(_varPastaSaida & varNomeArquivo)
                                varDocCorrigido.Save(_varPastaSaida & varNomeArquivo)

                            End If

                        Else
                            'Mover arquivo para a pasta de erro
                            varSitDescricao = SeparaXML_String(varSoapRetorno, "<Descricao>", "</Descricao>")
                            ' When Codigo is not "100", the file goes to Erros. The .log report
                            ' keeps the Codigo and Descricao elements with their tags, because
                            ' incluirTags is True.
                            GeraLogWS("Concluído: NEGATIVO, sem retorno (Descrição: " & varSitDescricao & ")" & vbCrLf)
                            If File.Exists(_varPastaErros & varNomeArquivo) Then File.Delete(_varPastaErros & varNomeArquivo)
                            File.Move(_varPastaProcessados & varNomeArquivo, _varPastaErros & varNomeArquivo)
                            Dim varNomeTempArquivo As String = varNomeArquivo.Substring(0, varNomeArquivo.Length - 3) & "tmp"
                            If File.Exists(_varPastaSaida & varNomeTempArquivo) Then File.Delete(_varPastaSaida & varNomeTempArquivo)
                            GravaLogTXT(_varPastaSaida & varNomeTempArquivo, SeparaXML_String(varSoapRetorno, "<Codigo>", "</Codigo>", True) & vbCrLf &
                                                                             SeparaXML_String(varSoapRetorno, "<Descricao>", "</Descricao>", True))

                            varHoraini = Date.Now

                            Do
                                Try
                                    If File.Exists(_varPastaSaida & varNomeTempArquivo.Substring(0, varNomeArquivo.Length - 4) & ".log") Then
                                        File.Delete(_varPastaSaida & varNomeTempArquivo.Substring(0, varNomeArquivo.Length - 4) & ".log")
                                    End If
                                    My.Computer.FileSystem.RenameFile(_varPastaSaida & varNomeTempArquivo, varNomeTempArquivo.Substring(0, varNomeArquivo.Length - 4) & ".log")
                                    varVerificaErro = False
                                Catch ex As Exception
                                    varVerificaErro = True
                                    'Estes 2 linhas garantem a saida por +10 segundos
                                    If (Int(DateDiff(DateInterval.Second, varHoraini, Date.Now))) > 10 Then
                                        Throw New Exception("Excessão gerada")
                                    End If
                                End Try

                                If varVerificaErro = False Then Exit Do

                            Loop

                        End If

                        ' Returns True whenever the service answered, even when the answer was
                        ' negative.
                        Return True
                    Else

                        ' EnviaNotaXml returning False counts as a communication failure. It
                        ' produces the same Erros-plus-.log result as a schema failure, with a
                        ' different description.
                        GeraLogWS("Falha de Comunicação!" & vbCrLf)

                        If File.Exists(_varPastaErros & varNomeArquivo) Then File.Delete(_varPastaErros & varNomeArquivo)
                        File.Move(_varPastaProcessados & varNomeArquivo, _varPastaErros & varNomeArquivo)

                        Dim varNomeTempArquivo As String = varNomeArquivo.Substring(0, varNomeArquivo.Length - 3) & "tmp"

                        If File.Exists(_varPastaSaida & varNomeTempArquivo) Then File.Delete(_varPastaSaida & varNomeTempArquivo)
                        GravaLogTXT(_varPastaSaida & varNomeTempArquivo, "<Codigo>PNWS</Codigo>" & vbCrLf &
                                                                         "<Descricao>Falha de comunicação!</Descricao>")

                        varHoraini = Date.Now

                        Do
                            Try
                                If File.Exists(_varPastaSaida & varNomeTempArquivo.Substring(0, varNomeArquivo.Length - 4) & ".log") Then
                                    File.Delete(_varPastaSaida & varNomeTempArquivo.Substring(0, varNomeArquivo.Length - 4) & ".log")
                                End If
                                My.Computer.FileSystem.RenameFile(_varPastaSaida & varNomeTempArquivo, varNomeTempArquivo.Substring(0, varNomeArquivo.Length - 4) & ".log")
                                varVerificaErro = False
                            Catch ex As Exception
                                varVerificaErro = True
                                'Estes 2 linhas garantem a saida por +10 segundos
                                If (Int(DateDiff(DateInterval.Second, varHoraini, Date.Now))) > 10 Then
                                    Throw New Exception("Excessão gerada")
                                End If
                            End Try

                            If varVerificaErro = False Then Exit Do

                        Loop

                        Return False

                    End If
                End If

            End If

            ' Reached for EnviaEvento files whose EveDesc was "Cancelamento". Like a query, a
            ' cancel needs a 44-digit key and is tried at most twice.
            If _varTipoOperacao = "Cancelamento" Then
                GeraLogWS("[XML de cancelamento - " & varNomeArquivo & "]")

                Dim varDocChaAcesso As String = cXML.Get_InnerText(varDoc.ToString, "DocChaAcesso")

                If cFormat.Somente_Numero(varDocChaAcesso, "").Length <> 44 Then
                    GeraLogWS("Cancelamento - ERRO na chave DFe - <DocChaAcesso>")
                    Return False
                End If

                Dim varNFeSaida As New NFe_VeltaTia

                Dim z As Integer
                For z = 1 To 2

                    GeraLogWS(varNFeSaida.Conector.varDestinoWS & "- Enviando Cancelamento para (ACBr-c)")
                    varNFeSaida.Conector.Cancela_DFe(varDocChaAcesso)

                    If varNFeSaida.Conector.Retorno_WS_Codigo = "00" Then
                        ' Only situation 135 counts as a successful cancel. The reply is then
                        ' saved in Saida, and the input file stays in Processados.
                        If varNFeSaida.Conector.Retorno_Situacao_Codigo = "135" Then
                            varNFeSaida.Conector.Retorno_WS.Save(_varPastaSaida & varNomeArquivo)
                            GeraLogWS(varNFeSaida.Conector.varDestinoWS & "- Concluído: OK (" & varNFeSaida.Conector.Retorno_Situacao_Mensagem & ")" & vbCrLf)
                            Return True
                        Else
                            GeraLogWS("Erro no retorno do cancelamento - " & varNFeSaida.Conector.Retorno_Situacao_Codigo & vbCrLf)
                        End If
                    Else
                        GeraLogWS("Erro no ws do cancelamento - " & varNFeSaida.Conector.Retorno_WS_Codigo & vbCrLf)
                    End If

                Next

                Return False

            Else
                ' Also reached by LogEnviar, by a Fechar with a different date, and by any root
                ' Valida_XML passed without setting an operation.
                GeraLogWS("----- Comando do XML não reconhecido -----" & vbCrLf)
                Return False
            End If

        End If

    End Function

    ''' <summary>
    ''' Shared so it can be called without an instance. It reads the saved document, encodes its
    ''' bytes as base64, and POSTs them as JSON together with the SenhaMeuXML value from the
    ''' application settings. If auto-email is on, it also emails the recipient named in the
    ''' document.
    ''' </summary>
    Public Shared Sub Meuxml_EnviaXML(varArquivoXML As String)
        GeraLogWS("-----> MeuXML.com -----" & vbCrLf)

        Dim bytes As Byte() = File.ReadAllBytes(varArquivoXML)
        Dim fileBase64 As String = Convert.ToBase64String(bytes)

        Dim webEnvio = New cConsomeWSAPI

        webEnvio.URLWSDL = "http://xml-service.example/RecebeXML"

        webEnvio.AddJSon("Senha", System.Configuration.ConfigurationManager.AppSettings("SenhaMeuXML"))
        webEnvio.AddJSon("ArquivoXML", fileBase64)
        webEnvio.AddJSon("GravarDFe", "1")
        webEnvio.AddJSon("Origem", "FenteVia")
        webEnvio.ConteudoBody = webEnvio.GetJSonStr

        ' 10000 is passed as the timeout argument. The reply is only logged, and a failed upload
        ' does not change the result of ProcessaDocumento.
        Dim retorno = webEnvio.SendRequestPOST("application/json", 10000)

        GeraLogWS("-----> MeuXML.com : " & retorno & vbCrLf)

        If vEnviaEmail = "1" Then
            Dim varNFeEmail As New NFe_VeltaTia
            varNFeEmail.LeiaXML(varArquivoXML)

            ' No email is sent when the recipient's E_mail is empty.
            If varNFeEmail.NFeDestinatario.E_mail <> "" Then
                GeraLogWS("-----> Enviando email : " & varNFeEmail.NFeDestinatario.E_mail & vbCrLf)
                EnviaEmail(varNFeEmail, varNFeEmail.NFeDestinatario.E_mail)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compiles the XSD and reads the whole XML through a validating reader. Errors do not throw
    ''' here; they go to the handler, which increments varContadorErros. The counter is then checked
    ''' and reset, so it starts at zero for the next call.
    ''' </summary>
    Private Function Verifica_XSD(varNomeSchema As String, varCaminhoXml As String) As Boolean

        Dim leitorSchema As New XmlTextReader(varNomeSchema)
        Dim myXmlSchema As XmlSchema = XmlSchema.Read(leitorSchema, Nothing)
        leitorSchema.Close()
        ' Validation events make the reader report problems instead of throwing, so every error in
        ' the file gets counted and logged.
        Dim ValidadorXML As XmlReaderSettings = New XmlReaderSettings()
        AddHandler ValidadorXML.ValidationEventHandler, AddressOf validatingReader_ValidationEventHandler
        ValidadorXML.ValidationType = ValidationType.Schema
        ValidadorXML.Schemas.Add(myXmlSchema)
        Dim vr As XmlReader = XmlReader.Create(varCaminhoXml, ValidadorXML)

        ' Reading to the end is what makes the validator run over every node; no content is kept.
        Do While (vr.Read())
        Loop

        vr.Close()

        If varContadorErros > 0 Then
            varContadorErros = 0
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub validatingReader_ValidationEventHandler(sender As Object, e As ValidationEventArgs)
        ' The header line is written only for the first error of a file. Every error after it adds
        ' just its message.
        varContadorErros += 1

        ' Works as an If: the loop runs once, when the counter is exactly 1, and then exits.
        Do While varContadorErros = 1
            GeraLogWS("Documento não processado: Falha na estrutura do XML")
            Exit Do
        Loop

        GeraLogWS("Erro: " & e.Message & vbCrLf)

    End Sub

    ''' <summary>
    ''' Pulls a value out of an XDocument by searching its string form. Only the first match counts.
    ''' If a tag is missing, the Substring throws and the result is "". When tagInicial is "CDATA",
    ''' it returns instead the text of the first CDATA node, without surrounding single quotes.
    ''' </summary>
    Private Function SeparaXML_String(xml As XDocument, tagInicial As String, tagFinal As String, Optional incluirTags As Boolean = False) As String
        Dim separadorCDATA = ""

        If tagInicial <> "CDATA" Then

            Dim varString As String = xml.ToString
            ' The end tag is searched only after the start tag, so a closing tag that appears
            ' earlier is ignored.
            Dim varPosiIniTag As Integer = varString.IndexOf(tagInicial)
            Dim varPosiFimTag As Integer = varString.IndexOf(tagFinal, varPosiIniTag + 1)
            Dim varLenIniFim As Integer = varPosiFimTag - varPosiIniTag
            Dim varLenTagFim As Integer = varLenIniFim + tagFinal.Length

            Try
                separadorCDATA = varString.Substring(varPosiIniTag, varLenTagFim)

                If Not incluirTags Then
                    ' Removes the start and end tags on the assumption that the end tag is one
                    ' character longer. For "<Numero>" (8) and "</Numero>" (9) around "12", the
                    ' slice is 19 long and 19 − 16 − 1 leaves 2.
                    separadorCDATA = separadorCDATA.Substring(tagInicial.Length, separadorCDATA.Length - tagInicial.Length * 2 - 1)
                End If
            Catch ex As Exception
                separadorCDATA = ""
            End Try
        Else
            Try
                Dim varSeparador As XCData = (From n In xml.DescendantNodes().OfType(Of XCData)()).FirstOrDefault()
                ' The string form of a CDATA node is "<![CDATA[" (9 characters) plus the content
                ' plus "]]>" (3), so Substring(9, Length − 12) leaves just the content. With no
                ' CDATA node, the Nothing value makes this throw and the result is "".
                separadorCDATA = varSeparador.ToString.Substring(9, varSeparador.ToString.Length - 12)

                'Remover plica inicial e final do DocPDF
                If Left(separadorCDATA, 1) = "'" Then separadorCDATA = Mid(separadorCDATA, 2, 99999)
                ' Removes a single quote wrapped around the content, as the DocPDF payload can
                ' have.
                If Right(separadorCDATA, 1) = "'" Then separadorCDATA = Mid(separadorCDATA, 1, Len(separadorCDATA) - 1)

            Catch ex As Exception
                separadorCDATA = ""
            End Try
        End If

        Return separadorCDATA

    End Function

    ''' <summary>
    ''' Saves the PDF and XML found in a service reply, named by model, number and series. Each file
    ''' is written only if its base64 content is found. It always returns True.
    ''' </summary>
    Public Function salvaPDF_XML(varXmlRetorno As XDocument, Optional nuvem As Boolean = False)
        Dim varTemp As String = ""
        Dim varModelo = SeparaXML_String(varXmlRetorno, "<DocModelo>", "</DocModelo>")

        ' Models 55 and 65 become "NFE" and "NFCE"; any other model value is used as it is in the
        ' file name.
        If varModelo = "55" Then varModelo = "NFE"
        If varModelo = "65" Then varModelo = "NFCE"

        Dim varNumero = SeparaXML_String(varXmlRetorno, "<DocNumero>", "</DocNumero>").PadLeft(6, "0")
        Dim varSerie = SeparaXML_String(varXmlRetorno, "<DocSerie>", "</DocSerie>")

        ' The number is padded and then turned into a number and reformatted, and the series loses
        ' leading zeros. For example, number "123" and series "001" give "NFE-000123-1.pdf" and
        ' "NFE-000123-1.xml".
        varNumero = Format(varNumero * 1, "000000")
        varSerie = varSerie * 1

        Dim varNOMEPDF As String = varModelo & "-" & varNumero & "-" & varSerie & ".pdf"
        Dim varNOMEXML As String = varModelo & "-" & varNumero & "-" & varSerie & ".xml"

        'Salva PDF (se existir)
        varTemp = SeparaXML_String(varXmlRetorno, "<DocPDFBase64>", "</DocPDFBase64>")

        ' The base64 element is tried first, then the plain DocPDF element. The same order is used
        ' for the XML below.
        If varTemp = "" Then varTemp = SeparaXML_String(varXmlRetorno, "<DocPDF>", "</DocPDF>")

        If varTemp <> "" Then ConverteBase64_Save(varTemp, _varPastaPDF & varNOMEPDF)

        'Salva XML (se existir)
        varTemp = SeparaXML_String(varXmlRetorno, "<DocXMLBase64>", "</DocXMLBase64>")

        If varTemp = "" Then varTemp = SeparaXML_String(varXmlRetorno, "<DocXML>", "</DocXML>")
        ' nuvem = True sends the XML to the Rejeitados folder instead of the XML folder.
        If nuvem = True Then
            If varTemp <> "" Then ConverteBase64_Save(varTemp, _varPastaRejeitados & varNOMEXML)
        Else
            If varTemp <> "" Then ConverteBase64_Save(varTemp, _varPastaXML & varNOMEXML)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Decodes base64 text and writes the bytes to the target path. Text that is not valid base64
    ''' throws before the existing file is deleted.
    ''' </summary>
    Private Sub ConverteBase64_Save(varArquivo As String, varDestino As String)
        Dim bytes As Byte()
        bytes = System.Convert.FromBase64String(varArquivo)

        If File.Exists(varDestino) Then File.Delete(varDestino)
        Dim fs As New FileStream(varDestino, FileMode.Create)
        fs.Write(bytes, 0, bytes.Length)
        fs.Close()
    End Sub

    ''' <summary>
    ''' Envio de email para NFe
    ''' </summary>
    Private Shared Sub EnviaEmail(vNFe As NFe_VeltaTia, varEmail As String)
        ' Reads the issuer, recipient, date, number and total from the parsed document. The
        ' password for the view link comes from NFe_Chave computed over the access key.
        Dim vEmitente = vNFe.NFeEmitente.Nome
        Dim vChave = vNFe.NFeIDE.ChaveDocumento
        Dim objCK = New NFe_Chave(vChave)
        Dim vSenha = objCK.Calcula_Senha

        Dim vDest = vNFe.NFeDestinatario.Nome
        Dim vDataEmissao = vNFe.NFeIDE.DataHoraEmissao
        Dim vNumNota = vNFe.NFeIDE.NumeroNFe
        Dim vVlrTotal = vNFe.NFeTotalizador.ValorTotalNota
        Dim vPed = ""
        If vPed <> "" Then vPed = " - " & vPed

        Dim webFat As New cEmail

        ' Needs the mailSend.eml template in the Email folder under the application path. Without
        ' it, no email is made and nothing is logged.
        If Not cFile.Exists(App_Path() & "/Email/mailSend.eml") Then Exit Sub
        Dim varCorpoEmail As String = cFile.ReadAll(App_Path() & "/Email/mailSend.eml", System.Text.Encoding.UTF8)

        ' Fills the template's bracketed placeholders: recipient, issuer, formatted date, amount,
        ' number and a link carrying the key and password.
        varCorpoEmail = varCorpoEmail.Replace("[email-destinatario]", varEmail)
        varCorpoEmail = varCorpoEmail.Replace("[Emitente]", vEmitente).
                                        Replace("[DataEmissao]", cFormat.Data(vDataEmissao))

        varCorpoEmail = varCorpoEmail.Replace("[Valor]", cFormat.Moeda(vVlrTotal, "", TriState.True)).
                                        Replace("[Numero]", vNumNota)

        varCorpoEmail = varCorpoEmail.Replace("[LinkDFeView]", String.Format("https://xml-service.example/dfeview?Chave={0}&Senha={1}", vChave, vSenha))

        ' The filled message is saved as a new .eml file named after the current date and time
        ' digits, so the template itself is never overwritten.
        Dim varDiskEmail As String = App_Path() & "/Email/mailSend-" & cFormat.Somente_Numero(Date.Now, "") & ".eml"

        cFile.SaveText(varDiskEmail, varCorpoEmail)

        ' Opens the saved .eml with whatever program the system links to that file type, instead
        ' of sending mail directly.
        Process.Start(varDiskEmail)
    End Sub

    ''' <summary>
    ''' Appends a line with a timestamp to the form log and to a monthly file. A message in month 3
    ''' goes to "&lt;year&gt;-03.txt", and the file line also carries the version shown on the form.
    ''' </summary>
    Shared Sub GeraLogWS(varTexto As String)
        Dim nMes As String = Date.Now.Month.ToString

        If nMes.Length = 1 Then nMes = "0" & Date.Now.Month.ToString

        f_ConectorLog.txtLog.Text &= "(" & Date.Now & ") - " & varTexto & vbCrLf
        GravaLogTXT("C:\VeltaTia\Conector\Logs\" & Date.Now.Year & "-" & nMes & ".txt",
                    "(" & Date.Now & " - V" & f_ConectorLog.LblVersao.Text & ") - " & varTexto)
    End Sub

    ''' <summary>
    ''' Creates every working folder and any missing parents; Directory.CreateDirectory does nothing
    ''' for a folder that already exists.
    ''' </summary>
    Private Sub Cria_Diretorios()
        Directory.CreateDirectory(_varPastaPDF)
        Directory.CreateDirectory(_varPastaRejeitados)
        Directory.CreateDirectory(_varPastaErros)
        Directory.CreateDirectory(_varPastaOK)
        Directory.CreateDirectory(_varPastaProcessados)
        Directory.CreateDirectory(_varPastaIgnorados)
        Directory.CreateDirectory(_varPastaLogs)
        Directory.CreateDirectory(_varPastaSaida)
        Directory.CreateDirectory(_varPastaSchemas)

    End Sub

    ''' <summary>
    ''' Runs at the start of each cycle. It empties Ignorados, then moves everything left in Entrada
    ''' and Processados into it, so that files interrupted by a failure are set aside and not
    ''' processed again. When Entrada and Processados hold the same name, the copy from Entrada is
    ''' kept and the other one stays where it is.
    ''' </summary>
    Private Function VerificaArquivos() As Boolean

        Dim DirOriginal As New DirectoryInfo(_varPastaEntrada)
        Dim DirProcessado As New DirectoryInfo(_varPastaProcessados)
        Dim DirIgnorado As New DirectoryInfo(_varPastaIgnorados)

        'Limpar Diretorio Ignorados
        Dim FileArquivosIgnorados = DirIgnorado.GetFiles

        For Each arquivo As FileInfo In FileArquivosIgnorados
            arquivo.Delete()
        Next

        Dim FileArquivosOriginal = DirOriginal.GetFiles

        For Each arquivo As FileInfo In FileArquivosOriginal
            If Not File.Exists(_varPastaIgnorados & arquivo.Name) Then File.Move(_varPastaEntrada & arquivo.Name, _varPastaIgnorados & arquivo.Name)
        Next

        Dim FileArquivosProcessados = DirProcessado.GetFiles

        For Each arquivo As FileInfo In FileArquivosProcessados
            If Not File.Exists(_varPastaIgnorados & arquivo.Name) Then File.Move(_varPastaProcessados & arquivo.Name, _varPastaIgnorados & arquivo.Name)
        Next

        ' Always returns True; any failure comes out as an exception to ExecutaWS.
        Return True

    End Function

    '---------------------- DUPLICADO -------------------------------------------------
    '----------------- outra versão no c_Certificado --------------------------------

    ''' <summary>
    ''' Este procedimento gera o dígito verificador da Chave de acesso da NFe
    ''' </summary>
    ''' <param name="chave">número da chave a ser verificado</param>
    ''' <returns>último dígito da Chave de Acesso da NFe ou -1 se ocorrer erro</returns>
    Private Function GerarDigitoVerificadorNFe(ByVal chave As String) As Integer

        ' Modulo-11 check digit: digits are weighted 2 to 9 starting from the right, and the
        ' weights wrap back to 2 after 9.
        Dim varSoma As Integer = 0  'soma acumulada 

        Dim varDV As Integer = -1   'valor de retorno 

        Dim varResto As Integer = -1 'resto da divisão por 11 do somatório acumulado 

        Dim varPeso As Integer = 2  'peso variável entre 2 e 9 

        ' Every character must be a digit, or Convert.ToInt32 throws.
        For varCont As Integer = chave.Length - 1 To 0 Step -1 'multiplicando cada digito em ordem decrescente, correspondente ao peso 

            Dim varDigChave As Integer = Convert.ToInt32(chave(varCont).ToString)

            varSoma += varDigChave * varPeso 'incrementa o somatório acumulado 

            If varPeso < 9 Then 'incrementa o peso de 2 a 9 
                varPeso += 1
            Else
                varPeso = 2
            End If
        Next

        varResto = varSoma Mod 11 'calcula o resto da divisão por 11 

        ' Remainders 0 and 1 give digit 0. For "123": 3×2 + 2×3 + 1×4 = 16, 16 mod 11 = 5, and the
        ' digit is 11 − 5 = 6.
        If varResto = 0 OrElse varResto = 1 Then 'calcula o dígito verificador 
            varDV = 0
        Else
            varDV = 11 - varResto
        End If

        Return varDV

    End Function

End Class
