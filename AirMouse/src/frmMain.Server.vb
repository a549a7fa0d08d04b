Imports System.Windows.Forms
Imports System.IO

Imports Utils

Imports AirMouse.Globals
Imports System.Net
Imports System.Text
Imports System.Net.Sockets
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports QRCoder

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Pointer speed mults
    Private accelerationMult As Single
    ''' <summary>
    ''' setSettingsVars fills these touch multipliers from the PointerSpeed, ScrollYSpeed and
    ''' ScrollXSpeed settings, which saveSettings copies from the trackbars. It also fills
    ''' accelerationMult above from PointerAcceleration.
    ''' </summary>
    Private speedMult As Single
    Private scrollYMult As Single
    Private scrollXMult As Single

    ''' <summary>
    ''' The air-mode multipliers keep separate X and Y speeds. setSettingsVars loads them from
    ''' PointerSpeedAirX, PointerSpeedAirY and PointerAccelerationAir.
    ''' </summary>
    Private accelerationAirMult As Single
    Private speedAirMultX As Single
    Private speedAirMultY As Single

    ''' <summary>
    ''' This is the TCP port from the ServerPort setting. The UDP listener binds the next port up,
    ''' which is the same pair the diagnostics box reports.
    ''' </summary>
    Private localPort As Long

    ''' <summary>
    ''' restartServer sets this before it disconnects clients.
    ''' </summary>
    Private needsRestart As Boolean


    ''' <summary>
    ''' One UDP socket receives commands and pings and also sends the ping reply. startUDPServer
    ''' closes it and replaces it on each start.
    ''' </summary>
    Private UDPlistener As Socket

    ''' <summary>
    ''' The socket server sets this from the remote endpoint on connect, and cloud messages set it
    ''' to "cloud". A successful password check records it in allowedIPs.
    ''' </summary>
    Private clientIP As String
    Private localIP As System.Net.IPAddress
    Private MACAddress As String

    Private allowedIPs As HashMap
    ''' <summary>
    ''' Each transport's message handler stamps lastMessageReceivedOnType before processCommand. An
    ''' accepted password copies it here, and disconnectClient uses it to choose which server to
    ''' drop.
    ''' </summary>
    Private clientConnectedOnType As Globals.ConnectionTypeID
    Private lastMessageReceivedOnType As Globals.ConnectionTypeID

    ''' <summary>
    ''' When this is empty, connectRequestForPassword accepts any password.
    ''' </summary>
    Private serverPass As String

    ''' <summary>
    ''' setSettingsVars resets this to False on every call.
    ''' </summary>
    Private emulateMousePointer As Boolean
    Private rdpFakeMousePointer As Boolean

    ''' <summary>
    ''' A successful connection clears this just before checkAppActivity runs.
    ''' </summary>
    Private currentAppName As String

    ''' <summary>
    ''' True after an accepted password and False after a rejected one.
    ''' </summary>
    Private allowClientControl As Boolean


    ''' <summary>
    ''' Every connect request resets both of these, whatever its outcome.
    ''' </summary>
    Private presentationModeEnabled As Boolean
    Private mediaPollingEnabled As Boolean

    ''' <summary>
    ''' These controls are declared WithEvents so that Handles clauses in the other parts of frmMain
    ''' can attach to them.
    ''' </summary>
    Friend WithEvents txtApplicationDir As System.Windows.Forms.TextBox
    Friend WithEvents radioUsePinnedApplications As System.Windows.Forms.RadioButton
    Friend WithEvents radioUseApplicationsFromDir As System.Windows.Forms.RadioButton
    Friend WithEvents mnuNonUSKeyboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picWRIcon As System.Windows.Forms.PictureBox
    Friend WithEvents chkWRReusable As System.Windows.Forms.CheckBox


    ''' <summary>
    ''' Clears the stored QR icon path. The icon file itself is deleted only when the old path
    ''' resolves to the default storage file, so an image the user picked elsewhere is left on disk.
    ''' </summary>
    Private Sub resetWebRemoteQrIconClick(sender As Object, e As EventArgs)
        ' Without a cloudManager there is no stored setting to clear.
        If cloudManager Is Nothing Then Return

        Dim oldPath As String = cloudManager.Settings.GetString("WebRemoteQRIconPath", "")
        cloudManager.Settings.SetString("WebRemoteQRIconPath", "")
        cloudManager.Settings.Save()
        ' A failed delete is ignored, because the path has already been cleared and saved.
        Try
            Dim defaultPath As String = webRemoteQrIconStoragePath()
            ' Both paths are expanded to full form and compared without case, so a relative or
            ' differently cased spelling of the default file still matches.
            If oldPath <> "" AndAlso String.Equals(Path.GetFullPath(oldPath), Path.GetFullPath(defaultPath), StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(defaultPath) Then
                File.Delete(defaultPath)
            End If
        Catch ex As Exception
        End Try
        updateWebRemoteQrIconPreview()
        ' Reapplies the persistent QR settings so the web remote stops using the removed icon.
        If cloudManager.CanUseWebRemote Then cloudManager.WebRemote.ApplyPersistentQrSettings()
    End Sub

    Private Function webRemoteQrIconStoragePath() As String
        ' CreateDirectory does nothing when the folder exists, so callers can always write the PNG
        ' here.
        Dim dir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "BeldaVan", "Mobile Mouse Server")
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, "web-remote-qr-icon.png")
    End Function

    ''' <summary>
    ''' Fits the source into a transparent 512×512 canvas, keeping its aspect ratio and centring it.
    ''' For a 1024×256 source the scale is min(0.5, 2) = 0.5, giving 512×128 drawn at (0, 192).
    ''' </summary>
    Private Function normalizedWebRemoteQrIcon(source As Image) As Bitmap
        Dim output As New Bitmap(512, 512, Imaging.PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(output)
            g.Clear(Color.Transparent)
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            Dim scale As Double = Math.Min(512 / source.Width, 512 / source.Height)
            ' Math.Max keeps a very thin image visible. For a 4000×2 source the scale is 0.128, so
            ' the height rounds to 0 and becomes 1.
            Dim width As Integer = Math.Max(1, CInt(source.Width * scale))
            Dim height As Integer = Math.Max(1, CInt(source.Height * scale))
            g.DrawImage(source, New Rectangle((512 - width) \ 2, (512 - height) \ 2, width, height))
        End Using
        Return output
    End Function

    ''' <summary>
    ''' Shows the stored QR icon, or else the program's own icon, and disposes the image it
    ''' replaces.
    ''' </summary>
    Private Sub updateWebRemoteQrIconPreview()
        If picWRIcon Is Nothing OrElse cloudManager Is Nothing Then Return
        Dim preview As Image = Nothing
        Dim currentPath As String = cloudManager.Settings.GetString("WebRemoteQRIconPath", "")
        If currentPath <> "" AndAlso File.Exists(currentPath) Then
            Try
                ' The pixels are copied into a new Bitmap and the loaded image is disposed, so the
                ' file is not held open by the preview.
                Using tempImage As Image = Image.FromFile(currentPath)
                    preview = New Bitmap(tempImage)
                End Using
            Catch ex As Exception
            End Try
        End If
        ' Falls back when no path is stored, the file is missing or it failed to load.
        If preview Is Nothing Then
            Try
                Using appIcon As Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
                    If Not appIcon Is Nothing Then preview = appIcon.ToBitmap()
                End Using
            Catch ex As Exception
            End Try
        End If
        Dim oldImage As Image = picWRIcon.Image
        picWRIcon.Image = preview
        ' The old image is disposed only after the PictureBox has stopped referencing it.
        If Not oldImage Is Nothing Then oldImage.Dispose()
    End Sub

    ''' <summary>
    ''' Current UI values are saved first, so the one-time QR reflects them. Any failure is shown as
    ''' a warning.
    ''' </summary>
    Private Sub showWebRemoteQrClick(sender As Object, e As EventArgs)
        Try
            saveCloudSettingsFromUI()
            cloudManager.WebRemote.ShowOneTimeQr()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Web Remote", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub regenerateReusableLinkClick(sender As Object, e As EventArgs)
        Try
            saveCloudSettingsFromUI()
            ' Passes True here, where the checkbox handler passes False. The UI is then reloaded
            ' so the new link state is shown.
            cloudManager.WebRemote.EnableReusableLink(True)
            loadCloudSettingsUI()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Web Remote", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub reusableLinkCheckedChanged(sender As Object, e As EventArgs)
        ' The handler reacts only while the checkbox has focus, so loadCloudSettingsUI setting
        ' Checked does not re-enter it.
        If cloudManager Is Nothing OrElse Not chkWRReusable.Focused Then Return
        Try
            saveCloudSettingsFromUI()
            If chkWRReusable.Checked Then
                cloudManager.WebRemote.EnableReusableLink(False)
            Else
                cloudManager.WebRemote.DisableReusableLink()
            End If
            loadCloudSettingsUI()
        Catch ex As Exception
            ' On failure the box is unchecked before the warning is shown.
            chkWRReusable.Checked = False
            MessageBox.Show(Me, ex.Message, "Web Remote", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' For example, "abc" gives the fallback and " 42 " gives 42, because TryParse allows
    ''' surrounding white space.
    ''' </summary>
    Private Function parseInteger(value As String, fallback As Integer) As Integer
        Dim result As Integer
        If Integer.TryParse(value, result) Then Return result
        Return fallback
    End Function

    ''' <summary>
    ''' 120 or less is Small, 260 or more is Large, and anything between is Medium. For example, 200
    ''' → Medium, and qrSizeValue then turns it into 180.
    ''' </summary>
    Private Function qrSizeName(value As Integer) As String
        If value <= 120 Then Return "Small"
        If value >= 260 Then Return "Large"
        Return "Medium"
    End Function

    ''' <summary>
    ''' The reverse mapping sends any unknown name to the Medium value of 180.
    ''' </summary>
    Private Function qrSizeValue(name As String) As Integer
        If name = "Small" Then Return 120
        If name = "Large" Then Return 260
        Return 180
    End Function

    ''' <summary>
    ''' Any value not listed, including empty, is shown as Bottom Left, and cornerValue maps unknown
    ''' text back to bottom_left.
    ''' </summary>
    Private Function cornerDisplay(value As String) As String
        Select Case value
            Case "bottom_right"
                Return "Bottom Right"
            Case "top_left"
                Return "Top Left"
            Case "top_right"
                Return "Top Right"
            Case Else
                Return "Bottom Left"
        End Select
    End Function

    Private Function cornerValue(value As String) As String
        Select Case value
            Case "Bottom Right"
                Return "bottom_right"
            Case "Top Left"
                Return "top_left"
            Case "Top Right"
                Return "top_right"
            Case Else
                Return "bottom_left"
        End Select
    End Function

    ''' <summary>
    ''' Copies the controls into My.Settings, saves them and the cloud settings, reloads the fields,
    ''' and restarts the server when the port or interface changed.
    ''' </summary>
    Private Sub saveSettings()
        My.Settings("PointerSpeed") = trackPointerSpeedTouch.Value
        My.Settings("PointerAcceleration") = trackAccelerationTouch.Value
        My.Settings("ScrollYSpeed") = trackScrollYSpeed.Value
        My.Settings("ScrollXSpeed") = trackScrollXSpeed.Value

        ' An empty port box is reported and replaced with 9099 before parsing.
        If txtPort.Text.Length = 0 Then
            MsgBox("Port cannot be empty")
            txtPort.Text = "9099"
        End If
        Dim thePort As Integer
        ' Text that does not parse also falls back to 9099. The KeyUp handler already caps typed
        ' values at 65535.
        Try
            thePort = Integer.Parse(txtPort.Text)
        Catch ex As Exception
            thePort = 9099
        End Try
        My.Settings("ServerPort") = thePort

        My.Settings("PointerSpeedAirX") = trackPointerSpeedAirX.Value
        My.Settings("PointerSpeedAirY") = trackPointerSpeedAirY.Value
        My.Settings("PointerAccelerationAir") = trackAccelerationAir.Value

        ' A directory is stored only while its radio button is chosen, and an empty string means
        ' pinned applications.
        If radioUseApplicationsFromDir.Checked Then
            My.Settings("UseApplicationDir") = txtApplicationDir.Text
        Else
            My.Settings("UseApplicationDir") = ""
        End If
        ' An empty directory box switches back to pinned applications.
        If txtApplicationDir.Text.Length = 0 Then
            radioUsePinnedApplications.Checked = True
        End If

        My.Settings("Pass") = txtPass.Text
        My.Settings("NonUSKeyboard") = mnuNonUSKeyboard.Checked()

        My.Settings.StartWithWindows = startWithWindowsCheckbox.Checked

        My.Settings("EmulateMousePointer") = False

        Dim showRestartMessage As Boolean

        ' "0" is stored when all interfaces are chosen. Any change of interface requests a
        ' restart.
        If chkIPAll.Checked Then
            If My.Settings.UseIP <> "0" Then
                My.Settings.UseIP = "0"
                showRestartMessage = True
            End If
        Else
            If My.Settings.UseIP <> cmbIP.Text Then
                My.Settings.UseIP = cmbIP.Text
                showRestartMessage = True
            End If
        End If

        My.Settings.Save()
        saveCloudSettingsFromUI()

        ' localPort still holds the running port here, because setSettingsVars runs later. A
        ' differing ServerPort requests a restart, but only once localPort is non-zero.
        If localPort <> My.Settings.Item("ServerPort") And localPort Then
            showRestartMessage = True
        End If

        ' Hides the pointer form and puts the real cursor back whenever pointer emulation is off.
        If Not emulateMousePointer Then
            If frmPointer.Visible Then
                frmPointer.Hide()
            End If
            restoreRealCursorForFakePointer()
        End If

        ' The fields are reloaded before restartServer, so the restart binds the new port.
        setSettingsVars()

        If showRestartMessage = True Then
            restartServer()
        End If
    End Sub

    ''' <summary>
    ''' The service is stopped and the tray icon hidden before End, which ends the process without
    ''' the form's usual closing steps.
    ''' </summary>
    Private Overloads Sub [exit]()
        ServiceConnection.exitService()
        NotifyIcon1.Visible = False
        End
    End Sub

    ''' <summary>
    ''' Reloads every runtime field from My.Settings. saveSettings calls it after saving, and it
    ''' must run before startServer uses localPort.
    ''' </summary>
    Private Sub setSettingsVars()
        localPort = My.Settings.Item("ServerPort")

        'Set multipliers
        accelerationMult = My.Settings.Item("PointerAcceleration")
        speedMult = My.Settings.Item("PointerSpeed")
        scrollYMult = My.Settings.Item("ScrollYSpeed")
        scrollXMult = My.Settings.Item("ScrollXSpeed")

        speedAirMultX = My.Settings.Item("PointerSpeedAirX")
        speedAirMultY = My.Settings.Item("PointerSpeedAirY")
        accelerationAirMult = My.Settings.Item("PointerAccelerationAir")

        serverPass = My.Settings.Item("Pass")

        ' The application manager may not exist yet when this runs.
        If Not applicationManager Is Nothing Then
            applicationManager.useApplicationDir = My.Settings.Item("UseApplicationDir")
        End If

        rdpFakeMousePointer = isRemoteDesktopSession()
        emulateMousePointer = False
        setIPVar()
    End Sub

    ''' <summary>
    ''' lblIP keeps its old text when no local address is found.
    ''' </summary>
    Private Sub setIPVar()

        localIP = getLocalIP()

        If localIP Is Nothing Then
            Return
        End If

        lblIP.Text = localIP.ToString()
    End Sub

    ''' <summary>
    ''' Returns False only when no local address exists. Otherwise it starts the TCP server on
    ''' localPort, the WebSocket server, optional Bonjour publishing and the UDP listener, reusing
    ''' existing server objects.
    ''' </summary>
    Private Function startServer(Optional showError As Boolean = False) As Boolean

        Dim retBool As Boolean = False

        localIP = getLocalIP()

        If localIP Is Nothing Then
            MsgBox("Error starting server")
            Return retBool
        End If

        If localServer Is Nothing Then
            localServer = New Server()
        End If

        writeDebugLog("Start Server: Create Socket", "")
        localServer.startServer(localPort)


        If localWebSocketServer Is Nothing Then
            localWebSocketServer = New clsWebsocketServer()
        End If

        writeDebugLog("Start Websocket Server: Create Socket", "")
        localWebSocketServer.startServer(WEBSOCKET_PORT)

        If My.Settings.Item("BonjourEnabled") Then
            ' With Bonjour on, this wait also delays the UDP listener's start by five seconds.
            wait(5000)
            startPublish()
        End If
        startUDPServer()

        retBool = True
        Return retBool
    End Function

    ''' <summary>
    ''' Only the transport recorded for the last accepted client is disconnected.
    ''' </summary>
    Private Sub disconnectClient()

        If clientConnectedOnType = ConnectionTypeID.SOCKET_CONNECTION_TYPE_ID Then
            If localServer Is Nothing Then
                Return
            End If
            localServer.disconnectClients()
        ElseIf clientConnectedOnType = ConnectionTypeID.WEBSOCKET_CONNECTION_TYPE_ID Then
            If localWebSocketServer Is Nothing Then
                Return
            End If
            localWebSocketServer.disconnectClients()
        ElseIf clientConnectedOnType = ConnectionTypeID.GATEWAY_CONNECTION_TYPE_ID Then

        End If
    End Sub


    ''' <summary>
    ''' Drops clients, waits three seconds and retries startServer every three seconds. After 16
    ''' failed calls it gives up. It blocks the calling thread throughout.
    ''' </summary>
    Private Sub restartServer()


        debugMsgBox("Restarting server")

        writeDebugLog("Start Restart", "")

        If My.Settings.Item("BonjourEnabled") Then

        End If

        needsRestart = True

        debugPrint("Start disconnect")
        writeDebugLog("Start disconnect", "")
        disconnectClient()

        debugPrint("End disconnect")
        writeDebugLog("End disconnect", "")

        Thread.Sleep(3000)

        Dim restartAttempts As Integer = 0
        While Not startServer()
            restartAttempts = restartAttempts + 1
            If restartAttempts > 15 Then
                debugMsgBox("Couldn't restart server")
                Return
            End If
            Thread.Sleep(3000)

        End While

    End Sub

    ''' <summary>
    ''' The transport is stamped before processCommand so a connect request can record which server
    ''' the client used.
    ''' </summary>
    Public Sub gotServerMessage(data As String) Handles localServer.serverGotMessage

        lastMessageReceivedOnType = ConnectionTypeID.SOCKET_CONNECTION_TYPE_ID
        processCommand(data)
    End Sub

    Public Sub connectionStatusChanged(isConnected As Boolean, message As String, clientObj As ClientObject) Handles localServer.connectionStatusChanged

        If Not isConnected Then
            stopApplicationPolling(False)
            ' That stops the polling timer, which would notice the phone gone; so it is noticed here.
            If clientConnectedOnType = ConnectionTypeID.SOCKET_CONNECTION_TYPE_ID And Not hasConnections() Then didDisconnect()

        Else
            ' The client's address is taken from the socket's remote endpoint.
            Dim remoteIpEndPoint As IPEndPoint = CType(clientObj.client.Client.RemoteEndPoint, IPEndPoint)
            clientIP = remoteIpEndPoint.Address.ToString()
        End If
    End Sub


    Public Sub webSocketServerGotMessage(data As String) Handles localWebSocketServer.webSocketServerGotMessage
        lastMessageReceivedOnType = ConnectionTypeID.WEBSOCKET_CONNECTION_TYPE_ID
        processCommand(data)
    End Sub

    Public Sub ProcessCloudProtocolText(data As String)
        lastMessageReceivedOnType = ConnectionTypeID.GATEWAY_CONNECTION_TYPE_ID
        clientIP = "cloud"
        processCommand(data)
    End Sub

    ''' <summary>
    ''' Empty payloads are ignored.
    ''' </summary>
    Public Sub ProcessCloudProtocolData(data As Byte())
        If data Is Nothing OrElse data.Length = 0 Then Return
        lastMessageReceivedOnType = ConnectionTypeID.GATEWAY_CONNECTION_TYPE_ID
        clientIP = "cloud"
        Try
            ' This decoder throws on invalid UTF-8, so malformed data is logged and dropped
            ' instead of being decoded with replacement characters.
            Dim encoding As New UTF8Encoding(False, True)
            processCommand(encoding.GetString(data))
        Catch ex As Exception
            debugPrint("Unable to process cloud binary protocol data: " & ex.Message)
        End Try
    End Sub


    Public Sub webSocketConnectionStatusChanged(isConnected As Boolean, message As String) Handles localWebSocketServer.webSocketConnectionStatusChanged
        If Not isConnected Then


        Else

        End If
    End Sub

    'UDP Stuff
    Private Sub startUDPServer()
        Try


            ' The previous socket is closed so a restart can bind the same port again.
            If UDPlistener IsNot Nothing Then UDPlistener.Close()
            UDPlistener = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

            ' Binds on all interfaces one port above TCP; for example, 9099 gives UDP 9100. Any
            ' failure leaves UDP unavailable without an error.
            UDPlistener.Bind(New IPEndPoint(IPAddress.Any, CInt(localPort + 1)))

            StartUDPReceive()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StartUDPReceive()

        Try
            ' An upper bound of 1024 gives 1025 bytes. The buffer is passed as the async state so
            ' the callback reads the same array.
            Dim receiveBuffer(1024) As Byte
            ' Listen for incoming data  
            Dim remoteEP As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)

            Dim senderRemote As EndPoint = remoteEP

            UDPlistener.BeginReceiveFrom(receiveBuffer, 0, receiveBuffer.Length, SocketFlags.None, senderRemote, New AsyncCallback(AddressOf UDPDataReceived), receiveBuffer)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub UDPDataReceived(ar As IAsyncResult)
        Try
            ' Handle incoming data  


            Dim remoteEP As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)

            ' Set the variable to hold the sender's information.
            Dim senderRemote As EndPoint = remoteEP
            Dim received As Integer = UDPlistener.EndReceiveFrom(ar, senderRemote)

            Dim receiveBuf As Byte() = CType(ar.AsyncState, Byte())
            ' Decoded as ASCII, with trailing NUL characters trimmed.
            Dim data As String = Encoding.ASCII.GetString(receiveBuf, 0, received).TrimEnd(Chr(0))


            ' A datagram starting with PINGUDP gets GOTPINGUDP sent back to its sender, and
            ' everything else is treated as a command.
            If strLeft(data, 7) = "PINGUDP" Then

                ' Reply to server with an UDP Message  
                Dim byteData As Byte() = Encoding.ASCII.GetBytes("GOTPINGUDP")
                ' The endpoint is passed as state, which tells UDPSendComplete to finish this send
                ' with EndSendTo.
                UDPlistener.BeginSendTo(byteData, 0, byteData.Length, SocketFlags.None, senderRemote, New AsyncCallback(AddressOf UDPSendComplete), senderRemote)

            Else
                processCommand(data)
            End If

        Catch ex As Exception

        Finally
            ' Restart Listening for another UDP message
            StartUDPReceive()
        End Try
    End Sub
    Public Sub sendUDPMessage(handler As System.Net.Sockets.Socket, message As String)
        ' EOFChar is appended to mark where the message ends.
        sendUDPData(handler, message & EOFChar)
    End Sub

    Public Sub sendUDPData(handler As System.Net.Sockets.Socket, data As String)
        ' Convert the string data to byte data using ASCII encoding.  
        Dim byteData As Byte() = Encoding.ASCII.GetBytes(data)

        ' Begin sending the data to the remote device. 
        handler.BeginSend(byteData, 0, byteData.Length, SocketFlags.None, New AsyncCallback(AddressOf UDPSendComplete), handler)

    End Sub

    Private Sub UDPSendComplete(ar As IAsyncResult)

        Try
            ' Complete sending the data to the remote device. 

            ' sendUDPData passes its socket; the ping reply was sent with SendTo on the listener.
            If TypeOf ar.AsyncState Is Socket Then
                CType(ar.AsyncState, Socket).EndSend(ar)
            Else
                UDPlistener.EndSendTo(ar)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ' End UDP stuff
    Private Sub showConnectionError(myError As String)

        Console.WriteLine(myError)
    End Sub

    ''' <summary>
    ''' On disconnect an active emulated pointer is hidden and the real cursor restored.
    ''' </summary>
    Private Sub setConnected(isConnected As Boolean)

        If Not isConnected Then

            If emulateMousePointer Then
                If frmPointer.Visible Then
                    frmPointer.Hide()
                End If
                restoreRealCursorForFakePointer()
            End If
        Else

        End If

    End Sub

    Public Sub sendJpgImageToClient(theImage As Image, filename As String)

        ' The last encoder whose MIME type is image/jpeg is the one used, at quality 90.
        Dim encoders() As Imaging.ImageCodecInfo = Imaging.ImageCodecInfo.GetImageEncoders
        Dim encoder As Imaging.ImageCodecInfo
        For Each e As Imaging.ImageCodecInfo In encoders
            If e.MimeType = "image/jpeg" Then
                encoder = e
            End If
        Next

        Dim params As New Imaging.EncoderParameters(1)
        params.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Quality, 90L)

        Dim stream As New MemoryStream
        theImage.Save(stream, encoder, params)
        Dim fsize = stream.Length

        ' The array is sized to exactly the stream length; for example, 5000 bytes gives
        ' bytes(4999), which holds 5000 elements.
        Dim bytes(fsize - 1) As Byte
        stream.Position = 0
        stream.Read(bytes, 0, fsize)

        sendFileToClient(bytes, filename)

        params = Nothing
        stream = Nothing
        bytes = Nothing

    End Sub


    ''' <summary>
    ''' Frames the data as FileInfoChar, the file name, EORChar, the byte count as decimal text,
    ''' FileStartChar, the raw bytes and then FileEndChar, so a receiver knows how many bytes
    ''' follow.
    ''' </summary>
    Public Sub sendFileToClient(byteData As Byte(), filename As String)

        Dim byteMessage As Byte() = {}

        'Send Image start indicator
        byteMessage = ArrayConcat(byteMessage, System.Text.Encoding.UTF8.GetBytes(FileInfoChar & filename & EORChar & byteData.Length & FileStartChar))

        'Send image data
        byteMessage = ArrayConcat(byteMessage, byteData)

        'Send Image end indicator
        byteMessage = ArrayConcat(byteMessage, System.Text.Encoding.UTF8.GetBytes(FileEndChar))

        sendRawDataToClient(byteMessage)

        byteMessage = Nothing

    End Sub

    ''' <summary>
    ''' Sends to every local server that has a connection. A cloudManager, when present, receives
    ''' the data as well.
    ''' </summary>
    Public Sub sendRawDataToClient(byteData As Byte())

        If Not localServer Is Nothing Then
            If localServer.hasConnection() Then
                localServer.sendDataToAllClients(byteData)
            End If
        End If

        If Not localWebSocketServer Is Nothing Then
            If localWebSocketServer.hasConnection() Then
                localWebSocketServer.sendDataToAllClients(byteData)
            End If
        End If

        If Not cloudManager Is Nothing Then
            cloudManager.SendProtocolBinary(byteData)
        End If
    End Sub

    Public Sub sendDataToClient(dataString As String)

        ' Encrypted payloads get a "==" prefix. The bare string "1" is always sent as is.
        If connectionIsEncrypted And dataString <> "1" Then
            dataString = AES_Encrypt(dataString, "YOUR_ENCRYPTION_KEY")
            dataString = "==" & dataString
        End If


        If Not localServer Is Nothing Then
            If localServer.hasConnection() Then
                localServer.sendStringToAllClients(dataString)
            End If
        End If

        If Not localWebSocketServer Is Nothing Then
            If localWebSocketServer.hasConnection() Then
                localWebSocketServer.sendStringToAllClients(dataString)
            End If
        End If

        If Not cloudManager Is Nothing Then
            cloudManager.SendProtocolText(dataString)
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order: client protocol too new, client protocol too old, tethered interface,
    ''' then password. The first failing check supplies the error text.
    ''' </summary>
    Private Sub connectRequestForPassword(pass As String, protocolVersion As Long)

        Dim errMsg As String = ""
        Dim needsServerUpdate As Boolean = False
        mediaPollingEnabled = True
        Dim isValidPass As Boolean = False
        presentationModeEnabled = False


        If protocolVersion > PROTOCOL_VERSION Then
            errMsg = "Please update the server and try connecting again"
            needsServerUpdate = True
        ElseIf protocolVersion < MIN_PROTOCOL_VERSION Then
            errMsg = "The server is running a newer version than the app. Please update the app in the app store."
        Else

            If usesTetheredIP() Then
                errMsg = "The selected network interface is not supported."
            Else
                ' Both passwords are trimmed before comparing, so " abc" matches "abc ".
                If serverPass.Length <> 0 Then

                    If pass.Length = 0 Then
                        errMsg = "Please enter a password"
                    ElseIf Trim(serverPass) <> Trim(pass) Then
                        errMsg = "Incorrect password"
                    ElseIf Trim(serverPass) = Trim(pass) Then
                        isValidPass = True
                    End If
                Else
                    isValidPass = True
                End If
            End If


        End If

        If isValidPass Then
            ' The transport that carried this request becomes the connection's transport.
            clientConnectedOnType = lastMessageReceivedOnType

            allowClientControl = True
            ' Reply fields are separated by EORChar: CONNECTED, YES or NO, WIN, machine name,
            ' message, MAC address and protocol version.
            sendDataToClient("CONNECTED" & EORChar & "YES" & EORChar & "WIN" & EORChar & System.Environment.MachineName & EORChar & "Welcome" & EORChar & MACAddress & EORChar & PROTOCOL_VERSION)
            allowedIPs.setValue(clientIP, "1", True)


            ' After acceptance, app activity, hotkeys, application polling and media polling are
            ' started for the new client.
            currentAppName = ""
            checkAppActivity()
            initHotkeys()
            startApplicationPolling()
            startMediaPolling()

        Else

            allowClientControl = False
            sendDataToClient("CONNECTED" & EORChar & "NO" & EORChar & "WIN" & EORChar & System.Environment.MachineName & EORChar & errMsg & EORChar & MACAddress & EORChar & PROTOCOL_VERSION)

        End If

        ' Only a client protocol newer than this server's brings up the window and an update
        ' check, whose result is always shown.
        If needsServerUpdate = True Then
            restoreWindow()
            MsgBox("The app is running a newer version than the server, please update the server software now")
            checkForUpdate()
        End If


    End Sub

End Class
