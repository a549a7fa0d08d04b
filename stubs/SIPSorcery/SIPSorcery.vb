' Stand-in for the SIPSorcery library's WebRTC peer connection (namespace SIPSorcery.Net): only the
' types and members that AirMouse/src/CloudWebRTCServer.vb calls. It answers an offer, and its
' data channels are carried over one loopback TCP connection instead of ICE/DTLS/SCTP.
'
' How a test plays the phone:
'  1. Send any SDP offer (it must start with "v=0"; an "a=mid:" line, if present, is echoed).
'  2. The device side answers. setLocalDescription(answer) starts a listener on 127.0.0.1 on a free
'     port and announces it through onicecandidate as one host candidate:
'       candidate:1 1 tcp 2128609279 127.0.0.1 <port> typ host tcptype passive
'     (with iceTransportPolicy relay no candidate is announced and nothing listens).
'  3. The phone connects one TCP connection to that address; the listener then stops. The device
'     side only listens, but as ICE checks need a candidate pair, the connection carries nothing
'     (and the peer stays connecting) until one of the phone's candidates has been added
'     (addIceCandidate); their addresses are not used.
'
' Framing on that connection, both directions (integers big-endian):
'   byte 0      kind: 1 = open channel, 2 = text message, 3 = binary message, 4 = close channel
'   bytes 1-2   channel id (unsigned 16-bit), chosen by the phone when it opens the channel
'   bytes 3-6   payload length (signed 32-bit, 0 to 16 MiB)
'   payload     open: the channel's label in UTF-8; text: UTF-8; binary: raw bytes; close: empty
' The phone opens a channel (ondatachannel fires with its label) before sending on it; the device
' side sends on a channel with the same id. A message for an unknown id is dropped. When the TCP
' connection ends, every channel closes (onclose) and the peer goes disconnected; close() on the
' device side closes the connection.

Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks

