Imports System.Net.Security
Imports System.Security.Authentication
Imports WebSocketSharp

''' <summary>
''' A websocket to the cloud gateway (ws or wss), on websocket-sharp. Text messages arrive through
''' Message; errors through Failed; every end of the connection through Closed. With reconnect set,
''' the socket is opened again a few seconds after it ends, until Close is called.
''' </summary>
Public Class CloudWebSocketClient

    Private Const ReconnectDelayMilliseconds As Integer = 5000

    Private ReadOnly url As String
    Private ReadOnly reconnect As Boolean
    Private socket As WebSocketSharp.WebSocket
    Private stopped As Boolean

    Public Event Message(message As String)
    Public Event Failed(message As String)
    Public Event Closed()

    ''' <summary>
    ''' websocket-sharp sends no custom handshake headers, so each header travels in the query
    ''' instead: X-Device-Id as deviceId, X-Device-Credential as deviceCredential, any other under
    ''' its own name.
    ''' </summary>
    Public Sub New(socketUrl As Uri, headers As Dictionary(Of String, String), reconnectOnClose As Boolean)
        Dim query = socketUrl.Query.TrimStart("?"c)
        If headers IsNot Nothing Then
            For Each pair In headers
                Dim name = pair.Key
                If name = "X-Device-Id" Then name = "deviceId"
                If name = "X-Device-Credential" Then name = "deviceCredential"
                query &= If(query = "", "", "&") & Uri.EscapeDataString(name) & "=" & Uri.EscapeDataString(If(pair.Value, ""))
            Next
        End If
        Dim builder As New UriBuilder(socketUrl)
        builder.Query = query
        url = builder.Uri.AbsoluteUri
        reconnect = reconnectOnClose
    End Sub

    ''' <summary>
    ''' Ends True when the socket opened; a failure is also reported through Failed and Closed.
    ''' </summary>
    Public Function StartAsync() As Task(Of Boolean)
        Return Task.Run(AddressOf Connect)
    End Function

    ''' <summary>
    ''' Completes when the text is sent; faults when the socket is not open.
    ''' </summary>
    Public Function SendTextAsync(text As String) As Task
        Dim current = socket
        Return Task.Run(Sub()
                            If current Is Nothing OrElse current.ReadyState <> WebSocketState.Open Then Throw New InvalidOperationException("The websocket is not open.")
                            current.Send(text)
                        End Sub)
    End Function

    ''' <summary>
    ''' Ends the connection without waiting for the server and stops any reconnecting.
    ''' </summary>
    Public Sub Close()
        stopped = True
        Dim current = socket
        If current IsNot Nothing Then current.CloseAsync()
    End Sub

    Private Function Connect() As Boolean
        If stopped Then Return False
        Dim ws As New WebSocketSharp.WebSocket(url)
        If ws.IsSecure Then
            ws.SslConfiguration.EnabledSslProtocols = SslProtocols.Tls12
            ' websocket-sharp accepts any certificate unless told otherwise; the gateway's must be
            ' trusted by the system.
            ws.SslConfiguration.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None
        End If
        AddHandler ws.OnMessage, Sub(sender, e)
                                     If e.IsText Then RaiseEvent Message(e.Data)
                                 End Sub
        AddHandler ws.OnError, Sub(sender, e) RaiseEvent Failed(e.Message)
        ' websocket-sharp reports a failed connect only as a close, with the reason.
        Dim closeReason = ""
        AddHandler ws.OnClose, Sub(sender, e)
                                   closeReason = e.Reason
                                   SocketClosed(ws)
                               End Sub
        socket = ws
        Try
            ws.Connect()
        Catch ex As Exception
            closeReason = ex.Message
        End Try
        If ws.ReadyState <> WebSocketState.Open Then
            RaiseEvent Failed("The websocket did not open: " & closeReason)
            SocketClosed(ws)
            Return False
        End If
        If stopped Then ws.CloseAsync()
        Return Not stopped
    End Function

    ''' <summary>
    ''' Runs once per socket, whether it closed or never opened; a socket already handled or
    ''' replaced by a reconnect is ignored.
    ''' </summary>
    Private Sub SocketClosed(ws As WebSocketSharp.WebSocket)
        SyncLock Me
            If ws IsNot socket Then Return
            socket = Nothing
        End SyncLock
        RaiseEvent Closed()
        If reconnect AndAlso Not stopped Then
            Task.Delay(ReconnectDelayMilliseconds).ContinueWith(Sub(t) Connect())
        End If
    End Sub

End Class
