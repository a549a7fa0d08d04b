Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml.Linq

''' <summary>
''' The settings window, tray menu, first run, hot key setup, updates and managed remotes,
''' each from AirMouse's own start. The tests press the windows by their X window names
''' (xdotool) and read the effects: the settings file, Mono's registry under HOME, the ports, the
''' desktop stand-in's log and what AirMouse prints.
''' </summary>
Public Class SettingsTests

    Private Shared ReadOnly StandIn As String = "https://localhost:" & If(Environment.GetEnvironmentVariable("STANDIN_PORT"), "8443")

    ''' <summary>On a fresh HOME (no user.config): the e-mail is asked for, then Exit; the next start
    ''' keeps the defaults the first one never changed (its update check reaches the server).</summary>
    <Fact>
    Public Sub FirstRunRefusesEmptyEmailAndStoresGivenOne()
        Using am As New AirMouseHarness(standIn:=True, noConfig:=True)
            Dim prompt = WaitWindow("Welcome to AirMouse. Please enter your e-mail address:")
            Click(WaitWindow("OK"))
            Assert.True(Until(Function() ShownWindows("AirMouse").Length = 2), "no refusal message")
            Xdo("key Return")
            Click(prompt, 20, 48)
            Xdo("type me@example.com")
            Xdo("key Return")
            Assert.True(Until(Function() Setting(am, "EmailAddress") = "me@example.com"))
            Click(WaitWindow("Not Now"))
            Menu(6)
            am.Restart()
            Assert.True(Until(Function() am.Output().Contains("Update check: ")))
            Assert.Contains("Update check: This is the latest version", am.Output())
        End Using
    End Sub

    ''' <summary>The port box drops letters; Apply stores the port and the server moves to it.</summary>
    <Fact>
    Public Sub ApplyStoresChangedPortAndServerListensOnIt()
        Using am = Start()
            Dim newPort = AirMouseHarness.FreePort()
            Click(WaitWindow("Port:"), 50, 5)
            Xdo("key End BackSpace BackSpace BackSpace BackSpace BackSpace")
            Xdo("type " & newPort.ToString().Insert(2, "x"))
            Click(WaitWindow("Apply"))
            Assert.True(Until(Function() Setting(am, "ServerPort") = newPort.ToString()))
            Dim phone As PhoneClient = Nothing
            Assert.True(Until(Function()
                                  Try
                                      phone = PhoneClient.Tcp(newPort)
                                      Return True
                                  Catch ex As SocketException
                                      Return False
                                  End Try
                              End Function))
            Using phone
                phone.Send("CONNECT", "", "5")
                Assert.Equal("YES", phone.WaitFor("CONNECTED")(1))
            End Using
        End Using
    End Sub

    ''' <summary>The IP list holds this machine's addresses: the first, picked instead of "Listen on
    ''' any" and applied, is saved, and the server answers after a restart.</summary>
    <Fact>
    Public Sub ListedAddressAppliedIsSavedAndServerRuns()
        Using am = Start()
            Click(WaitWindow("Listen on any"), 6, 9)
            Dim ipLabel = WaitWindow("IP:")
            Click(ipLabel, 90, 5)
            Click(ipLabel, 60, 22)
            Click(WaitWindow("Apply"))
            Assert.True(Until(Function() Setting(am, "UseIP") <> "0"))
            Dim own = NetworkInterface.GetAllNetworkInterfaces().SelectMany(Function(n) n.GetIPProperties().UnicastAddresses).Select(Function(u) u.Address.ToString())
            Assert.Contains(Setting(am, "UseIP"), own)
            am.Restart()
            am.ConnectPhone().Dispose()
        End Using
    End Sub

    ''' <summary>The Name label shows the name the phone gets in CONNECTED.</summary>
    <Fact>
    Public Sub NameLabelShowsNameSentOnConnect()
        Using am = Start(), phone = PhoneClient.Tcp(am.Port)
            phone.Send("CONNECT", "", "5")
            WaitWindow(phone.WaitFor("CONNECTED")(3))
        End Using
    End Sub

    ''' <summary>Reset keeps the e-mail address; everything else returns to its default, ProgramKeys
    ''' to the default players and browsers.</summary>
    <Fact>
    Public Sub ResetRestoresDefaults()
        Dim seeded As New Dictionary(Of String, String) From {{"Pass", "secret"}, {"NonUSKeyboard", "True"},
            {"FunctionKeys", "<ProgramKeys><Program><KEY>HK1</KEY><Name>A</Name><isProgram>False</isProgram><KeyString>F5</KeyString></Program></ProgramKeys>"}}
        Using am = Start(seeded)
            Menu(1)
            Click(WaitWindow("Yes"))
            Assert.True(Until(Function() Setting(am, "ServerPort") = "9099"))
            Assert.Equal("", Setting(am, "Pass"))
            Assert.Equal("False", Setting(am, "NonUSKeyboard"))
            Assert.Equal("", Setting(am, "FunctionKeys"))
            Assert.Contains("<KEY>vlc</KEY>", Setting(am, "ProgramKeys"))
            Assert.Equal("phone@example.com", Setting(am, "EmailAddress"))
        End Using
    End Sub

    ''' <summary>Bonjour is stored when clicked, Non-US Keyboard by Apply.</summary>
    <Fact>
    Public Sub BonjourAndNonUSKeyboardToggleAndPersist()
        Using am = Start()
            Menu(2)
            Assert.True(Until(Function() Setting(am, "BonjourEnabled") = "True"))
            Menu(3)
            Click(WaitWindow("Apply"))
            Assert.True(Until(Function() Setting(am, "NonUSKeyboard") = "True"))
            Menu(2)
            Assert.True(Until(Function() Setting(am, "BonjourEnabled") = "False"))
        End Using
    End Sub

    <Fact>
    Public Sub StartWithWindowsWritesAndRemovesRunValue()
        Using am = Start()
            Dim values = Path.Combine(am.HomeDir, ".mono", "registry", "CurrentUser", "software", "microsoft", "windows", "currentversion", "run", "values.xml")
            Dim checkbox = WaitWindow("Start with Windows")
            Click(checkbox, 6, 9)
            Assert.True(Until(Function() File.Exists(values) AndAlso File.ReadAllText(values).Contains("AirMouse.exe")))
            Assert.Equal("True", Setting(am, "StartWithWindows"))
            Click(checkbox, 6, 9)
            Assert.True(Until(Function() Not File.ReadAllText(values).Contains("AirMouse.exe")))
        End Using
    End Sub

    ''' <summary>The menu's check reports the stand-in's version, and an unreachable server.</summary>
    <Fact>
    Public Sub CheckForUpdatesReportsStandInAnswer()
        Using am = Start(standIn:=True)
            Try
                Api("/test/version", "{""version"":""9.0.0.0""}")
                Menu(5)
                Assert.True(Until(Function() am.Output().Contains("Update check: Version 9.0.0.0 is available. This is version 1.0.0.0.")))
                Click(WaitWindow("OK"))
            Finally
                Api("/test/version", "{""version"":""1.0.0.0""}")
            End Try
        End Using
        Using am = Start(New Dictionary(Of String, String) From {{"ServerAppUrl", "localhost:" & AirMouseHarness.FreePort() & "/app"}})
            Assert.True(Until(Function() am.Output().Contains("Update check: The update server could not be reached.")))
            Menu(5)
            WaitWindow("Check For Updates")
        End Using
    End Sub

    <Fact>
    Public Sub CheckRemotesStoresStandInRemotesInProgramKeysManaged()
        Using am = Start(standIn:=True), phone = am.ConnectPhone()
            Try
                Api("/test/remotes", "[{""KEY"":""Tunes"",""PID"":""7"",""TYPE"":""MEDIA"",""PLAYPAUSE"":""Space"",""ModifiedDate"":""2024-03-04""}]")
                phone.Send("CHECKREMOTES", "")
                Assert.True(Until(Function() Setting(am, "ProgramKeysManaged").Contains("<PLAYPAUSE>Space</PLAYPAUSE>")))
                Assert.Contains("<KEY>tunes</KEY>", Setting(am, "ProgramKeysManaged"))
                Assert.Contains("<Active>True</Active>", Setting(am, "ProgramKeysManaged"))
                Assert.Equal("2024-03-04", Setting(am, "LastRemoteUpdateDate"))
                ' Two remotes whose ModifiedDate does not parse are stored too; the date is the one that parses.
                Api("/test/remotes", "[{""KEY"":""A"",""PID"":""8"",""ModifiedDate"":""soon""},{""KEY"":""B"",""PID"":""9"",""ModifiedDate"":""later""},{""KEY"":""C"",""PID"":""10"",""ModifiedDate"":""2024-05-06""}]")
                phone.Send("CHECKREMOTES", "")
                Assert.True(Until(Function() Setting(am, "LastRemoteUpdateDate") = "2024-05-06"))
                Assert.Contains("<KEY>a</KEY>", Setting(am, "ProgramKeysManaged"))
                Assert.Contains("<KEY>b</KEY>", Setting(am, "ProgramKeysManaged"))
            Finally
                Api("/test/remotes", "[]")
            End Try
        End Using
    End Sub

    ''' <summary>HK1 set to F5 and named in the dialog is saved, named on connect and run by HOTKEY.</summary>
    <Fact>
    Public Sub HotKeySetupSavesBindingThatHotkeyRuns()
        Using am = Start()
            Click(WaitWindow("Hot Key Setup"))
            Click(Made("...", True))
            Click(WaitWindow("Action:"), 55, 5)
            Xdo("type F5")
            Click(Made("OK", False))
            Assert.True(Until(Function() ShownWindows("New Action").Length = 0))
            Click(WaitWindow("1:"), 45, 3)
            Xdo("type Refresh")
            Click(Made("OK", False))
            Assert.True(Until(Function() Setting(am, "FunctionKeys").Contains("<KeyString>F5</KeyString>")))
            Using phone = am.ConnectPhone()
                Assert.Equal("Refresh", phone.WaitFor("HOTKEYS")(1))
                phone.Send("HOTKEY", "HK1")
                Assert.NotNull(am.WaitForUser32("keybd_event 116 "))
            End Using
        End Using
    End Sub

    ''' <summary>Program Setup stores a chosen program's media keys (Yes): with that program in
    ''' front, PROGRAMKEY PLAYPAUSE sends its Space.</summary>
    <Fact>
    Public Sub ProgramSetupAddsMediaKeysThatProgramKeySends()
        Using am = Start(), app = Process.Start(New ProcessStartInfo("sleep", "600") With {.UseShellExecute = False})
            Try
                Dim exe = Path.Combine(am.TempDir, "sleep.exe")
                File.WriteAllText(exe, "")
                Click(WaitWindow("Program Setup"))
                WaitWindow("Open", True)
                Xdo("type " & exe)
                Xdo("key Return")
                Click(WaitWindow("Yes"))
                Assert.True(Until(Function() Setting(am, "ProgramKeys").Contains("<KEY>sleep</KEY>")))
                File.WriteAllText(am.DesktopFile, "1001," & app.Id & ",Player")
                Using phone = am.ConnectPhone()
                    Assert.Equal("MEDIA", phone.WaitFor("SWITCHMODE")(1))
                    phone.Send("PROGRAMKEY", "PLAYPAUSE", "", "")
                    Assert.NotNull(am.WaitForUser32("keybd_event 32 "))
                End Using
            Finally
                app.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Exit ends the program; the UAC helper's error path (no services on Mono) shows first.</summary>
    <Fact>
    Public Sub ExitEndsProgram()
        Using am = Start()
            Assert.Contains("UAC service:", am.Output())
            Menu(6)
            Assert.True(Until(Function()
                                  Try
                                      Using c As New TcpClient()
                                          c.Connect(IPAddress.Loopback, am.Port)
                                      End Using
                                      Return False
                                  Catch ex As SocketException
                                      Return True
                                  End Try
                              End Function))
        End Using
    End Sub

    ' ---- helpers ----

    ''' <summary>AirMouse started with settings, its first-run cloud prompt closed with Not Now.</summary>
    Private Shared Function Start(Optional settings As Dictionary(Of String, String) = Nothing, Optional standIn As Boolean = False) As AirMouseHarness
        Dim am As New AirMouseHarness(settings, standIn:=standIn)
        Try
            Click(WaitWindow("Not Now"))
        Catch
            am.Dispose()
            Throw
        End Try
        Return am
    End Function

    ''' <summary>A user setting's value as AirMouse saved it ("" when absent or empty).</summary>
    Private Shared Function Setting(am As AirMouseHarness, name As String) As String
        Dim doc = XDocument.Parse(File.ReadAllText(am.UserConfigPath))
        Dim node = doc.Descendants("setting").FirstOrDefault(Function(s) s.Attribute("name").Value = name)
        Return If(node Is Nothing, "", node.Element("value").Value)
    End Function

    ''' <summary>Opens the File menu and picks its n-th item by keyboard (1 = Reset settings...).</summary>
    Private Shared Sub Menu(item As Integer)
        Click(WaitWindow("MenuStrip1"), 18, 12)
        Thread.Sleep(500)
        Xdo("key " & String.Join(" ", Enumerable.Repeat("Down", item)) & " Return")
        Thread.Sleep(500)
    End Sub

    ''' <summary>POSTs JSON to the stand-in server's test calls.</summary>
    Private Shared Sub Api(path As String, json As String)
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/json"
            client.UploadString(StandIn & path, json)
        End Using
    End Sub

    ''' <summary>Of the shown windows named name, the one made first or last: X window ids grow as
    ''' the controls are created, in the order their forms add them.</summary>
    Private Shared Function Made(name As String, first As Boolean) As String
        WaitWindow(name)
        Dim ids = ShownWindows(name).OrderBy(Function(w) CLng(w))
        Return If(first, ids.First(), ids.Last())
    End Function

End Class
