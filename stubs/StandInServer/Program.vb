' Stand-in for two outside hosts that AirMouse calls:
'  - the maker's web server (Globals.SERVER_APP_URL and SERVER_APP_URL_UPLOAD, path /app):
'    managed remotes (CHECK_REMOTE_UPDATES), the update check (CHECK_UPDATE), push messages and
'    pushed images (SEND_PUSH_MESSAGE, SEND_PUSH_IMAGE, GET_PUSH_IMAGE_UPLOAD_LINK,
'    UPLOAD_PUSH_IMAGE);
'  - the cloud gateway (Globals.CLOUD_GATEWAY_BASE_URL, paths /v1/... and /signin/...): desktop
'    sign-in, devices and heartbeats, WebRTC connection requests and their realtime sockets, and
'    Web Remote sessions with the desktop and browser sockets.
' One https server on 127.0.0.1 (port STANDIN_PORT, default 8443; TlsFront) with a self-signed
' localhost certificate (STANDIN_CERT, a PKCS#12 file, password STANDIN_CERT_PASSWORD); all state
' is held in memory. The /test/... endpoints let a test set that state and act as the phone or a
' browser. start.sh makes and trusts the certificate and starts the server.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Web
Imports System.Xml
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports WebSocketSharp.Server

Module Program

    Public Port As Integer = 8443
    Public BaseUrl As String
    ''' <summary>One lock for all the in-memory state of both hosts.</summary>
    Public ReadOnly Gate As New Object

    Sub Main(args As String())
        If Environment.GetEnvironmentVariable("STANDIN_PORT") <> "" Then Port = CInt(Environment.GetEnvironmentVariable("STANDIN_PORT"))
        Dim certPath = If(args.Length > 0, args(0), Environment.GetEnvironmentVariable("STANDIN_CERT"))
        If certPath = "" Then certPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "localhost.pfx")
        Dim certPassword = Environment.GetEnvironmentVariable("STANDIN_CERT_PASSWORD")
        If certPassword Is Nothing Then certPassword = "standin"
        BaseUrl = "https://localhost:" & Port
        ' websocket-sharp blocks pool threads while sockets are open; without spare ones a new
        ' connection waits for the pool to grow.
        Threading.ThreadPool.SetMinThreads(64, 64)

        ' websocket-sharp serves plain http on a free internal loopback port; TlsFront takes the
        ' public port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim backPort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim server As New HttpServer(IPAddress.Loopback, backPort, False)
        server.AddWebSocketService(Of RealtimeSocket)("/v1/realtime")
        server.AddWebSocketService(Of DesktopSocket)("/v1/web-remote/desktop")
        server.AddWebSocketService(Of BrowserSocket)("/v1/web-remote/client")
        AddHandler server.OnGet, AddressOf HandleRequest
        AddHandler server.OnPost, AddressOf HandleRequest
        AddHandler server.OnDelete, AddressOf HandleRequest
        server.Start()
        TlsFront.Start(Port, backPort, New X509Certificate2(certPath, certPassword))
        Gateway.StartSessionTimer()
        Console.WriteLine(Now.ToString("HH:mm:ss") & " stand-in server listening on " & BaseUrl)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Private Sub HandleRequest(sender As Object, e As HttpRequestEventArgs)
        Dim parts = e.Request.Url.AbsolutePath.Trim("/"c).Split("/"c).Select(Function(p) Uri.UnescapeDataString(p)).ToArray()
        Try
            Select Case parts(0)
                Case "app"
                    MakerServer.Handle(e, parts)
                Case "v1", "signin"
                    Gateway.Handle(e, parts)
                Case "test"
                    TestApi.Handle(e, parts)
                Case Else
                    ReplyError(e, 404, "not_found", "No such path.")
            End Select
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            ReplyError(e, 500, "server_error", ex.Message)
        End Try
        Console.WriteLine(Now.ToString("HH:mm:ss") & " " & e.Request.HttpMethod & " " & e.Request.RawUrl & " -> " & e.Response.StatusCode)
    End Sub

    ''' <summary>True when parts match pattern segment by segment; "*" matches any one segment.</summary>
    Public Function Matches(parts As String(), pattern As String) As Boolean
        Dim want = pattern.Split("/"c)
        If want.Length <> parts.Length Then Return False
        For i = 0 To want.Length - 1
            If want(i) <> "*" AndAlso want(i) <> parts(i) Then Return False
        Next
        Return True
    End Function

    Public Function ReadBody(e As HttpRequestEventArgs) As Byte()
        Using ms As New MemoryStream()
            e.Request.InputStream.CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>The body as a JSON object; an empty body gives an empty object.</summary>
    Public Function ReadJson(e As HttpRequestEventArgs) As JObject
        Dim text = Encoding.UTF8.GetString(ReadBody(e))
        If text.Trim() = "" Then Return New JObject()
        Return CType(ParseJson(text), JObject)
    End Function

    ''' <summary>Parses JSON keeping date-like strings as the strings they are.</summary>
    Public Function ParseJson(text As String) As JToken
        Using reader As New JsonTextReader(New StringReader(text)) With {.DateParseHandling = DateParseHandling.None}
            Return JToken.ReadFrom(reader)
        End Using
    End Function

    Public Sub Reply(e As HttpRequestEventArgs, status As Integer, contentType As String, text As String)
        Dim bytes = Encoding.UTF8.GetBytes(text)
        e.Response.StatusCode = status
        e.Response.ContentType = contentType
        e.Response.ContentLength64 = bytes.Length
        e.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub ReplyJson(e As HttpRequestEventArgs, status As Integer, value As JToken)
        Reply(e, status, "application/json; charset=utf-8", value.ToString(Newtonsoft.Json.Formatting.None))
    End Sub

    ''' <summary>The error shape CloudGatewayClient reads: {"error":{"code","message"}}.</summary>
    Public Sub ReplyError(e As HttpRequestEventArgs, status As Integer, code As String, message As String)
        ReplyJson(e, status, New JObject From {{"error", New JObject From {{"code", code}, {"message", message}}}})
    End Sub

    Public Sub ReplyNoContent(e As HttpRequestEventArgs)
        e.Response.StatusCode = 204
    End Sub

    Public Function RandomToken(byteCount As Integer) As String
        Dim bytes(byteCount - 1) As Byte
        Using rng = System.Security.Cryptography.RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        Return Convert.ToBase64String(bytes).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Private lastStampTicks As Long

    ''' <summary>
    ''' UTC time in round-trip form, strictly increasing between calls, so no two createdAt values
    ''' are equal and an "after" filter given one of them never skips a later one.
    ''' </summary>
    Public Function Stamp() As String
        SyncLock Gate
            lastStampTicks = Math.Max(DateTime.UtcNow.Ticks, lastStampTicks + 1)
            Return New DateTime(lastStampTicks, DateTimeKind.Utc).ToString("yyyy-MM-dd'T'HH:mm:ss.fffffff'Z'")
        End SyncLock
    End Function

