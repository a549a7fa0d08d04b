' Shared by the stand-in programs for iTunes, Spotify and PowerPoint (stubs/iTunesLib,
' stubs/SpotifyAPI, stubs/PowerPoint link this file): the program holds its state and answers
' one text line per loopback TCP connection; the stand-in library classes, running inside
' AirMouse, ask it over that connection.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Friend Module LineServer

    ''' <summary>The port named by the environment variable, else the default.</summary>
    Public Function portFor(ByVal envVar As String, ByVal defaultPort As Integer) As Integer
        Dim value As String = Environment.GetEnvironmentVariable(envVar)
        If value <> "" Then Return CInt(value)
        Return defaultPort
    End Function

    ''' <summary>Answers each connection's one request line with answer(line); never returns.</summary>
    Public Sub serve(ByVal port As Integer, ByVal answer As Func(Of String, String))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim writer As New StreamWriter(stream)
                Dim request As String = reader.ReadLine()
                If request IsNot Nothing Then
                    writer.Write(answer(request) & vbLf)
                    writer.Flush()
                End If
            End Using
        Loop
    End Sub

    ''' <summary>Sends one request line and returns the answer line.</summary>
    Public Function ask(ByVal port As Integer, ByVal request As String) As String
        Using client As New TcpClient()
            client.Connect(IPAddress.Loopback, port)
            Dim stream As NetworkStream = client.GetStream()
            Dim writer As New StreamWriter(stream)
            writer.Write(request & vbLf)
            writer.Flush()
            Return New StreamReader(stream).ReadLine()
        End Using
    End Function

End Module
