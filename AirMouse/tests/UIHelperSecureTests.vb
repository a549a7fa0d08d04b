''' <summary>
''' The second program, App: its start shows the UIHelperSecure window.
''' </summary>
Public Class UIHelperSecureTests

    <Fact>
    Public Sub StartShowsUIHelperSecureWindow()
        ' Climbs five folders up from the harness executable's folder to reach the App program's
        ' Debug build output.
        Dim exe = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(AirMouseHarness.ExePath), "..", "..", "..", "..", "..", "UIHelperSecure", "src", "bin", "Debug", "net48", "App.exe"))
        ' The quotes keep a path with spaces as one argument to mono.
        Dim info As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False}
        Using app = Process.Start(info)
            Try
                Assert.True(Until(Function() ShownWindows("UIHelperSecure", True).Length > 0))
            Finally
                ' Kills App even when the assertion fails.
                app.Kill()
            End Try
        End Using
    End Sub

End Class
