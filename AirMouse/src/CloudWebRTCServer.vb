' Accepts WebRTC connections from a mobile app, brokered by a cloud gateway, and relays their
' traffic to the main form. A device-level WebSocket and a timer (first tick after 3 s, then every
' 10 s) both trigger a poll for pending connection requests. Each new request is answered by
' building a peer connection, posting the SDP answer, and trading ICE candidates through the
' gateway, with a per-request WebSocket prompting early candidate fetches. Every accepted request
' becomes a session in a concurrent dictionary keyed by request id, and it must prove the
' connection secret within 30 seconds. After that, its messages go to the form on the UI thread,
' and SendText and SendBinary broadcast to every authenticated session, splitting large payloads
' into chunk frames. Start must run before anything happens, and StopServer tears down the timer,
' the socket and all sessions.
Imports System.IO
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports SIPSorcery.Net

Public Class CloudWebRTCServer

    ''' <summary>
    ''' The first message on the main data channel must equal this prefix followed by the request's
    ''' connection secret; any other first message closes the session.
    ''' </summary>
    Private Const AuthPrefix As String = "MMWRTCAUTH|"
    Private Const AuthOKMessage As String = "MMWRTCAUTHOK"
    ''' <summary>
    ''' A second incoming data channel with this label carries text only, and its presence is
    ''' announced to the peer with RealtimeOKMessage once the session is authenticated.
    ''' </summary>
    Private Const RealtimeChannelLabel As String = "mobilemouse-realtime"
    ''' <summary>
    ''' When the peer sends this exact text on the main channel after authenticating, the session
    ''' replies with RealtimeAvailableMessage instead of forwarding it.
    ''' </summary>
    Private Const RealtimeRequestMessage As String = "MMWRTCREALTIMEREQUEST"
    Private Const RealtimeAvailableMessage As String = "MMWRTCREALTIMEAVAILABLE"
    Private Const RealtimeOKMessage As String = "MMWRTCREALTIMEOK"
    ''' <summary>
    ''' Chunk frame header layout is prefix, chunk id, binary flag "1" or "0", zero-based index,
    ''' chunk count, total byte count, each followed by a bar, and the raw slice bytes come right
    ''' after the sixth bar.
    ''' </summary>
    Private Const ChunkPrefix As String = "MMWRTCCHUNK|"
    ''' <summary>
    ''' Payloads of at most this many UTF-8 bytes go out as one data channel message; larger ones
    ''' are cut into slices of this size, so each frame is this size plus its header.
    ''' </summary>
    Private Const MaxDataChannelBytes As Integer = 15000
    Private Const ConnectionAttemptTimeoutSeconds As Integer = 30
    ''' <summary>
    ''' Upper bound of 16,777,216 bytes for both the declared total and the running received total
    ''' of one reassembled message.
    ''' </summary>
    Private Const MaxChunkedMessageBytes As Integer = 16 * 1024 * 1024
    ''' <summary>
    ''' Both the sender-declared chunk count and the slot array size of a reassembly buffer are
    ''' capped here.
    ''' </summary>
    Private Const MaxChunkCount As Integer = 512
    ''' <summary>
    ''' Per session, a chunk for a new id is dropped while this many messages are still being
    ''' assembled.
    ''' </summary>
    Private Const MaxActiveChunkedMessages As Integer = 16
    ''' <summary>
    ''' A partly received message older than this, measured from its first chunk, is discarded on
    ''' the next chunk arrival.
    ''' </summary>
    Private Const ChunkMessageTTLSeconds As Integer = 60

    ''' <summary>
    ''' Shared across instances so appends from timer, socket and data channel threads do not
    ''' interleave in the log file.
    ''' </summary>
    Private Shared ReadOnly LogLock As New Object

    Public Event WebRemoteSessionRequested(sessionId As String)
    Public Event SubscriptionStatusRefreshRequested()

    Private ReadOnly client As CloudGatewayClient
    Private ReadOnly storage As CloudStorage
    Private ReadOnly owner As frmMain
    ''' <summary>
    ''' Lets the server skip requests it already answered, route candidate events to the right peer,
    ''' and broadcast to every open session.
    ''' </summary>
    Private ReadOnly sessions As New ConcurrentDictionary(Of String, CloudRtcSession)
    Private pollTimer As Threading.Timer
    Private realtime As CloudWebSocketClient
    ''' <summary>
    ''' Holds 0 or 1; flipped with Interlocked so only one pending-request poll runs at a time.
    ''' </summary>
    Private isChecking As Integer

    Public Sub New(gatewayClient As CloudGatewayClient, cloudStorage As CloudStorage, form As frmMain)
        client = gatewayClient
        storage = cloudStorage
        owner = form
    End Sub

    ''' <summary>
    ''' StopServer runs first so a repeated Start does not leave an older timer, socket or sessions
    ''' running alongside the new ones.
    ''' </summary>
    Public Sub Start()
        DebugLog("server start")
        StopServer()
        StartRealtime()
        pollTimer = New Threading.Timer(AddressOf PollTick, Nothing, TimeSpan.FromSeconds(3), TimeSpan.FromSeconds(10))
    End Sub

    ''' <summary>
    ''' Every exception is swallowed so shutdown proceeds as far as it can. Each session's Close
    ''' calls RemoveSession while the loop enumerates, which a ConcurrentDictionary enumeration
    ''' tolerates; Clear then drops anything left.
    ''' </summary>
    Public Sub StopServer()
        Try
            DebugLog("server stop")
            If pollTimer IsNot Nothing Then pollTimer.Dispose()
            pollTimer = Nothing

            If realtime IsNot Nothing Then realtime.Close()
            realtime = Nothing

            For Each session As CloudRtcSession In sessions.Values
                session.Close()
            Next
            sessions.Clear()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sessions that are not yet authenticated, or that have no main channel, return without
    ''' sending inside CloudRtcSession.SendText.
    ''' </summary>
    Public Sub SendText(message As String)
        For Each session As CloudRtcSession In sessions.Values
            session.SendText(message)
        Next
    End Sub

    Public Sub SendBinary(bytes As Byte())
        For Each session As CloudRtcSession In sessions.Values
            session.SendBinary(bytes)
        Next
    End Sub

    ''' <summary>
    ''' True as soon as one session has passed the secret check; sessions still inside their
    ''' 30-second window do not count.
    ''' </summary>
    Public Function HasAuthenticatedSession() As Boolean
        For Each session As CloudRtcSession In sessions.Values
            If session.IsAuthenticated Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Opens the per-request WebSocket after the answer has been posted. Its only effect is to
    ''' fetch remote candidates right away when the app posts one, instead of waiting for the next
    ''' poll tick. Nothing is opened when the device id, the stored credential or the request id is
    ''' empty.
    ''' </summary>
    Private Sub StartConnectionRealtime(requestId As String)
        Dim deviceId = storage.GetString("CloudGatewayDeviceID", "")
        Dim credential = storage.GetDeviceCredential()
        If deviceId = "" OrElse credential = "" OrElse requestId = "" Then
            DebugLog("connection realtime skipped request=" & requestId)
            Return
        End If

        ' Request id and device id are URL-escaped into the query, while the credential travels in
        ' a header rather than the URL.
        Dim url = client.WebSocketUrl("/v1/realtime?type=connection&requestId=" & Uri.EscapeDataString(requestId) & "&deviceId=" & Uri.EscapeDataString(deviceId))
        Dim headers As New Dictionary(Of String, String)
        headers("X-Device-Credential") = credential
        ' RedactCredential masks a deviceCredential query value if one appears in the logged URL.
        DebugLog("connection realtime start request=" & requestId & " url=" & RedactCredential(url.ToString()))
        Dim connectionRealtime = New CloudWebSocketClient(url, headers, True)
        ' Runs on the socket's thread; a message that is not valid JSON is logged and ignored, and
        ' event types other than the two checked here do nothing.
        AddHandler connectionRealtime.Message, Sub(message)
                                                   DebugLog("connection realtime message request=" & requestId & " message=" & message)
                                                   Try
                                                       Dim payload = JObject.Parse(message)
                                                       Dim eventType = payload.Value(Of String)("type")
                                                       Dim sender = payload.Value(Of String)("sender")
                                                       If eventType = "connection.candidate.created" Then
                                                           ' Only candidate events whose sender is "app" lead
                                                           ' to a fetch; the session is looked up again because
                                                           ' it may have been removed since the socket opened.
                                                           If sender = "app" Then
                                                               Dim candidateSession As CloudRtcSession = Nothing
                                                               If sessions.TryGetValue(requestId, candidateSession) Then
                                                                   candidateSession.FetchRemoteCandidates()
                                                               End If
                                                           Else
                                                               DebugLog("candidate event ignored request=" & requestId & " sender=" & sender)
                                                           End If
                                                       ElseIf eventType = "connection.status.changed" Then
                                                           DebugLog("connection status event request=" & requestId & " status=" & payload.Value(Of String)("status"))
                                                       End If
                                                   Catch ex As Exception
                                                       DebugLog("invalid connection realtime message request=" & requestId & ": " & ExceptionSummary(ex))
                                                   End Try
                                               End Sub
        AddHandler connectionRealtime.Failed, Sub(message)
                                                  DebugLog("connection realtime failed request=" & requestId & ": " & message)
                                              End Sub
        AddHandler connectionRealtime.Closed, Sub()
                                                 DebugLog("connection realtime closed request=" & requestId)
                                             End Sub
        Dim session As CloudRtcSession = Nothing
        ' Attaching the socket to the session lets Session.Close shut it down along with the peer.
        ' When the session is already gone, nothing would ever close the socket, so it is not
        ' started.
        If sessions.TryGetValue(requestId, session) Then
            session.ConnectionRealtime = connectionRealtime
        Else
            Return
        End If
        ' StartAsync runs on the thread pool so the caller, already inside the pending-request
        ' task, goes on to fetch candidates without waiting for the socket.
        Task.Run(Async Function() Await connectionRealtime.StartAsync())
    End Sub

    ''' <summary>
    ''' Dispatches device-level socket events. A new connection request or device.ready triggers a
    ''' pending-request poll, and device.ready also raises the subscription refresh event. A web
    ''' remote session event raises its event only when sessionId is non-empty, and a subscription
    ''' status change raises the refresh event. Events are raised on the socket's thread, and other
    ''' types or unparsable messages are ignored.
    ''' </summary>
    Private Sub RealtimeMessage(message As String)
        DebugLog("device realtime message=" & message)
        Try
            Dim payload = JObject.Parse(message)
            Dim eventType = payload.Value(Of String)("type")
            If eventType = "device.connection_request.created" OrElse eventType = "device.ready" Then
                CheckPendingRequests()
                If eventType = "device.ready" Then RaiseEvent SubscriptionStatusRefreshRequested()
                Return
            End If
            If eventType = "device.web_remote_session.created" Then
                Dim sessionId = payload.Value(Of String)("sessionId")
                If sessionId <> "" Then RaiseEvent WebRemoteSessionRequested(sessionId)
                Return
            End If
            If eventType = "device.subscription_status.changed" Then
                RaiseEvent SubscriptionStatusRefreshRequested()
                Return
            End If
        Catch ex As Exception
            DebugLog("invalid device realtime message: " & ExceptionSummary(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool timer thread as a fallback for socket events, so requests and
    ''' candidates are picked up even when no realtime socket is connected.
    ''' </summary>
    Private Sub PollTick(state As Object)
        CheckPendingRequests()
        For Each session As CloudRtcSession In sessions.Values
            session.FetchRemoteCandidates()
        Next
    End Sub

    ''' <summary>
    ''' CompareExchange sets the flag to 1 only if it was 0, so a timer tick and a socket event that
    ''' overlap produce one poll. The Finally resets the flag on every exit, including the early
    ''' Returns and exceptions. Requests are answered one after another on the same pool thread, so
    ''' a slow answer delays the ones after it.
    ''' </summary>
    Private Sub CheckPendingRequests()
        If Interlocked.CompareExchange(isChecking, 1, 0) <> 0 Then Return
        Task.Run(Sub()
                     Try
                         Dim deviceId = storage.GetString("CloudGatewayDeviceID", "")
                         Dim credential = storage.GetDeviceCredential()
                         If deviceId = "" OrElse credential = "" Then Return
                         Dim result = client.GetPendingConnectionRequests(deviceId, credential)
                         Dim requests = CType(result("requests"), JArray)
                         If requests Is Nothing Then Return
                         For Each item As JObject In requests
                             Dim requestId = item.Value(Of String)("id")
                             ' Ids already present in sessions are skipped, so repeated polls do
                             ' not answer the same request twice while its session is alive.
                             If requestId = "" OrElse sessions.ContainsKey(requestId) Then Continue For
                             DebugLog("pending request found request=" & requestId)
                             AnswerRequest(deviceId, credential, item)
                         Next
                     Catch ex As Exception
                         DebugLog("pending request check failed: " & ExceptionSummary(ex))
                     Finally
                         isChecking = 0
                     End Try
                 End Sub)
    End Sub


    ''' <summary>
    ''' Answers one pending request. If the id, the secret or the offer SDP is missing, the request
    ''' is rejected when an id is known, and left alone otherwise. Otherwise it creates the peer and
    ''' session, registers the session, applies the offer, posts the answer, opens the per-request
    ''' socket and fetches candidates. Any failure removes and closes the session and rejects the
    ''' request.
    ''' </summary>
    Private Sub AnswerRequest(deviceId As String, credential As String, item As JObject)
        Dim requestId = item.Value(Of String)("id")
        Dim connectionSecret = item.Value(Of String)("connectionSecret")
        Dim offer = TryCast(item("offer"), JObject)
        ' A missing offer object or a missing sdp field both become an empty string, so they fail
        ' the same check below.
        Dim offerSdp = If(offer Is Nothing, "", If(offer.Value(Of String)("sdp"), ""))
        If requestId = "" OrElse connectionSecret = "" OrElse offerSdp = "" Then
            ' Only whether a secret exists and the offer length are logged, never the secret
            ' itself.
            DebugLog("reject request missing fields request=" & requestId & " secret=" & (connectionSecret <> "").ToString() & " offerSdpLength=" & offerSdp.Length.ToString())
            If requestId <> "" Then client.RejectConnectionRequest(deviceId, credential, requestId)
            Return
        End If

        Try
            DebugLog("answer request start request=" & requestId & " offerSdpLength=" & offerSdp.Length.ToString())
            Dim peer = CreatePeerConnection(deviceId, credential, requestId)
            Dim session As New CloudRtcSession(Me, client, storage, owner, requestId, connectionSecret, peer)
            ' TryAdd fails if another path already registered this id; the newly built peer is
            ' closed and the existing session is kept.
            If Not sessions.TryAdd(requestId, session) Then
                peer.close()
                Return
            End If

            ' Incoming channels are handed to the session, which keeps only the "mobilemouse" and
            ' realtime labels and ignores any other.
            AddHandler peer.ondatachannel, Sub(channel)
                                                DebugLog("data channel received request=" & requestId & " label=" & If(channel Is Nothing, "null", channel.label))
                                                session.AttachDataChannel(channel)
                                            End Sub
            ' The remote offer must be applied before createAnswer so the answer is generated
            ' against it.
            Dim remoteOffer As New RTCSessionDescriptionInit() With {.type = RTCSdpType.offer, .sdp = offerSdp}
            peer.setRemoteDescription(remoteOffer)
            DebugLog("remote offer set request=" & requestId)
            Dim answer = peer.createAnswer(New RTCAnswerOptions())
            DebugLog("answer created request=" & requestId & " answerSdpLength=" & answer.sdp.Length.ToString())
            ' Wait blocks this pool thread until the local description is applied, so the SDP
            ' posted to the gateway is the one the peer actually uses.
            peer.setLocalDescription(answer).Wait()
            DebugLog("local answer set request=" & requestId)
            client.AcceptConnectionRequest(deviceId, credential, requestId, answer.sdp)
            DebugLog("answer posted request=" & requestId)
            ' The session is already registered at this point, which StartConnectionRealtime needs
            ' in order to attach the socket; the fetch then picks up candidates the app posted
            ' before the socket opened.
            StartConnectionRealtime(requestId)
            session.FetchRemoteCandidates()
        Catch ex As Exception
            ' The session is removed before it is closed, then the request is rejected; a failed
            ' reject is only logged, leaving nothing else to undo.
            DebugLog("answer request failed request=" & requestId & ": " & ExceptionSummary(ex))
            Dim oldSession As CloudRtcSession = Nothing
            sessions.TryRemove(requestId, oldSession)
            If oldSession IsNot Nothing Then oldSession.Close()
            Try
                client.RejectConnectionRequest(deviceId, credential, requestId)
            Catch rejectEx As Exception
                DebugLog("reject request failed request=" & requestId & ": " & ExceptionSummary(rejectEx))
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds the peer configuration from the relay-only flag and the gateway's ICE server list. If
    ''' the fetch fails, the list stays empty (or partly filled) and the peer is still created. The
    ''' handlers attached here post local candidates and drop the session when the connection ends.
    ''' </summary>
    Private Function CreatePeerConnection(deviceId As String, credential As String, requestId As String) As RTCPeerConnection
        Dim config As New RTCConfiguration()
        config.iceServers = New List(Of RTCIceServer)
        If Globals.CLOUD_WEBRTC_FORCE_RELAY_ONLY Then
            config.iceTransportPolicy = RTCIceTransportPolicy.relay
            DebugLog("ice transport policy relay-only request=" & requestId)
        Else
            config.iceTransportPolicy = RTCIceTransportPolicy.all
            DebugLog("ice transport policy all request=" & requestId)
        End If

        Try
            Dim response = client.GetIceServers(deviceId, credential)
            ' The TypeOf check keeps this log line from throwing when iceServers is missing or not
            ' an array; the count falls back to 0.
            DebugLog("ice servers response request=" & requestId & " provider=" & response.Value(Of String)("provider") & " includesTurn=" & response.Value(Of String)("includesTurn") & " count=" & If(TypeOf response("iceServers") Is JArray, CType(response("iceServers"), JArray).Count, 0).ToString())
            ' A missing token casts to Nothing and adds no servers; a non-array token throws and
            ' lands in the Catch below.
            Dim servers = CType(response("iceServers"), JArray)
            If servers IsNot Nothing Then
                For Each server As JObject In servers
                    AddIceServer(config, server)
                Next
            End If
        Catch ex As Exception
            DebugLog("ice servers fetch failed request=" & requestId & ": " & ExceptionSummary(ex))
        End Try
        DebugLog("peer create request=" & requestId & " iceServerCount=" & config.iceServers.Count.ToString())

        Dim peer = New RTCPeerConnection(config)
        ' A Nothing candidate is ignored. Each real one is normalized to start with "candidate:"
        ' and posted with sdpMid "0" and index 0, and a failed post is logged without affecting
        ' later candidates.
        AddHandler peer.onicecandidate, Sub(candidate)
                                           If candidate Is Nothing Then Return
                                           Try
                                               Dim candidateSdp = NormalizeCandidateForSignaling(candidate.ToString())
                                               DebugLog("local candidate request=" & requestId & " type=" & CandidateType(candidateSdp) & " transport=" & CandidateTransport(candidateSdp))
                                               If Globals.CLOUD_WEBRTC_LOG_CANDIDATE_SDP Then DebugLog("local candidate sdp request=" & requestId & " candidate=" & candidateSdp)
                                               Dim payload = New JObject()
                                               payload("candidate") = candidateSdp
                                               payload("sdpMid") = "0"
                                               payload("sdpMLineIndex") = 0
                                               client.PostDeviceIceCandidate(deviceId, credential, requestId, payload)
                                           Catch ex As Exception
                                               DebugLog("post local candidate failed request=" & requestId & ": " & ExceptionSummary(ex))
                                           End Try
                                       End Sub
        AddHandler peer.onsignalingstatechange, Sub() DebugLog("signaling state request=" & requestId & " state=" & peer.signalingState.ToString())
        AddHandler peer.oniceconnectionstatechange, Sub(state) DebugLog("ice connection state request=" & requestId & " state=" & state.ToString())
        AddHandler peer.onicegatheringstatechange, Sub(state) DebugLog("ice gathering state request=" & requestId & " state=" & state.ToString())
        ' Closed, disconnected and failed all end the session. TryRemove hands back the session
        ' only to the thread that removed it, and the later RemoveSession inside Close finds
        ' nothing to remove.
        AddHandler peer.onconnectionstatechange, Sub(state)
                                                    DebugLog("peer connection state request=" & requestId & " state=" & state.ToString())
                                                    If state = RTCPeerConnectionState.closed OrElse state = RTCPeerConnectionState.disconnected OrElse state = RTCPeerConnectionState.failed Then
                                                        Dim removed As CloudRtcSession = Nothing
                                                        sessions.TryRemove(requestId, removed)
                                                        If removed IsNot Nothing Then removed.Close()
                                                    End If
                                                End Sub
        Return peer
    End Function

    ''' <summary>
    ''' The urls field may be a single string or an array; each URL becomes its own RTCIceServer
    ''' sharing the entry's username and credential, and an entry without urls adds nothing.
    ''' </summary>
    Private Sub AddIceServer(config As RTCConfiguration, server As JObject)
        Dim urlsToken = server("urls")
        If urlsToken Is Nothing Then Return
        If TypeOf urlsToken Is JArray Then
            For Each item In CType(urlsToken, JArray)
                AddSingleIceServer(config, server, item.ToString())
            Next
        Else
            AddSingleIceServer(config, server, urlsToken.ToString())
        End If
    End Sub

    ''' <summary>
    ''' An empty URL string adds nothing.
    ''' </summary>
    Private Sub AddSingleIceServer(config As RTCConfiguration, server As JObject, url As String)
        If url = "" Then Return
        Dim iceServer As New RTCIceServer()
        iceServer.urls = url
        iceServer.username = server.Value(Of String)("username")
        iceServer.credential = server.Value(Of String)("credential")
        config.iceServers.Add(iceServer)
        ' Only the presence of username and credential is logged; in VB a Nothing string equals
        ' "", so a missing username logs hasUsername=False.
        DebugLog("ice server added url=" & url & " hasUsername=" & (iceServer.username <> "").ToString() & " hasCredential=" & (iceServer.credential <> "").ToString())
    End Sub

    ''' <summary>
    ''' Only unregisters the session without closing it; it is called from CloudRtcSession.Close
    ''' after that session has shut itself down.
    ''' </summary>
    Private Sub RemoveSession(requestId As String)
        Dim oldSession As CloudRtcSession = Nothing
        sessions.TryRemove(requestId, oldSession)
    End Sub

    ''' <summary>
    ''' Appends one line with a millisecond local timestamp to a log file under local application
    ''' data. Any exception, from the path, the folder or the write, is swallowed so logging cannot
    ''' break its callers.
    ''' </summary>
    Private Shared Sub DebugLog(message As String)
        Try
            Dim path = CloudDataPath("webrtc-debug.log")
            Dim line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & message & Environment.NewLine
            SyncLock LogLock
                File.AppendAllText(path, line, Encoding.UTF8)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' CreateDirectory does nothing when the folder already exists, so calling it on every log
    ''' write is harmless.
    ''' </summary>
    Private Shared Function CloudDataPath(fileName As String) As String
        Dim dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SELBEZA Technology", "Mobile Mouse Server")
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, fileName)
    End Function

    ''' <summary>
    ''' Type name plus message only, without stack trace, to keep log lines short; Nothing gives an
    ''' empty string.
    ''' </summary>
    Private Shared Function ExceptionSummary(ex As Exception) As String
        If ex Is Nothing Then Return ""
        Return ex.GetType().Name & ": " & ex.Message
    End Function

    Private Shared Function CandidateType(candidateSdp As String) As String
        If candidateSdp Is Nothing Then Return "unknown"
        If candidateSdp.Contains(" typ relay") Then Return "relay"
        If candidateSdp.Contains(" typ srflx") Then Return "srflx"
        If candidateSdp.Contains(" typ host") Then Return "host"
        Return "unknown"
    End Function

    ''' <summary>
    ''' Returns the third space-separated token in lowercase; in the same example that is "udp".
    ''' Fewer than three tokens give "?".
    ''' </summary>
    Private Shared Function CandidateTransport(candidateSdp As String) As String
        If candidateSdp Is Nothing Then Return "?"
        Dim parts = candidateSdp.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length > 2 Then Return parts(2).ToLowerInvariant()
        Return "?"
    End Function

    ''' <summary>
    ''' Ensures the text starts with "candidate:". An "a=candidate:..." line loses its first two
    ''' characters, a bare line gets the prefix added, and Nothing becomes "".
    ''' </summary>
    Private Shared Function NormalizeCandidateForSignaling(candidateSdp As String) As String
        If candidateSdp Is Nothing Then Return ""
        Dim trimmed = candidateSdp.Trim()
        If trimmed.StartsWith("candidate:", StringComparison.OrdinalIgnoreCase) Then Return trimmed
        If trimmed.StartsWith("a=candidate:", StringComparison.OrdinalIgnoreCase) Then Return trimmed.Substring(2)
        Return "candidate:" & trimmed
    End Function

    ''' <summary>
    ''' Replaces the value of the first deviceCredential parameter, matched case-insensitively, up
    ''' to the next ampersand or the end. For example "x?deviceCredential=abc&amp;y=1" becomes
    ''' "x?deviceCredential=[redacted]&amp;y=1". Text without the marker is returned unchanged.
    ''' </summary>
    Private Shared Function RedactCredential(value As String) As String
        If value Is Nothing Then Return ""
        Dim marker = "deviceCredential="
        Dim index = value.IndexOf(marker, StringComparison.OrdinalIgnoreCase)
        If index < 0 Then Return value
        Dim valueStart = index + marker.Length
        Dim ampIndex = value.IndexOf("&"c, valueStart)
        If ampIndex < 0 Then Return value.Substring(0, valueStart) & "[redacted]"
        Return value.Substring(0, valueStart) & "[redacted]" & value.Substring(ampIndex)
    End Function

    ''' <summary>
    ''' Holds the state of one accepted connection request: its peer, data channels, authentication
    ''' flag, connection timeout, candidate cursor and duplicate keys, and the buffers for chunked
    ''' messages being reassembled.
    ''' </summary>
    Private Class CloudRtcSession
        Private ReadOnly parent As CloudWebRTCServer
        Private ReadOnly client As CloudGatewayClient
        Private ReadOnly storage As CloudStorage
        Private ReadOnly owner As frmMain
        Private ReadOnly requestId As String
        Private ReadOnly connectionSecret As String
        Private ReadOnly peer As RTCPeerConnection
        ''' <summary>
        ''' Keyed by chunk id; a plain Dictionary touched from the data channel handlers.
        ''' </summary>
        Private ReadOnly chunkBuffers As New Dictionary(Of String, ReceivedChunkSet)
        ''' <summary>
        ''' Remembers every remote candidate already applied, so repeated fetches returning the same
        ''' entries do not add them twice.
        ''' </summary>
        Private ReadOnly remoteCandidateKeys As New HashSet(Of String)
        Private dataChannel As RTCDataChannel
        Private realtimeDataChannel As RTCDataChannel
        Private authenticated As Boolean
        ''' <summary>
        ''' Cursor sent with each fetch; it advances to the createdAt of each returned item that has
        ''' one, in list order.
        ''' </summary>
        Private lastCandidateCreatedAt As String = ""
        ''' <summary>
        ''' Holds 0 or 1; Interlocked keeps the candidate fetches for this session from overlapping.
        ''' </summary>
        Private fetchingCandidates As Integer
        Private connectionTimer As Threading.Timer
        ''' <summary>
        ''' Makes Close idempotent, since the data channel close, the peer state change, the timeout
        ''' and StopServer can all call it.
        ''' </summary>
        Private closed As Boolean

        ''' <summary>
        ''' Set by the server after construction; Close shuts this socket along with the peer.
        ''' </summary>
        Public Property ConnectionRealtime As CloudWebSocketClient

        Public ReadOnly Property IsAuthenticated As Boolean
            Get
                Return authenticated
            End Get
        End Property

        Public Sub New(server As CloudWebRTCServer, gatewayClient As CloudGatewayClient, cloudStorage As CloudStorage, form As frmMain, id As String, secret As String, pc As RTCPeerConnection)
            parent = server
            client = gatewayClient
            storage = cloudStorage
            owner = form
            requestId = id
            connectionSecret = secret
            peer = pc
            ' One-shot timer: it fires once after 30,000 ms, and its period of Timeout.Infinite
            ' stops it from repeating.
            connectionTimer = New Threading.Timer(AddressOf ConnectionTimedOut, Nothing, ConnectionAttemptTimeoutSeconds * 1000, Threading.Timeout.Infinite)
        End Sub

        ''' <summary>
        ''' A channel with the realtime label is kept as the secondary channel; closing it only
        ''' clears the reference if it is still the current one, and the session stays open. The
        ''' "mobilemouse" channel becomes the main channel, and closing it closes the whole session.
        ''' Channels with other labels and Nothing are ignored.
        ''' </summary>
        Public Sub AttachDataChannel(channel As RTCDataChannel)
            DebugLog("data channel attach request=" & requestId & " label=" & If(channel Is Nothing, "null", channel.label))
            If channel Is Nothing Then Return
            If channel.label = RealtimeChannelLabel Then
                realtimeDataChannel = channel
                AddHandler channel.onmessage, AddressOf HandleRealtimeDataChannelMessage
                AddHandler channel.onclose, Sub()
                                                DebugLog("realtime data channel close request=" & requestId)
                                                If realtimeDataChannel Is channel Then realtimeDataChannel = Nothing
                                            End Sub
                AnnounceRealtimeChannelIfReady()
                Return
            End If
            If channel.label <> "mobilemouse" Then Return
            dataChannel = channel
            AddHandler channel.onmessage, AddressOf HandleDataChannelMessage
            AddHandler channel.onclose, Sub()
                                           DebugLog("data channel close request=" & requestId)
                                           Close()
                                       End Sub
        End Sub

        ''' <summary>
        ''' Shutdown order is timeout timer, per-request socket, peer, then removal from the server.
        ''' An exception in the first three is logged, and removal still runs afterward.
        ''' </summary>
        Public Sub Close()
            If closed Then Return
            closed = True
            Try
                DebugLog("session close request=" & requestId)
                DisposeConnectionTimer()
                If ConnectionRealtime IsNot Nothing Then ConnectionRealtime.Close()
                If peer IsNot Nothing Then peer.close()
            Catch ex As Exception
                DebugLog("session close failed request=" & requestId & ": " & ExceptionSummary(ex))
            End Try
            parent.RemoveSession(requestId)
        End Sub

        ''' <summary>
        ''' Closes the session only if it has not authenticated and is not already closed when the
        ''' 30-second window ends.
        ''' </summary>
        Private Sub ConnectionTimedOut(state As Object)
            If authenticated OrElse closed Then Return
            DebugLog("connection attempt timed out request=" & requestId)
            Close()
        End Sub

        Private Sub DisposeConnectionTimer()
            Try
                If connectionTimer IsNot Nothing Then connectionTimer.Dispose()
            Catch ex As Exception
            End Try
            connectionTimer = Nothing
        End Sub

        ''' <summary>
        ''' Triggered by the poll tick, by the per-request socket and right after answering. The
        ''' gate makes overlapping calls return immediately, and the fetch itself runs on the thread
        ''' pool. Candidates are applied one by one and the cursor advances so the next fetch passes
        ''' the newest createdAt seen; the gate is cleared in Finally.
        ''' </summary>
        Public Sub FetchRemoteCandidates()
            If Interlocked.CompareExchange(fetchingCandidates, 1, 0) <> 0 Then Return
            Task.Run(Sub()
                         Try
                             Dim deviceId = storage.GetString("CloudGatewayDeviceID", "")
                             Dim credential = storage.GetDeviceCredential()
                             If deviceId = "" OrElse credential = "" Then Return
                             Dim result = client.GetAppIceCandidates(deviceId, credential, requestId, lastCandidateCreatedAt)
                             Dim candidates = CType(result("candidates"), JArray)
                             If candidates Is Nothing Then
                                 DebugLog("remote candidate fetch request=" & requestId & " count=0")
                                 Return
                             End If
                             DebugLog("remote candidate fetch request=" & requestId & " count=" & candidates.Count.ToString())
                             For Each item As JObject In candidates
                                 Dim candidate = TryCast(item("candidate"), JObject)
                                 If candidate IsNot Nothing Then AddRemoteCandidate(candidate)
                                 Dim createdAt = item.Value(Of String)("createdAt")
                                 If createdAt <> "" Then lastCandidateCreatedAt = createdAt
                             Next
                         Catch ex As Exception
                             DebugLog("remote candidate fetch failed request=" & requestId & ": " & ExceptionSummary(ex))
                         Finally
                             fetchingCandidates = 0
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' The size test uses UTF-8 bytes, not characters: 10,000 characters that each encode to
        ''' two bytes come to 20,000 bytes and are sent chunked.
        ''' </summary>
        Public Sub SendText(message As String)
            If Not authenticated OrElse dataChannel Is Nothing Then Return
            Try
                Dim bytes = Encoding.UTF8.GetBytes(message)
                If bytes.Length <= MaxDataChannelBytes Then
                    dataChannel.send(message)
                    Return
                End If
                SendChunked(bytes, "text")
            Catch ex As Exception
                DebugLog("send text failed request=" & requestId & " bytes=" & If(message Is Nothing, "0", Encoding.UTF8.GetByteCount(message).ToString()) & ": " & ExceptionSummary(ex))
            End Try
        End Sub

        ''' <summary>
        ''' Nothing is dropped before sending; a payload of exactly 15,000 bytes still goes out as a
        ''' single message.
        ''' </summary>
        Public Sub SendBinary(bytes As Byte())
            If Not authenticated OrElse dataChannel Is Nothing OrElse bytes Is Nothing Then Return
            Try
                If bytes.Length <= MaxDataChannelBytes Then
                    dataChannel.send(bytes, 0, bytes.Length)
                    Return
                End If
                SendChunked(bytes, "binary")
            Catch ex As Exception
                DebugLog("send binary failed request=" & requestId & " bytes=" & If(bytes Is Nothing, "0", bytes.Length.ToString()) & ": " & ExceptionSummary(ex))
            End Try
        End Sub

        ''' <summary>
        ''' VB's / operator divides as floating point, so Ceiling rounds up. For example 40,000
        ''' bytes give 3 chunks of 15,000, 15,000 and 10,000 bytes, each framed as
        ''' "MMWRTCCHUNK|&lt;32 hex id&gt;|1|i|3|40000|" plus its slice. All frames, text included,
        ''' go out as binary messages; the flag tells the receiver how to decode the reassembled
        ''' bytes.
        ''' </summary>
        Private Sub SendChunked(bytes As Byte(), kind As String)
            Dim chunkId = Guid.NewGuid().ToString("N")
            Dim totalChunks = CInt(Math.Ceiling(bytes.Length / MaxDataChannelBytes))
            Dim binaryFlag = If(kind = "binary", "1", "0")
            DebugLog("send chunked " & kind & " request=" & requestId & " chunks=" & totalChunks.ToString() & " bytes=" & bytes.Length.ToString())
            For i = 0 To totalChunks - 1
                Dim offset = i * MaxDataChannelBytes
                Dim count = Math.Min(MaxDataChannelBytes, bytes.Length - offset)
                ' VB array bounds are upper indexes, so this array has exactly count elements.
                Dim chunk(count - 1) As Byte
                Buffer.BlockCopy(bytes, offset, chunk, 0, count)
                Dim header = ChunkPrefix & chunkId & "|" & binaryFlag & "|" & i.ToString() & "|" & totalChunks.ToString() & "|" & bytes.Length.ToString() & "|"
                Dim headerBytes = Encoding.UTF8.GetBytes(header)
                Dim frame(headerBytes.Length + chunk.Length - 1) As Byte
                Buffer.BlockCopy(headerBytes, 0, frame, 0, headerBytes.Length)
                Buffer.BlockCopy(chunk, 0, frame, headerBytes.Length, chunk.Length)
                dataChannel.send(frame, 0, frame.Length)
            Next
        End Sub

        ''' <summary>
        ''' In relay-only mode, non-relay candidates are skipped before anything else. The key of
        ''' candidate text, sdpMid and index is recorded before addIceCandidate runs, so a candidate
        ''' whose add throws is not tried again on later fetches.
        ''' </summary>
        Private Sub AddRemoteCandidate(candidate As JObject)
            Try
                Dim candidateSdp = candidate.Value(Of String)("candidate")
                Dim sdpMid = candidate.Value(Of String)("sdpMid")
                ' Read as a nullable so a missing index leaves sdpMLineIndex unset on the init
                ' instead of defaulting to 0.
                Dim sdpMLineIndex = candidate.Value(Of Integer?)("sdpMLineIndex")

                If Globals.CLOUD_WEBRTC_FORCE_RELAY_ONLY AndAlso CloudWebRTCServer.CandidateType(candidateSdp) <> "relay" Then
                    DebugLog("skip non-relay remote candidate request=" & requestId & " type=" & CloudWebRTCServer.CandidateType(candidateSdp) & " transport=" & CloudWebRTCServer.CandidateTransport(candidateSdp))
                    Return
                End If
                Dim candidateKey = candidateSdp & "|" & sdpMid & "|" & If(sdpMLineIndex.HasValue, sdpMLineIndex.Value.ToString(), "")
                If remoteCandidateKeys.Contains(candidateKey) Then
                    DebugLog("skip duplicate remote candidate request=" & requestId & " type=" & CloudWebRTCServer.CandidateType(candidateSdp) & " transport=" & CloudWebRTCServer.CandidateTransport(candidateSdp))
                    Return
                End If
                remoteCandidateKeys.Add(candidateKey)
                Dim init As New RTCIceCandidateInit()
                init.candidate = candidateSdp
                init.sdpMid = sdpMid
                If sdpMLineIndex.HasValue Then init.sdpMLineIndex = CUShort(sdpMLineIndex.Value)
                DebugLog("add remote candidate request=" & requestId & " type=" & CloudWebRTCServer.CandidateType(init.candidate) & " transport=" & CloudWebRTCServer.CandidateTransport(init.candidate) & " sdpMid=" & init.sdpMid & " sdpMLineIndex=" & If(sdpMLineIndex.HasValue, sdpMLineIndex.Value.ToString(), ""))
                If Globals.CLOUD_WEBRTC_LOG_CANDIDATE_SDP Then DebugLog("remote candidate sdp request=" & requestId & " candidate=" & init.candidate)
                peer.addIceCandidate(init)
            Catch ex As Exception
                DebugLog("add remote candidate failed request=" & requestId & ": " & ExceptionSummary(ex))
            End Try
        End Sub

        ''' <summary>
        ''' Before authentication, the first message is compared with the secret, and a mismatch
        ''' closes the session. After that, messages are checked in order as new-style chunk frames,
        ''' legacy text chunks and the realtime request. Everything else goes to the form through
        ''' BeginInvoke, which queues the call on the UI thread without waiting.
        ''' </summary>
        Private Sub HandleDataChannelMessage(channel As RTCDataChannel, protocol As DataChannelPayloadProtocols, data As Byte())
            If data Is Nothing Then Return
            Dim text = Encoding.UTF8.GetString(data)
            Dim isBinary = IsBinaryProtocol(protocol)
            If Not authenticated Then
                ' The comparison is exact, with no trimming, so even a trailing newline fails
                ' authentication.
                If text = AuthPrefix & connectionSecret Then
                    authenticated = True
                    DisposeConnectionTimer()
                    DebugLog("data channel authenticated request=" & requestId)
                    ' The confirmation is sent before the announcement, and the announcement goes
                    ' out now only if the realtime channel was attached before authentication.
                    dataChannel.send(AuthOKMessage)
                    AnnounceRealtimeChannelIfReady()
                Else
                    DebugLog("data channel auth failed request=" & requestId & " length=" & text.Length.ToString())
                    Close()
                End If
                Return
            End If

            ' Chunk frames are detected by their leading bytes, whichever payload protocol
            ' delivered them. A legacy text chunk has the same prefix but only five separators, so
            ' it splits into exactly six fields and goes to the legacy handler below.
            If IsChunkFrame(data) AndAlso text.Split("|"c).Length <> 6 Then
                HandleChunkFrame(data)
                Return
            End If
            If Not isBinary AndAlso text.StartsWith(ChunkPrefix) Then
                HandleLegacyChunk(text)
                Return
            End If
            ' This control message is answered here and never reaches the form.
            If Not isBinary AndAlso text = RealtimeRequestMessage Then
                dataChannel.send(RealtimeAvailableMessage)
                Return
            End If
            If isBinary Then
                owner.BeginInvoke(CType(Sub() owner.ProcessCloudProtocolData(data), MethodInvoker))
            Else
                owner.BeginInvoke(CType(Sub() owner.ProcessCloudProtocolText(text), MethodInvoker))
            End If
        End Sub

        ''' <summary>
        ''' The realtime channel accepts only text, and only after the main channel has
        ''' authenticated; it has no chunking or control messages, so each message goes straight to
        ''' the form.
        ''' </summary>
        Private Sub HandleRealtimeDataChannelMessage(channel As RTCDataChannel, protocol As DataChannelPayloadProtocols, data As Byte())
            If Not authenticated OrElse data Is Nothing OrElse IsBinaryProtocol(protocol) Then Return
            Dim text = Encoding.UTF8.GetString(data)
            owner.BeginInvoke(CType(Sub() owner.ProcessCloudProtocolText(text), MethodInvoker))
        End Sub

        ''' <summary>
        ''' Needs authentication, the main channel and the realtime channel; it is called both after
        ''' attaching a channel and after authenticating, so the call that completes all three sends
        ''' RealtimeOKMessage.
        ''' </summary>
        Private Sub AnnounceRealtimeChannelIfReady()
            If Not authenticated OrElse dataChannel Is Nothing OrElse realtimeDataChannel Is Nothing Then Return
            Try
                dataChannel.send(RealtimeOKMessage)
            Catch ex As Exception
                DebugLog("realtime data channel announce failed request=" & requestId & ": " & ExceptionSummary(ex))
            End Try
        End Sub

        ''' <summary>
        ''' Tests the enum member's name for "binary", so every binary payload kind counts, whether
        ''' empty or not.
        ''' </summary>
        Private Function IsBinaryProtocol(protocol As DataChannelPayloadProtocols) As Boolean
            Return protocol.ToString().IndexOf("binary", StringComparison.OrdinalIgnoreCase) >= 0
        End Function

        ''' <summary>
        ''' Compares the raw leading bytes with the UTF-8 prefix and requires at least one byte
        ''' beyond it.
        ''' </summary>
        Private Function IsChunkFrame(data As Byte()) As Boolean
            Dim prefix = Encoding.UTF8.GetBytes(ChunkPrefix)
            If data.Length <= prefix.Length Then Return False
            For i = 0 To prefix.Length - 1
                If data(i) <> prefix(i) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Scans the raw bytes for the first six bar characters, so a binary payload may contain
        ''' bar bytes of its own. The header is everything before the sixth bar, for example
        ''' "MMWRTCCHUNK|id|0|2|3|40000", which splits into six fields. The payload is everything
        ''' after that bar. Expired buffers are pruned first.
        ''' </summary>
        Private Sub HandleChunkFrame(data As Byte())
            Try
                PruneExpiredChunkBuffers()
                Dim separators As New List(Of Integer)
                For i = 0 To data.Length - 1
                    If data(i) = CByte(AscW("|"c)) Then
                        separators.Add(i)
                        If separators.Count = 6 Then Exit For
                    End If
                Next
                If separators.Count < 6 Then
                    DebugLog("invalid chunk frame request=" & requestId & " bytes=" & data.Length.ToString())
                    Return
                End If

                Dim headerEnd = separators(5)
                Dim header = Encoding.UTF8.GetString(data, 0, headerEnd)
                Dim parts = header.Split(New Char() {"|"c})
                ' The first field is the prefix without its trailing bar.
                If parts.Length <> 6 OrElse parts(0) <> "MMWRTCCHUNK" Then
                    DebugLog("invalid chunk header request=" & requestId)
                    Return
                End If

                Dim chunkId = parts(1)
                Dim kind = If(parts(2) = "1", "binary", "text")
                Dim index As Integer
                Dim total As Integer
                Dim totalBytes As Integer
                If Not Integer.TryParse(parts(3), index) OrElse Not Integer.TryParse(parts(4), total) OrElse Not Integer.TryParse(parts(5), totalBytes) Then
                    DebugLog("invalid chunk metadata request=" & requestId)
                    Return
                End If

                ' Counts the bytes after the sixth separator; a frame that ends at that bar has a
                ' payload of 0 bytes.
                Dim payloadCount = data.Length - headerEnd - 1
                ' The flag must be exactly "0" or "1", and the index must fall between 0 and total
                ' minus 1. One slice may not exceed the declared total, and that total must be
                ' between 1 and 16 MiB.
                If chunkId = "" OrElse (parts(2) <> "0" AndAlso parts(2) <> "1") OrElse total <= 0 OrElse total > MaxChunkCount OrElse index < 0 OrElse index >= total OrElse payloadCount < 0 OrElse payloadCount > totalBytes OrElse totalBytes <= 0 OrElse totalBytes > MaxChunkedMessageBytes Then
                    DebugLog("invalid chunk metadata request=" & requestId)
                    Return
                End If
                ' With payloadCount 0 the bound is -1, which VB turns into an empty array, and the
                ' copy is skipped.
                Dim payload(payloadCount - 1) As Byte
                If payloadCount > 0 Then Buffer.BlockCopy(data, headerEnd + 1, payload, 0, payloadCount)
                StoreChunk(chunkId, index, total, kind, payload, totalBytes)
            Catch ex As Exception
                DebugLog("handle chunk frame failed request=" & requestId & ": " & ExceptionSummary(ex))
            End Try
        End Sub

        ''' <summary>
        ''' Legacy layout is prefix|id|index|total|kind|base64, all as text. Limiting the split to 6
        ''' keeps the last field whole, and passing 0 as the total byte count turns off the length
        ''' checks in ReceivedChunkSet. Bad numbers or a short split drop the chunk silently, and
        ''' invalid base64 is logged.
        ''' </summary>
        Private Sub HandleLegacyChunk(text As String)
            Try
                Dim parts = text.Split(New Char() {"|"c}, 6)
                If parts.Length < 6 Then Return
                Dim chunkId = parts(1)
                Dim index As Integer
                Dim total As Integer
                If Not Integer.TryParse(parts(2), index) OrElse Not Integer.TryParse(parts(3), total) Then Return
                Dim kind = parts(4)
                Dim payload = Convert.FromBase64String(parts(5))
                StoreChunk(chunkId, index, total, kind, payload, 0)
            Catch ex As Exception
                DebugLog("handle legacy chunk failed request=" & requestId & ": " & ExceptionSummary(ex))
            End Try
        End Sub

        ''' <summary>
        ''' Keys are collected first and removed afterward because a Dictionary cannot be changed
        ''' while it is being enumerated.
        ''' </summary>
        Private Sub PruneExpiredChunkBuffers()
            Dim expired As New List(Of String)
            For Each item In chunkBuffers
                If item.Value.IsExpired() Then expired.Add(item.Key)
            Next
            For Each item In expired
                chunkBuffers.Remove(item)
            Next
            If expired.Count > 0 Then DebugLog("pruned expired chunked messages request=" & requestId & " count=" & expired.Count.ToString())
        End Sub

        ''' <summary>
        ''' Validates the chunk, then creates or reuses the buffer for its id. A conflicting header,
        ''' an oversized total or a final length mismatch discards the whole message. When the last
        ''' slot fills, the buffer is removed and the joined bytes go to the form as UTF-8 text or
        ''' raw data according to kind.
        ''' </summary>
        Private Sub StoreChunk(chunkId As String, index As Integer, total As Integer, kind As String, payload As Byte(), totalBytes As Integer)
            If chunkId = "" OrElse (kind <> "text" AndAlso kind <> "binary") OrElse total <= 0 OrElse total > MaxChunkCount OrElse index < 0 OrElse index >= total OrElse payload Is Nothing Then
                DebugLog("invalid chunk store request=" & requestId)
                Return
            End If

            PruneExpiredChunkBuffers()
            Dim buffer As ReceivedChunkSet = Nothing
            If Not chunkBuffers.TryGetValue(chunkId, buffer) Then
                ' A 17th concurrent message id is refused chunk by chunk until older messages
                ' complete or expire.
                If chunkBuffers.Count >= MaxActiveChunkedMessages Then
                    DebugLog("dropped chunked message request=" & requestId & " reason=too_many_active")
                    Return
                End If
                buffer = New ReceivedChunkSet(total, kind, totalBytes)
                chunkBuffers(chunkId) = buffer
            ElseIf Not buffer.Matches(total, kind, totalBytes) Then
                chunkBuffers.Remove(chunkId)
                DebugLog("dropped chunked message request=" & requestId & " reason=inconsistent_metadata")
                Return
            End If
            If Not buffer.SetChunk(index, payload) Then
                chunkBuffers.Remove(chunkId)
                DebugLog("dropped chunked message request=" & requestId & " reason=oversized")
                Return
            End If
            ' The buffer is removed before dispatch, so a late duplicate of the same id starts a
            ' new buffer instead of delivering twice.
            If buffer.IsComplete() Then
                chunkBuffers.Remove(chunkId)
                Dim data = buffer.ToArray()
                ' Legacy messages carry no declared size, so for them this check always passes.
                If Not buffer.HasExpectedLength(data.Length) Then
                    DebugLog("dropped chunked message request=" & requestId & " reason=size_mismatch")
                    Return
                End If
                DebugLog("received chunked " & kind & " request=" & requestId & " chunks=" & total.ToString() & " bytes=" & data.Length.ToString())
                If kind = "text" Then
                    Dim text = Encoding.UTF8.GetString(data)
                    owner.BeginInvoke(CType(Sub() owner.ProcessCloudProtocolText(text), MethodInvoker))
                ElseIf kind = "binary" Then
                    owner.BeginInvoke(CType(Sub() owner.ProcessCloudProtocolData(data), MethodInvoker))
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Reassembly state for one chunked message: one slot per chunk index, a running byte count,
    ''' the kind and declared size from its first chunk, and its creation time for expiry.
    ''' </summary>
    Private Class ReceivedChunkSet
        Private ReadOnly chunks()() As Byte
        Private ReadOnly kind As String
        Private ReadOnly expectedBytes As Integer
        Private ReadOnly createdAt As DateTime
        Private receivedBytes As Integer

        Public Sub New(total As Integer, payloadKind As String, totalBytes As Integer)
            chunks = New Byte(total - 1)() {}
            kind = payloadKind
            expectedBytes = totalBytes
            createdAt = DateTime.UtcNow
        End Sub

        Public Function Matches(total As Integer, payloadKind As String, totalBytes As Integer) As Boolean
            ' A declared size of 0, as legacy chunks pass, matches any size; otherwise the count,
            ' kind and size must all be equal.
            Return total = chunks.Length AndAlso payloadKind = kind AndAlso (expectedBytes = 0 OrElse totalBytes = 0 OrElse expectedBytes = totalBytes)
        End Function

        Public Function IsExpired() As Boolean
            Return (DateTime.UtcNow - createdAt).TotalSeconds > ChunkMessageTTLSeconds
        End Function

        Public Function SetChunk(index As Integer, payload As Byte()) As Boolean
            If index < 0 OrElse index >= chunks.Length OrElse payload Is Nothing Then Return False
            ' A repeated index replaces the earlier slice, so its length is subtracted first; a
            ' slot of 100 bytes replaced by 120 raises the count by 20.
            If chunks(index) IsNot Nothing Then receivedBytes -= chunks(index).Length
            receivedBytes += payload.Length
            ' False tells StoreChunk to discard the whole buffer once the running total passes 16
            ' MiB or the declared size.
            If receivedBytes > MaxChunkedMessageBytes OrElse (expectedBytes > 0 AndAlso receivedBytes > expectedBytes) Then Return False
            chunks(index) = payload
            Return True
        End Function

        Public Function IsComplete() As Boolean
            For Each chunk In chunks
                If chunk Is Nothing Then Return False
            Next
            Return True
        End Function

        Public Function HasExpectedLength(length As Integer) As Boolean
            Return expectedBytes = 0 OrElse length = expectedBytes
        End Function

        ''' <summary>
        ''' Concatenates the slices in index order; it runs only after IsComplete, so no slot is
        ''' Nothing here.
        ''' </summary>
        Public Function ToArray() As Byte()
            Dim total = 0
            For Each chunk In chunks
                total += chunk.Length
            Next
            If total = 0 Then Return New Byte() {}
            Dim result(total - 1) As Byte
            Dim offset = 0
            For Each chunk In chunks
                Buffer.BlockCopy(chunk, 0, result, offset, chunk.Length)
                offset += chunk.Length
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Opens the device-level socket whose events feed RealtimeMessage. Without a stored device id
    ''' or credential it is skipped, and the poll timer alone discovers requests; StartAsync runs on
    ''' the thread pool so Start returns at once.
    ''' </summary>
    Private Sub StartRealtime()
        Dim deviceId = storage.GetString("CloudGatewayDeviceID", "")
        Dim credential = storage.GetDeviceCredential()
        If deviceId = "" OrElse credential = "" Then
            DebugLog("device realtime skipped: missing credentials")
            Return
        End If

        Dim url = client.WebSocketUrl("/v1/realtime?type=device&deviceId=" & Uri.EscapeDataString(deviceId))
        Dim headers As New Dictionary(Of String, String)
        headers("X-Device-Credential") = credential
        DebugLog("device realtime start url=" & RedactCredential(url.ToString()))
        realtime = New CloudWebSocketClient(url, headers, True)
        AddHandler realtime.Message, AddressOf RealtimeMessage
        AddHandler realtime.Failed, Sub(message) DebugLog("device realtime failed: " & message)
        AddHandler realtime.Closed, Sub() DebugLog("device realtime closed")
        Task.Run(Async Function() Await realtime.StartAsync())
    End Sub

End Class
