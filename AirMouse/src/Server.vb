Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' The phone's TCP server. Each client is read on its own thread; what it sends is split on
''' EOFChar and each message raised as serverGotMessage. Strings go out with EOFChar appended, raw
''' data as it is. Events are raised on the thread that created the server (the form's), so
''' handlers may touch the form.
''' </summary>
Public Class Server

    Public Event serverGotMessage(data As String)
    Public Event connectionStatusChanged(isConnected As Boolean, message As String, clientObj As ClientObject)

    Private listener As TcpListener
    Private ReadOnly clients As New List(Of ClientObject)
    Private ReadOnly context As SynchronizationContext = SynchronizationContext.Current

    Public Sub startServer(port As Integer)
        If listener IsNot Nothing Then listener.Stop()
        Try
            listener = New TcpListener(IPAddress.Any, port)
            listener.Start()
            listener.BeginAcceptTcpClient(AddressOf acceptClient, listener)
        Catch ex As Exception
            debugPrint("TCP server could not listen on " & port & ": " & ex.Message)
        End Try
    End Sub

    Private Sub acceptClient(ar As IAsyncResult)
        Dim l As TcpListener = CType(ar.AsyncState, TcpListener)
        Dim clientObj As New ClientObject()
        Try
            clientObj.client = l.EndAcceptTcpClient(ar)
            l.BeginAcceptTcpClient(AddressOf acceptClient, l)
        Catch ex As Exception
            ' The listener was stopped.
            If clientObj.client Is Nothing Then Return
        End Try
        SyncLock clients
            clients.Add(clientObj)
        End SyncLock
        raise(Sub() RaiseEvent connectionStatusChanged(True, "Connected", clientObj))
        Dim reader As New Thread(Sub() readClient(clientObj))
        reader.IsBackground = True
        reader.Start()
    End Sub

    Private Sub readClient(clientObj As ClientObject)
        Dim state As StateObject = clientObj.state
        Try
            Dim stream As NetworkStream = clientObj.client.GetStream()
            Do
                Dim count As Integer = stream.Read(state.buffer, 0, state.buffer.Length)
                If count <= 0 Then Exit Do
                Dim chars(state.decoder.GetCharCount(state.buffer, 0, count) - 1) As Char
                state.decoder.GetChars(state.buffer, 0, count, chars, 0)
                state.sb.Append(chars)
                Dim messages As String() = state.sb.ToString().Split(EOFChar(0))
                For i As Integer = 0 To messages.Length - 2
                    Dim message As String = messages(i)
                    If message <> "" Then raise(Sub() RaiseEvent serverGotMessage(message))
                Next
                state.sb.Clear().Append(messages(messages.Length - 1))
            Loop
        Catch ex As Exception
        End Try
        SyncLock clients
            clients.Remove(clientObj)
        End SyncLock
        ' Closed only after the handlers ran: the one for its connect reads its remote address.
        raise(Sub()
                  RaiseEvent connectionStatusChanged(False, "Disconnected", clientObj)
                  clientObj.client.Close()
              End Sub)
    End Sub

    Private Sub raise(e As Action)
        If context Is Nothing Then
            e()
        Else
            context.Post(Sub(o) e(), Nothing)
        End If
    End Sub

    Public Function hasConnection() As Boolean
        SyncLock clients
            Return clients.Count > 0
        End SyncLock
    End Function

    Public Sub sendStringToAllClients(s As String)
        sendDataToAllClients(Encoding.UTF8.GetBytes(s & EOFChar))
    End Sub

    Public Sub sendDataToAllClients(b As Byte())
        SyncLock clients
            For Each clientObj In clients
                Try
                    clientObj.client.GetStream().Write(b, 0, b.Length)
                Catch ex As Exception
                    ' Its reader notices the broken connection and removes it.
                End Try
            Next
        End SyncLock
    End Sub

    Public Sub disconnectClients()
        SyncLock clients
            ' Each reader then sees the end and removes its client.
            For Each clientObj In clients
                Try
                    clientObj.client.Client.Shutdown(SocketShutdown.Both)
                Catch ex As Exception
                End Try
            Next
        End SyncLock
    End Sub

End Class

''' <summary>One phone connected to the TCP server.</summary>
Public Class ClientObject
    Public client As TcpClient
    Public state As New StateObject()
End Class

''' <summary>A client's read state: the receive buffer and the text of a message not yet ended.</summary>
Public Class StateObject
    Public buffer(8191) As Byte
    Public decoder As Decoder = Encoding.UTF8.GetDecoder()
    Public sb As New StringBuilder()
End Class
