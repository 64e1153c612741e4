Imports System.Net
Imports ZendaRia.AFuncoes
Imports System.IO
Imports ZendaRia.wsBH
Imports System.Drawing.Printing

''' <summary>
''' The state is held at module level, so only one download can run at a time.
''' </summary>
Module Downloads
    Public varStatusDown As String
    Dim WithEvents httpClient As WebClient
    Dim varArquivo As String
    Dim varDownCompleto As Boolean = False
    Dim varBaixando As Boolean = False
    ''' <summary>
    ''' Starts an asynchronous download and pumps the UI with DoEvents until it finishes or stalls.
    ''' Returns True only when the transfer completed and the file is not empty. Otherwise it tries
    ''' to delete the destination file.
    ''' </summary>
    Function Web_Down(ByVal varArquivoDown As String, ByVal varArquivoDestino As String) As Boolean
        'Faz download de arquivo e avisa progresso
        Web_Down = False
        varArquivo = varArquivoDestino
        ' Strips the folders, leaving only the file name. Mid keeps at most 100 characters.
        Do While InStr(varArquivo, "\") <> 0
            varArquivo = Mid(varArquivo, InStr(varArquivo, "\") + 1, 100)
        Loop
        httpClient = New WebClient
        AddHandler httpClient.DownloadFileCompleted, AddressOf Downloaded
        varDownCompleto = False
        ' Creates the destination folder from the path minus the file name.
        MKDirSub(Left(varArquivoDestino, varArquivoDestino.Length - varArquivo.Length))
        httpClient.DownloadFileAsync(New Uri(varArquivoDown), varArquivoDestino)
        Dim varTi As Date = TimeOfDay
        Do
            If Not varBaixando Then
                varStatusDown = "Sem conexão ... " & DateDiff(DateInterval.Second, varTi, TimeOfDay)
                Application.DoEvents()
            End If

            Application.DoEvents()
            If varDownCompleto = True Then Exit Do

            ' Every 10 seconds it checks whether any progress arrived since the last check. If
            ' none did, it gives up. Otherwise it resets the flag and the window.
            If DateDiff(DateInterval.Second, varTi, TimeOfDay) > 10 Then
                If Not varBaixando Then Exit Do
                varBaixando = False
                varTi = TimeOfDay
            End If

        Loop
        If varDownCompleto = False Then
            varArquivo = ""
            httpClient.CancelAsync()
            'apaga o arquivo
            For I As Integer = 1 To 5
                Try
                    Kill(varArquivoDestino)
                Catch ex As Exception
                    'erro ao apagar arquivo
                    'muito provavel ainda esta sendo usado
                    TempoMilisec(3000, False)
                    Continue For
                End Try
                Exit For
            Next
            Exit Function
        Else 'foi baixado
            ' The 100% progress can come before the client has written and closed the file.
            Do While httpClient.IsBusy
                Application.DoEvents()
            Loop
            Dim flinfo As New IO.FileInfo(varArquivoDestino)
            ' An empty file counts as a failed download.
            If flinfo.Length = 0 Then 'arquivo de 0
                varDownCompleto = False
                varArquivo = ""
                For I As Integer = 1 To 5
                    Try
                        Kill(varArquivoDestino)
                    Catch ex As Exception
                        'erro ao apagar arquivo
                        'muito provavel ainda esta sendo usado
                        TempoMilisec(3000, False)
                        Continue For
                    End Try
                    Exit For
                Next
            End If
        End If
        Web_Down = varDownCompleto
    End Function
    Private Sub httpClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles httpClient.DownloadProgressChanged
        'Visualiza o download do arquivo
        varBaixando = True
        varStatusDown = "Baixando arquivo " & varArquivo & " ... " & e.ProgressPercentage & "%"
        ' Reaching 100% also marks the download complete, so the wait loop may exit before
        ' DownloadFileCompleted fires.
        If e.ProgressPercentage = 100 Then varDownCompleto = True
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' DownloadFileCompleted also fires on error or cancel, which leave the flag unset, so a file cut
    ''' short counts as not arrived.
    ''' </summary>
    Private Sub Downloaded(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error Is Nothing And Not e.Cancelled Then varDownCompleto = True
        Application.DoEvents()
    End Sub
    Sub FTP_Upload()
        'Faz upload para FTP configurado
        UploadFile("c:\DSC05192.JPG", "ftp://203.0.113.10/DSC05192.JPG", "ftp_user2", "SENHA_FTP2_AQUI")
    End Sub

    ''' <summary>
    ''' Sends the file to the FTP URI in binary mode, 2 KB at a time. Errors are shown in a message
    ''' box and are not raised to the caller.
    ''' </summary>
    Sub UploadFile(_FileName As String, _UploadPath As String, _FTPUser As String, _FTPPass As String)

        Dim _FileInfo As New System.IO.FileInfo(_FileName)

        ' Create FtpWebRequest object 
        Dim _FtpWebRequest As System.Net.FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(_UploadPath)), System.Net.FtpWebRequest)

        ' Provide the WebPermission Credintials 
        _FtpWebRequest.Credentials = New System.Net.NetworkCredential(_FTPUser, _FTPPass)

        ' By default KeepAlive is true, where the control connection is not closed 
        ' after a command is executed. 
        _FtpWebRequest.KeepAlive = False

        ' set timeout for 20 seconds 
        _FtpWebRequest.Timeout = 20000

        ' Specify the command to be executed. 
        _FtpWebRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile

        ' Specify the data transfer type. 
        _FtpWebRequest.UseBinary = True

        ' Notify the server about the size of the uploaded file 
        _FtpWebRequest.ContentLength = _FileInfo.Length

        ' The buffer size is set to 2kb 
        Dim buffLength As Integer = 2048
        Dim buff(buffLength - 1) As Byte

        ' Opens a file stream (System.IO.FileStream) to read the file to be uploaded 
        Dim _FileStream As System.IO.FileStream = _FileInfo.OpenRead()

        Try
            ' Stream to which the file to be upload is written 
            Dim _Stream As System.IO.Stream = _FtpWebRequest.GetRequestStream()

            ' Read from the file stream 2kb at a time 
            Dim contentLen As Integer = _FileStream.Read(buff, 0, buffLength)

            ' Till Stream content ends 
            Do While contentLen <> 0

                ' Write Content from the file stream to the FTP Upload Stream 
                _Stream.Write(buff, 0, contentLen)
                contentLen = _FileStream.Read(buff, 0, buffLength)

            Loop

            ' Close the file stream and the Request Stream 
            _Stream.Close()
            _Stream.Dispose()
            _FileStream.Close()
            _FileStream.Dispose()

        Catch ex As Exception

            _FileStream.Close()
            MessageBox.Show(ex.Message, "Upload Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub
End Module
