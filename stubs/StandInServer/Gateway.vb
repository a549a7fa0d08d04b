' Stand-in for the cloud gateway (CLOUD_GATEWAY_BASE_URL): the HTTP calls CloudGatewayClient
' makes, the sign-in page, and the state shared with the realtime and Web Remote sockets
' (Sockets.vb). Written from CloudGatewayClient, CloudConnectionManager, CloudWebRTCServer and
' CloudWebRemoteServer.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports WebSocketSharp.Server

Public Class AuthRequest
    Public Id, Secret, Provider, DesktopDeviceId, DesktopName, Status, Token As String
    Public ExpiresAt As DateTime
End Class

Public Class Device
    Public Id, Credential, DesktopDeviceId, DesktopName, AppVersion, LastHeartbeat As String
    Public LinkCode As String = ""
End Class

Public Class ConnectionRequest
    Public Id, DeviceId, Secret, OfferSdp, Status, AnswerSdp, CreatedAt As String
    ''' <summary>Entries {"candidate":{candidate,sdpMid,sdpMLineIndex},"createdAt","sender"}.</summary>
    Public AppCandidates As New List(Of JObject)
    Public DeviceCandidates As New List(Of JObject)
End Class

Public Class WebSession
    Public Id, DeviceId, Mode, WebUrl, LinkCode, ConflictPolicy As String
    Public PasswordRequired As Boolean
    ''' <summary>0 means no limit.</summary>
    Public IdleSeconds, MaxSeconds As Integer
    Public Desktop As DesktopSocket
    Public Browser As BrowserSocket
    Public ClientSince, LastActivity As DateTime
    Public Ended As Boolean
    Public EndReason As String = ""
End Class

