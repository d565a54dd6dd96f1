' Stand-in for the update server: listens on 127.0.0.1 only, takes each request as a proxy's
' CONNECT tunnel, and inside it, over TLS with the certificate it is given, answers the GET with
' the file named by the last segment of its path, or 404. It answers plain HTTP with 403.
' Usage: UpdateServer.exe PORT FOLDER CERTIFICATE.pfx
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Module UpdateServer
    Sub Main(args As String())
        Dim certificate As New X509Certificate2(args(2), "")
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Serving " & args(1) & " at https://127.0.0.1:" & args(0))
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream(), tls As New SslStream(stream)
                If Not ReadRequest(stream).StartsWith("CONNECT ") Then
                    Answer(stream, "403 Forbidden", New Byte() {})
                    Continue Do
                End If
                Answer(stream, "200 Connection established", New Byte() {})
                tls.AuthenticateAsServer(certificate)
                Dim target = ReadRequest(tls).Split(" "c)(1)
                Dim file = Path.Combine(args(1), target.Substring(target.LastIndexOf("/"c) + 1))
                Dim found = IO.File.Exists(file)
                Answer(tls, If(found, "200 OK", "404 Not Found"), If(found, IO.File.ReadAllBytes(file), New Byte() {}))
            End Using
        Loop
    End Sub

    ' Reads a request's head and returns its first line.
    Private Function ReadRequest(stream As Stream) As String
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim first = reader.ReadLine()
        Do While reader.ReadLine() <> ""
        Loop
        Return first
    End Function

    Private Sub Answer(stream As Stream, status As String, body As Byte())
        Dim head = Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub
End Module
