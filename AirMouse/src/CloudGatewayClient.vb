' Wraps a cloud gateway's JSON-over-HTTP API for a Windows desktop client. It covers sign-in start
' and polling, device registration, heartbeat and logout, connection-request signaling with SDP
' answers and ICE candidates, ICE server lookup, and web-remote sessions and links. Each public
' call builds a path and an optional payload, then goes to SendJson, either directly or through
' SendDeviceJson, which adds device id and credential headers. SendJson makes one synchronous
' request and returns the parsed JSON object, or an empty one. It turns any WebException into a
' GatewayException carrying the HTTP status and the server's error code. The only instance state
' is the normalized base URL, while failures and session requests are appended to a shared debug
' log.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class CloudGatewayClient

    ''' <summary>
    ''' Trailing slashes are removed so that paths beginning with '/' can be appended without
    ''' doubling the slash.
    ''' </summary>
    Private ReadOnly baseUrl As String

    Public Sub New(Optional gatewayBaseUrl As String = "")
        If gatewayBaseUrl = "" Then gatewayBaseUrl = CLOUD_GATEWAY_BASE_URL
        baseUrl = gatewayBaseUrl.TrimEnd("/"c)
    End Sub

    Public ReadOnly Property GatewayBaseUrl As String
        Get
            Return baseUrl
        End Get
    End Property

    Public Function WebSocketUrl(pathAndQuery As String) As Uri
        Dim builder As New UriBuilder(baseUrl)
        builder.Scheme = If(builder.Scheme = "https", "wss", "ws")
        Dim trimmed = pathAndQuery.TrimStart("/"c)
        Dim q = trimmed.IndexOf("?"c)
        If q >= 0 Then
            builder.Path = trimmed.Substring(0, q)
            builder.Query = trimmed.Substring(q + 1)
        Else
            builder.Path = trimmed
            builder.Query = ""
        End If
        Return builder.Uri
    End Function

    ''' <summary>
    ''' Unauthenticated POST that starts desktop sign-in; platform is always sent as 'windows'.
    ''' </summary>
    Public Function StartDesktopAppleAuth(desktopDeviceId As String, desktopName As String, appVersion As String) As JObject
        Return SendJson("POST", "/v1/auth/apple/desktop/start", New With {
            .desktopDeviceId = desktopDeviceId,
            .desktopName = desktopName,
            .platform = "windows",
            .appVersion = appVersion
        })
    End Function

    ''' <summary>
    ''' Same payload as the Apple start call, sent to the Supabase route.
    ''' </summary>
    Public Function StartDesktopSupabaseAuth(desktopDeviceId As String, desktopName As String, appVersion As String) As JObject
        Return SendJson("POST", "/v1/auth/supabase/desktop/start", New With {
            .desktopDeviceId = desktopDeviceId,
            .desktopName = desktopName,
            .platform = "windows",
            .appVersion = appVersion
        })
    End Function

    ''' <summary>
    ''' The poll secret goes in a header rather than the URL, and the request id is escaped so
    ''' reserved characters cannot change the path.
    ''' </summary>
    Public Function GetDesktopAppleAuthStatus(requestId As String, pollSecret As String) As JObject
        Dim headers As New Dictionary(Of String, String)
        headers("X-Desktop-Auth-Secret") = pollSecret
        Return SendJson("GET", "/v1/auth/apple/desktop/" & Uri.EscapeDataString(requestId) & "/status", Nothing, Nothing, headers)
    End Function

    ''' <summary>
    ''' Supabase counterpart of the status poll, with the same secret header and escaping.
    ''' </summary>
    Public Function GetDesktopSupabaseAuthStatus(requestId As String, pollSecret As String) As JObject
        Dim headers As New Dictionary(Of String, String)
        headers("X-Desktop-Auth-Secret") = pollSecret
        Return SendJson("GET", "/v1/auth/supabase/desktop/" & Uri.EscapeDataString(requestId) & "/status", Nothing, Nothing, headers)
    End Function

    ''' <summary>
    ''' The only call here that sends a bearer token, using the app token; no device headers are
    ''' sent.
    ''' </summary>
    Public Function RegisterDevice(appToken As String, desktopDeviceId As String, desktopName As String, appVersion As String) As JObject
        Return SendJson("POST", "/v1/devices/register", New With {
            .desktopDeviceId = desktopDeviceId,
            .desktopName = desktopName,
            .platform = "windows",
            .appVersion = appVersion
        }, appToken)
    End Function

    ''' <summary>
    ''' The device id is sent twice, escaped in the path and raw in the X-Device-Id header added by
    ''' SendDeviceJson.
    ''' </summary>
    Public Function Heartbeat(deviceId As String, credential As String, appVersion As String) As JObject
        Return SendDeviceJson("POST", "/v1/devices/" & Uri.EscapeDataString(deviceId) & "/heartbeat", deviceId, credential, New With {
            .appVersion = appVersion
        })
    End Function

    ''' <summary>
    ''' The response is discarded, but failures still surface as GatewayException; a Nothing body
    ''' means no request body is written.
    ''' </summary>
    Public Sub Logout(deviceId As String, credential As String)
        SendDeviceJson("POST", "/v1/devices/" & Uri.EscapeDataString(deviceId) & "/logout", deviceId, credential, Nothing)
    End Sub

    Public Function GetPendingConnectionRequests(deviceId As String, credential As String) As JObject
        Return SendDeviceJson("GET", "/v1/devices/" & Uri.EscapeDataString(deviceId) & "/connection-requests", deviceId, credential, Nothing)
    End Function

    ''' <summary>
    ''' The path carries no device id, so the device is identified only by the headers.
    ''' </summary>
    Public Function GetIceServers(deviceId As String, credential As String) As JObject
        Return SendDeviceJson("GET", "/v1/ice-servers", deviceId, credential, Nothing)
    End Function

    ''' <summary>
    ''' Unwraps the 'webRemote' member. If it is missing or not an object, an empty JObject is
    ''' returned instead of Nothing, so callers can index the result without a null check.
    ''' </summary>
    Public Function GetWebRemoteStatus(deviceId As String, credential As String) As JObject
        Dim wrapper = SendDeviceJson("GET", "/v1/web-remote/status", deviceId, credential, Nothing)
        Dim status = TryCast(wrapper("webRemote"), JObject)
        Return If(status, New JObject())
    End Function

    ''' <summary>
    ''' Accept and reject use the same endpoint and differ by status; here the SDP is nested as
    ''' {type:'answer', sdp}.
    ''' </summary>
    Public Function AcceptConnectionRequest(deviceId As String, credential As String, requestId As String, answerSdp As String) As JObject
        Return SendDeviceJson("POST", "/v1/devices/" & Uri.EscapeDataString(deviceId) & "/connection-requests/" & Uri.EscapeDataString(requestId) & "/answer", deviceId, credential, New With {
            .status = "accepted",
            .answer = New With {
                .type = "answer",
                .sdp = answerSdp
            }
        })
    End Function

    ''' <summary>
    ''' Rejection sends an empty object as answer rather than leaving the field out.
    ''' </summary>
    Public Function RejectConnectionRequest(deviceId As String, credential As String, requestId As String) As JObject
        Return SendDeviceJson("POST", "/v1/devices/" & Uri.EscapeDataString(deviceId) & "/connection-requests/" & Uri.EscapeDataString(requestId) & "/answer", deviceId, credential, New With {
            .status = "rejected",
            .answer = New JObject()
        })
    End Function

    ''' <summary>
    ''' The candidate JObject is embedded as is and serialized together with the anonymous wrapper.
    ''' </summary>
    Public Function PostDeviceIceCandidate(deviceId As String, credential As String, requestId As String, candidate As JObject) As JObject
        Return SendDeviceJson("POST", "/v1/devices/" & Uri.EscapeDataString(deviceId) & "/connection-requests/" & Uri.EscapeDataString(requestId) & "/candidates/device", deviceId, credential, New With {
            .candidate = candidate
        })
    End Function

    Public Function GetAppIceCandidates(deviceId As String, credential As String, requestId As String, afterCreatedAt As String) As JObject
        Dim path = "/v1/devices/" & Uri.EscapeDataString(deviceId) & "/connection-requests/" & Uri.EscapeDataString(requestId) & "/candidates/app"
        ' Only a non-empty afterCreatedAt adds the escaped 'after' query parameter; empty or
        ' Nothing requests the list with no filter.
        If afterCreatedAt <> "" Then path &= "?after=" & Uri.EscapeDataString(afterCreatedAt)
        Return SendDeviceJson("GET", path, deviceId, credential, Nothing)
    End Function

    ''' <summary>
    ''' The payload is built as a JObject so that unset timeouts are left out rather than sent as
    ''' null. For example, idle 300 with max Nothing gives {mode, idleTimeoutSeconds:300,
    ''' conflictPolicy, passwordRequired}.
    ''' </summary>
    Public Function CreateWebRemoteSession(deviceId As String, credential As String, mode As String, idleTimeoutSeconds As Integer?, maxSessionSeconds As Integer?, conflictPolicy As String, passwordRequired As Boolean) As JObject
        Dim payload As New JObject()
        payload("mode") = mode
        If idleTimeoutSeconds.HasValue Then payload("idleTimeoutSeconds") = idleTimeoutSeconds.Value
        If maxSessionSeconds.HasValue Then payload("maxSessionSeconds") = maxSessionSeconds.Value
        payload("conflictPolicy") = conflictPolicy
        payload("passwordRequired") = passwordRequired
        ' Logs the session settings before sending; neither the device id nor the credential is
        ' written.
        DebugLog("gateway create web remote session mode=" & mode &
            " idle=" & If(idleTimeoutSeconds.HasValue, idleTimeoutSeconds.Value.ToString(), "null") &
            " max=" & If(maxSessionSeconds.HasValue, maxSessionSeconds.Value.ToString(), "null") &
            " passwordRequired=" & passwordRequired.ToString())
        Return SendDeviceJson("POST", "/v1/web-remote/sessions", deviceId, credential, payload)
    End Function

    Public Sub CancelWebRemoteSession(deviceId As String, credential As String, sessionId As String)
        ' DELETE with no body; a 204 reply is handled as an empty result.
        SendDeviceJson("DELETE", "/v1/web-remote/sessions/" & Uri.EscapeDataString(sessionId), deviceId, credential, Nothing)
    End Sub

    Public Function UpdateReusableLink(deviceId As String, credential As String, enabled As Boolean, regenerate As Boolean) As JObject
        Return SendDeviceJson("POST", "/v1/web-remote/reusable-link", deviceId, credential, New With {
            .enabled = enabled,
            .regenerate = regenerate
        })
    End Function

    ''' <summary>
    ''' Uses the same omission rule for timeouts as CreateWebRemoteSession; the link code is sent
    ''' but not logged.
    ''' </summary>
    Public Function CreateReusableLinkSession(deviceId As String, credential As String, code As String, idleTimeoutSeconds As Integer?, maxSessionSeconds As Integer?, conflictPolicy As String) As JObject
        Dim payload As New JObject()
        payload("code") = code
        If idleTimeoutSeconds.HasValue Then payload("idleTimeoutSeconds") = idleTimeoutSeconds.Value
        If maxSessionSeconds.HasValue Then payload("maxSessionSeconds") = maxSessionSeconds.Value
        payload("conflictPolicy") = conflictPolicy
        DebugLog("gateway create reusable web remote session idle=" &
            If(idleTimeoutSeconds.HasValue, idleTimeoutSeconds.Value.ToString(), "null") &
            " max=" & If(maxSessionSeconds.HasValue, maxSessionSeconds.Value.ToString(), "null"))
        Return SendDeviceJson("POST", "/v1/web-remote/reusable-link/session", deviceId, credential, payload)
    End Function

    ''' <summary>
    ''' Adds the device id and credential headers and leaves the bearer token unset, so no
    ''' Authorization header is sent.
    ''' </summary>
    Private Function SendDeviceJson(method As String, path As String, deviceId As String, credential As String, body As Object) As JObject
        Dim headers As New Dictionary(Of String, String)
        headers("X-Device-Id") = deviceId
        headers("X-Device-Credential") = credential
        Return SendJson(method, path, body, Nothing, headers)
    End Function

    Private Function SendJson(method As String, path As String, body As Object, Optional bearerToken As String = Nothing, Optional headers As Dictionary(Of String, String) = Nothing) As JObject
        ' This setting is process-wide in ServicePointManager, so it is reapplied before every
        ' request and also affects other HttpWebRequests in the process.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ' The path is appended verbatim, so callers must escape dynamic segments and begin the
        ' path with '/'.
        Dim request = CType(WebRequest.Create(baseUrl & path), HttpWebRequest)
        request.Method = method
        request.Accept = "application/json"
        ' Both the response wait and the stream read/write are limited to 30 seconds. A timeout
        ' raises a WebException with no Response, which ends up as status 0.
        request.Timeout = 30000
        request.ReadWriteTimeout = 30000

        ' An empty token is treated like Nothing.
        If bearerToken IsNot Nothing AndAlso bearerToken <> "" Then
            request.Headers("Authorization") = "Bearer " & bearerToken
        End If
        ' Custom headers are applied after Authorization, so an entry named Authorization would
        ' replace it.
        If headers IsNot Nothing Then
            For Each pair In headers
                request.Headers(pair.Key) = pair.Value
            Next
        End If
        Try
            ' No body is ever written on GET, even if one is passed, and no Content-Type is set
            ' when there is no body.
            If body IsNot Nothing AndAlso method <> "GET" Then
                Dim payload = JsonConvert.SerializeObject(body)
                Dim bytes = Encoding.UTF8.GetBytes(payload)
                request.ContentType = "application/json"
                request.ContentLength = bytes.Length
                Using requestStream As Stream = request.GetRequestStream()
                    requestStream.Write(bytes, 0, bytes.Length)
                End Using
            End If

            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                ' A 204 reply and an empty body both yield an empty JObject, so callers never
                ' receive Nothing. A JSON array or invalid text makes JObject.Parse throw, and
                ' that exception is not converted to GatewayException.
                If response.StatusCode = HttpStatusCode.NoContent Then
                    Return New JObject()
                End If
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Dim text As String = reader.ReadToEnd()
                    If text = "" Then Return New JObject()
                    Return JObject.Parse(text)
                End Using
            End Using
        Catch ex As WebException
            ' Status 0 means no HTTP response arrived (connection failure or timeout); otherwise
            ' the error body is examined for a message.
            Dim status As Integer = 0
            Dim message As String = ex.Message
            Dim code As String = ""
            If ex.Response IsNot Nothing Then
                Dim errorResponse = CType(ex.Response, HttpWebResponse)
                status = CInt(errorResponse.StatusCode)
                Using reader As New StreamReader(errorResponse.GetResponseStream(), Encoding.UTF8)
                    Dim text As String = reader.ReadToEnd()
                    ' Accepts {error:{message,code}} or a top-level {message}. A non-JSON body
                    ' becomes the message as raw text, while an empty body or JSON with neither
                    ' shape keeps the WebException message.
                    Try
                        Dim errorBody = JObject.Parse(text)
                        Dim errorValue = errorBody("error")
                        If errorValue IsNot Nothing Then
                            message = If(errorValue("message") IsNot Nothing, errorValue("message").ToString(), message)
                            code = If(errorValue("code") IsNot Nothing, errorValue("code").ToString(), "")
                        ElseIf errorBody("message") IsNot Nothing Then
                            message = errorBody("message").ToString()
                        End If
                    Catch
                        If text <> "" Then message = text
                    End Try
                End Using
            End If
            DebugLog("gateway request failed method=" & method & " path=" & path & " status=" & status.ToString() & " code=" & code & " message=" & message)
            ' Every WebException is rethrown as GatewayException with message, status and code;
            ' other exceptions propagate unchanged.
            Throw New GatewayException(message, status, code)
        End Try
    End Function

    ''' <summary>
    ''' Shared by all instances, so appends from concurrent calls do not interleave within the file.
    ''' </summary>
    Private Shared ReadOnly LogLock As New Object()

    ''' <summary>
    ''' Appends a timestamped line to webrtc-debug.log in a folder under the per-user local
    ''' application data directory, creating the folder first. Any failure is swallowed, so logging
    ''' cannot interrupt a gateway call.
    ''' </summary>
    Private Shared Sub DebugLog(message As String)
        Try
            Dim logDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Example Labs", "Mobile Mouse Server")
            Directory.CreateDirectory(logDir)
            Dim logPath = Path.Combine(logDir, "webrtc-debug.log")
            Dim line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & message & Environment.NewLine
            SyncLock LogLock
                File.AppendAllText(logPath, line, Encoding.UTF8)
            End SyncLock
        Catch
        End Try
    End Sub

End Class