Module Gateway

    Public Const AccountEmail As String = "tester@example.com"
    Public Const AccountName As String = "Test User"
    Public Const PersistentGuestLimit As Integer = 5
    Public Const PersistentGuestWindowHours As Integer = 24

    Public AuthRequests As New Dictionary(Of String, AuthRequest)
    ''' <summary>App tokens handed out by completed sign-ins; RegisterDevice needs one.</summary>
    Public Tokens As New HashSet(Of String)
    Public Devices As New Dictionary(Of String, Device)
    Public LastRegisteredDeviceId As String = ""
    Public Heartbeats As New JArray
    Public Paid As Boolean
    Public Commercial As Boolean
    Public Requests As New Dictionary(Of String, ConnectionRequest)
    Public Sessions As New Dictionary(Of String, WebSession)
    Public DeviceSockets As New Dictionary(Of String, List(Of PushSocket))
    Public ConnectionSockets As New Dictionary(Of String, List(Of PushSocket))
    Private sessionTimer As Threading.Timer

    Sub Handle(e As HttpRequestEventArgs, parts As String())
        Dim method = e.Request.HttpMethod

        If method = "GET" AndAlso Matches(parts, "signin/*") Then
            SignInPage(e, parts(1))
        ElseIf method = "POST" AndAlso Matches(parts, "v1/auth/*/desktop/start") Then
            StartAuth(e, parts(2))
        ElseIf method = "GET" AndAlso Matches(parts, "v1/auth/*/desktop/*/status") Then
            AuthStatus(e, parts(2), parts(4))
        ElseIf method = "POST" AndAlso Matches(parts, "v1/devices/register") Then
            RegisterDevice(e)
        ElseIf Matches(parts, "v1/ice-servers") OrElse Matches(parts, "v1/web-remote/*") OrElse
               Matches(parts, "v1/web-remote/*/*") OrElse Matches(parts, "v1/devices/*/*") OrElse
               Matches(parts, "v1/devices/*/connection-requests/*/*") OrElse
               Matches(parts, "v1/devices/*/connection-requests/*/candidates/device") OrElse
               Matches(parts, "v1/devices/*/connection-requests/*/candidates/app") Then
            ' Every remaining call is a device call: X-Device-Id and X-Device-Credential headers,
            ' and a device id in the path must be the same device.
            Dim pathId = If(parts(1) = "devices", parts(2), Nothing)
            Dim device = AuthDevice(e.Request.Headers("X-Device-Id"), e.Request.Headers("X-Device-Credential"), pathId)
            If device Is Nothing Then
                ReplyError(e, 401, "invalid_device_credential", "Unknown device or wrong device credential.")
                Return
            End If
            DeviceCall(e, method, parts, device)
        Else
            ReplyError(e, 404, "not_found", "No such path.")
        End If
    End Sub

    Private Sub DeviceCall(e As HttpRequestEventArgs, method As String, parts As String(), device As Device)
        If method = "POST" AndAlso Matches(parts, "v1/devices/*/heartbeat") Then
            Dim body = ReadJson(e)
            Dim at = Stamp()
            SyncLock Gate
                device.AppVersion = body.Value(Of String)("appVersion")
                device.LastHeartbeat = at
                Heartbeats.Add(New JObject From {{"deviceId", device.Id}, {"appVersion", device.AppVersion}, {"at", at}})
            End SyncLock
            ReplyJson(e, 200, New JObject From {{"device", New JObject From {{"id", device.Id},
                {"onlineUntil", DateTime.UtcNow.AddSeconds(90).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'")}}}})
        ElseIf method = "POST" AndAlso Matches(parts, "v1/devices/*/logout") Then
            SyncLock Gate
                device.Credential = ""
            End SyncLock
            ReplyJson(e, 200, New JObject From {{"ok", True}})
        ElseIf method = "GET" AndAlso Matches(parts, "v1/devices/*/connection-requests") Then
            Dim list As New JArray
            SyncLock Gate
                For Each request In Requests.Values
                    If request.DeviceId = device.Id AndAlso request.Status = "pending" Then
                        list.Add(New JObject From {{"id", request.Id}, {"connectionSecret", request.Secret},
                            {"offer", New JObject From {{"type", "offer"}, {"sdp", request.OfferSdp}}},
                            {"status", request.Status}, {"createdAt", request.CreatedAt}})
                    End If
                Next
            End SyncLock
            ReplyJson(e, 200, New JObject From {{"requests", list}})
        ElseIf Matches(parts, "v1/devices/*/connection-requests/*/answer") OrElse
               Matches(parts, "v1/devices/*/connection-requests/*/candidates/device") OrElse
               Matches(parts, "v1/devices/*/connection-requests/*/candidates/app") Then
            Dim request As ConnectionRequest = Nothing
            SyncLock Gate
                Requests.TryGetValue(parts(4), request)
            End SyncLock
            If request Is Nothing OrElse request.DeviceId <> device.Id Then
                ReplyError(e, 404, "request_not_found", "No such connection request for this device.")
            ElseIf method = "POST" AndAlso parts(5) = "answer" Then
                AnswerRequest(e, request)
            ElseIf method = "POST" AndAlso parts.Last() = "device" Then
                ' The device posts its own candidates to candidates/device.
                Dim body = ReadJson(e)
                Dim entry = AddCandidate(request, TryCast(body("candidate"), JObject), "device")
                If entry Is Nothing Then
                    ReplyError(e, 400, "invalid_candidate", "The body needs a candidate object.")
                Else
                    ReplyJson(e, 200, New JObject From {{"candidate", entry}})
                End If
            ElseIf method = "GET" AndAlso parts.Last() = "app" Then
                ' The device reads the app's candidates from candidates/app, newer than "after"
                ' when given. "after" is read as a UTC time in any form (a JSON reader may have
                ' turned createdAt into a date and back into text); one that does not parse
                ' filters nothing.
                Dim after As DateTime = DateTime.MinValue
                DateTime.TryParse(If(e.Request.QueryString("after"), ""), Globalization.CultureInfo.InvariantCulture,
                                  Globalization.DateTimeStyles.AssumeUniversal Or Globalization.DateTimeStyles.AdjustToUniversal, after)
                Dim list As New JArray
                SyncLock Gate
                    For Each entry In request.AppCandidates
                        Dim created = DateTime.Parse(entry.Value(Of String)("createdAt"), Globalization.CultureInfo.InvariantCulture,
                                                     Globalization.DateTimeStyles.AdjustToUniversal)
                        If created > after Then list.Add(entry.DeepClone())
                    Next
                End SyncLock
                ReplyJson(e, 200, New JObject From {{"candidates", list}})
            Else
                ReplyError(e, 405, "method_not_allowed", "Method not allowed.")
            End If
        ElseIf method = "GET" AndAlso Matches(parts, "v1/ice-servers") Then
            ' Loopback host candidates need no STUN or TURN server.
            ReplyJson(e, 200, New JObject From {{"provider", "standin"}, {"includesTurn", False}, {"iceServers", New JArray}})
        ElseIf method = "GET" AndAlso Matches(parts, "v1/web-remote/status") Then
            SyncLock Gate
                ReplyJson(e, 200, New JObject From {{"webRemote", New JObject From {
                    {"subscribed", Paid}, {"commercialPlanActive", Commercial},
                    {"persistentGuestLimit", PersistentGuestLimit}, {"persistentGuestWindowHours", PersistentGuestWindowHours}}}})
            End SyncLock
        ElseIf method = "POST" AndAlso Matches(parts, "v1/web-remote/sessions") Then
            If Not RequirePlan(e) Then Return
            Dim body = ReadJson(e)
            Dim mode = body.Value(Of String)("mode")
            If mode <> "one_time" AndAlso mode <> "persistent" Then
                ReplyError(e, 400, "invalid_mode", "mode must be one_time or persistent.")
                Return
            End If
            Dim session = NewSession(device.Id, mode, body, body.Value(Of Boolean?)("passwordRequired").GetValueOrDefault(False), "")
            ReplyJson(e, 200, New JObject From {{"session", SessionJson(session)}})
        ElseIf method = "DELETE" AndAlso Matches(parts, "v1/web-remote/sessions/*") Then
            Dim session As WebSession = Nothing
            SyncLock Gate
                Sessions.TryGetValue(parts(3), session)
            End SyncLock
            If session Is Nothing OrElse session.DeviceId <> device.Id Then
                ReplyError(e, 404, "session_not_found", "No such Web Remote session for this device.")
                Return
            End If
            EndSession(session, "cancelled")
            ReplyNoContent(e)
        ElseIf method = "POST" AndAlso Matches(parts, "v1/web-remote/reusable-link") Then
            Dim body = ReadJson(e)
            If body.Value(Of Boolean?)("enabled").GetValueOrDefault(False) Then
                If Not RequirePlan(e) Then Return
                SyncLock Gate
                    If device.LinkCode = "" OrElse body.Value(Of Boolean?)("regenerate").GetValueOrDefault(False) Then device.LinkCode = RandomToken(9)
                End SyncLock
                ReplyJson(e, 200, New JObject From {{"link", New JObject From {
                    {"enabled", True}, {"code", device.LinkCode}, {"webUrl", LinkUrl(device.LinkCode)}}}})
            Else
                Dim oldCode As String
                SyncLock Gate
                    oldCode = device.LinkCode
                    device.LinkCode = ""
                End SyncLock
                For Each session In SessionsWhere(Function(s) s.LinkCode = oldCode AndAlso oldCode <> "")
                    EndSession(session, "link_disabled")
                Next
                ReplyJson(e, 200, New JObject From {{"link", New JObject From {{"enabled", False}}}})
            End If
        ElseIf method = "POST" AndAlso Matches(parts, "v1/web-remote/reusable-link/session") Then
            If Not RequirePlan(e) Then Return
            Dim body = ReadJson(e)
            Dim code = body.Value(Of String)("code")
            If code = "" OrElse code <> device.LinkCode Then
                ReplyError(e, 404, "link_not_found", "No enabled reusable link with that code.")
                Return
            End If
            ' The desktop asks for a password on every reusable link, so input waits for it.
            Dim session = NewSession(device.Id, "reusable_link", body, True, code)
            ReplyJson(e, 200, New JObject From {{"session", SessionJson(session)}})
        Else
            ReplyError(e, 404, "not_found", "No such path.")
        End If
    End Sub

    ' ---- sign-in ----

    Private Sub StartAuth(e As HttpRequestEventArgs, provider As String)
        Dim body = ReadJson(e)
        Dim request As New AuthRequest With {
            .Id = Guid.NewGuid().ToString("N"), .Secret = RandomToken(24), .Provider = provider,
            .DesktopDeviceId = body.Value(Of String)("desktopDeviceId"), .DesktopName = body.Value(Of String)("desktopName"),
            .Status = "pending", .Token = "", .ExpiresAt = DateTime.UtcNow.AddMinutes(10)}
        SyncLock Gate
            AuthRequests(request.Id) = request
        End SyncLock
        ReplyJson(e, 200, New JObject From {
            {"requestId", request.Id}, {"pollSecret", request.Secret}, {"authUrl", BaseUrl & "/signin/" & request.Id},
            {"pollIntervalSeconds", 2}, {"expiresAt", request.ExpiresAt.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'")}})
    End Sub

    Private Sub AuthStatus(e As HttpRequestEventArgs, provider As String, requestId As String)
        Dim request As AuthRequest = Nothing
        SyncLock Gate
            AuthRequests.TryGetValue(requestId, request)
        End SyncLock
        If request Is Nothing OrElse request.Provider <> provider Then
            ReplyError(e, 404, "auth_request_not_found", "No such sign-in request.")
        ElseIf e.Request.Headers("X-Desktop-Auth-Secret") <> request.Secret Then
            ReplyError(e, 401, "invalid_poll_secret", "Wrong poll secret.")
        Else
            SyncLock Gate
                If request.Status = "pending" AndAlso DateTime.UtcNow > request.ExpiresAt Then request.Status = "expired"
                Dim answer As New JObject From {{"status", request.Status}}
                If request.Status = "completed" Then
                    answer("token") = request.Token
                    answer("email") = AccountEmail
                    answer("fullName") = AccountName
                End If
                ReplyJson(e, 200, answer)
            End SyncLock
        End If
    End Sub

    ''' <summary>Opening the sign-in page signs the test account in; there is nothing to fill in.</summary>
    Private Sub SignInPage(e As HttpRequestEventArgs, requestId As String)
        Dim request As AuthRequest = Nothing
        Dim text As String
        SyncLock Gate
            AuthRequests.TryGetValue(requestId, request)
            If request Is Nothing Then
                text = "Unknown sign-in request."
            ElseIf request.Status = "pending" AndAlso DateTime.UtcNow <= request.ExpiresAt Then
                request.Token = RandomToken(24)
                request.Status = "completed"
                Tokens.Add(request.Token)
                text = "Signed in as " & AccountEmail & ". You can close this window."
            Else
                text = "This sign-in request is " & If(request.Status = "pending", "expired", request.Status) & "."
            End If
        End SyncLock
        Reply(e, If(request Is Nothing, 404, 200), "text/html; charset=utf-8",
              "<!DOCTYPE html><html><head><title>Sign in</title></head><body><p>" & Web.HttpUtility.HtmlEncode(text) & "</p></body></html>")
    End Sub

    Private Sub RegisterDevice(e As HttpRequestEventArgs)
        Dim auth = If(e.Request.Headers("Authorization"), "")
        Dim token = If(auth.StartsWith("Bearer "), auth.Substring(7), "")
        Dim body = ReadJson(e)
        Dim device As Device = Nothing
        SyncLock Gate
            If Not Tokens.Contains(token) Then
                ReplyError(e, 401, "invalid_token", "Sign in first.")
                Return
            End If
            ' The same desktop keeps its device id across sign-ins and gets a new credential.
            Dim desktopId = body.Value(Of String)("desktopDeviceId")
            device = Devices.Values.FirstOrDefault(Function(d) d.DesktopDeviceId = desktopId AndAlso desktopId <> "")
            If device Is Nothing Then
                device = New Device With {.Id = Guid.NewGuid().ToString("N"), .DesktopDeviceId = desktopId}
                Devices(device.Id) = device
            End If
            device.Credential = RandomToken(32)
            device.DesktopName = body.Value(Of String)("desktopName")
            device.AppVersion = body.Value(Of String)("appVersion")
            LastRegisteredDeviceId = device.Id
        End SyncLock
        ReplyJson(e, 200, New JObject From {{"device", New JObject From {
            {"id", device.Id}, {"credential", device.Credential}, {"desktopDeviceId", device.DesktopDeviceId},
            {"desktopName", device.DesktopName}, {"platform", body.Value(Of String)("platform")}}}})
    End Sub

    ''' <summary>The device whose id and credential these are, or Nothing.</summary>
    Public Function AuthDevice(deviceId As String, credential As String, Optional pathId As String = Nothing) As Device
        If pathId IsNot Nothing AndAlso pathId <> deviceId Then Return Nothing
        SyncLock Gate
            Dim device As Device = Nothing
            If deviceId Is Nothing OrElse Not Devices.TryGetValue(deviceId, device) Then Return Nothing
            If device.Credential = "" OrElse device.Credential <> credential Then Return Nothing
            Return device
        End SyncLock
    End Function

    Private Function RequirePlan(e As HttpRequestEventArgs) As Boolean
        SyncLock Gate
            If Paid OrElse Commercial Then Return True
        End SyncLock
        ReplyError(e, 403, "subscription_required", "An active subscription is required for Web Remote.")
        Return False
    End Function

    ' ---- connection requests ----

    Private Sub AnswerRequest(e As HttpRequestEventArgs, request As ConnectionRequest)
        Dim body = ReadJson(e)
        Dim status = body.Value(Of String)("status")
        If status <> "accepted" AndAlso status <> "rejected" Then
            ReplyError(e, 400, "invalid_status", "status must be accepted or rejected.")
            Return
        End If
        SyncLock Gate
            If request.Status <> "pending" Then
                ReplyError(e, 409, "request_not_pending", "The request was already answered.")
                Return
            End If
            request.Status = status
            Dim answer = TryCast(body("answer"), JObject)
            request.AnswerSdp = If(answer Is Nothing, "", If(answer.Value(Of String)("sdp"), ""))
        End SyncLock
        Notify(ConnectionSockets, request.Id, New JObject From {{"type", "connection.status.changed"}, {"requestId", request.Id}, {"status", status}})
        ReplyJson(e, 200, New JObject From {{"request", New JObject From {{"id", request.Id}, {"status", status}}}})
    End Sub

    ''' <summary>Stores a candidate from "app" or "device" and tells the request's sockets.</summary>
    Public Function AddCandidate(request As ConnectionRequest, candidate As JObject, sender As String) As JObject
        If candidate Is Nothing Then Return Nothing
        Dim entry As New JObject From {{"candidate", candidate}, {"createdAt", Stamp()}, {"sender", sender}}
        SyncLock Gate
            If sender = "app" Then request.AppCandidates.Add(entry) Else request.DeviceCandidates.Add(entry)
        End SyncLock
        Notify(ConnectionSockets, request.Id, New JObject From {{"type", "connection.candidate.created"}, {"requestId", request.Id}, {"sender", sender}})
        Return entry
    End Function

    Public Function NewConnectionRequest(deviceId As String, offerSdp As String, secret As String) As ConnectionRequest
        Dim request As New ConnectionRequest With {
            .Id = Guid.NewGuid().ToString("N"), .DeviceId = deviceId, .Secret = If(secret <> "", secret, RandomToken(24)),
            .OfferSdp = offerSdp, .Status = "pending", .AnswerSdp = "", .CreatedAt = Stamp()}
        SyncLock Gate
            Requests(request.Id) = request
        End SyncLock
        Notify(DeviceSockets, deviceId, New JObject From {{"type", "device.connection_request.created"}, {"requestId", request.Id}})
        Return request
    End Function

    ' ---- Web Remote sessions ----

    Public Function NewSession(deviceId As String, mode As String, options As JObject, passwordRequired As Boolean, linkCode As String) As WebSession
        Dim session As New WebSession With {
            .Id = Guid.NewGuid().ToString("N"), .DeviceId = deviceId, .Mode = mode, .LinkCode = linkCode,
            .ConflictPolicy = If(options.Value(Of String)("conflictPolicy"), "reject_new"),
            .PasswordRequired = passwordRequired,
            .IdleSeconds = options.Value(Of Integer?)("idleTimeoutSeconds").GetValueOrDefault(0),
            .MaxSeconds = options.Value(Of Integer?)("maxSessionSeconds").GetValueOrDefault(0)}
        session.WebUrl = If(linkCode <> "", LinkUrl(linkCode), BaseUrl & "/r/" & session.Id)
        SyncLock Gate
            Sessions(session.Id) = session
        End SyncLock
        Return session
    End Function

    Public Function LinkUrl(code As String) As String
        Return BaseUrl & "/l/" & code
    End Function

    Public Function SessionJson(session As WebSession) As JObject
        Return New JObject From {{"id", session.Id}, {"mode", session.Mode}, {"webUrl", session.WebUrl}}
    End Function

    Public Function SessionsWhere(test As Func(Of WebSession, Boolean)) As List(Of WebSession)
        SyncLock Gate
            Return Sessions.Values.Where(test).ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' Ends a session once: the desktop and the browser get session.ended with the reason, and the
    ''' browser's socket is closed. The desktop closes its own socket on that message.
    ''' </summary>
    Public Sub EndSession(session As WebSession, reason As String)
        Dim desktop As DesktopSocket
        Dim browser As BrowserSocket
        SyncLock Gate
            If session.Ended Then Return
            session.Ended = True
            session.EndReason = reason
            desktop = session.Desktop
            browser = session.Browser
            session.Browser = Nothing
        End SyncLock
        Dim message = New JObject From {{"type", "session.ended"}, {"sessionId", session.Id}, {"reason", reason}}.ToString(Formatting.None)
        If desktop IsNot Nothing Then desktop.Push(message)
        If browser IsNot Nothing Then
            browser.Push(message)
            browser.CloseWith(reason)
        End If
    End Sub

    ''' <summary>Once a second: idle and maximum-duration limits of sessions with a browser.</summary>
    Public Sub StartSessionTimer()
        sessionTimer = New Threading.Timer(Sub(state)
                                               Dim now = DateTime.UtcNow
                                               For Each session In SessionsWhere(Function(s) Not s.Ended AndAlso s.Browser IsNot Nothing)
                                                   If session.MaxSeconds > 0 AndAlso (now - session.ClientSince).TotalSeconds > session.MaxSeconds Then
                                                       EndSession(session, "max_duration")
                                                   ElseIf session.IdleSeconds > 0 AndAlso (now - session.LastActivity).TotalSeconds > session.IdleSeconds Then
                                                       EndSession(session, "idle_timeout")
                                                   End If
                                               Next
                                           End Sub, Nothing, 1000, 1000)
    End Sub

    ' ---- sockets ----

    Public Sub AddSocket(registry As Dictionary(Of String, List(Of PushSocket)), key As String, socket As PushSocket)
        SyncLock Gate
            If Not registry.ContainsKey(key) Then registry(key) = New List(Of PushSocket)
            registry(key).Add(socket)
        End SyncLock
    End Sub

    Public Sub RemoveSocket(registry As Dictionary(Of String, List(Of PushSocket)), key As String, socket As PushSocket)
        SyncLock Gate
            If key IsNot Nothing AndAlso registry.ContainsKey(key) Then registry(key).Remove(socket)
        End SyncLock
    End Sub

    Public Sub Notify(registry As Dictionary(Of String, List(Of PushSocket)), key As String, payload As JObject)
        Dim targets As List(Of PushSocket)
        SyncLock Gate
            If key Is Nothing OrElse Not registry.ContainsKey(key) Then Return
            targets = registry(key).ToList()
        End SyncLock
        Dim text = payload.ToString(Formatting.None)
        For Each socket In targets
            socket.Push(text)
        Next
    End Sub

    Public Sub NotifyAllDevices(payload As JObject)
        Dim keys As List(Of String)
        SyncLock Gate
            keys = DeviceSockets.Keys.ToList()
        End SyncLock
        For Each key In keys
            Notify(DeviceSockets, key, payload)
        Next
    End Sub

End Module
