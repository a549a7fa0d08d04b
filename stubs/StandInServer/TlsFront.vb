' The https front of the stand-in server (see Program.vb). Mono's HttpWebRequest sends a POST
' without a body (CloudGatewayClient.Logout) with no Content-Length, which websocket-sharp's HTTP
' parser refuses with 411 before any handler runs. So TLS ends here, and each connection is
' relayed to websocket-sharp's plain http port, every request head passing with
' "Content-Length: 0" added where a POST or PUT has neither a length nor chunked encoding, and
' its Host naming the internal port.
' Answers, and everything after a websocket upgrade, pass through untouched.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Module TlsFront

    Sub Start(port As Integer, backPort As Integer, certificate As X509Certificate2)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptor As New Thread(Sub()
                                       Do
                                           Dim client = listener.AcceptTcpClient()
                                           ' A thread of its own: a websocket holds its connection open.
                                           Dim worker As New Thread(Sub() Serve(client, backPort, certificate))
                                           worker.IsBackground = True
                                           worker.Start()
                                       Loop
                                   End Sub)
        acceptor.IsBackground = True
        acceptor.Start()
    End Sub

    Private Sub Serve(client As TcpClient, backPort As Integer, certificate As X509Certificate2)
        Try
            Using ssl As New SslStream(client.GetStream()), back As New TcpClient("127.0.0.1", backPort)
                ssl.AuthenticateAsServer(certificate, False, SslProtocols.Tls12 Or SslProtocols.Tls11 Or SslProtocols.Tls, False)
                Dim backStream = back.GetStream()
                ' When websocket-sharp closes its side, the client's connection closes too.
                Dim answers As New Thread(Sub()
                                              Pump(backStream, ssl)
                                              client.Close()
                                          End Sub)
                answers.IsBackground = True
                answers.Start()
                Do
                    Dim head = ReadHead(ssl)
                    If head Is Nothing Then Exit Do
                    Dim lines = head.Split(New String() {vbCrLf}, StringSplitOptions.None).ToList()
                    Dim method = lines(0).Split(" "c)(0).ToUpperInvariant()
                    Dim length As Long = -1
                    Dim passThrough = False
                    For Each line In lines.Skip(1)
                        Dim colon = line.IndexOf(":"c)
                        If colon < 0 Then Continue For
                        Dim name = line.Substring(0, colon).Trim().ToLowerInvariant()
                        Dim value = line.Substring(colon + 1).Trim()
                        If name = "content-length" Then length = CLng(value)
                        If name = "transfer-encoding" OrElse (name = "upgrade" AndAlso value.ToLowerInvariant() = "websocket") Then passThrough = True
                    Next
                    ' websocket-sharp only answers requests addressed to its own host and port.
                    Dim hostLine = lines.FindIndex(Function(l) l.StartsWith("host:", StringComparison.OrdinalIgnoreCase))
                    If hostLine > 0 Then lines(hostLine) = "Host: 127.0.0.1:" & backPort
                    If length < 0 AndAlso Not passThrough AndAlso (method = "POST" OrElse method = "PUT") Then
                        lines.Insert(1, "Content-Length: 0")
                    End If
                    Dim bytes = Encoding.ASCII.GetBytes(String.Join(vbCrLf, lines))
                    backStream.Write(bytes, 0, bytes.Length)
                    If passThrough Then
                        ' A websocket or a chunked body: the rest of the connection is relayed as is.
                        Pump(ssl, backStream)
                        Exit Do
                    End If
                    Copy(ssl, backStream, Math.Max(0, length))
                Loop
                back.Client.Shutdown(SocketShutdown.Send)
                answers.Join()
            End Using
        Catch ex As Exception
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>A request head up to and including its blank line, or Nothing at the end of the stream.</summary>
    Private Function ReadHead(stream As Stream) As String
        Dim head As New StringBuilder()
        Do
            Dim b = stream.ReadByte()
            If b < 0 Then Return Nothing
            head.Append(ChrW(b))
            If head.Length >= 4 AndAlso head.ToString(head.Length - 4, 4) = vbCrLf & vbCrLf Then Return head.ToString()
        Loop
    End Function

    Private Sub Copy(source As Stream, target As Stream, count As Long)
        Dim buffer(16383) As Byte
        While count > 0
            Dim read = source.Read(buffer, 0, CInt(Math.Min(buffer.Length, count)))
            If read <= 0 Then Return
            target.Write(buffer, 0, read)
            count -= read
        End While
    End Sub

    Private Sub Pump(source As Stream, target As Stream)
        Dim buffer(16383) As Byte
        Try
            Do
                Dim read = source.Read(buffer, 0, buffer.Length)
                If read <= 0 Then Return
                target.Write(buffer, 0, read)
                target.Flush()
            Loop
        Catch ex As Exception
        End Try
    End Sub

End Module
