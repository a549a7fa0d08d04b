Imports System.Threading

''' <summary>
''' The front application, its key map, hotkeys and scripts, and browser navigation: a real
''' process (sleep) is the desktop stand-in's foreground window, ProgramKeys holds its
''' map, and the keys reach the stand-in's log.
''' </summary>
Public Class AppTests

    Private Const EOU As String = ChrW(31)
    Private Const SCRIPT_TAG As String = "$$SCRIPT$$"

    ''' <summary>Settings as serializeHashtable writes them: one Program per entry, KEY first.</summary>
    Private Shared Function table(ParamArray programs As String()()) As String
        Dim xml = "<?xml version=""1.0""?><ProgramKeys>"
        For Each fields In programs
            xml &= "<Program>"
            For i = 0 To fields.Length - 1 Step 2
                xml &= "<" & fields(i) & ">" & Security.SecurityElement.Escape(fields(i + 1)) & "</" & fields(i) & ">"
            Next
            xml &= "</Program>"
        Next
        Return xml & "</ProgramKeys>"
    End Function

    ''' <summary>Runs the test with sleep as the foreground window (handle 1001).</summary>
    Private Shared Sub withFrontApp(settings As Dictionary(Of String, String), test As Action(Of AirMouseHarness, PhoneClient, Process))
        Using app = Process.Start(New ProcessStartInfo("sleep", "600") With {.UseShellExecute = False})
            Try
                Using am As New AirMouseHarness(settings, "1001," & app.Id & ",Player"), phone = am.ConnectPhone()
                    test(am, phone, app)
                End Using
            Finally
                app.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>A media map: on connect the phone gets SWITCHMODE MEDIA for the front program, its
    ''' icon and custom key names; PROGRAMKEY sends the mapped key; PROGRAMLIST lists the map.</summary>
    <Fact>
    Public Sub FrontAppSendsModeIconAndItsMapDrivesProgramKeys()
        Dim map As New Dictionary(Of String, String) From {{"ProgramKeys", table(
            {"KEY", "sleep", "TYPE", "MEDIA", "PLAYPAUSE", "Space", "MEDIACUSTOMKEYNAME1", "Shuffle", "PATH", "/usr/bin/sleep", "DESCRIPTION", "Player"})}}
        withFrontApp(map, Sub(am, phone, app)
                              Dim mode = phone.WaitFor("SWITCHMODE")
                              Assert.Equal({"MEDIA", "sleep", app.Id.ToString()}, {mode(1), mode(3), mode(4)})
                              Dim icon = phone.WaitFor("APPICON" & AirMouseHarness.EOR & "sleep" & EOU)(1).Split(EOU(0))
                              Assert.Equal("/usr/bin/sleep", icon(1))
                              Assert.NotEmpty(Convert.FromBase64String(icon(2)))
                              Assert.Equal("Shuffle", phone.WaitFor("MEDIACUSTOMKEYS")(1))
                              phone.Send("PROGRAMKEY", "PLAYPAUSE", "", "")
                              Assert.Equal({"32 0 0 0", "32 0 2 0"}, am.WaitForUser32Calls("keybd_event", 2, 20000))
                              phone.Send("PROGRAMLIST", "MEDIA")
                              Assert.Equal("/usr/bin/sleep" & EOU & "Player", phone.WaitFor("MANAGEDPROGRAMLIST")(1))
                          End Sub)
    End Sub

    ''' <summary>A web map: BROWSERNEWTAB sends Ctrl+T (no link under the pointer) once, though the
    ''' map has it too; WEBNAV pastes the link script into the address bar: Ctrl+L, Ctrl+V, Enter.</summary>
    <Fact>
    Public Sub BrowserNewTabAndWebNavigationSendTheirKeys()
        Dim map As New Dictionary(Of String, String) From {{"ProgramKeys", table(
            {"KEY", "sleep", "TYPE", "WEB", "BROWSERBACK", "Alt+Left", "BROWSERNEWTAB", "Control+T", "PATH", "/usr/bin/sleep", "DESCRIPTION", "Browser"})}}
        withFrontApp(map, Sub(am, phone, app)
                              Assert.Equal("WEB", phone.WaitFor("SWITCHMODE")(1))
                              phone.Send("PROGRAMKEY", "BROWSERNEWTAB", "", "")
                              Assert.Equal({"17 0 0 0", "84 0 0 0", "84 0 2 0", "17 0 2 0"}, am.WaitForUser32Calls("keybd_event", 4, 20000))
                              phone.Send("WEBNAV", "NEXT")
                              Assert.Equal({"17 0 0 0", "76 0 0 0", "76 0 2 0", "17 0 2 0", "17 0 0 0", "86 0 0 0", "86 0 2 0", "17 0 2 0", "13 0 0 0", "13 0 2 0"},
                                           am.WaitForUser32Calls("keybd_event", 14, 20000).Skip(4))
                          End Sub)
    End Sub

    ''' <summary>HK1 is keys, HK2 a program, HK3 a Visual Basic script calling AirMouse; their names
    ''' go out on connect.</summary>
    <Fact>
    Public Sub HotkeysRunKeysProgramAndScript()
        Dim dir = Path.Combine(Path.GetTempPath(), "apptest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim program = Path.Combine(dir, "prog.sh")
        File.WriteAllText(program, "#!/bin/sh" & vbLf & "touch '" & dir & "/ran'" & vbLf)
        Process.Start("chmod", "+x " & program).WaitForExit()
        Dim bindings As New Dictionary(Of String, String) From {{"FunctionKeys", table(
            {"KEY", "HK1", "Name", "Refresh", "isProgram", "False", "KeyString", "Control+C"},
            {"KEY", "HK2", "Name", "Prog", "isProgram", "True", "ProgramString", program},
            {"KEY", "HK3", "Name", "Script", "isProgram", "False", "KeyString", SCRIPT_TAG & "Dim k = ""F"" & (4 + 5)" & vbCrLf & "KeyboardController.sendFromattedKeys(k)"})}}
        Try
            Using am As New AirMouseHarness(bindings), phone = am.ConnectPhone()
                Assert.Equal({"Refresh", "Prog", "Script", "4"}, phone.WaitFor("HOTKEYS").Skip(1))
                phone.Send("HOTKEY", "HK1")
                ' A key string's letter is its key: no Shift.
                Assert.Equal({"17 0 0 0", "67 0 0 0", "67 0 2 0", "17 0 2 0"}, am.WaitForUser32Calls("keybd_event", 4, 20000))
                phone.Send("HOTKEY", "HK2")
                phone.Send("HOTKEY", "HK3")
                Assert.Equal({"120 0 0 0", "120 0 2 0"}, am.WaitForUser32Calls("keybd_event", 6, 20000).Skip(4))
                Assert.True(File.Exists(Path.Combine(dir, "ran")))
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>A script that does not compile reports its error (line in the script) and none of
    ''' it runs, not even the lines before the error.</summary>
    <Fact>
    Public Sub ScriptWithCompileErrorReportsAndDoesNotRun()
        Dim bindings As New Dictionary(Of String, String) From {{"FunctionKeys", table(
            {"KEY", "HK1", "Name", "Broken", "isProgram", "False", "KeyString", SCRIPT_TAG & "KeyboardController.sendFromattedKeys(""F9"")" & vbCrLf & "Dim n As NoSuchType"})}}
        Using am As New AirMouseHarness(bindings), phone = am.ConnectPhone()
            phone.Send("HOTKEY", "HK1")
            Dim sw = Stopwatch.StartNew()
            While Not am.Output().Contains("Script line 2: Type 'NoSuchType' is not defined.") AndAlso sw.ElapsedMilliseconds < 20000
                Thread.Sleep(100)
            End While
            Assert.Contains("Script line 2: Type 'NoSuchType' is not defined.", am.Output())
            Assert.Empty(am.User32Calls("keybd_event"))
        End Using
    End Sub

End Class
