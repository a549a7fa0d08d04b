' Test endpoints of the stand-in server (not part of what it stands in for): a test sets the
' maker's remotes, update version and plan, reads heartbeats and pushes, and acts as the phone
' (connection requests, candidates) or watches sign-ins and Web Remote sessions. Bodies and answers
' are JSON.
Imports Newtonsoft.Json.Linq
Imports WebSocketSharp.Server

Module TestApi

    Sub Handle(e As HttpRequestEventArgs, parts As String())
        Dim route = e.Request.HttpMethod & " " & String.Join("/", parts.Skip(1).Select(Function(p, i) If(i = 1 AndAlso parts(1) = "connection-requests", "*", p)))

        Select Case route
            Case "POST reset"
                Reset()
                ReplyJson(e, 200, New JObject From {{"ok", True}})
            Case "POST remotes"
                Dim list = CType(ParseJson(Encoding.UTF8.GetString(ReadBody(e))), JArray)
                SyncLock Gate
                    MakerServer.Remotes = list.Cast(Of JObject)().ToList()
                End SyncLock
                ReplyJson(e, 200, New JObject From {{"count", list.Count}})
            Case "GET remotes"
                SyncLock Gate
                    ReplyJson(e, 200, New JArray(MakerServer.Remotes))
                End SyncLock
            Case "POST version"
                Dim body = ReadJson(e)
                SyncLock Gate
                    MakerServer.LatestVersion = body.Value(Of String)("version")
                End SyncLock
                ReplyJson(e, 200, New JObject From {{"version", body.Value(Of String)("version")}})
            Case "GET pushes"
                SyncLock Gate
                    ReplyJson(e, 200, MakerServer.Pushes)
                End SyncLock
            Case "GET uploads"
                Dim list As New JArray
                SyncLock Gate
                    For Each item In MakerServer.Uploads
                        list.Add(New JObject From {{"name", item.Key}, {"bytes", item.Value.Length}})
                    Next
                End SyncLock
                ReplyJson(e, 200, list)
            Case "GET auth-requests"
                Dim list As New JArray
                SyncLock Gate
                    For Each request In Gateway.AuthRequests.Values
                        list.Add(New JObject From {{"requestId", request.Id}, {"provider", request.Provider}, {"status", request.Status},
                                                   {"authUrl", BaseUrl & "/signin/" & request.Id}, {"desktopDeviceId", request.DesktopDeviceId},
                                                   {"desktopName", request.DesktopName}})
                    Next
                End SyncLock
                ReplyJson(e, 200, list)
            Case "GET devices"
                Dim list As New JArray
                SyncLock Gate
                    For Each device In Gateway.Devices.Values
                        list.Add(New JObject From {{"id", device.Id}, {"desktopDeviceId", device.DesktopDeviceId},
                                                   {"desktopName", device.DesktopName}, {"appVersion", device.AppVersion},
                                                   {"signedIn", device.Credential <> ""}, {"lastHeartbeat", device.LastHeartbeat},
                                                   {"reusableLinkCode", device.LinkCode},
                                                   {"realtimeConnected", Gateway.DeviceSockets.ContainsKey(device.Id) AndAlso Gateway.DeviceSockets(device.Id).Count > 0}})
                    Next
                End SyncLock
                ReplyJson(e, 200, list)
            Case "GET heartbeats"
                SyncLock Gate
                    ReplyJson(e, 200, Gateway.Heartbeats)
                End SyncLock
            Case "POST plan"
                Dim body = ReadJson(e)
                SyncLock Gate
                    Gateway.Paid = body.Value(Of Boolean?)("paid").GetValueOrDefault(False)
                    Gateway.Commercial = body.Value(Of Boolean?)("commercial").GetValueOrDefault(False)
                End SyncLock
                Gateway.NotifyAllDevices(New JObject From {{"type", "device.subscription_status.changed"}})
                ReplyJson(e, 200, New JObject From {{"subscribed", Gateway.Paid}, {"commercialPlanActive", Gateway.Commercial}})
            Case "POST connection-requests"
                ' The phone's offer: {"sdp"?, "deviceId"?, "connectionSecret"?}; the device defaults
                ' to the one registered last. Without an sdp the offer's sdp is null.
                Dim body = ReadJson(e)
                Dim deviceId = If(body.Value(Of String)("deviceId"), Gateway.LastRegisteredDeviceId)
                If Not Gateway.Devices.ContainsKey(deviceId) Then
                    ReplyError(e, 400, "invalid_request", "Needs a registered device.")
                    Return
                End If
                Dim request = Gateway.NewConnectionRequest(deviceId, body.Value(Of String)("sdp"), body.Value(Of String)("connectionSecret"))
                ReplyJson(e, 200, New JObject From {{"id", request.Id}, {"deviceId", request.DeviceId},
                                                    {"connectionSecret", request.Secret}, {"status", request.Status}})
            Case "GET connection-requests/*", "POST connection-requests/*/candidates"
                Dim request As ConnectionRequest = Nothing
                SyncLock Gate
                    Gateway.Requests.TryGetValue(parts(2), request)
                End SyncLock
                If request Is Nothing Then
                    ReplyError(e, 404, "request_not_found", "No such connection request.")
                ElseIf e.Request.HttpMethod = "POST" Then
                    ' The phone's candidate: {"candidate":"candidate:...","sdpMid":"0","sdpMLineIndex":0}.
                    Dim entry = Gateway.AddCandidate(request, ReadJson(e), "app")
                    ReplyJson(e, 200, New JObject From {{"candidate", entry}})
                Else
                    SyncLock Gate
                        ReplyJson(e, 200, New JObject From {
                            {"id", request.Id}, {"deviceId", request.DeviceId}, {"status", request.Status},
                            {"connectionSecret", request.Secret},
                            {"answer", If(request.Status = "accepted", New JObject From {{"type", "answer"}, {"sdp", request.AnswerSdp}}, Nothing)},
                            {"deviceCandidates", New JArray(request.DeviceCandidates.Select(Function(c) c.DeepClone()))},
                            {"appCandidates", New JArray(request.AppCandidates.Select(Function(c) c.DeepClone()))}})
                    End SyncLock
                End If
            Case "POST web-remote/portal-session"
                ' A session started from elsewhere for the device ({"deviceId"?, "passwordRequired"?}),
                ' announced on its realtime socket as device.web_remote_session.created.
                Dim body = ReadJson(e)
                Dim deviceId = If(body.Value(Of String)("deviceId"), Gateway.LastRegisteredDeviceId)
                If Not Gateway.Devices.ContainsKey(deviceId) Then
                    ReplyError(e, 400, "invalid_request", "No such device.")
                    Return
                End If
                Dim session = Gateway.NewSession(deviceId, "one_time", body, body.Value(Of Boolean?)("passwordRequired").GetValueOrDefault(False), "")
                Gateway.Notify(Gateway.DeviceSockets, deviceId, New JObject From {{"type", "device.web_remote_session.created"}, {"sessionId", session.Id}})
                ReplyJson(e, 200, New JObject From {{"session", Gateway.SessionJson(session)}})
            Case "GET web-remote/sessions"
                Dim list As New JArray
                SyncLock Gate
                    For Each session In Gateway.Sessions.Values
                        Dim item = Gateway.SessionJson(session)
                        item("deviceId") = session.DeviceId
                        item("linkCode") = session.LinkCode
                        item("passwordRequired") = session.PasswordRequired
                        item("conflictPolicy") = session.ConflictPolicy
                        item("idleTimeoutSeconds") = session.IdleSeconds
                        item("maxSessionSeconds") = session.MaxSeconds
                        item("desktopConnected") = session.Desktop IsNot Nothing
                        item("browserConnected") = session.Browser IsNot Nothing
                        item("ended") = session.Ended
                        item("endReason") = session.EndReason
                        list.Add(item)
                    Next
                End SyncLock
                ReplyJson(e, 200, list)
            Case Else
                ReplyError(e, 404, "not_found", "No such test path.")
        End Select
    End Sub

    ''' <summary>Back to a fresh server: no remotes, pushes, sign-ins, devices or sessions; unpaid.</summary>
    Private Sub Reset()
        SyncLock Gate
            MakerServer.Remotes.Clear()
            MakerServer.LatestVersion = "1.0.0.0"
            MakerServer.Uploads.Clear()
            MakerServer.Pushes.Clear()
            Gateway.AuthRequests.Clear()
            Gateway.Tokens.Clear()
            Gateway.Devices.Clear()
            Gateway.LastRegisteredDeviceId = ""
            Gateway.Heartbeats.Clear()
            Gateway.Paid = False
            Gateway.Commercial = False
            Gateway.Requests.Clear()
            Gateway.Sessions.Clear()
        End SyncLock
    End Sub

End Module
