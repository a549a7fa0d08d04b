Imports System.Threading
Imports Makaretu.Dns

''' <summary>
''' The phone's connection: TCP, WebSocket and UDP servers, the password rules, the
''' command dispatch and Bonjour, each through AirMouse's own start.
''' </summary>
Public Class ConnectionTests

    Private Shared ReadOnly Pass As New Dictionary(Of String, String) From {{"Pass", "secret"}}

    ''' <summary>Empty and wrong passwords are refused with their reasons, the right one is welcomed
    ''' with the hotkey names; messages are framed by Chr(4) whatever the TCP writes.</summary>
    <Fact>
    Public Sub TcpConnectFollowsPasswordRules()
        Using am As New AirMouseHarness(Pass), phone = PhoneClient.Tcp(am.Port)
            ' Two messages in one write, then one message split over two writes.
            phone.SendRaw("CONNECT" & Chr(30) & "" & Chr(30) & "5" & Chr(4) & "CONNECT" & Chr(30) & "wrong" & Chr(30) & "5" & Chr(4))
            Assert.Equal("Please enter a password", phone.WaitFor("CONNECTED")(4))
            Assert.Equal("Incorrect password", phone.WaitFor("CONNECTED")(4))
            phone.SendRaw("CONNECT" & Chr(30) & "sec")
            Thread.Sleep(300)
            phone.SendRaw("ret" & Chr(30) & "5" & Chr(4))
            Assert.Equal("YES", phone.WaitFor("CONNECTED")(1))
            Assert.Equal(5, phone.WaitFor("HOTKEYS").Length)
        End Using
    End Sub

    <Fact>
    Public Sub WebSocketConnectWelcomesRightPassword()
        Using am As New AirMouseHarness(Pass), phone = PhoneClient.WebSocket()
            phone.Send("CONNECT", "wrong", "5")
            Assert.Equal("Incorrect password", phone.WaitFor("CONNECTED")(4))
            phone.Send("CONNECT", "secret", "5")
            Assert.Equal("YES", phone.WaitFor("CONNECTED")(1))
            Assert.NotNull(phone.WaitFor("HOTKEYS"))
        End Using
    End Sub

    ''' <summary>Before CONNECT a KEY is dropped; after it KEY and MOVE reach the desktop.</summary>
    <Fact>
    Public Sub CommandsRunOnlyAfterConnect()
        Using am As New AirMouseHarness(), phone = PhoneClient.Tcp(am.Port)
            phone.Send("KEY", "a", "")
            phone.Send("CONNECT", "", "5")
            Assert.Equal("YES", phone.WaitFor("CONNECTED")(1))
            phone.Send("KEY", "b", "")
            Assert.NotNull(am.WaitForUser32("keybd_event 66 "))
            Assert.DoesNotContain(am.User32Lines(), Function(l) l.StartsWith("keybd_event 65 "))

            Windows.Forms.Cursor.Position = New Drawing.Point(400, 300)
            phone.Send("MOVE", "20", "10")
            Dim sw = Stopwatch.StartNew()
            While Windows.Forms.Cursor.Position = New Drawing.Point(400, 300) AndAlso sw.ElapsedMilliseconds < 5000
                Thread.Sleep(100)
            End While
            Assert.True(Windows.Forms.Cursor.Position.X > 400 AndAlso Windows.Forms.Cursor.Position.Y > 300)
        End Using
    End Sub

    ''' <summary>PINGUDP on port + 1 is answered; another datagram (no Chr(4), NUL padded by the
    ''' server's buffer) runs as a command.</summary>
    <Fact>
    Public Sub UdpPingAnsweredAndDatagramRunsAsCommand()
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            Assert.Equal("GOTPINGUDP", am.Udp("PINGUDP"))
            am.Udp("KEY" & Chr(30) & "c", 0)
            Assert.NotNull(am.WaitForUser32("keybd_event 67 "))
        End Using
    End Sub

    ''' <summary>Closing the phone stops the application polling: its keep-alives stop reaching a
    ''' second, unauthenticated connection.</summary>
    <Fact>
    Public Sub ClosingClientStopsPolling()
        Using am As New AirMouseHarness(), watcher = PhoneClient.Tcp(am.Port)
            Dim phone = am.ConnectPhone()
            Assert.NotNull(watcher.WaitFor("1"))
            phone.Dispose()
            Thread.Sleep(1500)
            While watcher.WaitFor("1", 0) IsNot Nothing
            End While
            Assert.Null(watcher.WaitFor("1", 4000))
        End Using
    End Sub

    <Fact>
    Public Sub BonjourPublishesWhenEnabled()
        Using am As New AirMouseHarness(New Dictionary(Of String, String) From {{"BonjourEnabled", "True"}}),
              mdns As New MulticastService(), sd As New ServiceDiscovery(mdns)
            Dim found As New ManualResetEventSlim()
            ' This instance's answer: its SRV record names its port.
            AddHandler sd.ServiceInstanceDiscovered, Sub(s, e)
                                                         If e.Message.Answers.Concat(e.Message.AdditionalRecords).OfType(Of SRVRecord)().Any(Function(r) r.Port = am.Port) Then found.Set()
                                                     End Sub
            mdns.Start()
            Dim sw = Stopwatch.StartNew()
            While Not found.IsSet AndAlso sw.ElapsedMilliseconds < 30000
                sd.QueryServiceInstances("_airmouse._tcp")
                found.Wait(1000)
            End While
            Assert.True(found.IsSet)
        End Using
    End Sub

    ''' <summary>A second AirMouse started while one runs exits at once (a single instance).</summary>
    <Fact>
    Public Sub SecondInstanceExits()
        Using am As New AirMouseHarness()
            Dim info As New ProcessStartInfo(AirMouseHarness.Runtime, "AirMouse.exe") With {.UseShellExecute = False, .RedirectStandardOutput = True,
                .WorkingDirectory = Path.GetDirectoryName(AirMouseHarness.ExePath)}
            info.EnvironmentVariables("HOME") = am.HomeDir
            Using second = Process.Start(info)
                Dim output = second.StandardOutput.ReadToEndAsync()
                Dim exited = second.WaitForExit(30000)
                If Not exited Then second.Kill()
                Assert.True(exited)
                Assert.Contains("An instance is already running", output.Result)
            End Using
        End Using
    End Sub

End Class
