' Stand-in for the update and plug-in server: answers the Updater's requests on 127.0.0.1 from a
' folder. The Updater's URLs stay as written; http_proxy=http://127.0.0.1:PORT sends them here, so
' each request names the full URL. An https URL comes as a CONNECT and is answered inside TLS with
' a self-signed certificate of the two server names, made at start and written to UpdateServer.pem
' beside the program, for a client to trust.
'   mono UpdateServer.exe PORT FOLDER
Imports System.Net
Imports System.Net.Sockets

Public Module modServer
    Sub Main(ByVal args() As String)
        Dim server As New clsUpdateServer(CInt(args(0)), args(1))
        IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateServer.pem"), "-----BEGIN CERTIFICATE-----" & vbLf &
            Convert.ToBase64String(server.Certificate.RawData, Base64FormattingOptions.InsertLineBreaks) & vbLf & "-----END CERTIFICATE-----" & vbLf)
        server.Start()
        Console.WriteLine("UpdateServer auf 127.0.0.1:" & args(0) & " für " & args(1))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class clsUpdateServer
    Private ReadOnly Listener As TcpListener
    Public ReadOnly Folder As String
    Public ReadOnly Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2 = MakeCertificate()

    Public Sub New(ByVal Port As Integer, ByVal ServedFolder As String)
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Folder = ServedFolder
    End Sub

    ''' <summary>A new key and a self-signed certificate for v1.updateserver.example and v1.pluginserver.example.</summary>
    Private Shared Function MakeCertificate() As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim key As New System.Security.Cryptography.RSACryptoServiceProvider(2048)
        Dim builder As New Mono.Security.X509.X509CertificateBuilder(3) With {
            .SerialNumber = Guid.NewGuid().ToByteArray().Take(8).ToArray(), .IssuerName = "CN=UpdateServer", .SubjectName = "CN=UpdateServer",
            .NotBefore = Date.UtcNow.AddDays(-1), .NotAfter = Date.UtcNow.AddYears(1), .SubjectPublicKey = key, .Hash = "SHA256"}
        builder.Extensions.Add(New Mono.Security.X509.Extensions.SubjectAltNameExtension(Nothing, {"v1.updateserver.example", "v1.pluginserver.example"}, Nothing, Nothing))
        Dim store As New Mono.Security.X509.PKCS12 With {.Password = "UpdateServer"}
        store.AddCertificate(New Mono.Security.X509.X509Certificate(builder.Sign(key)))
        store.AddPkcs8ShroudedKeyBag(key)
        Return New System.Security.Cryptography.X509Certificates.X509Certificate2(store.GetBytes(), "UpdateServer")
    End Function

    ''' <summary>Accepts requests on a background thread until Stop.</summary>
    Public Sub Start()
        Listener.Start()
        Dim t As New Threading.Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Using client As TcpClient = Listener.AcceptTcpClient()
                    Try
                        Serve(client.GetStream())
                    Catch ex As IO.IOException                                  ' a client that does not trust the certificate
                    Catch ex As System.Security.Authentication.AuthenticationException
                    End Try
                End Using
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>Answers the request on Stream; a CONNECT is answered inside TLS.</summary>
    Private Sub Serve(ByVal Stream As IO.Stream)
        Dim request() As String = ReadRequest(Stream)
        Dim url As New Uri(New Uri("http://localhost/"), request(1))
        If request(0) = "CONNECT" Then
            Dim established As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
            Stream.Write(established, 0, established.Length)
            Dim tls As New Net.Security.SslStream(Stream)
            tls.AuthenticateAsServer(Certificate)
            Stream = tls
            url = New Uri(New Uri("https://" & request(1) & "/"), ReadRequest(Stream)(1))
        End If
        Dim body As Byte() = Answer(url)
        Dim head As String = If(body Is Nothing, "HTTP/1.0 404 Not Found", "HTTP/1.0 200 OK") & vbCrLf &
            "Content-Length: " & If(body Is Nothing, 0, body.Length) & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
        Dim headBytes As Byte() = Text.Encoding.ASCII.GetBytes(head)
        Stream.Write(headBytes, 0, headBytes.Length)
        If body IsNot Nothing Then Stream.Write(body, 0, body.Length)
        Stream.Flush()
    End Sub

    ''' <summary>The words of the request line on Stream; the headers after it are skipped.</summary>
    Private Shared Function ReadRequest(ByVal Stream As IO.Stream) As String()
        Dim reader As New IO.StreamReader(Stream)
        Dim request() As String = reader.ReadLine().Split(" "c)
        Do While reader.ReadLine() <> ""
        Loop
        Return request
    End Function

    ''' <summary>The answer to a request, Nothing for 404.</summary>
    Protected Overridable Function Answer(ByVal Url As Uri) As Byte()
        Dim name As String = IO.Path.GetFileName(Url.AbsolutePath)
        Select Case name
            Case "update.php"
                ' The licence check of the registered serial: the stand-in accepts none.
                Return Text.Encoding.UTF8.GetBytes("invalidserial")
            Case "requireddlls.calculate.php"
                Return Text.Encoding.UTF8.GetBytes(RequiredDlls(IO.Path.GetFileName(Web.HttpUtility.ParseQueryString(Url.Query)("ForDLL"))))
        End Select
        Dim file As String = IO.Path.Combine(Folder, name)
        Return If(name <> "" AndAlso IO.File.Exists(file), IO.File.ReadAllBytes(file), Nothing)
    End Function

    ''' <summary>The assemblies in the folder that Name references, comma-separated, else "none".</summary>
    Private Function RequiredDlls(ByVal Name As String) As String
        Dim file As String = IO.Path.Combine(Folder, Name)
        If Not IO.File.Exists(file) Then Return "none"
        Dim found As New List(Of String)
        For Each reference As Reflection.AssemblyName In Reflection.Assembly.ReflectionOnlyLoadFrom(file).GetReferencedAssemblies()
            If IO.File.Exists(IO.Path.Combine(Folder, reference.Name & ".dll")) Then found.Add(reference.Name & ".dll")
        Next
        Return If(found.Count = 0, "none", String.Join(",", found))
    End Function
End Class
