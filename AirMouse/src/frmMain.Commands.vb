Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports Makaretu.Dns

''' <summary>
''' The phone's commands, the address the server shows and its Bonjour publishing.
''' </summary>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mdns As MulticastService
    Private serviceDiscovery As ServiceDiscovery

    ''' <summary>
    ''' command holds one or more messages, each ended by EOFChar (a UDP datagram may lack it);
    ''' fields are split by EORChar and the first names the command. Until a CONNECT succeeds only
    ''' CONNECT is taken. Unknown commands are ignored.
    ''' </summary>
    Private Sub myProcessCommand(command As String)
        For Each message As String In command.Split(EOFChar(0))
            If message = "" Then Continue For
            Dim fields As String() = message.Split(EORChar(0))
            ' Missing trailing fields read as "".
            Dim field = Function(i As Integer) If(i < fields.Length, fields(i), "")
            If fields(0) <> "CONNECT" AndAlso Not allowClientControl Then Continue For

            Select Case fields(0)
                Case "CONNECT"
                    connectRequestForPassword(field(1), CLng(Val(field(2))))
                Case "MOVE"
                    myProcessMove(CSng(Val(field(1))), CSng(Val(field(2))), 0, False)
                Case "AIRMOVE"
                    myProcessMove(CSng(Val(field(1))), CSng(Val(field(2))), CSng(Val(field(3))), False)
                Case "TAP"
                    ' A second tap before the timer fires is a double click; else the timer's
                    ' tick makes the single click.
                    If clickDelayTimer.Enabled Then
                        clickDelayTimer.Enabled = False
                        ProcessWebRemoteClick("left", "click", 2)
                    Else
                        clickDelayTimer.Interval = SystemInformation.DoubleClickTime
                        clickDelayTimer.Enabled = True
                    End If
                Case "CLICK"
                    ProcessWebRemoteClick(field(1), field(2), CInt(Val(field(3))))
                Case "SCROLL"
                    ProcessWebRemoteScroll(Val(field(1)), Val(field(2)))
                Case "SCROLLTAP"
                    If My.Settings.EnableMiddleMouseButton Then
                        postMouseEvent(&H20, "")
                        postMouseEvent(&H40, "")
                    Else
                        processHotkey("B1")
                    End If
                Case "KEY"
                    sendKey(-1, field(1), field(2))
                Case "TEXT"
                    placeText(field(1))
                Case "PROGRAMKEY"
                    sendProgramKey(field(1), field(2), field(3))
                Case "HOTKEY"
                    processHotkey(field(1))
                Case "SWITCHMODE"
                    switchToMode(field(1))
                Case "PROGRAMLIST"
                    sendProgramListOfType(field(1))
                Case "WEBNAV"
                    sendWebNavigation(field(1) = "NEXT")
                Case "WINDOWSKEY"
                    sendWindowsKey()
                Case "PROGRAMACTION"
                    applicationManager.setProgramAction(CInt(Val(field(1))), CInt(Val(field(2))))
                Case "WINDOWACTION"
                    applicationManager.setWindowAction(New IntPtr(CLng(Val(field(1)))), CInt(Val(field(2))))
                Case "RUNPROGRAM", "OPENFILE"
                    applicationManager.runProgram(field(1))
                Case "FILELIST"
                    applicationManager.getFilesForDirectory(field(1), field(2), field(3))
                Case "FOLDERPATH"
                    applicationManager.getFolderPath(field(1))
                Case "FILEDETAILS"
                    applicationManager.getIconFileForPath(field(1), "")
                Case "PLACEIMAGE"
                    placeImageBase64String(field(1))
                Case "CHECKREMOTES"
                    checkForNewRemotes(field(1))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The address chosen in the settings (UseIP); with "Listen on any" (UseIP "0") the first of
    ''' getLocalIPs. Nothing when UseIP is not an address.
    ''' </summary>
    Private Function getLocalIP() As IPAddress
        If My.Settings.UseIP <> "0" Then
            Dim chosen As IPAddress = Nothing
            If IPAddress.TryParse(My.Settings.UseIP, chosen) Then Return chosen
            Return Nothing
        End If
        Return getLocalIPs()(0)
    End Function

    ''' <summary>
    ''' The IPv4 addresses of this machine's interfaces that are up, loopback last.
    ''' </summary>
    Private Function getLocalIPs() As List(Of IPAddress)
        Dim addresses As New List(Of IPAddress)
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If nic.OperationalStatus = OperationalStatus.Up AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                For Each unicast In nic.GetIPProperties().UnicastAddresses
                    If unicast.Address.AddressFamily = AddressFamily.InterNetwork Then addresses.Add(unicast.Address)
                Next
            End If
        Next
        addresses.Add(IPAddress.Loopback)
        Return addresses
    End Function

    ''' <summary>
    ''' Publishes the server by mDNS (service "_airmouse._tcp", instance the machine's name, the TCP
    ''' port and localIP) while BonjourEnabled, and withdraws it otherwise. Each call publishes
    ''' afresh and records lastServicePublishTime.
    ''' </summary>
    Private Sub startPublish()
        Try
            If serviceDiscovery IsNot Nothing Then
                serviceDiscovery.Unadvertise()
                serviceDiscovery.Dispose()
                mdns.Stop()
                serviceDiscovery = Nothing
            End If
            If Not My.Settings.BonjourEnabled Then Return

            mdns = New MulticastService()
            serviceDiscovery = New ServiceDiscovery(mdns)
            mdns.Start()
            serviceDiscovery.Advertise(New ServiceProfile(Environment.MachineName, "_airmouse._tcp", CUShort(localPort), {localIP}))
            lastServicePublishTime = System.DateTime.Now.TimeOfDay
        Catch ex As Exception
            debugPrint("Bonjour publishing failed: " & ex.Message)
        End Try
    End Sub

End Class
