' Program.vb — StandIn.exe, the stand-in for every outside service the program calls.
' One HTTP proxy on 127.0.0.1:<port> (argument 1, else env STANDIN_PORT, else 3128). Runs set
' http_proxy=http://127.0.0.1:<port>, so the URLs in the code stay as they are:
'   - plain http: absolute-URI requests ("POST http://host/path HTTP/1.1") are answered here;
'   - https: "CONNECT host:443" is answered 200, then the socket is wrapped in TLS with the
'     certificate of the Invoicy hosts (PFX from env STANDIN_CERT, else <STANDIN_DIR>/../certs/server.pfx,
'     password env STANDIN_CERT_PASSWORD, else "standin"; made by make-certs.sh) and the inner
'     request is read and answered the same way.
' The services are chosen by host name (see Dispatch). Everything received is kept under
' STANDIN_DIR (env, else out/standin under the current folder), one subfolder per service.
' One request per connection: every answer says "Connection: close".
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Public Module Program

    Public StoreRoot As String
    Private _cert As X509Certificate2
    Private _certPath As String
    Private _certPassword As String

    Private ReadOnly InvoicyHosts As String() = {"app.invoicy.com.br", "web.invoicy.com.br", "homolog.invoicy.com.br"}

    Public Function Main(args As String()) As Integer
        Dim port As Integer = 3128
        Dim portText As String = If(args.Length > 0, args(0), Environment.GetEnvironmentVariable("STANDIN_PORT"))
        If Not String.IsNullOrEmpty(portText) AndAlso Not Integer.TryParse(portText, port) Then
            Console.Error.WriteLine("StandIn: bad port '" & portText & "'")
            Return 2
        End If

        StoreRoot = Environment.GetEnvironmentVariable("STANDIN_DIR")
        If String.IsNullOrEmpty(StoreRoot) Then StoreRoot = Path.Combine("out", "standin")
        StoreRoot = Path.GetFullPath(StoreRoot)
        Directory.CreateDirectory(StoreRoot)

        _certPath = Environment.GetEnvironmentVariable("STANDIN_CERT")
        If String.IsNullOrEmpty(_certPath) Then _certPath = Path.Combine(StoreRoot, "..", "certs", "server.pfx")
        _certPath = Path.GetFullPath(_certPath)
        _certPassword = Environment.GetEnvironmentVariable("STANDIN_CERT_PASSWORD")
        If _certPassword Is Nothing Then _certPassword = "standin"
        If File.Exists(_certPath) Then
            _cert = New X509Certificate2(_certPath, _certPassword, X509KeyStorageFlags.Exportable)
        Else
            Console.Error.WriteLine("StandIn: no certificate at " & _certPath & " (https/CONNECT will be refused)")
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        Try
            listener.Start()
        Catch ex As SocketException
            Console.Error.WriteLine("StandIn: cannot listen on 127.0.0.1:" & port & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("StandIn listening on 127.0.0.1:" & port & ", store " & StoreRoot)
        Console.Out.Flush()

        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    Public Sub Log(text As String)
        SyncLock InvoicyHosts
            Console.WriteLine(Date.Now.ToString("HH:mm:ss.fff") & " " & text)
            Console.Out.Flush()
        End SyncLock
    End Sub

    ''' <summary>One connection: a plain request, or a CONNECT followed by one request over TLS.</summary>
    Private Sub Serve(client As TcpClient)
        Try
            Using client
                client.ReceiveTimeout = 30000
                client.SendTimeout = 30000
                Dim net As NetworkStream = client.GetStream()
                Dim req As HttpRequest = HttpRequest.Read(net, "http", Nothing)
                If req Is Nothing Then Return

                If req.Method = "CONNECT" Then
                    Dim host As String = req.Target.Split(":"c)(0).ToLowerInvariant()
                    If Not InvoicyHosts.Contains(host) OrElse _cert Is Nothing Then
                        Log("CONNECT " & req.Target & " -> 502")
                        HttpResponse.Text(502, "StandIn: no stand-in for https://" & req.Target).Write(net)
                        Return
                    End If
                    Dim ok As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                    net.Write(ok, 0, ok.Length)
                    net.Flush()
                    Using tls As New SslStream(net, False)
                        tls.AuthenticateAsServer(_cert, False, SslProtocols.Tls12 Or SslProtocols.Tls11 Or SslProtocols.Tls, False)
                        Dim inner As HttpRequest = HttpRequest.Read(tls, "https", host)
                        If inner Is Nothing Then Return
                        Answer(inner, tls)
                    End Using
                Else
                    Answer(req, net)
                End If
            End Using
        Catch ex As Exception
            Log("connection error: " & ex.GetType().Name & ": " & ex.Message)
        End Try
    End Sub

    Private Sub Answer(req As HttpRequest, stream As Stream)
        Dim resp As HttpResponse
        Dim service As String = ServiceOf(req.Host)
        Try
            resp = Dispatch(req, service)
        Catch ex As Exception
            Log("handler error: " & ex.ToString())
            resp = HttpResponse.Text(500, "StandIn: " & ex.Message)
        End Try
        Store.Record(service, req, resp)
        Log(req.Method & " " & req.Scheme & "://" & req.Host & req.PathAndQuery & " -> " & resp.Status & " (" & service & ")")
        resp.Write(stream)
    End Sub

    ''' <summary>Picks the stand-in by host name.</summary>
    Private Function Dispatch(req As HttpRequest, ByRef service As String) As HttpResponse
        service = ServiceOf(req.Host)
        Select Case service
            Case "nfe" : Return NfeServer.Handle(req)
            Case "nfce-downloads" : Return NfeServer.HandlePdfDownload(req)
            Case "invoicy" : Return Invoicy.Handle(req)
            Case "xmlservice" : Return XmlService.Handle(req)
            Case "cep" : Return Cep.Handle(req)
            Case Else
                Return HttpResponse.Text(502, "StandIn: no stand-in for host '" & req.Host & "'")
        End Select
    End Function

    Private Function ServiceOf(host As String) As String
        Select Case host
            Case "nfe.servidor.example" : Return "nfe"
            Case "nfce-downloads.example" : Return "nfce-downloads"
            Case "app.invoicy.com.br", "web.invoicy.com.br", "homolog.invoicy.com.br" : Return "invoicy"
            Case "xml-service.example" : Return "xmlservice"
            Case "cep.republicavirtual.com.br" : Return "cep"
            Case Else : Return "other"
        End Select
    End Function

End Module
