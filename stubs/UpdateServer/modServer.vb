' Stand-in for the update and plug-in server: answers the Updater's requests on 127.0.0.1 from a
' folder. The Updater's URLs stay as written; http_proxy=http://127.0.0.1:PORT sends them here, so
' each request names the full URL.
'   mono UpdateServer.exe PORT FOLDER
Imports System.Net
Imports System.Net.Sockets

Public Module modServer
    Sub Main(ByVal args() As String)
        Dim server As New clsUpdateServer(CInt(args(0)), args(1))
        server.Start()
        Console.WriteLine("UpdateServer auf 127.0.0.1:" & args(0) & " für " & args(1))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class clsUpdateServer
    Private ReadOnly Listener As TcpListener
    Public ReadOnly Folder As String

    Public Sub New(ByVal Port As Integer, ByVal ServedFolder As String)
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Folder = ServedFolder
    End Sub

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
                Using client As TcpClient = Listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reader As New IO.StreamReader(stream)
                    Dim target As String = reader.ReadLine().Split(" "c)(1)
                    Do While reader.ReadLine() <> ""
                    Loop
                    Dim body As Byte() = Answer(New Uri(New Uri("http://localhost/"), target))
                    Dim head As String = If(body Is Nothing, "HTTP/1.0 404 Not Found", "HTTP/1.0 200 OK") & vbCrLf &
                        "Content-Length: " & If(body Is Nothing, 0, body.Length) & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                    Dim headBytes As Byte() = Text.Encoding.ASCII.GetBytes(head)
                    stream.Write(headBytes, 0, headBytes.Length)
                    If body IsNot Nothing Then stream.Write(body, 0, body.Length)
                End Using
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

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
