' Stand-in for the cloud gateway's websockets (CLOUD_GATEWAY_BASE_URL with wss):
'  /v1/realtime?type=device&deviceId=...                    device events (CloudWebRTCServer)
'  /v1/realtime?type=connection&requestId=...&deviceId=...  one connection request's events
'  /v1/web-remote/desktop?sessionId=...                     a Web Remote session, desktop side
'  /v1/web-remote/client?sessionId=... or ?code=...         the same session, browser side
' The device credential comes in the X-Device-Credential header or the deviceCredential query
' field, the device id in X-Device-Id or deviceId.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports WebSocketSharp
Imports WebSocketSharp.Server

Public MustInherit Class PushSocket
    Inherits WebSocketBehavior

    ''' <summary>Sends a text frame; a socket already gone is ignored.</summary>
    Public Sub Push(text As String)
        Try
            If State = WebSocketState.Open Then Send(text)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub CloseWith(reason As String)
        Try
            Context.WebSocket.Close(CloseStatusCode.Normal, reason)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub Refuse(reason As String)
        Console.WriteLine(Now.ToString("HH:mm:ss") & " socket " & Context.RequestUri.AbsolutePath & " refused: " & reason)
        Try
            Context.WebSocket.Close(CloseStatusCode.PolicyViolation, reason)
        Catch ex As Exception
        End Try
    End Sub

    Protected Function DeviceIdGiven() As String
        Return If(Context.Headers("X-Device-Id"), Context.QueryString("deviceId"))
    End Function

    Protected Function CredentialGiven() As String
        Return If(Context.Headers("X-Device-Credential"), Context.QueryString("deviceCredential"))
    End Function
End Class

''' <summary>
''' Device and connection events. The device socket gets device.ready on open; later
''' device.connection_request.created, device.web_remote_session.created and
''' device.subscription_status.changed. A connection socket gets connection.candidate.created (with
''' sender app or device) and connection.status.changed.
''' </summary>
Public Class RealtimeSocket
    Inherits PushSocket

    Private registry As Dictionary(Of String, List(Of PushSocket))
    Private key As String

    Protected Overrides Sub OnOpen()
        Dim device = Gateway.AuthDevice(DeviceIdGiven(), CredentialGiven())
        If device Is Nothing Then
            Refuse("invalid_device_credential")
            Return
        End If
        Select Case Context.QueryString("type")
            Case "device"
                registry = Gateway.DeviceSockets
                key = device.Id
                Gateway.AddSocket(registry, key, Me)
                Push(New JObject From {{"type", "device.ready"}, {"deviceId", device.Id}}.ToString(Formatting.None))
            Case "connection"
                Dim request As ConnectionRequest = Nothing
                SyncLock Gate
                    Gateway.Requests.TryGetValue(If(Context.QueryString("requestId"), ""), request)
                End SyncLock
                If request Is Nothing OrElse request.DeviceId <> device.Id Then
                    Refuse("request_not_found")
                    Return
                End If
                registry = Gateway.ConnectionSockets
                key = request.Id
                Gateway.AddSocket(registry, key, Me)
            Case Else
                Refuse("unknown_type")
        End Select
    End Sub

    Protected Overrides Sub OnClose(e As CloseEventArgs)
        If registry IsNot Nothing Then Gateway.RemoveSocket(registry, key, Me)
    End Sub
End Class

''' <summary>
''' The desktop side of a Web Remote session. It receives client.connected, auth.request, input.*
''' and session.ended; what it sends (auth.result) goes to the session's browser.
''' </summary>
Public Class DesktopSocket
    Inherits PushSocket

    Private session As WebSession

    Protected Overrides Sub OnOpen()
        Dim device = Gateway.AuthDevice(DeviceIdGiven(), CredentialGiven())
        Dim found As WebSession = Nothing
        SyncLock Gate
            Gateway.Sessions.TryGetValue(If(Context.QueryString("sessionId"), ""), found)
            If device IsNot Nothing AndAlso found IsNot Nothing AndAlso found.DeviceId = device.Id AndAlso Not found.Ended Then
                session = found
                session.Desktop = Me
            End If
        End SyncLock
        If session Is Nothing Then Refuse(If(device Is Nothing, "invalid_device_credential", "session_not_found"))
    End Sub

    Protected Overrides Sub OnMessage(e As MessageEventArgs)
        If session Is Nothing OrElse Not e.IsText Then Return
        Dim browser As BrowserSocket
        SyncLock Gate
            browser = session.Browser
            If browser Is Nothing Then Return
            ' A successful auth.result for a request this browser sent lets its input through.
            Try
                Dim payload = CType(ParseJson(e.Data), JObject)
                If payload.Value(Of String)("type") = "auth.result" AndAlso payload.Value(Of Boolean?)("ok").GetValueOrDefault(False) AndAlso
                   browser.AuthRequestIds.Contains(If(payload.Value(Of String)("requestId"), "")) Then
                    browser.Authenticated = True
                End If
            Catch ex As Exception
            End Try
        End SyncLock
        browser.Push(e.Data)
    End Sub

    Protected Overrides Sub OnClose(e As CloseEventArgs)
        If session Is Nothing Then Return
        Dim current As Boolean
        SyncLock Gate
            current = session.Desktop Is Me
            If current Then session.Desktop = Nothing
        End SyncLock
        If current Then Gateway.EndSession(session, "desktop_disconnected")
    End Sub
End Class

''' <summary>
''' A browser on a Web Remote session (a test acting as one). On joining it gets session.joined and
''' the desktop gets client.connected. It sends auth.request {requestId, password or accessToken}
''' and input.move/scroll/click/text/key, which go to the desktop; input waits for a successful
''' auth.result when the session needs a password. One browser at a time: by the session's
''' conflictPolicy a second one is refused (reject_new) or replaces the first (kick_existing).
''' Leaving ends the session.
''' </summary>
Public Class BrowserSocket
    Inherits PushSocket

    Public Session As WebSession
    Public Authenticated As Boolean
    Public ReadOnly AuthRequestIds As New HashSet(Of String)

    Protected Overrides Sub OnOpen()
        Dim sessionId = If(Context.QueryString("sessionId"), "")
        Dim code = If(Context.QueryString("code"), "")
        Dim refusal As String = ""
        Dim kicked As BrowserSocket = Nothing
        Dim desktop As DesktopSocket = Nothing
        SyncLock Gate
            Dim found As WebSession = Nothing
            If sessionId <> "" Then
                Gateway.Sessions.TryGetValue(sessionId, found)
            ElseIf code <> "" Then
                ' A reusable link's code reaches the newest live session of that link.
                found = Gateway.Sessions.Values.LastOrDefault(Function(s) s.LinkCode = code AndAlso Not s.Ended)
            End If
            If found Is Nothing OrElse found.Ended Then
                refusal = "session_not_found"
            ElseIf found.Desktop Is Nothing Then
                refusal = "desktop_offline"
            ElseIf found.Browser IsNot Nothing AndAlso found.ConflictPolicy <> "kick_existing" Then
                refusal = "session_in_use"
            Else
                kicked = found.Browser
                found.Browser = Me
                found.ClientSince = DateTime.UtcNow
                found.LastActivity = DateTime.UtcNow
                Session = found
                desktop = found.Desktop
            End If
        End SyncLock
        If refusal <> "" Then
            Refuse(refusal)
            Return
        End If
        If kicked IsNot Nothing Then
            kicked.Push(New JObject From {{"type", "session.ended"}, {"sessionId", Session.Id}, {"reason", "replaced"}}.ToString(Formatting.None))
            kicked.CloseWith("replaced")
        End If
        Push(New JObject From {{"type", "session.joined"}, {"sessionId", Session.Id}, {"mode", Session.Mode},
                               {"passwordRequired", Session.PasswordRequired}}.ToString(Formatting.None))
        desktop.Push(New JObject From {{"type", "client.connected"}, {"sessionId", Session.Id}, {"clientId", ID}}.ToString(Formatting.None))
    End Sub

    Protected Overrides Sub OnMessage(e As MessageEventArgs)
        If Session Is Nothing OrElse Not e.IsText Then Return
        Dim payload As JObject
        Try
            payload = CType(ParseJson(e.Data), JObject)
        Catch ex As Exception
            PushError("invalid_json", "Messages are JSON objects.")
            Return
        End Try
        Dim type = If(payload.Value(Of String)("type"), "")
        Dim desktop As DesktopSocket
        SyncLock Gate
            If Session.Browser IsNot Me Then Return
            Session.LastActivity = DateTime.UtcNow
            desktop = Session.Desktop
            If type = "auth.request" Then
                If If(payload.Value(Of String)("requestId"), "") = "" Then payload("requestId") = Guid.NewGuid().ToString("N")
                AuthRequestIds.Add(payload.Value(Of String)("requestId"))
            End If
        End SyncLock
        If desktop Is Nothing Then
            PushError("desktop_offline", "The desktop is not connected.")
        ElseIf type = "auth.request" Then
            desktop.Push(payload.ToString(Formatting.None))
        ElseIf type.StartsWith("input.") Then
            If Session.PasswordRequired AndAlso Not Authenticated Then
                PushError("auth_required", "Enter the password first.")
            Else
                desktop.Push(e.Data)
            End If
        Else
            PushError("unknown_type", "Unknown message type.")
        End If
    End Sub

    Private Sub PushError(code As String, message As String)
        Push(New JObject From {{"type", "error"}, {"code", code}, {"message", message}}.ToString(Formatting.None))
    End Sub

    Protected Overrides Sub OnClose(e As CloseEventArgs)
        If Session Is Nothing Then Return
        Dim current As Boolean
        SyncLock Gate
            current = Session.Browser Is Me
        End SyncLock
        If current Then Gateway.EndSession(Session, "client_disconnected")
    End Sub
End Class