End Module

''' <summary>
''' The maker's web server. HTTPSend posts form fields (MOD=...) to /app and decodes the answer as
''' ASCII; pushed images are posted to /app/upload with MOD and filename in the query.
''' </summary>
Module MakerServer

    ''' <summary>Managed remotes as set by POST /test/remotes: each a JSON object of string fields, KEY among them.</summary>
    Public Remotes As New List(Of JObject)
    Public LatestVersion As String = "1.0.0.0"
    Public Uploads As New Dictionary(Of String, Byte())
    Public Pushes As New JArray

    Sub Handle(e As HttpRequestEventArgs, parts As String())
        Dim body = ReadBody(e)
        Dim form As NameValueCollection = HttpUtility.ParseQueryString(e.Request.Url.Query)
        If parts.Length = 1 Then form.Add(HttpUtility.ParseQueryString(Encoding.ASCII.GetString(body)))

        Select Case form("MOD")
            Case "CHECK_REMOTE_UPDATES"
                Reply(e, 200, "text/xml", RemotesXml(form("PID"), form("LastSyncDate")))
            Case "CHECK_UPDATE"
                SyncLock Gate
                    ReplyJson(e, 200, New JObject From {{"Success", "1"}, {"Version", LatestVersion}})
                End SyncLock
            Case "GET_PUSH_IMAGE_UPLOAD_LINK"
                If form("FILENAME") = "" Then
                    ReplyJson(e, 200, New JObject From {{"Success", "0"}, {"Error", "FILENAME is missing."}})
                Else
                    ReplyJson(e, 200, New JObject From {{"Success", "1"},
                        {"Link", BaseUrl & "/app/upload?MOD=UPLOAD_PUSH_IMAGE&filename=" & Uri.EscapeDataString(form("FILENAME"))}})
                End If
            Case "UPLOAD_PUSH_IMAGE"
                Dim name = form("filename")
                If name = "" Then
                    ReplyJson(e, 200, New JObject From {{"Success", "0"}, {"Error", "filename is missing."}})
                    Return
                End If
                SyncLock Gate
                    Uploads(name) = MultipartFile(body, e.Request.ContentType)
                End SyncLock
                ReplyJson(e, 200, New JObject From {{"Success", "1"}})
            Case "SEND_PUSH_MESSAGE", "SEND_PUSH_IMAGE"
                Dim fileName = If(form("FILENAME"), "")
                If form("TOKEN") = "" Then
                    ReplyJson(e, 200, New JObject From {{"Success", "0"}, {"Error", "TOKEN is missing."}})
                    Return
                End If
                SyncLock Gate
                    If form("MOD") = "SEND_PUSH_IMAGE" AndAlso Not Uploads.ContainsKey(fileName) Then
                        ReplyJson(e, 200, New JObject From {{"Success", "0"}, {"Error", "No uploaded file of that name."}})
                        Return
                    End If
                    Pushes.Add(New JObject From {{"type", form("MOD")}, {"message", If(form("MESSAGE"), "")},
                                                 {"token", form("TOKEN")}, {"fileName", fileName}, {"at", Stamp()}})
                End SyncLock
                ReplyJson(e, 200, New JObject From {{"Success", "1"}})
            Case Else
                ReplyJson(e, 400, New JObject From {{"Success", "0"}, {"Error", "Unknown MOD."}})
        End Select
    End Sub

    ''' <summary>
    ''' The layout deserializeToHashtable reads: a root, a Program element per remote, an element per
    ''' field, KEY first. PID picks that remote alone; otherwise LastSyncDate keeps the remotes whose
    ''' ModifiedDate is later (a date that does not parse is always sent).
    ''' </summary>
    Private Function RemotesXml(pid As String, lastSyncDate As String) As String
        Dim since As Date
        Dim hasSince = lastSyncDate <> "" AndAlso Date.TryParse(lastSyncDate, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, since)
        Dim sw As New StringWriter()
        Dim xw As New XmlTextWriter(sw)
        xw.WriteStartElement("ProgramKeys")
        SyncLock Gate
            For Each remote In Remotes
                If pid <> "" Then
                    If remote.Value(Of String)("PID") <> pid Then Continue For
                ElseIf hasSince Then
                    Dim modified As Date
                    If Date.TryParse(remote.Value(Of String)("ModifiedDate"), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, modified) AndAlso modified <= since Then Continue For
                End If
                xw.WriteStartElement("Program")
                xw.WriteElementString("KEY", remote.Value(Of String)("KEY"))
                For Each field In remote.Properties()
                    If field.Name <> "KEY" Then xw.WriteElementString(field.Name, field.Value.ToString())
                Next
                xw.WriteEndElement()
            Next
        End SyncLock
        xw.WriteEndElement()
        xw.Close()
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' WebClient.UploadFile posts multipart/form-data: the file is the first part's content. Any
    ''' other body is taken whole.
    ''' </summary>
    Private Function MultipartFile(body As Byte(), contentType As String) As Byte()
        Dim at = If(contentType, "").IndexOf("boundary=", StringComparison.OrdinalIgnoreCase)
        If at < 0 Then Return body
        Dim boundary = contentType.Substring(at + 9).Split(";"c)(0).Trim().Trim(""""c)
        Dim first = IndexOf(body, Encoding.ASCII.GetBytes("--" & boundary), 0)
        If first < 0 Then Return body
        Dim headersEnd = IndexOf(body, Encoding.ASCII.GetBytes(vbCrLf & vbCrLf), first)
        If headersEnd < 0 Then Return body
        Dim start = headersEnd + 4
        Dim finish = IndexOf(body, Encoding.ASCII.GetBytes(vbCrLf & "--" & boundary), start)
        If finish < 0 Then finish = body.Length
        Dim data(finish - start - 1) As Byte
        Buffer.BlockCopy(body, start, data, 0, data.Length)
        Return data
    End Function

    Private Function IndexOf(data As Byte(), pattern As Byte(), start As Integer) As Integer
        For i = start To data.Length - pattern.Length
            Dim found = True
            For j = 0 To pattern.Length - 1
                If data(i + j) <> pattern(j) Then
                    found = False
                    Exit For
                End If
            Next
            If found Then Return i
        Next
        Return -1
    End Function

End Module
