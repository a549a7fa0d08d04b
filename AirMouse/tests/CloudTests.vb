Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The cloud account, the phone's connection through the gateway and Web Remote,
''' each from AirMouse's own start on the stand-in server (stubs/StandInServer, port STANDIN_PORT or
''' 8443), signed in through the first-run prompt. The tests act as the phone and the browser through
''' the stand-in, and read and press the windows by their X window names (xdotool).
''' </summary>
Public Class CloudTests

    Private Shared ReadOnly Gateway As String = "https://localhost:" & If(Environment.GetEnvironmentVariable("STANDIN_PORT"), "8443")

    ''' <summary>Sign In on the first-run prompt opens the sign-in page, which signs the account in;
    ''' the window shows it and the unpaid plan, and a heartbeat reaches the gateway. Sign Out clears
    ''' the account here and at the gateway.</summary>
    <Fact>
    Public Sub FirstRunPromptSignsInAndSignOutClears()
        Using am = StartSignedIn()
            WaitWindow("Subscription: Inactive")
            Dim deviceId = CloudSetting(am, "CloudGatewayDeviceID")
            Assert.Contains(Api("GET", "/test/heartbeats"), Function(h) h.Value(Of String)("deviceId") = deviceId)

            Click(WaitWindow("Sign Out"))
            WaitWindow("Not signed in")
            Assert.Empty(ShownWindows("Subscription: Inactive"))
            Assert.Equal("", CloudSetting(am, "CloudGatewayDeviceID"))
            Assert.False(Api("GET", "/test/devices").Single(Function(d) d.Value(Of String)("id") = deviceId).Value(Of Boolean)("signedIn"))
        End Using
    End Sub

    ''' <summary>A request whose offer has no sdp is rejected. A phone's connection request is
    ''' answered and the phone's candidates reach the device; its data channel is closed on a wrong
    ''' secret and welcomed on the right one, then CONNECT is accepted, a reply over 15000 bytes
    ''' arrives in chunks, and a command sent in legacy text chunks is run.</summary>
    <Fact>
    Public Sub PhoneConnectsThroughGateway()
        Dim folder = Path.Combine(Path.GetTempPath(), "cloud-files-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For i = 1 To 300
            File.WriteAllText(Path.Combine(folder, "a file with a rather long name to fill the list " & i.ToString("000") & ".txt"), "")
        Next
        Try
            Using am = StartSignedIn()
                Dim deviceId = CloudSetting(am, "CloudGatewayDeviceID")
                Dim noSdp = Api("POST", "/test/connection-requests", New JObject From {{"deviceId", deviceId}}).Value(Of String)("id")
                Assert.True(Until(Function() Api("GET", "/test/connection-requests/" & noSdp).Value(Of String)("status") = "rejected"))
                Using phone = RemotePhone.Connect(deviceId)
                    phone.SendText("MMWRTCAUTH|wrong")
                    Assert.Null(phone.Receive())
                End Using
                Using phone = RemotePhone.Connect(deviceId)
                    phone.SendText("MMWRTCAUTH|" & phone.Secret)
                    Assert.Equal("MMWRTCAUTHOK", phone.Receive())
                    phone.SendText("CONNECT" & AirMouseHarness.EOR & "" & AirMouseHarness.EOR & "5")
                    Assert.Equal("YES", phone.WaitFor("CONNECTED").Split(AirMouseHarness.EOR(0))(1))
                    phone.SendText(String.Join(AirMouseHarness.EOR, "FILELIST", folder, "NAME", "ASC"))
                    Dim list = phone.WaitFor("FILELIST")
                    Assert.True(Encoding.UTF8.GetByteCount(list) > 15000 AndAlso phone.Chunks > 1)
                    Assert.Contains("long name to fill the list 300.txt", list)
                    ' MMWRTCCHUNK|id|index|total|kind|base64, the command in two parts.
                    Dim command = Encoding.UTF8.GetBytes(String.Join(AirMouseHarness.EOR, "FILELIST", folder, "NAME", "ASC"))
                    phone.SendText("MMWRTCCHUNK|legacy|0|2|text|" & Convert.ToBase64String(command, 0, 20))
                    phone.SendText("MMWRTCCHUNK|legacy|1|2|text|" & Convert.ToBase64String(command, 20, command.Length - 20))
                    Assert.Contains("long name to fill the list 300.txt", phone.WaitFor("FILELIST"))
                End Using
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>Unpaid, Show Temporary QR Code starts no session (it is disabled). Paid (the test's own
    ''' call), it shows the QR of a session the stand-in knows; a browser joining closes it; a wrong
    ''' password gets "Incorrect password", the right one an access token, and input.move moves the
    ''' pointer; the token works on the next session until Revoke; back to unpaid, that connected
    ''' session's desktop socket is closed.</summary>
    <Fact>
    Public Sub OneTimeQrTakesPasswordThenTokenUntilRevoked()
        Using am = StartSignedIn()
            Dim deviceId = CloudSetting(am, "CloudGatewayDeviceID")
            OpenWebRemoteTab()
            Click(WaitWindow("Password"), 150, 8)
            Xdo("type --delay 20 pw1")
            Click(WaitWindow("Show Temporary QR Code"))
            Thread.Sleep(1500)
            Assert.DoesNotContain(Api("GET", "/test/web-remote/sessions"), Function(s) s.Value(Of String)("deviceId") = deviceId)

            Click(WaitWindow("Web Remote"), 20, -11)
            Api("POST", "/test/plan", New JObject From {{"paid", True}})
            Try
                WaitWindow("Subscription: Active")
                OpenWebRemoteTab()
                Dim token As String
                Using browser = OpenQrInBrowser()
                    Dim wrong = browser.Auth("password", "nope")
                    Assert.False(wrong.Value(Of Boolean)("ok"))
                    Assert.StartsWith("Incorrect password", wrong.Value(Of String)("message"))
                    token = browser.Auth("password", "pw1").Value(Of String)("accessToken")
                    Assert.False(String.IsNullOrEmpty(token))

                    Dim before = System.Windows.Forms.Cursor.Position
                    browser.Send(New JObject From {{"type", "input.move"}, {"dx", 30}, {"dy", 20}})
                    Assert.True(Until(Function() System.Windows.Forms.Cursor.Position = before + New System.Drawing.Size(30, 20)))
                End Using
                Using browser = OpenQrInBrowser()
                    Assert.True(browser.Auth("accessToken", token).Value(Of Boolean)("ok"))
                    Click(WaitWindow("Revoke"))
                    Click(WaitWindow("OK"))
                    Assert.False(browser.Auth("accessToken", token).Value(Of Boolean)("ok"))
                    Api("POST", "/test/plan", New JObject From {{"paid", False}})
                    Assert.True(Until(Function() Not Api("GET", "/test/web-remote/sessions").Any(Function(s) s.Value(Of String)("deviceId") = deviceId AndAlso s.Value(Of Boolean)("desktopConnected"))))
                End Using
            Finally
                Api("POST", "/test/plan", New JObject From {{"paid", False}})
            End Try
        End Using
    End Sub

    ''' <summary>Display QR code with the Top Right corner, applied on a paid plan, shows the
    ''' persistent overlay in that corner for a persistent session of the stand-in.</summary>
    <Fact>
    Public Sub PersistentQrShowsInChosenCorner()
        Using am = StartSignedIn()
            Api("POST", "/test/plan", New JObject From {{"paid", True}})
            Try
                WaitWindow("Subscription: Active")
                OpenWebRemoteTab()
                Click(WaitWindow("Display QR code"), 6, 10)
                Click(WaitWindow("Bottom Left"))
                Xdo("key Down Down Down Return")
                Click(WaitWindow("Apply"))
                Click(WaitWindow("OK"))
                Dim qr = WaitWindow("Web Remote", True)
                Dim area = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
                Dim geometry = Xdo("getwindowgeometry --shell " & qr)
                Dim value = Function(name As String) CInt(geometry.Split({vbLf}, StringSplitOptions.None).First(Function(l) l.StartsWith(name & "=")).Substring(name.Length + 1))
                Assert.Equal(area.Right - 20, value("X") + value("WIDTH"))
                Assert.Equal(area.Top + 20, value("Y"))
                Dim deviceId = CloudSetting(am, "CloudGatewayDeviceID")
                Dim url = ReadQr(qr)
                Assert.Contains(Api("GET", "/test/web-remote/sessions"), Function(s) s.Value(Of String)("deviceId") = deviceId AndAlso s.Value(Of String)("mode") = "persistent" AndAlso s.Value(Of String)("webUrl") = url)
            Finally
                Api("POST", "/test/plan", New JObject From {{"paid", False}})
            End Try
        End Using
    End Sub

    ' ---- AirMouse on the stand-in ----

    ''' <summary>AirMouse with a fresh HOME on the stand-in, signed in through the first-run prompt's
    ''' Sign In (its default button), the "signed in" message closed.</summary>
    Private Shared Function StartSignedIn() As AirMouseHarness
        Dim am As New AirMouseHarness(New Dictionary(Of String, String) From {
            {"CloudGatewayBaseUrl", Gateway}, {"ServerAppUrl", Gateway.Substring("https://".Length) & "/app"}}, standIn:=True)
        Try
            Xdo("key --window " & WaitWindow("AirMouse Cloud", True) & " Return")
            WaitWindow("Signed in: tester@example.com")
            Click(WaitWindow("OK"))
            Return am
        Catch
            am.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>A value of AirMouse's cloud settings file (under its HOME).</summary>
    Private Shared Function CloudSetting(am As AirMouseHarness, name As String) As String
        Dim file = Directory.GetFiles(am.HomeDir, "cloud-settings.json", SearchOption.AllDirectories).Single()
        Return JObject.Parse(IO.File.ReadAllText(file)).Value(Of String)(name)
    End Function

    Private Shared Sub OpenWebRemoteTab()
        ' The tab headers sit just above the page: Server, Motion, Web Remote.
        Click(WaitWindow("Server"), 141, -11)
        WaitWindow("Show Temporary QR Code")
    End Sub

    ''' <summary>Shows a one-time QR, reads it, and joins its session as a browser; the QR closes.</summary>
    Private Shared Function OpenQrInBrowser() As Browser
        Click(WaitWindow("Show Temporary QR Code"))
        Dim qr = WaitWindow("Web Remote", True)
        Dim url = ReadQr(qr)
        Assert.Contains(Api("GET", "/test/web-remote/sessions"), Function(s) s.Value(Of String)("webUrl") = url AndAlso s.Value(Of String)("mode") = "one_time")
        Dim browser As New Browser(url.Substring(url.LastIndexOf("/"c) + 1))
        Assert.True(Until(Function() ShownWindows("Web Remote", True).Length = 0))
        Return browser
    End Function

    ''' <summary>The text of the QR code shown in an X window (ImageMagick's import, zbarimg), once drawn.</summary>
    Private Shared Function ReadQr(window As String) As String
        Dim text = ""
        Until(Function()
                  text = Run("/bin/sh", "-c ""import -window " & window & " png:- | zbarimg -q --raw -""")
                  Return text <> ""
              End Function)
        Return text
    End Function

    ' ---- the stand-in's test calls ----

    Private Shared Function Api(method As String, path As String, Optional body As JObject = Nothing) As JToken
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/json"
            Dim text = If(method = "GET", client.DownloadString(Gateway & path), client.UploadString(Gateway & path, method, body.ToString()))
            Return JToken.Parse(text)
        End Using
    End Function

    ' ---- windows (xdotool) ----

    ''' <summary>
    ''' The phone on the gateway: a connection request with an offer and a candidate of its own, then
    ''' the device's data channel, which the SIPSorcery stand-in carries over one loopback TCP
    ''' connection to its announced host candidate (frames: kind, channel id, big-endian length,
    ''' payload).
    ''' </summary>
    Private Class RemotePhone
        Implements IDisposable

        Public Secret As String
        ''' <summary>The frames of the last message Receive joined.</summary>
        Public Chunks As Integer
        Private tcp As TcpClient
        Private stream As NetworkStream

        Public Shared Function Connect(deviceId As String) As RemotePhone
            Dim request = Api("POST", "/test/connection-requests", New JObject From {{"sdp", "v=0" & vbCrLf & "a=mid:0" & vbCrLf}, {"deviceId", deviceId}})
            Api("POST", "/test/connection-requests/" & request.Value(Of String)("id") & "/candidates", New JObject From {
                {"candidate", "candidate:1 1 tcp 2128609279 127.0.0.1 9 typ host tcptype active"}, {"sdpMid", "0"}, {"sdpMLineIndex", 0}})
            Dim candidate As String = Nothing
            Assert.True(Until(Function()
                                  Dim state = Api("GET", "/test/connection-requests/" & request.Value(Of String)("id"))
                                  If state.Value(Of String)("status") = "accepted" AndAlso state("deviceCandidates").Any() Then candidate = state("deviceCandidates")(0)("candidate").Value(Of String)("candidate")
                                  Return candidate IsNot Nothing
                              End Function))
            Dim phone As New RemotePhone With {.Secret = request.Value(Of String)("connectionSecret")}
            phone.tcp = New TcpClient("127.0.0.1", CInt(candidate.Split(" "c)(5)))
            phone.stream = phone.tcp.GetStream()
            phone.stream.ReadTimeout = 20000
            phone.Write(1, Encoding.UTF8.GetBytes("mobilemouse"))
            Return phone
        End Function

        Public Sub SendText(text As String)
            Write(2, Encoding.UTF8.GetBytes(text))
        End Sub

        Private Sub Write(kind As Byte, payload As Byte())
            Dim n = payload.Length
            stream.Write(New Byte() {kind, 0, 1, CByte(n >> 24), CByte((n >> 16) And 255), CByte((n >> 8) And 255), CByte(n And 255)}, 0, 7)
            stream.Write(payload, 0, n)
        End Sub

        ''' <summary>The next message, chunk frames joined; Nothing once the device has closed.</summary>
        Public Function Receive() As String
            Dim parts As New SortedDictionary(Of Integer, Byte())
            Do
                Dim header = Read(7)
                If header Is Nothing Then Return Nothing
                Dim payload = Read((CInt(header(3)) << 24) Or (CInt(header(4)) << 16) Or (CInt(header(5)) << 8) Or header(6))
                Dim text = Encoding.UTF8.GetString(payload)
                If Not text.StartsWith("MMWRTCCHUNK|") Then Return text
                ' MMWRTCCHUNK|id|binary|index|total|totalBytes|payload
                Dim fields = text.Split("|"c)
                parts(CInt(fields(3))) = payload.Skip(String.Join("|", fields.Take(6)).Length + 1).ToArray()
                If parts.Count = CInt(fields(4)) Then
                    Chunks = parts.Count
                    Return Encoding.UTF8.GetString(parts.Values.SelectMany(Function(p) p).ToArray())
                End If
            Loop
        End Function

        ''' <summary>The next message starting with name; Nothing once the device has closed or after
        ''' 20 seconds of other messages.</summary>
        Public Function WaitFor(name As String) As String
            Dim sw = Stopwatch.StartNew()
            Do
                Dim message = Receive()
                If message Is Nothing OrElse message.StartsWith(name) Then Return message
                If sw.ElapsedMilliseconds > 20000 Then Return Nothing
            Loop
        End Function

        Private Function Read(count As Integer) As Byte()
            Dim data(count - 1) As Byte
            Dim offset = 0
            While offset < count
                Dim n As Integer
                Try
                    n = stream.Read(data, offset, count - offset)
                Catch ex As IOException When TypeOf ex.InnerException Is SocketException AndAlso CType(ex.InnerException, SocketException).SocketErrorCode = SocketError.ConnectionReset
                    n = 0
                End Try
                If n <= 0 Then Return Nothing
                offset += n
            End While
            Return data
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            tcp.Close()
        End Sub
    End Class

    ''' <summary>A browser on a Web Remote session (the stand-in's client socket).</summary>
    Private Class Browser
        Implements IDisposable

        Private ReadOnly ws As WebSocketSharp.WebSocket
        Private ReadOnly received As New BlockingCollection(Of JObject)

        Public Sub New(sessionId As String)
            ws = New WebSocketSharp.WebSocket(Gateway.Replace("https:", "wss:") & "/v1/web-remote/client?sessionId=" & sessionId)
            ws.SslConfiguration.EnabledSslProtocols = System.Security.Authentication.SslProtocols.Tls12
            AddHandler ws.OnMessage, Sub(s, e) received.Add(JObject.Parse(e.Data))
            ws.Connect()
            Dim joined As JObject = Nothing
            Assert.True(received.TryTake(joined, 20000) AndAlso joined.Value(Of String)("type") = "session.joined" AndAlso joined.Value(Of Boolean)("passwordRequired"))
        End Sub

        Public Sub Send(message As JObject)
            ws.Send(message.ToString(Formatting.None))
        End Sub

        ''' <summary>auth.request with the password or accessToken; the desktop's auth.result.</summary>
        Public Function Auth(field As String, value As String) As JObject
            Dim id = Guid.NewGuid().ToString("N")
            Send(New JObject From {{"type", "auth.request"}, {"requestId", id}, {field, value}})
            Dim message As JObject = Nothing
            While received.TryTake(message, 20000)
                If message.Value(Of String)("requestId") = id Then Return message
            End While
            Throw New TimeoutException("no auth.result")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ws.Close()
        End Sub
    End Class

End Class
