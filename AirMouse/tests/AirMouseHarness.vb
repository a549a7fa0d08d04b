Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

' Every test starts its own AirMouse, and the WebSocket port is fixed: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts AirMouse.exe under Mono as its users run it: a fresh HOME holding a seeded user.config,
''' the desktop stand-in's files in a temp folder, MONO_IOMAP=all and the caller's DISPLAY. Ready
''' once its TCP port listens; killed on Dispose.
''' </summary>
Public Class AirMouseHarness
    Implements IDisposable

    Public Shared ReadOnly EOF As String = Chr(4)
    Public Shared ReadOnly EOR As String = Chr(30)

    ' CodeBase, not Location: the runner shadow-copies the test assembly.
    Public Shared ReadOnly ExePath As String = If(Environment.GetEnvironmentVariable("AIRMOUSE_EXE"),
        Path.GetFullPath(Path.Combine(Path.GetDirectoryName(New Uri(GetType(AirMouseHarness).Assembly.CodeBase).LocalPath), "..", "..", "..", "..", "src", "bin", "Debug", "net48", "AirMouse.exe")))

    ''' <summary>The stand-in server's certificate (stubs/StandInServer/start.sh makes it).</summary>
    Public Shared ReadOnly StandInCert As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(New Uri(GetType(AirMouseHarness).Assembly.CodeBase).LocalPath), "..", "..", "..", "..", "..", "stubs", "StandInServer", "run", "localhost.crt"))

    ''' <summary>As start-airmouse.sh runs it, AirMouse runs on a copy of the Mono runtime named
    ''' AirMouse: Mono names another process after its runtime file, and the single-instance check
    ''' looks for processes of that name.</summary>
    Public Shared ReadOnly Runtime As String = Path.Combine(Path.GetTempPath(), "airmouse-bin", "AirMouse")

    Public ReadOnly Port As Integer
    Public ReadOnly TempDir As String
    Public ReadOnly HomeDir As String
    Public ReadOnly User32Log As String
    Public ReadOnly DesktopFile As String
    Public ReadOnly OutputFile As String
    Private proc As Process
    Private startInfo As ProcessStartInfo

    ''' <summary>settings: user settings by name, over the defaults below. desktop: the lines of
    ''' AIRMOUSE_DESKTOP ("handle,pid,title", foreground first). env: more environment variables
    ''' (e.g. the stand-in players' ports). standIn: the stand-in server's certificate is trusted in
    ''' the fresh HOME, and an xdg-open first on PATH fetches the page it is given, as a browser would.
    ''' noConfig: no user.config is seeded (settings is ignored); AirMouse listens on its default port.</summary>
    Public Sub New(Optional settings As IDictionary(Of String, String) = Nothing, Optional desktop As String = "", Optional env As IDictionary(Of String, String) = Nothing, Optional standIn As Boolean = False, Optional noConfig As Boolean = False)
        If Not File.Exists(ExePath) Then Throw New FileNotFoundException("AirMouse.exe not built", ExePath)
        Port = If(noConfig, 9099, freePortPair())
        TempDir = Path.Combine(Path.GetTempPath(), "airmouse-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        HomeDir = Path.Combine(TempDir, "home")
        User32Log = Path.Combine(TempDir, "user32.log")
        DesktopFile = Path.Combine(TempDir, "desktop.txt")
        OutputFile = Path.Combine(TempDir, "out.log")
        Directory.CreateDirectory(HomeDir)
        File.WriteAllText(DesktopFile, desktop)

        Dim values As New Dictionary(Of String, String) From {
            {"EmailAddress", "phone@example.com"}, {"ServerPort", Port.ToString()}, {"Pass", ""},
            {"BonjourEnabled", "False"}, {"UseIP", "0"},
            {"PointerSpeed", "5"}, {"PointerAcceleration", "5"}, {"ScrollYSpeed", "5"}, {"ScrollXSpeed", "5"},
            {"PointerSpeedAirX", "5"}, {"PointerSpeedAirY", "5"}, {"PointerAccelerationAir", "5"}}
        If settings IsNot Nothing Then
            For Each kv In settings
                values(kv.Key) = kv.Value
            Next
        End If
        If Not noConfig Then writeUserConfig(values)

        If Not File.Exists(Runtime) Then
            Directory.CreateDirectory(Path.GetDirectoryName(Runtime))
            Process.Start("/bin/sh", "-c ""cp $(readlink -f $(command -v mono)) '" & Runtime & "'""").WaitForExit()
        End If
        Dim info As New ProcessStartInfo("/bin/sh", "-c ""exec '" & Runtime & "' AirMouse.exe > '" & OutputFile & "' 2>&1""")
        info.UseShellExecute = False
        info.WorkingDirectory = Path.GetDirectoryName(ExePath)
        info.EnvironmentVariables("HOME") = HomeDir
        info.EnvironmentVariables.Remove("XDG_DATA_HOME")
        info.EnvironmentVariables.Remove("XDG_CONFIG_HOME")
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("AIRMOUSE_USER32_LOG") = User32Log
        info.EnvironmentVariables("AIRMOUSE_DESKTOP") = DesktopFile
        If standIn Then
            Dim sync As New ProcessStartInfo("cert-sync", "--quiet --user '" & StandInCert & "'")
            sync.UseShellExecute = False
            sync.EnvironmentVariables("HOME") = HomeDir
            Process.Start(sync).WaitForExit()
            Dim opener = Path.Combine(TempDir, "bin", "xdg-open")
            Directory.CreateDirectory(Path.GetDirectoryName(opener))
            File.WriteAllText(opener, "#!/bin/sh" & vbLf & "exec curl -s -o /dev/null --cacert '" & StandInCert & "' ""$1""" & vbLf)
            Process.Start("chmod", "+x '" & opener & "'").WaitForExit()
            info.EnvironmentVariables("PATH") = Path.GetDirectoryName(opener) & ":" & info.EnvironmentVariables("PATH")
        End If
        If env IsNot Nothing Then
            For Each kv In env
                info.EnvironmentVariables(kv.Key) = kv.Value
            Next
        End If
        startInfo = info
        proc = Process.Start(info)
        waitListening()
    End Sub

    ''' <summary>Starts the program again in the same HOME (killed first if it still runs).</summary>
    Public Sub Restart()
        If Not proc.HasExited Then proc.Kill()
        proc.WaitForExit(10000)
        proc = Process.Start(startInfo)
        waitListening()
    End Sub

    Private Sub waitListening()
        Dim sw = Stopwatch.StartNew()
        While Not listening()
            If proc.HasExited Then Throw New Exception("AirMouse exited: " & Output())
            If sw.ElapsedMilliseconds > 60000 Then
                ' No Using ever gets this instance to dispose.
                Dim text = Output()
                Dispose()
                Throw New TimeoutException("AirMouse did not listen: " & text)
            End If
            Thread.Sleep(250)
        End While
    End Sub

    ''' <summary>Whether the TCP port is in LISTEN state, read from /proc so that no probe connection
    ''' reaches the program (its close would count as a phone's disconnect).</summary>
    Private Function listening() As Boolean
        Dim local As String = ":" & Port.ToString("X4")
        For Each table In {"/proc/net/tcp", "/proc/net/tcp6"}
            If Not File.Exists(table) Then Continue For
            For Each line In File.ReadAllLines(table).Skip(1)
                Dim cols = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If cols(1).EndsWith(local) AndAlso cols(3) = "0A" Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>Where Mono's LocalFileSettingsProvider keeps AirMouse's user settings under HOME.</summary>
    Public ReadOnly Property UserConfigPath As String
        Get
            Dim hash As String
            Using sha As SHA1 = SHA1.Create()
                hash = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes("file://" & ExePath))).Replace("-", "").ToLower()
            End Using
            Return Path.Combine(HomeDir, ".local", "share", "AirMouse", "AirMouse.exe_Url_" & hash, "user.config")
        End Get
    End Property

    Private Sub writeUserConfig(values As Dictionary(Of String, String))
        Dim sb As New StringBuilder()
        sb.AppendLine("<?xml version=""1.0"" encoding=""utf-8""?>")
        sb.AppendLine("<configuration><configSections><sectionGroup name=""userSettings"" type=""System.Configuration.UserSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"">")
        sb.AppendLine("<section name=""AirMouse.My.MySettings"" type=""System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" requirePermission=""false"" />")
        sb.AppendLine("</sectionGroup></configSections><userSettings><AirMouse.My.MySettings>")
        For Each kv In values
            sb.AppendLine("<setting name=""" & kv.Key & """ serializeAs=""String""><value>" & System.Security.SecurityElement.Escape(kv.Value) & "</value></setting>")
        Next
        sb.AppendLine("</AirMouse.My.MySettings></userSettings></configuration>")
        Directory.CreateDirectory(Path.GetDirectoryName(UserConfigPath))
        File.WriteAllText(UserConfigPath, sb.ToString())
    End Sub

    ''' <summary>A TCP port whose port + 1 is free for UDP too.</summary>
    Private Shared Function freePortPair() As Integer
        Do
            Dim l As New TcpListener(IPAddress.Any, 0)
            l.Start()
            Dim p As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
            Try
                Using u As New UdpClient(p + 1)
                End Using
                Return p
            Catch ex As SocketException
            End Try
        Loop
    End Function

    ''' <summary>What the program printed so far (stdout and stderr).</summary>
    Public Function Output() As String
        Try
            Using s As New FileStream(OutputFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(s)
                Return r.ReadToEnd()
            End Using
        Catch ex As IOException
            Return ""
        End Try
    End Function

    ''' <summary>The lines the desktop stand-in has logged so far.</summary>
    Public Function User32Lines() As String()
        If Not File.Exists(User32Log) Then Return New String() {}
        Using s As New FileStream(User32Log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(s)
            Return r.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ''' <summary>Waits until a logged line contains text; returns that line, or Nothing.</summary>
    Public Function WaitForUser32(text As String, Optional timeoutMs As Integer = 10000) As String
        Dim sw = Stopwatch.StartNew()
        Do
            Dim hit = User32Lines().FirstOrDefault(Function(l) l.Contains(text))
            If hit IsNot Nothing OrElse sw.ElapsedMilliseconds > timeoutMs Then Return hit
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>The logged calls of one name (mouse_event, keybd_event...), without the name.</summary>
    Public Function User32Calls(name As String) As String()
        Return User32Lines().Where(Function(l) l.StartsWith(name & " ")).Select(Function(l) l.Substring(name.Length + 1)).ToArray()
    End Function

    ''' <summary>Waits until count calls of that name are logged, then returns them.</summary>
    Public Function WaitForUser32Calls(name As String, count As Integer, Optional timeoutMs As Integer = 10000) As String()
        Dim sw = Stopwatch.StartNew()
        While User32Calls(name).Length < count AndAlso sw.ElapsedMilliseconds < timeoutMs
            Thread.Sleep(100)
        End While
        Return User32Calls(name)
    End Function

    ''' <summary>A TCP port free on this machine now.</summary>
    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>A phone on TCP that has sent CONNECT and got CONNECTED YES.</summary>
    Public Function ConnectPhone(Optional pass As String = "") As PhoneClient
        Dim phone = PhoneClient.Tcp(Port)
        phone.Send("CONNECT", pass, "5")
        ' The update check runs on the window's thread after the server listens.
        Dim reply = phone.WaitFor("CONNECTED", 30000)
        If reply Is Nothing OrElse reply(1) <> "YES" Then Throw New Exception("not connected: " & If(reply Is Nothing, "no reply", String.Join("|", reply)))
        Return phone
    End Function

    ''' <summary>Sends a datagram to port + 1, again every 500 ms, until a reply comes; Nothing on
    ''' timeout (timeout 0: sent once).</summary>
    Public Function Udp(text As String, Optional timeoutMs As Integer = 10000) As String
        Using u As New UdpClient()
            u.Client.ReceiveTimeout = 500
            Dim data = Encoding.ASCII.GetBytes(text)
            Dim sw = Stopwatch.StartNew()
            Do
                u.Send(data, data.Length, "127.0.0.1", Port + 1)
                Try
                    Dim from As New IPEndPoint(IPAddress.Any, 0)
                    Return Encoding.ASCII.GetString(u.Receive(from))
                Catch ex As SocketException
                End Try
            Loop While sw.ElapsedMilliseconds < timeoutMs
        End Using
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not proc.HasExited Then proc.Kill()
            proc.WaitForExit(10000)
        Catch ex As Exception
        End Try
        Try
            Directory.Delete(TempDir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' A phone: sends messages (fields joined by Chr(30), ended by Chr(4)) and queues the messages it
''' receives (split on Chr(4)), by TCP or WebSocket.
''' </summary>
Public Class PhoneClient
    Implements IDisposable

    Private tcpClient As TcpClient
    Private ws As WebSocketSharp.WebSocket
    Private ReadOnly received As New BlockingCollection(Of String)
    Private pending As String = ""

    Public Shared Function Tcp(port As Integer) As PhoneClient
        Dim p As New PhoneClient()
        p.tcpClient = New TcpClient()
        p.tcpClient.Connect(IPAddress.Loopback, port)
        Dim reader As New Thread(AddressOf p.readTcp)
        reader.IsBackground = True
        reader.Start()
        Return p
    End Function

    Public Shared Function WebSocket(Optional port As Integer = 9097) As PhoneClient
        Dim p As New PhoneClient()
        ' The WebSocket server starts just after the TCP one the harness waits for.
        Dim sw = Stopwatch.StartNew()
        Do
            p.ws = New WebSocketSharp.WebSocket("ws://127.0.0.1:" & port & "/")
            AddHandler p.ws.OnMessage, Sub(s, e) p.add(If(e.IsText, e.Data, Encoding.UTF8.GetString(e.RawData)))
            p.ws.Connect()
            If p.ws.ReadyState = WebSocketSharp.WebSocketState.Open Then Return p
            Thread.Sleep(250)
        Loop While sw.ElapsedMilliseconds < 10000
        Throw New Exception("WebSocket did not open")
    End Function

    Private Sub readTcp()
        Dim decoder = Encoding.UTF8.GetDecoder()
        Dim buf(65535) As Byte
        Try
            Dim stream = tcpClient.GetStream()
            Do
                Dim n = stream.Read(buf, 0, buf.Length)
                If n <= 0 Then Exit Do
                Dim chars(decoder.GetCharCount(buf, 0, n) - 1) As Char
                decoder.GetChars(buf, 0, n, chars, 0)
                add(New String(chars))
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub add(text As String)
        SyncLock received
            Dim parts = (pending & text).Split(AirMouseHarness.EOF(0))
            For i = 0 To parts.Length - 2
                received.Add(parts(i))
            Next
            pending = parts(parts.Length - 1)
        End SyncLock
    End Sub

    Public Sub Send(ParamArray fields() As String)
        SendRaw(String.Join(AirMouseHarness.EOR, fields) & AirMouseHarness.EOF)
    End Sub

    ''' <summary>Sends text as it is, in one write (one frame on a WebSocket).</summary>
    Public Sub SendRaw(text As String)
        If ws IsNot Nothing Then
            ws.Send(text)
        Else
            Dim data = Encoding.UTF8.GetBytes(text)
            tcpClient.GetStream().Write(data, 0, data.Length)
        End If
    End Sub

    ''' <summary>Drops received messages until one starts with name and returns its fields (split on
    ''' Chr(30)); Nothing when none comes within the timeout.</summary>
    Public Function WaitFor(name As String, Optional timeoutMs As Integer = 10000) As String()
        Dim sw = Stopwatch.StartNew()
        Dim message As String = Nothing
        While received.TryTake(message, Math.Max(0, timeoutMs - CInt(sw.ElapsedMilliseconds)))
            If message.StartsWith(name) Then Return message.Split(AirMouseHarness.EOR(0))
        End While
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If ws IsNot Nothing Then ws.Close()
        If tcpClient IsNot Nothing Then tcpClient.Close()
    End Sub
End Class

''' <summary>A stand-in program (iTunes.exe, Spotify.exe, POWERPNT.exe) on a free port, ready
''' once the port answers; killed on Dispose.</summary>
Public Class StandIn
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly Proc As Process

    Public Sub New(exe As String, portVariable As String)
        Port = AirMouseHarness.FreePort()
        Dim info As New ProcessStartInfo("mono", exe) With {.UseShellExecute = False, .RedirectStandardOutput = True,
            .WorkingDirectory = Path.GetDirectoryName(AirMouseHarness.ExePath)}
        info.EnvironmentVariables(portVariable) = Port.ToString()
        Proc = Process.Start(info)
        Dim sw = Stopwatch.StartNew()
        Do While ask("STATE") Is Nothing
            If sw.ElapsedMilliseconds > 20000 Then Throw New TimeoutException(exe & " did not listen")
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>The program's answer to one request line, as fields; Nothing when it does not
    ''' answer.</summary>
    Public Function ask(request As String) As String()
        Try
            Using c As New TcpClient()
                c.Connect(IPAddress.Loopback, Port)
                Dim s = c.GetStream()
                Dim data = Text.Encoding.ASCII.GetBytes(request & vbLf)
                s.Write(data, 0, data.Length)
                Return New StreamReader(s).ReadLine().Split(vbTab(0))
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>Waits until the program's state field index reads value; returns what it
    ''' last read.</summary>
    Public Function waitForState(index As Integer, value As String) As String
        Dim sw = Stopwatch.StartNew()
        Dim last As String
        Do
            last = ask("STATE")(index)
            If last = value OrElse sw.ElapsedMilliseconds > 10000 Then Return last
            Thread.Sleep(100)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Proc.Kill()
            Proc.WaitForExit(5000)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>The X windows of the tests' display, through xdotool, and waiting.</summary>
Public Module XWindows

    Public Function Xdo(arguments As String) As String
        Return Run("xdotool", arguments)
    End Function

    Public Function Run(file As String, arguments As String) As String
        Dim info As New ProcessStartInfo(file, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(info)
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>The visible X windows named exactly name (top: top-level windows only).</summary>
    Public Function ShownWindows(name As String, Optional top As Boolean = False) As String()
        Return Xdo("search --onlyvisible " & If(top, "--maxdepth 1 ", "") & "--name ""^" & Text.RegularExpressions.Regex.Escape(name) & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Function WaitWindow(name As String, Optional top As Boolean = False) As String
        Dim found As String() = Nothing
        If Not Until(Function()
                         found = ShownWindows(name, top)
                         Return found.Length > 0
                     End Function) Then Throw New TimeoutException("no window " & name)
        Return found(0)
    End Function

    Public Sub Click(window As String, Optional x As Integer = 10, Optional y As Integer = 10)
        Xdo("mousemove --window " & window & " " & x & " " & y & " click 1")
        Thread.Sleep(300)
    End Sub

    Public Function Until(test As Func(Of Boolean), Optional timeoutMs As Integer = 20000) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            If test() Then Return True
            If sw.ElapsedMilliseconds > timeoutMs Then Return False
            Thread.Sleep(200)
        Loop
    End Function

End Module
