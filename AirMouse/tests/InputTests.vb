Imports System.Threading

''' <summary>
''' The pointer and the keyboard on the desktop stand-in: moves of the X pointer scaled
''' by the Motion tab, and the user32 calls that taps, clicks, scrolling, keys and calls leave.
''' </summary>
Public Class InputTests

    Private Shared Function waitForPointerAt(p As Drawing.Point) As Drawing.Point
        Dim sw = Stopwatch.StartNew()
        While Windows.Forms.Cursor.Position <> p AndAlso sw.ElapsedMilliseconds < 5000
            Thread.Sleep(100)
        End While
        Return Windows.Forms.Cursor.Position
    End Function

    ''' <summary>MOVE takes the trackpad speed and acceleration, AIRMOVE the air speeds (X and Y
    ''' apart) and air acceleration: gain = speed / 5 * (1 + acceleration * length / 100).</summary>
    <Fact>
    Public Sub MovesScaleByMotionTab()
        Dim motion As New Dictionary(Of String, String) From {
            {"PointerSpeed", "10"}, {"PointerAcceleration", "2"},
            {"PointerSpeedAirX", "2"}, {"PointerSpeedAirY", "10"}, {"PointerAccelerationAir", "8"}}
        Using am As New AirMouseHarness(motion), phone = am.ConnectPhone()
            Windows.Forms.Cursor.Position = New Drawing.Point(400, 300)
            ' Length 50: 2 * (1 + 2 * 50 / 100) = 4.
            phone.Send("MOVE", "30", "40")
            Assert.Equal(New Drawing.Point(520, 460), waitForPointerAt(New Drawing.Point(520, 460)))
            ' Length 50: (1 + 8 * 50 / 100) / 5 = 1, times 2 across and 10 down.
            phone.Send("AIRMOVE", "30", "40", "1")
            Assert.Equal(New Drawing.Point(580, 860), waitForPointerAt(New Drawing.Point(580, 860)))
        End Using
    End Sub

    ''' <summary>A lone TAP clicks once after the double-click time, two TAPs within it click twice;
    ''' CLICK takes its button, SCROLL scales by the scroll speeds (5 here).</summary>
    <Fact>
    Public Sub TapsClicksAndScrollsReachDesktop()
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            phone.Send("TAP")
            Assert.Equal({"2 0 0 0 0", "4 0 0 0 0"}, am.WaitForUser32Calls("mouse_event", 2))
            phone.SendRaw("TAP" & Chr(4) & "TAP" & Chr(4))
            phone.Send("CLICK", "right", "click", "1")
            phone.Send("SCROLL", "2", "3")
            Assert.Equal({"2 0 0 0 0", "4 0 0 0 0", "2 0 0 0 0", "4 0 0 0 0", "2 0 0 0 0", "4 0 0 0 0",
                          "8 0 0 0 0", "16 0 0 0 0", "2048 0 0 15 0", "4096 0 0 10 0"}, am.WaitForUser32Calls("mouse_event", 10))
        End Using
    End Sub

    ''' <summary>A key goes down and up inside its held modifiers; a typed capital adds Shift; VOLUP
    ''' is the volume-up key.</summary>
    <Fact>
    Public Sub KeysWithModifiersAndVolume()
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            phone.Send("KEY", "c", "CTRL")
            phone.Send("KEY", "A", "")
            phone.Send("KEY", "VOLUP", "")
            Assert.Equal({"17 0 0 0", "67 0 0 0", "67 0 2 0", "17 0 2 0", "16 0 0 0", "65 0 0 0", "65 0 2 0", "16 0 2 0",
                          "175 0 0 0", "175 0 2 0"}, am.WaitForUser32Calls("keybd_event", 10))
        End Using
    End Sub

    ''' <summary>With no player playing, a call starting (VOLMUTE ALT) and ending (ALT+CTRL) each
    ''' send the mute toggle (WM_APPCOMMAND, APPCOMMAND_VOLUME_MUTE) and show the notification.</summary>
    <Fact>
    Public Sub IncomingCallMutesThenUnmutes()
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            phone.Send("KEY", "VOLMUTE", "ALT")
            Assert.Matches("^(-?\d+) 793 \1 524288$", am.WaitForUser32Calls("SendMessage", 1).Single())
            Assert.True(notificationShown())
            phone.Send("KEY", "VOLMUTE", "ALT+CTRL")
            Dim sent = am.WaitForUser32Calls("SendMessage", 2)
            Assert.Equal(2, sent.Length)
            Assert.Equal(sent(0), sent(1))
            Assert.Empty(am.User32Calls("keybd_event"))
        End Using
    End Sub

    ''' <summary>With iTunes in front and playing, a call starting pauses it and its end resumes it;
    ''' nothing is muted.</summary>
    <Fact>
    Public Sub IncomingCallPausesThenResumesPlayer()
        Using itunes As New StandIn("iTunes.exe", "AIRMOUSE_ITUNES_PORT")
            itunes.ask("PLAY")
            Using am As New AirMouseHarness(desktop:="7001," & itunes.Proc.Id & ",iTunes", env:=New Dictionary(Of String, String) From {{"AIRMOUSE_ITUNES_PORT", itunes.Port.ToString()}}),
                  phone = am.ConnectPhone()
                ' Noticing iTunes in front hides notifications; that comes first.
                Assert.NotNull(phone.WaitFor("SWITCHMODE"))
                phone.Send("KEY", "VOLMUTE", "ALT")
                Assert.True(notificationShown())
                Assert.Equal("0", itunes.ask("STATE")(0))
                phone.Send("KEY", "VOLMUTE", "ALT+CTRL")
                Assert.Equal("1", itunes.waitForState(0, "1"))
                Assert.DoesNotContain(am.User32Calls("SendMessage"), Function(c) c.Contains(" 793 "))
            End Using
        End Using
    End Sub

    ''' <summary>A button a CLICK "down" left held is released when the phone goes away.</summary>
    <Fact>
    Public Sub DisconnectReleasesHeldButton()
        Using am As New AirMouseHarness()
            Using phone = am.ConnectPhone()
                phone.Send("CLICK", "left", "down", "1")
                Assert.Equal({"2 0 0 0 0"}, am.WaitForUser32Calls("mouse_event", 1))
            End Using
            Assert.Equal({"2 0 0 0 0", "4 0 0 0 0"}, am.WaitForUser32Calls("mouse_event", 2))
        End Using
    End Sub

    ''' <summary>The call notification window (frmApplicationNotification, titled Notification) is
    ''' on the display.</summary>
    Private Shared Function notificationShown() As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            Dim info As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using p = Process.Start(info)
                If p.StandardOutput.ReadToEnd().Contains("""Notification""") Then Return True
            End Using
            Thread.Sleep(200)
        Loop While sw.ElapsedMilliseconds < 5000
        Return False
    End Function

End Class
