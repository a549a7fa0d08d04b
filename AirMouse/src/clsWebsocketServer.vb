Imports System.Threading
Imports WebSocketSharp
Imports WebSocketSharp.Server

''' <summary>
''' The phone's WebSocket server (path "/"). A text frame is split on EOFChar and each message raised
''' as webSocketServerGotMessage; strings go out as text frames with EOFChar appended, raw data as
''' binary frames. Events are raised on the thread that created the server (the form's).
''' </summary>
Public Class clsWebsocketServer

    Public Event webSocketServerGotMessage(data As String)
    Public Event webSocketConnectionStatusChanged(isConnected As Boolean, message As String)

    Private server As WebSocketServer
    ''' <summary>
    ''' Captured when the server object is created; if that thread has no SynchronizationContext,
    ''' raise runs handlers directly on the library's own threads.
    ''' </summary>
    Private ReadOnly context As SynchronizationContext = SynchronizationContext.Current

    Public Sub startServer(port As Integer)
        ' Restarting on a new port stops the previous listener first.
        If server IsNot Nothing Then server.Stop()
        Try
            server = New WebSocketServer(port)
            server.AddWebSocketService(Of PhoneSession)("/", Function() New PhoneSession(Me))
            server.Start()
        Catch ex As Exception
            debugPrint("WebSocket server could not listen on " & port & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing while the server is missing or not listening, so hasConnection is False and
    ''' the send and disconnect methods do nothing.
    ''' </summary>
    Private Function sessions() As WebSocketSessionManager
        If server Is Nothing OrElse Not server.IsListening Then Return Nothing
        Return server.WebSocketServices("/").Sessions
    End Function

    Public Function hasConnection() As Boolean
        Return sessions() IsNot Nothing AndAlso sessions().Count > 0
    End Function

    Public Sub sendStringToAllClients(s As String)
        If hasConnection() Then sessions().Broadcast(s & EOFChar)
    End Sub

    Public Sub sendDataToAllClients(b As Byte())
        If hasConnection() Then sessions().Broadcast(b)
    End Sub

    Public Sub disconnectClients()
        If Not hasConnection() Then Return
        ' The IDs are copied to a list first, so closing sessions does not alter the sequence
        ' being enumerated.
        For Each id As String In sessions().IDs.ToList()
            sessions().CloseSession(id)
        Next
    End Sub

    Private Sub raise(e As Action)
        If context Is Nothing Then
            e()
        Else
            ' Post returns at once; the event is raised later on the captured context's thread.
            context.Post(Sub(o) e(), Nothing)
        End If
    End Sub

    Private Sub gotStatus(isConnected As Boolean, message As String)
        raise(Sub() RaiseEvent webSocketConnectionStatusChanged(isConnected, message))
    End Sub

    Private Sub gotFrame(data As String)
        ' Only the first character of EOFChar splits; empty pieces, such as the one after a
        ' trailing separator, are skipped, e.g. "A" & EOFChar & "B" & EOFChar raises A, then B.
        For Each part As String In data.Split(EOFChar(0))
            ' Each pass has its own local, which its posted lambda raises later.
            Dim message As String = part
            If message <> "" Then raise(Sub() RaiseEvent webSocketServerGotMessage(message))
        Next
    End Sub

    Private Class PhoneSession
        Inherits WebSocketBehavior

        Private ReadOnly owner As clsWebsocketServer

        Public Sub New(owner As clsWebsocketServer)
            Me.owner = owner
        End Sub

        Protected Overrides Sub OnOpen()
            owner.gotStatus(True, "Connected")
        End Sub

        Protected Overrides Sub OnMessage(e As MessageEventArgs)
            owner.gotFrame(e.Data)
        End Sub

        ''' <summary>
        ''' Each session reports alone, so one client closing reports Disconnected even while others
        ''' stay connected.
        ''' </summary>
        Protected Overrides Sub OnClose(e As CloseEventArgs)
            owner.gotStatus(False, "Disconnected")
        End Sub
    End Class

End Class
