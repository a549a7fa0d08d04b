Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Media players and presentations on the stand-in programs of stubs/ (iTunes,
''' Spotify, POWERPNT), each started from AirMouse's folder on its own port.
''' </summary>
Public Class MediaTests

    ''' <summary>The next message holding name whose fields (from name on) pass the check (a file
    ''' frame carries no Chr(4) of its own, so it heads the message after it); all text received
    ''' before it comes back in before. Nothing on timeout.</summary>
    Private Shared Function waitFor(phone As PhoneClient, name As String, check As Func(Of String(), Boolean), Optional ByRef before As String = Nothing) As String()
        Dim sw = Stopwatch.StartNew()
        Dim seen As String = ""
        Do
            Dim fields = phone.WaitFor("", Math.Max(0, 15000 - CInt(sw.ElapsedMilliseconds)))
            If fields Is Nothing Then Return Nothing
            Dim message = String.Join(AirMouseHarness.EOR, fields)
            Dim at = message.IndexOf(name)
            If at >= 0 Then
                Dim found = message.Substring(at).Split(AirMouseHarness.EOR(0))
                If check(found) Then
                    before = seen & message.Substring(0, at)
                    Return found
                End If
            End If
            seen &= message & AirMouseHarness.EOF
        Loop
    End Function

    ''' <summary>The phone gets the album (art first) and track of iTunes on connecting; its
    ''' PLAYPAUSE, TRACKNEXT and TRACKPREV drive the player, each answered by a track update.</summary>
    <Fact>
    Public Sub ITunesSendsTracksAndTakesControls()
        Using itunes As New StandIn("iTunes.exe", "AIRMOUSE_ITUNES_PORT"),
              am As New AirMouseHarness(env:=New Dictionary(Of String, String) From {{"AIRMOUSE_ITUNES_PORT", itunes.Port.ToString()}}),
              phone = am.ConnectPhone()
            Dim art As String = Nothing
            Assert.Equal({"MEDIAALBUMUPDATE", "First Light", "The Stand-Ins", "AlbumArtwork.jpg", "iTunes"}, waitFor(phone, "MEDIAALBUMUPDATE", Function(f) True, art))
            Assert.Contains("$$FILEINFO$$AlbumArtwork.jpg" & AirMouseHarness.EOR, art)
            Assert.Equal({"MEDIATRACKUPDATE", "Morning Light", "1", "200", "0", "0"}, waitFor(phone, "MEDIATRACKUPDATE", Function(f) True))
            phone.Send("PROGRAMKEY", "PLAYPAUSE", "", "")
            Assert.NotNull(waitFor(phone, "MEDIATRACKUPDATE", Function(f) f(5) = "1"))
            Assert.Equal("1", itunes.ask("STATE")(0))
            phone.Send("PROGRAMKEY", "TRACKNEXT", "", "")
            Assert.Equal("2", waitFor(phone, "MEDIATRACKUPDATE", Function(f) f(1) = "Second Song")(2))
            phone.Send("PROGRAMKEY", "TRACKPREV", "", "")
            Assert.NotNull(waitFor(phone, "MEDIATRACKUPDATE", Function(f) f(1) = "Morning Light"))
            Assert.Equal("Morning Light", itunes.ask("STATE")(2))
            ' An album without artwork is sent with no artwork file, not the album before it.
            File.Delete(Path.Combine(Path.GetTempPath(), "iTunes-standin-art", "Local Host.png"))
            phone.Send("PROGRAMKEY", "TRACKPREV", "", "")
            Assert.Equal({"MEDIAALBUMUPDATE", "Local Host", "Port Authority", "", "iTunes"}, waitFor(phone, "MEDIAALBUMUPDATE", Function(f) f(1) = "Local Host"))
        End Using
    End Sub

    ''' <summary>Spotify takes the same keys (it sends no updates).</summary>
    <Fact>
    Public Sub SpotifyTakesControls()
        Using spotify As New StandIn("Spotify.exe", "AIRMOUSE_SPOTIFY_PORT"),
              am As New AirMouseHarness(env:=New Dictionary(Of String, String) From {{"AIRMOUSE_SPOTIFY_PORT", spotify.Port.ToString()}}),
              phone = am.ConnectPhone()
            phone.Send("PROGRAMKEY", "PLAYPAUSE", "", "")
            Assert.Equal("1", spotify.waitForState(0, "1"))
            phone.Send("PROGRAMKEY", "TRACKNEXT", "", "")
            Assert.Equal("Second Song", spotify.waitForState(2, "Second Song"))
            phone.Send("PROGRAMKEY", "TRACKPREV", "", "")
            Assert.Equal("Morning Light", spotify.waitForState(2, "Morning Light"))
        End Using
    End Sub

    ''' <summary>A key that finds Spotify running but its player not answering yet is lost; a
    ''' key once the player answers reaches it.</summary>
    <Fact>
    Public Sub SpotifyAnsweringLateTakesControls()
        Dim port = AirMouseHarness.FreePort()
        Using running As New StandIn("Spotify.exe", "AIRMOUSE_SPOTIFY_PORT"),
              am As New AirMouseHarness(env:=New Dictionary(Of String, String) From {{"AIRMOUSE_SPOTIFY_PORT", port.ToString()}}),
              phone = am.ConnectPhone()
            phone.Send("PROGRAMKEY", "PLAYPAUSE", "", "")
            ' The answer to the command after it shows the key was taken.
            phone.Send("FOLDERPATH", "%DOCUMENTS%")
            Assert.NotNull(phone.WaitFor("FOLDERPATH"))
            Dim info As New ProcessStartInfo("mono", "Spotify.exe") With {.UseShellExecute = False, .RedirectStandardOutput = True,
                .WorkingDirectory = Path.GetDirectoryName(AirMouseHarness.ExePath)}
            info.EnvironmentVariables("AIRMOUSE_SPOTIFY_PORT") = port.ToString()
            Using late = Process.Start(info)
                Try
                    ' The player prints its port and state at start, then its state at each key.
                    late.StandardOutput.ReadLine()
                    late.StandardOutput.ReadLine()
                    Dim reported = late.StandardOutput.ReadLineAsync()
                    Assert.True(Until(Function()
                                          phone.Send("PROGRAMKEY", "PLAYPAUSE", "", "")
                                          Return reported.Wait(1000)
                                      End Function, 10000))
                    Assert.Equal("Spotify: playing track 1 Morning Light", reported.Result)
                Finally
                    late.Kill()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>With PowerPoint in front the phone is switched to presentation mode and told the
    ''' slide; the presentation keys drive the slide show, each change sent with its picture.</summary>
    <Fact>
    Public Sub PowerPointInFrontTakesPresentationKeys()
        Using ppt As New StandIn("POWERPNT.exe", "AIRMOUSE_POWERPOINT_PORT"),
              am As New AirMouseHarness(desktop:="2001," & ppt.Proc.Id & ",Deck",
                                        env:=New Dictionary(Of String, String) From {{"AIRMOUSE_POWERPOINT_PORT", ppt.Port.ToString()}}),
              phone = am.ConnectPhone()
            Assert.Equal("PRESENTATION", phone.WaitFor("SWITCHMODE")(1))
            Assert.Equal({"PRESENTATIONSLIDE", "0", "5"}, waitFor(phone, "PRESENTATIONSLIDE", Function(f) True))
            phone.Send("PROGRAMKEY", "PRESENTATIONSTART", "", "")
            Assert.Equal({"PRESENTATIONSLIDE", "1", "5"}, waitFor(phone, "PRESENTATIONSLIDE", Function(f) True))
            Dim picture As String = Nothing
            phone.Send("PROGRAMKEY", "PRESENTATIONNEXT", "", "")
            Assert.Equal({"PRESENTATIONSLIDE", "2", "5"}, waitFor(phone, "PRESENTATIONSLIDE", Function(f) True, picture))
            Assert.Contains("$$FILEINFO$$PresentationSlide.jpg" & AirMouseHarness.EOR, picture)
            Assert.Equal("2", ppt.ask("STATE")(1))
        End Using
    End Sub

    ''' <summary>With PowerPoint in front but its automation object out of reach, the keys go to it
    ''' as the slide show's own keystrokes.</summary>
    <Fact>
    Public Sub PresentationKeysFallBackToKeystrokes()
        Using ppt As New StandIn("POWERPNT.exe", "AIRMOUSE_POWERPOINT_PORT"),
              am As New AirMouseHarness(desktop:="2001," & ppt.Proc.Id & ",Deck",
                                        env:=New Dictionary(Of String, String) From {{"AIRMOUSE_POWERPOINT_PORT", "1"}}),
              phone = am.ConnectPhone()
            Assert.Equal("PRESENTATION", phone.WaitFor("SWITCHMODE")(1))
            phone.Send("PROGRAMKEY", "PRESENTATIONNEXT", "", "")
            Assert.NotNull(am.WaitForUser32("keybd_event 39 "))
        End Using
    End Sub

End Class
