' Shared by the stand-in programs for iTunes, Spotify and PowerPoint (stubs/iTunesLib,
' stubs/SpotifyAPI, stubs/PowerPoint link this file). AirMouse finds those programs by process
' name, and Mono names another process after its executable file: every Mono program is
' "mono-sgen" to the others (only a process's own name for itself is its assembly's). So a
' stand-in program started as "mono iTunes.exe" starts again in place, keeping its process id,
' on a copy of the mono binary named iTunes.
Imports System.IO
Imports System.Runtime.InteropServices

Friend Module NamedProcess

    <DllImport("libc")>
    Private Function readlink(ByVal path As String, ByVal buffer As Byte(), ByVal size As Integer) As Integer
    End Function

    <DllImport("libc")>
    Private Function chmod(ByVal path As String, ByVal mode As Integer) As Integer
    End Function

    <DllImport("libc")>
    Private Function execv(ByVal path As String, ByVal argv As String()) As Integer
    End Function

    ''' <summary>Returns when this process's executable is already named name.</summary>
    Public Sub runAs(ByVal name As String, ByVal args As String())
        Dim buffer(4095) As Byte
        Dim length As Integer = readlink("/proc/self/exe", buffer, buffer.Length)
        If length <= 0 Then Return
        Dim runtime As String = Text.Encoding.UTF8.GetString(buffer, 0, length)
        If Path.GetFileName(runtime) = name Then Return

        ' Copied again when Mono is newer than the copy.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "airmouse-standin-bin")
        Dim copy As String = Path.Combine(dir, name)
        If Not File.Exists(copy) OrElse File.GetLastWriteTimeUtc(copy) < File.GetLastWriteTimeUtc(runtime) Then
            Directory.CreateDirectory(dir)
            Dim part As String = copy & "." & Process.GetCurrentProcess().Id
            File.Copy(runtime, part, True)
            chmod(part, &O755)
            Try
                File.Delete(copy)
                File.Move(part, copy)
            Catch ex As IOException
                ' Another stand-in made the copy at the same time.
                File.Delete(part)
            End Try
        End If

        Dim argv As New List(Of String) From {name, Reflection.Assembly.GetEntryAssembly().Location}
        argv.AddRange(args)
        argv.Add(Nothing)
        execv(copy, argv.ToArray())
    End Sub

End Module
