Imports System.ServiceProcess

''' <summary>
''' The UAC helper: a Windows service (SERVICE_NAME) that lets input reach elevated windows. It is
''' started with the program and stopped when the program exits; its state is shown in frmMain's
''' lblUACStatus and mnuStartStopService. Where no such service can be reached (not installed, no
''' rights, or no service manager at all) the status says so and the program runs without it.
''' </summary>
Module ServiceConnection

    Public Const SERVICE_NAME As String = "AirMouseService"

    Public Sub initServiceServer()
        setServiceRunning(True)
    End Sub

    Public Sub exitService()
        setServiceRunning(False)
    End Sub

    ''' <summary>
    ''' Starts or stops the service, waiting up to 10 seconds, then shows the state it is in.
    ''' </summary>
    Public Sub setServiceRunning(running As Boolean)
        Dim status As String
        Try
            Using service As New ServiceController(SERVICE_NAME)
                Dim wanted As ServiceControllerStatus = If(running, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
                If service.Status <> wanted Then
                    If running Then service.Start() Else service.Stop()
                    service.WaitForStatus(wanted, TimeSpan.FromSeconds(10))
                End If
                status = If(service.Status = ServiceControllerStatus.Running, "Enabled", "Disabled")
            End Using
        Catch ex As Exception
            debugPrint("UAC service: " & ex.Message)
            status = "Not available"
        End Try
        frmMain.lblUACStatus.Text = status
        frmMain.mnuStartStopService.Text = If(status = "Enabled", "Disable UAC Access", "Enable UAC Access")
        frmMain.mnuStartStopService.Enabled = (status <> "Not available")
    End Sub

End Module
