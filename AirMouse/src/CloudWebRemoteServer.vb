' Runs Web Remote sessions through a cloud gateway. Each session is first created by a gateway
' call and then gets a desktop WebSocket. That socket's JSON messages are handled here: passwords
' are checked locally, and input events are passed to the main form on its UI thread through
' BeginInvoke. One-time QR and portal sessions live in activeSessions. The persistent QR session
' waits in pendingPersistent until a client connects and is replaced on a timer. The reusable-link
' session reconnects itself after its socket closes. All settings and device credentials come from
' storage, and CloseSession is the shared teardown for every kind of session.
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq

Public Class CloudWebRemoteServer
    Private ReadOnly owner As frmMain
    Private ReadOnly client As CloudGatewayClient
    Private ReadOnly storage As CloudStorage
    ''' <summary>
    ''' Persistent QR session still waiting for its first client; on client.connected it moves into
    ''' activeSessions and a fresh one takes its place.
    ''' </summary>
    Private pendingPersistent As RemoteSession
    ''' <summary>
    ''' Session for the reusable link; its socket's Closed handler checks identity against this
    ''' field before reconnecting.
    ''' </summary>
    Private reusableSession As RemoteSession
    Private activeSessions As New List(Of RemoteSession)
    ''' <summary>
    ''' System.Threading.Timer, so RotatePersistent runs on a thread-pool thread rather than the UI
    ''' thread.
    ''' </summary>
    Private rotationTimer As Threading.Timer

    Public Sub New(form As frmMain, gatewayClient As CloudGatewayClient, cloudStorage As CloudStorage)
        owner = form
        client = gatewayClient
        storage = cloudStorage
    End Sub

    ''' <summary>
    ''' Replaces the persistent QR when none is pending, when the pending one already has a client,
    ''' or when its window is gone; a healthy pending QR is left as it is.
    ''' </summary>
    Public Sub StartConfiguredSessions()
        If storage.GetBoolean("WebRemotePersistentQREnabled", False) Then
            If pendingPersistent Is Nothing OrElse pendingPersistent.ClientConnected Then
                StartPersistentQr()
            ElseIf pendingPersistent.QrForm IsNot Nothing AndAlso
                   (pendingPersistent.QrForm.IsDisposed OrElse pendingPersistent.QrForm.Disposing) Then
                StartPersistentQr()
            End If
        Else
            StopPersistentQr()
        End If
        If storage.GetBoolean("WebRemoteReusableLinkEnabled", False) Then StartReusableLinkSession()
    End Sub

    ''' <summary>
    ''' Restarts unconditionally, so changed label, size, corner or rotation settings take effect at
    ''' once.
    ''' </summary>
    Public Sub ApplyPersistentQrSettings()
        If Not storage.GetBoolean("WebRemotePersistentQREnabled", False) Then
            StopPersistentQr()
            Return
        End If
        StartPersistentQr()
    End Sub

    ''' <summary>
    ''' Only the pending persistent QR is cancelled at the gateway (through StopPersistentQr); other
    ''' sessions are just closed locally.
    ''' </summary>
    Public Sub StopAll()
        StopPersistentQr()
        CloseSession(reusableSession, False)
        reusableSession = Nothing
        ' ToArray is needed because CloseSession removes each session from activeSessions while
        ' the loop runs.
        For Each session In activeSessions.ToArray()
            CloseSession(session, False)
        Next
        activeSessions.Clear()
    End Sub

    ''' <summary>
    ''' The gateway call and socket run on the caller's thread, while the window is built on the UI
    ''' thread through BeginInvoke.
    ''' </summary>
    Public Sub ShowOneTimeQr()
        Dim session = CreateSession("one_time")
        activeSessions.Add(session)
        OpenDesktopSocket(session)
        owner.BeginInvoke(Sub()
                              session.QrForm = CreateQrForm(session, False)
                              session.QrForm.SessionId = session.Id
                              AddHandler session.QrForm.FormClosed, Sub()
                                                                      ' Closing the window before anyone connects cancels
                                                                      ' the session at the gateway; after client.connected
                                                                      ' the window closes but the session keeps running.
                                                                      If Not session.ClientConnected Then CloseSession(session, True)
                                                                  End Sub
                              session.QrForm.Show(owner)
                          End Sub)
    End Sub

    ''' <summary>
    ''' The gateway has already issued this session id, so no QR or web URL is needed; only the
    ''' desktop socket is opened.
    ''' </summary>
    Public Sub StartPortalSession(sessionId As String)
        EnsureWebRemoteAccess()
        If sessionId = "" Then Throw New Exception("The gateway did not return a Web Remote session.")
        Dim session As New RemoteSession With {.Id = sessionId, .Mode = "one_time", .WebUrl = ""}
        activeSessions.Add(session)
        OpenDesktopSocket(session)
    End Sub

    Public Sub StartPersistentQr()
        StopPersistentQr()
        CreatePersistentSession()
        ' Rotation interval is clamped to 30..86400 seconds: a setting of 10 becomes 30, the
        ' default stays 600, and 100000 becomes 86400.
        Dim seconds = Math.Max(30, Math.Min(86400, storage.GetInteger("WebRemoteRotateSeconds", 600)))
        ' The first rotation fires after one full interval and then repeats at that interval.
        rotationTimer = New Threading.Timer(AddressOf RotatePersistent, Nothing,
                                            TimeSpan.FromSeconds(seconds), TimeSpan.FromSeconds(seconds))
    End Sub

    ''' <summary>
    ''' Only the pending session is closed and cancelled at the gateway; a persistent session that
    ''' already has a client has moved to activeSessions and keeps running.
    ''' </summary>
    Public Sub StopPersistentQr()
        rotationTimer?.Dispose()
        rotationTimer = Nothing
        CloseSession(pendingPersistent, True)
        pendingPersistent = Nothing
    End Sub

    Public Sub EnableReusableLink(regenerate As Boolean)
        EnsureWebRemoteAccess()
        ' A reusable link is refused without a password, because otherwise SendAuthResult would
        ' accept every request.
        If storage.GetString("WebRemotePassword", "") = "" Then Throw New Exception("Set a Web Remote password before enabling a reusable link.")
        Dim response = client.UpdateReusableLink(storage.GetString("CloudGatewayDeviceID", ""),
                                                 storage.GetDeviceCredential(), True, regenerate)
        ' If the response has no link object, the stored settings stay unchanged, and
        ' StartReusableLinkSession then acts only on an earlier enabled state.
        Dim link = DirectCast(response("link"), Newtonsoft.Json.Linq.JObject)
        If link IsNot Nothing Then
            storage.SetBoolean("WebRemoteReusableLinkEnabled", True)
            storage.SetString("WebRemoteReusableLinkCode", link.Value(Of String)("code"))
            storage.SetString("WebRemoteReusableLinkURL", link.Value(Of String)("webUrl"))
            ' A new access token means tokens handed out for the old link no longer pass the token
            ' check in SendAuthResult.
            RotateAccessToken()
            storage.Save()
        End If
        StartReusableLinkSession()
    End Sub

    Public Sub DisableReusableLink()
        ' The gateway is only told when a device id and credential exist; the local settings are
        ' cleared either way.
        If storage.GetString("CloudGatewayDeviceID", "") <> "" AndAlso
           storage.GetDeviceCredential() <> "" Then
            Try
                client.UpdateReusableLink(storage.GetString("CloudGatewayDeviceID", ""),
                                          storage.GetDeviceCredential(), False, False)
            Catch ex As Exception
                ' The device may be offline; the local setting is still disabled.
            End Try
        End If
        storage.SetBoolean("WebRemoteReusableLinkEnabled", False)
        storage.SetString("WebRemoteReusableLinkCode", "")
        storage.SetString("WebRemoteReusableLinkURL", "")
        storage.Save()
        CloseSession(reusableSession, False)
        reusableSession = Nothing
    End Sub

    ''' <summary>
    ''' Replacing the stored token invalidates every previously issued access token; anyone who
    ''' knows the password can still get a new one.
    ''' </summary>
    Public Sub RevokeAccess()
        RotateAccessToken()
        storage.Save()
    End Sub

    Public Sub RotateAccessToken()
        ' 32 random bytes encode to a 44-character Base64 string.
        Dim bytes(31) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        storage.SetString("WebRemoteAccessToken", Convert.ToBase64String(bytes))
    End Sub

    ''' <summary>
    ''' This is also re-entered from the reusable socket's Closed handler two seconds after a
    ''' disconnect, which keeps the link online for as long as it stays enabled.
    ''' </summary>
    Private Sub StartReusableLinkSession()
        If Not storage.GetBoolean("WebRemoteReusableLinkEnabled", False) Then Return
        EnsureWebRemoteAccess()
        ' If the password has been cleared since the link was enabled, the link is switched off
        ' and saved rather than started without a password.
        If storage.GetString("WebRemotePassword", "") = "" Then
            storage.SetBoolean("WebRemoteReusableLinkEnabled", False)
            storage.Save()
            Return
        End If
        Dim code = storage.GetString("WebRemoteReusableLinkCode", "")
        If code = "" Then Return
        ' The previous reusable socket is closed without a gateway cancel before a replacement
        ' session is requested.
        CloseSession(reusableSession, False)
        Dim idleTimeout = LimitValue("WebRemoteIdleTimeoutUnlimited", "WebRemoteIdleTimeoutSeconds")
        Dim maxDuration = LimitValue("WebRemoteMaxSessionUnlimited", "WebRemoteMaxSessionSeconds")
        Dim response = client.CreateReusableLinkSession(storage.GetString("CloudGatewayDeviceID", ""),
                                                        storage.GetDeviceCredential(), code,
                                                        idleTimeout, maxDuration,
                                                        storage.GetString("WebRemoteConflictPolicy", "reject_new"))
        reusableSession = SessionFromResponse(response, "reusable_link")
        OpenDesktopSocket(reusableSession)
    End Sub

    ''' <summary>
    ''' pendingPersistent is set before the UI work is queued, so the queued callback can tell
    ''' whether this session has since been replaced.
    ''' </summary>
    Private Sub CreatePersistentSession()
        Dim session = CreateSession("persistent")
        pendingPersistent = session
        OpenDesktopSocket(session)
        owner.BeginInvoke(Sub()
                              ' If a rotation or stop replaced the pending session before this
                              ' ran, no window is shown for the stale one.
                              If pendingPersistent IsNot session Then Return
                              session.QrForm = CreateQrForm(session, True)
                              session.QrForm.SessionId = session.Id
                              session.QrForm.Show()
                              session.QrForm.PositionInCorner(storage.GetString("WebRemoteQRCorner", "bottom_left"))
                          End Sub)
    End Sub

    Private Function CreateQrForm(session As RemoteSession, overlay As Boolean) As frmCloudQRCode
        ' The label goes above the code only when the setting is exactly "above"; the overlay flag
        ' is True only for the persistent corner QR.
        Return New frmCloudQRCode(session.WebUrl,
                                  storage.GetString("WebRemoteQRLabel", "Scan to control"),
                                  storage.GetString("WebRemoteQRTextPosition", "") = "above",
                                  storage.GetInteger("WebRemoteQRSize", 180),
                                  overlay, True, storage.GetString("WebRemoteQRIconPath", ""))
    End Function

    Private Sub RotatePersistent(state As Object)
        ' Keep a connected device online; only expire an unused pending QR.
        If pendingPersistent IsNot Nothing AndAlso Not pendingPersistent.ClientConnected Then
            CloseSession(pendingPersistent, True)
            pendingPersistent = Nothing
        End If
        ' The setting is read again on every tick, so turning the feature off stops new sessions
        ' from being created even if the timer still fires.
        If storage.GetBoolean("WebRemotePersistentQREnabled", False) Then
            Try
                CreatePersistentSession()
            Catch ex As Exception
                ' This runs on a timer thread, where an exception would end the process. The
                ' gateway may be unreachable, or the account signed out or unpaid; the next
                ' rotation tries again.
            End Try
        End If
    End Sub

    Private Function CreateSession(mode As String) As RemoteSession
        ' Throws if the user is not signed in or the account has no qualifying plan, before any
        ' session is requested.
        EnsureWebRemoteAccess()
        Dim idleTimeout = LimitValue("WebRemoteIdleTimeoutUnlimited", "WebRemoteIdleTimeoutSeconds")
        Dim maxDuration = LimitValue("WebRemoteMaxSessionUnlimited", "WebRemoteMaxSessionSeconds")
        ' A configured password asks the gateway to lock all interactions until the browser
        ' authenticates.
        Dim lockAllInteractions = storage.GetString("WebRemotePassword", "") <> ""
        Dim response = client.CreateWebRemoteSession(storage.GetString("CloudGatewayDeviceID", ""),
                                                     storage.GetDeviceCredential(), mode, idleTimeout, maxDuration,
                                                     storage.GetString("WebRemoteConflictPolicy", "reject_new"),
                                                     lockAllInteractions)
        Return SessionFromResponse(response, mode)
    End Function

    ''' <summary>
    ''' A missing "session" key casts to Nothing and raises the error; a missing id or webUrl inside
    ''' it is carried on as Nothing.
    ''' </summary>
    Private Function SessionFromResponse(response As Newtonsoft.Json.Linq.JObject, mode As String) As RemoteSession
        Dim session = DirectCast(response("session"), Newtonsoft.Json.Linq.JObject)
        If session Is Nothing Then Throw New Exception("The gateway did not return a Web Remote session.")
        Return New RemoteSession With {
            .Id = session.Value(Of String)("id"),
            .Mode = mode,
            .WebUrl = session.Value(Of String)("webUrl")
        }
    End Function

    Private Sub OpenDesktopSocket(session As RemoteSession)
        Dim headers As New Dictionary(Of String, String) From {
            {"X-Device-Id", storage.GetString("CloudGatewayDeviceID", "")},
            {"X-Device-Credential", storage.GetDeviceCredential()}
        }
        ' The session id is URL-escaped into the query string, and the device identity travels in
        ' headers.
        Dim url = client.WebSocketUrl("/v1/web-remote/desktop?sessionId=" & Uri.EscapeDataString(session.Id))
        session.Socket = New CloudWebSocketClient(url, headers, False)
        AddHandler session.Socket.Message, Sub(message) HandleDesktopMessage(session, message)
        AddHandler session.Socket.Closed, Sub()
                                              ' Only the current reusable session reconnects,
                                              ' after a two-second delay; closed one-time or
                                              ' persistent sessions simply end.
                                              If session Is reusableSession AndAlso storage.GetBoolean("WebRemoteReusableLinkEnabled", False) Then
                                                  Threading.Tasks.Task.Delay(2000).
                                                      ContinueWith(Sub(t) StartReusableLinkSession())
                                              End If
                                          End Sub
        ' StartAsync runs on the thread pool, so the caller does not wait for the connection.
        Threading.Tasks.Task.Run(Function() session.Socket.StartAsync())
    End Sub

    Private Sub HandleDesktopMessage(session As RemoteSession, message As String)
        Dim payload As Newtonsoft.Json.Linq.JObject
        Try
            ' Messages that are not valid JSON are dropped; an unknown "type" matches no case and
            ' is ignored as well.
            payload = Newtonsoft.Json.Linq.JObject.Parse(message)
        Catch ex As Exception
            Return
        End Try
        Select Case payload.Value(Of String)("type")
            Case "client.connected"
                ' The flag is set before the window closes, so the one-time FormClosed handler
                ' sees a connected client and does not cancel the session.
                session.ClientConnected = True
                owner.BeginInvoke(Sub()
                                      If session.QrForm IsNot Nothing Then
                                          session.QrForm.ClientConnected = True
                                          session.QrForm.Close()
                                      End If
                                  End Sub)
                ' The connected persistent session is promoted to an ordinary active session, and
                ' a new pending QR is created so another device can scan.
                If session Is pendingPersistent Then
                    activeSessions.Add(session)
                    pendingPersistent = Nothing
                    If storage.GetBoolean("WebRemotePersistentQREnabled", False) Then CreatePersistentSession()
                End If
            Case "auth.request"
                SendAuthResult(session, payload)
            Case "input.move"
                owner.BeginInvoke(Sub() owner.ProcessWebRemoteMove(payload.Value(Of Double)("dx"),
                                                                    payload.Value(Of Double)("dy")))
            Case "input.scroll"
                owner.BeginInvoke(Sub() owner.ProcessWebRemoteScroll(payload.Value(Of Double)("dx"),
                                                                      payload.Value(Of Double)("dy")))
            Case "input.click"
                owner.BeginInvoke(Sub() owner.ProcessWebRemoteClick(payload.Value(Of String)("button"),
                                                                     payload.Value(Of String)("action"),
                                                                     payload.Value(Of Integer?)("clickCount").GetValueOrDefault(1)))
            Case "input.text"
                owner.BeginInvoke(Sub() owner.ProcessWebRemoteText(payload.Value(Of String)("text")))
            Case "input.key"
                owner.BeginInvoke(Sub() owner.ProcessWebRemoteKey(payload.Value(Of String)("key")))
            Case "session.ended"
                CloseSession(session, False)
        End Select
    End Sub

    ''' <summary>
    ''' The checks run in order: no stored password accepts everything; a non-empty token matching
    ''' the stored token is accepted; otherwise the password is compared. For example, with password
    ''' P and token T, a request carrying T passes the token check, and a request with a wrong token
    ''' but password P passes the password check.
    ''' </summary>
    Private Sub SendAuthResult(session As RemoteSession, request As Newtonsoft.Json.Linq.JObject)
        Dim requestId = request.Value(Of String)("requestId")
        Dim submittedPassword = request.Value(Of String)("password")
        Dim submittedToken = request.Value(Of String)("accessToken")
        Dim success = False
        If storage.GetString("WebRemotePassword", "") = "" Then
            success = True
        ElseIf submittedToken <> "" AndAlso FixedTimeEquals(submittedToken, storage.GetString("WebRemoteAccessToken", "")) Then
            success = True
        ElseIf FixedTimeEquals(submittedPassword, storage.GetString("WebRemotePassword", "")) Then
            success = True
            ' The first successful password login creates a token if none exists, so the browser
            ' can use the token on later reconnects.
            If storage.GetString("WebRemoteAccessToken", "") = "" Then RotateAccessToken()
        End If
        Dim response As New Newtonsoft.Json.Linq.JObject From {
            {"type", "auth.result"},
            {"requestId", requestId},
            {"ok", success}
        }
        If success Then
            ' Successful replies carry the current access token back to the browser; failures only
            ' get a message.
            response("accessToken") = storage.GetString("WebRemoteAccessToken", "")
        Else
            response("message") = "Incorrect password."
        End If
        Threading.Tasks.Task.Run(Function() session.Socket.SendTextAsync(response.ToString(Newtonsoft.Json.Formatting.None)))
    End Sub

    ''' <summary>
    ''' Each step has its own Try, so a failing socket close or gateway call does not skip the later
    ''' steps or the list removal.
    ''' </summary>
    Private Sub CloseSession(session As RemoteSession, cancelGateway As Boolean)
        If session Is Nothing Then Return
        Try
            session.Socket?.Close()
        Catch ex As Exception
        End Try
        Dim qr = session.QrForm
        ' The form reference is cleared before closing, so a re-entrant call, such as the one-time
        ' QR's FormClosed handler, finds no form to close again.
        session.QrForm = Nothing
        If qr IsNot Nothing Then
            Try
                Dim closeQr As New MethodInvoker(Sub()
                                                     If qr.IsDisposed Then Return
                                                     qr.Close()
                                                     qr.Dispose()
                                                 End Sub)
                ' The window is closed directly when already on the UI thread, and otherwise
                ' queued onto it.
                If owner.InvokeRequired Then owner.BeginInvoke(closeQr) Else closeQr.Invoke()
            Catch ex As Exception
            End Try
        End If
        Try
            If cancelGateway AndAlso storage.GetString("CloudGatewayDeviceID", "") <> "" AndAlso
               storage.GetDeviceCredential() <> "" Then
                client.CancelWebRemoteSession(storage.GetString("CloudGatewayDeviceID", ""),
                                              storage.GetDeviceCredential(), session.Id)
            End If
        Catch ex As Exception
        End Try
        activeSessions.Remove(session)
    End Sub

    ''' <summary>
    ''' Nothing counts as an empty string. The loop visits every character of the submitted value,
    ''' without stopping at the first mismatch. A length difference alone makes diff nonzero.
    ''' Indexing the expected value modulo its length avoids out-of-range reads, and an empty
    ''' expected value is compared against zeros. For example, "ab" against "ab" leaves diff 0 and
    ''' returns True, while "ab" against "a" starts at diff 2 Xor 1 = 3 and returns False.
    ''' </summary>
    Private Shared Function FixedTimeEquals(submitted As String, expected As String) As Boolean
        Dim x = If(submitted, "")
        Dim y = If(expected, "")
        Dim diff As Integer = x.Length Xor y.Length
        For i = 0 To x.Length - 1
            diff = diff Or (AscW(x(i)) Xor If(y.Length = 0, 0, AscW(y(i Mod y.Length))))
        Next
        Return diff = 0
    End Function

    Private Function LimitValue(unlimitedKey As String, secondsKey As String) As Integer?
        ' The unlimited flag defaults to True, and Nothing tells the gateway there is no limit.
        If storage.GetBoolean(unlimitedKey, True) Then Return Nothing
        ' Negative seconds are raised to zero, so -5 becomes 0.
        Return Math.Max(0, storage.GetInteger(secondsKey, 0))
    End Function

    ''' <summary>
    ''' ClientConnected becomes True on client.connected and decides whether closing a session's QR
    ''' window cancels it at the gateway.
    ''' </summary>
    Private Class RemoteSession
        Public Property Id As String
        Public Property Mode As String
        Public Property WebUrl As String
        Public Property Socket As CloudWebSocketClient
        Public Property QrForm As frmCloudQRCode
        Public Property ClientConnected As Boolean
    End Class

    Private Sub EnsureSignedIn()
        If Not storage.IsSignedIn() Then Throw New Exception("Sign in before using Web Remote.")
    End Sub

    Private Sub EnsureWebRemoteAccess()
        EnsureSignedIn()
        Dim status = client.GetWebRemoteStatus(storage.GetString("CloudGatewayDeviceID", ""),
                                               storage.GetDeviceCredential())
        Dim subscribed = status("subscribed")
        ' Only a JSON boolean true counts; a missing key, null or the string "true" is treated as
        ' false, and access needs either flag to be true.
        Dim resolvedSubscribed = subscribed IsNot Nothing AndAlso subscribed.Type = Newtonsoft.Json.Linq.JTokenType.Boolean AndAlso
                                 subscribed.Value(Of Boolean)()
        Dim commercialPlanActive = status("commercialPlanActive")
        Dim resolvedCommercialPlanActive = commercialPlanActive IsNot Nothing AndAlso commercialPlanActive.Type = Newtonsoft.Json.Linq.JTokenType.Boolean AndAlso
                                           commercialPlanActive.Value(Of Boolean)()
        If Not resolvedSubscribed AndAlso Not resolvedCommercialPlanActive Then
            Throw New Exception("An active Mobile Mouse subscription is required to use Web Remote.")
        End If
    End Sub
End Class