Namespace SIPSorcery.Net

    Public Enum RTCIceTransportPolicy
        all
        relay
    End Enum

    Public Enum RTCSdpType
        offer
        answer
    End Enum

    Public Enum RTCSignalingState
        stable
        have_remote_offer
        closed
    End Enum

    Public Enum RTCIceGatheringState
        [new]
        gathering
        complete
    End Enum

    Public Enum RTCIceConnectionState
        [new]
        checking
        connected
        disconnected
        closed
    End Enum

    Public Enum RTCPeerConnectionState
        [new]
        connecting
        connected
        disconnected
        failed
        closed
    End Enum

    Public Enum DataChannelPayloadProtocols
        WebRTC_String
        WebRTC_Binary
    End Enum

    Public Class RTCIceServer
        Public urls As String
        Public username As String
        Public credential As String
    End Class

    Public Class RTCConfiguration
        Public iceServers As List(Of RTCIceServer)
        Public iceTransportPolicy As RTCIceTransportPolicy
    End Class

    Public Class RTCSessionDescriptionInit
        Public type As RTCSdpType
        Public sdp As String
    End Class

    Public Class RTCAnswerOptions
    End Class

    Public Class RTCIceCandidateInit
        Public candidate As String
        Public sdpMid As String
        Public sdpMLineIndex As UShort
    End Class

    Public Class RTCIceCandidate
        Private ReadOnly line As String

        Friend Sub New(candidateLine As String)
            line = candidateLine
        End Sub

        Public Overrides Function ToString() As String
            Return line
        End Function
    End Class

    Public Class RTCDataChannel
        Private ReadOnly peer As RTCPeerConnection
        Private ReadOnly id As UShort
        Private ReadOnly channelLabel As String

        Public Event onmessage(channel As RTCDataChannel, protocol As DataChannelPayloadProtocols, data As Byte())
        Public Event onclose()

        Friend Sub New(owner As RTCPeerConnection, channelId As UShort, name As String)
            peer = owner
            id = channelId
            channelLabel = name
        End Sub

        Public ReadOnly Property label As String
            Get
                Return channelLabel
            End Get
        End Property

        Public Sub send(message As String)
            Dim bytes = Encoding.UTF8.GetBytes(If(message, ""))
            peer.SendFrame(RTCPeerConnection.FrameText, id, bytes, 0, bytes.Length)
        End Sub

        Public Sub send(data As Byte(), offset As Integer, count As Integer)
            peer.SendFrame(RTCPeerConnection.FrameBinary, id, data, offset, count)
        End Sub

        Friend Sub Deliver(protocol As DataChannelPayloadProtocols, data As Byte())
            RaiseEvent onmessage(Me, protocol, data)
        End Sub

        Friend Sub Closed()
            RaiseEvent onclose()
        End Sub
    End Class

    Public Class RTCPeerConnection
        Friend Const FrameOpen As Byte = 1
        Friend Const FrameText As Byte = 2
        Friend Const FrameBinary As Byte = 3
        Friend Const FrameClose As Byte = 4
        Private Const MaxPayload As Integer = 16 * 1024 * 1024

        Private ReadOnly config As RTCConfiguration
        Private ReadOnly channels As New Dictionary(Of UShort, RTCDataChannel)
        Private ReadOnly writeLock As New Object
        Private remoteOffer As String
        Private listener As TcpListener
        Private connection As TcpClient
        Private stream As NetworkStream
        Private isClosed As Boolean
        Private ReadOnly remoteCandidateAdded As New Threading.ManualResetEventSlim(False)
        Private state As RTCSignalingState = RTCSignalingState.stable

        Public Event onicecandidate(candidate As RTCIceCandidate)
        Public Event onsignalingstatechange()
        Public Event oniceconnectionstatechange(state As RTCIceConnectionState)
        Public Event onicegatheringstatechange(state As RTCIceGatheringState)
        Public Event onconnectionstatechange(state As RTCPeerConnectionState)
        Public Event ondatachannel(channel As RTCDataChannel)

        Public Sub New(configuration As RTCConfiguration)
            config = If(configuration, New RTCConfiguration())
        End Sub

        Public ReadOnly Property signalingState As RTCSignalingState
            Get
                Return state
            End Get
        End Property

        Public Sub setRemoteDescription(init As RTCSessionDescriptionInit)
            If init Is Nothing OrElse init.type <> RTCSdpType.offer OrElse init.sdp Is Nothing OrElse Not init.sdp.StartsWith("v=0") Then
                Throw New ArgumentException("The remote description is not an SDP offer.")
            End If
            remoteOffer = init.sdp
            SetSignalingState(RTCSignalingState.have_remote_offer)
        End Sub

        ''' <summary>
        ''' One application (data channel) section, echoing the offer's mid, with fresh ICE
        ''' credentials. Candidates follow through onicecandidate.
        ''' </summary>
        Public Function createAnswer(options As RTCAnswerOptions) As RTCSessionDescriptionInit
            If remoteOffer Is Nothing Then Throw New InvalidOperationException("createAnswer needs a remote offer.")
            Dim mid = "0"
            For Each line In remoteOffer.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If line.StartsWith("a=mid:") Then
                    mid = line.Substring(6).Trim()
                    Exit For
                End If
            Next
            Dim random = Guid.NewGuid().ToString("N")
            Dim sdp As New StringBuilder()
            sdp.Append("v=0" & vbCrLf)
            sdp.Append("o=- " & DateTime.UtcNow.Ticks.ToString() & " 1 IN IP4 127.0.0.1" & vbCrLf)
            sdp.Append("s=-" & vbCrLf)
            sdp.Append("t=0 0" & vbCrLf)
            sdp.Append("a=group:BUNDLE " & mid & vbCrLf)
            sdp.Append("m=application 9 UDP/DTLS/SCTP webrtc-datachannel" & vbCrLf)
            sdp.Append("c=IN IP4 0.0.0.0" & vbCrLf)
            sdp.Append("a=ice-ufrag:" & random.Substring(0, 8) & vbCrLf)
            sdp.Append("a=ice-pwd:" & random.Substring(8, 24) & vbCrLf)
            sdp.Append("a=setup:active" & vbCrLf)
            sdp.Append("a=mid:" & mid & vbCrLf)
            sdp.Append("a=sctp-port:5000" & vbCrLf)
            Return New RTCSessionDescriptionInit With {.type = RTCSdpType.answer, .sdp = sdp.ToString()}
        End Function

        ''' <summary>
        ''' Applying the answer starts gathering: the loopback listener, its host candidate, then the
        ''' wait for the phone's connection, all on a background task.
        ''' </summary>
        Public Function setLocalDescription(init As RTCSessionDescriptionInit) As Task
            If init Is Nothing OrElse init.type <> RTCSdpType.answer OrElse remoteOffer Is Nothing Then
                Return Task.FromException(New InvalidOperationException("The local description must be an answer to a remote offer."))
            End If
            SetSignalingState(RTCSignalingState.stable)
            If config.iceTransportPolicy <> RTCIceTransportPolicy.relay Then
                listener = New TcpListener(IPAddress.Loopback, 0)
                listener.Start()
            End If
            Task.Run(AddressOf GatherAndAccept)
            Return Task.CompletedTask
        End Function

        Public Sub addIceCandidate(init As RTCIceCandidateInit)
            ' The phone connects to this side's candidate; one of its own only lets the connection
            ' go on (see the top of this file).
            If init IsNot Nothing AndAlso Not String.IsNullOrEmpty(init.candidate) Then remoteCandidateAdded.Set()
        End Sub

        Public Sub close()
            Dim open As List(Of RTCDataChannel)
            SyncLock channels
                If isClosed Then Return
                isClosed = True
                open = New List(Of RTCDataChannel)(channels.Values)
                channels.Clear()
            End SyncLock
            remoteCandidateAdded.Set()
            Try
                If listener IsNot Nothing Then listener.Stop()
                If connection IsNot Nothing Then connection.Close()
            Catch ex As Exception
            End Try
            For Each channel In open
                channel.Closed()
            Next
            SetSignalingState(RTCSignalingState.closed)
            RaiseEvent oniceconnectionstatechange(RTCIceConnectionState.closed)
            RaiseEvent onconnectionstatechange(RTCPeerConnectionState.closed)
        End Sub

        Friend Sub SendFrame(kind As Byte, id As UShort, payload As Byte(), offset As Integer, count As Integer)
            Dim s = stream
            If s Is Nothing OrElse isClosed Then Throw New InvalidOperationException("The data channel is not connected.")
            Dim header(6) As Byte
            header(0) = kind
            header(1) = CByte(id >> 8)
            header(2) = CByte(id And &HFF)
            header(3) = CByte((count >> 24) And &HFF)
            header(4) = CByte((count >> 16) And &HFF)
            header(5) = CByte((count >> 8) And &HFF)
            header(6) = CByte(count And &HFF)
            SyncLock writeLock
                s.Write(header, 0, header.Length)
                If count > 0 Then s.Write(payload, offset, count)
            End SyncLock
        End Sub

        Private Sub SetSignalingState(newState As RTCSignalingState)
            state = newState
            RaiseEvent onsignalingstatechange()
        End Sub

        Private Sub GatherAndAccept()
            RaiseEvent onicegatheringstatechange(RTCIceGatheringState.gathering)
            If listener IsNot Nothing Then
                Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
                RaiseEvent onicecandidate(New RTCIceCandidate("candidate:1 1 tcp 2128609279 127.0.0.1 " & port.ToString() & " typ host tcptype passive"))
            End If
            RaiseEvent onicegatheringstatechange(RTCIceGatheringState.complete)
            If listener Is Nothing Then Return

            RaiseEvent onconnectionstatechange(RTCPeerConnectionState.connecting)
            Try
                connection = listener.AcceptTcpClient()
                listener.Stop()
                connection.NoDelay = True
                stream = connection.GetStream()
            Catch ex As Exception
                ' close() stopped the listener.
                Return
            End Try
            remoteCandidateAdded.Wait()
            If isClosed Then
                connection.Close()
                Return
            End If
            RaiseEvent oniceconnectionstatechange(RTCIceConnectionState.connected)
            RaiseEvent onconnectionstatechange(RTCPeerConnectionState.connected)
            ReadFrames()
        End Sub

        Private Sub ReadFrames()
            Try
                Dim header(6) As Byte
                While ReadExactly(header, header.Length)
                    Dim kind = header(0)
                    Dim id = CUShort((CInt(header(1)) << 8) Or header(2))
                    Dim length = (CInt(header(3)) << 24) Or (CInt(header(4)) << 16) Or (CInt(header(5)) << 8) Or header(6)
                    If length < 0 OrElse length > MaxPayload Then Exit While
                    Dim payload(length - 1) As Byte
                    If length > 0 AndAlso Not ReadExactly(payload, length) Then Exit While

                    Dim channel As RTCDataChannel = Nothing
                    Select Case kind
                        Case FrameOpen
                            channel = New RTCDataChannel(Me, id, Encoding.UTF8.GetString(payload))
                            SyncLock channels
                                channels(id) = channel
                            End SyncLock
                            RaiseEvent ondatachannel(channel)
                        Case FrameText, FrameBinary
                            SyncLock channels
                                channels.TryGetValue(id, channel)
                            End SyncLock
                            If channel IsNot Nothing Then channel.Deliver(If(kind = FrameText, DataChannelPayloadProtocols.WebRTC_String, DataChannelPayloadProtocols.WebRTC_Binary), payload)
                        Case FrameClose
                            SyncLock channels
                                If channels.TryGetValue(id, channel) Then channels.Remove(id)
                            End SyncLock
                            If channel IsNot Nothing Then channel.Closed()
                    End Select
                End While
            Catch ex As Exception
            End Try
            Disconnected()
        End Sub

        Private Function ReadExactly(buffer As Byte(), count As Integer) As Boolean
            Dim offset = 0
            While offset < count
                Dim read = stream.Read(buffer, offset, count - offset)
                If read <= 0 Then Return False
                offset += read
            End While
            Return True
        End Function

        Private Sub Disconnected()
            Dim open As List(Of RTCDataChannel)
            SyncLock channels
                If isClosed Then Return
                open = New List(Of RTCDataChannel)(channels.Values)
                channels.Clear()
            End SyncLock
            Try
                connection.Close()
            Catch ex As Exception
            End Try
            For Each channel In open
                channel.Closed()
            Next
            ' A channel's close handler may have closed the peer already.
            If isClosed Then Return
            RaiseEvent oniceconnectionstatechange(RTCIceConnectionState.disconnected)
            RaiseEvent onconnectionstatechange(RTCPeerConnectionState.disconnected)
        End Sub
    End Class

End Namespace
