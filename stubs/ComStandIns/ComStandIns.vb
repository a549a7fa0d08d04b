' Stand-ins for the Windows COM objects AirMouse creates with VB's CreateObject:
' "Shell.Application". In AirMouse's folder, CreateObject finds this class by its ProgId. Only the members AirMouse calls, late bound.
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

End Namespace
