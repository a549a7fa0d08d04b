' Stand-ins for the Windows COM objects AirMouse creates with VB's CreateObject (DESIGN section 2):
' "Shell.Application" and "WScript.Shell". In AirMouse's folder, CreateObject finds these classes
' by their ProgIds. Only the members AirMouse calls, late bound.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace ComStandIns

    <ProgId("Shell.Application")>
    Public Class ShellApplication

        ''' <summary>
        ''' Shows the desktop: recorded as the line "MinimizeAll" in the desktop stand-in's log,
        ''' the file named by AIRMOUSE_USER32_LOG (stubs/desktop).
        ''' </summary>
        Public Sub MinimizeAll()
            Dim logFile As String = Environment.GetEnvironmentVariable("AIRMOUSE_USER32_LOG")
            If logFile <> "" Then File.AppendAllText(logFile, "MinimizeAll" & vbLf)
        End Sub

    End Class

    <ProgId("WScript.Shell")>
    Public Class WshShell

        Public Function CreateShortcut(ByVal PathLink As String) As WshShortcut
            Return New WshShortcut(PathLink)
        End Function

    End Class

    ''' <summary>
    ''' A shortcut (.lnk) here is a text file whose first line is the target's path.
    ''' </summary>
    Public Class WshShortcut

        Private ReadOnly linkFile As String

        Friend Sub New(ByVal PathLink As String)
            linkFile = PathLink
        End Sub

        ''' <summary>The first line of the file, trimmed; empty when the file is missing or empty.</summary>
        Public ReadOnly Property TargetPath As String
            Get
                If Not File.Exists(linkFile) Then Return ""
                Dim lines As String() = File.ReadAllLines(linkFile)
                If lines.Length = 0 Then Return ""
                Return lines(0).Trim()
            End Get
        End Property

    End Class

End Namespace
