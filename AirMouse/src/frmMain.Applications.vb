' Form logic that links a connected remote client to the desktop. It turns client commands into
' keystrokes, scripts or mouse events, choosing by the key settings of the foreground application,
' and it reports application switches, hotkey names and program lists back as EORChar-delimited
' messages. A one-second polling timer hides an idle fake pointer and spots a lost connection,
' which triggers cleanup. While no client is connected it republishes the service every few
' minutes, and while one is connected it rechecks the IP address count about once a minute. Calls
' from other threads go through Invoke so the handlers run on the form's thread.
Imports System.Text.RegularExpressions

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Dim lastServicePublishTime As TimeSpan
    ''' <summary>
    ''' The connection state seen at the end of the previous polling tick, so the tick can tell a
    ''' fresh disconnect from one it has already handled.
    ''' </summary>
    Dim currentHasConnections As Boolean
    Dim startScreenPos As System.Drawing.Point
    Dim startDeviceX As Single, startDeviceY As Single
    ''' <summary>
    ''' Time of the last client action. It is reset to Nothing (zero) once the status text has been
    ''' restored, and the polling tick treats zero as "no pending status".
    ''' </summary>
    Dim lastAction As TimeSpan
    Dim lastMouseAction As TimeSpan
    Dim scrolling As Boolean
    Dim currentAppDescription As String
    Dim currentAppType As String
    Dim currentMediaApp, currentWebApp, currentPresentationApp As String
    Dim currentMediaAppPath, currentWebAppPath, currentPresentationAppPath As String
    ''' <summary>
    ''' Counts polling ticks while connected. At 60 the IP check runs and the count starts again at
    ''' 0.
    ''' </summary>
    Dim pollCount As Long
    Dim currentAppKeySettings As HashMap
    Dim currentStateObject As StateObject
    ''' <summary>
    ''' Number of host addresses seen by the last IP check. Zero means no check has run yet.
    ''' </summary>
    Dim IPCnt As Integer
    Dim slideNumber As Integer
    Dim suppressNextNotification As Boolean
    ''' <summary>
    ''' Set when an incoming call paused media (not muted), so that the call-ended signal resumes
    ''' pausedMedia rather than sending the mute message again.
    ''' </summary>
    Dim didPauseAsInterrupt As Boolean
    Dim pausedMedia As String
    Friend WithEvents closeNotificationTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Tries handlers in a fixed order: special keys, then the media interface, then presentation
    ''' commands, then the web fixed keys, then the per-application mapping for the current
    ''' foreground app. The fixed keys and the mapping need currentAppKeySettings, so they are
    ''' skipped when no settings matched the foreground app.
    ''' </summary>
    Public Function sendProgramKey(keyString As String, Optional keyParam As String = "", Optional keyParam2 As String = "") As Boolean
        If KeyboardController.sendSpecialKey(keyString, "") Then
            sendProgramKey = True
        Else
            If clsMediaInterface IsNot Nothing Then
                If clsMediaInterface.processCommand(keyString) Then
                    sendProgramKey = True
                    Exit Function
                End If
            End If
            If sendPresentationKeyForCommand(keyString, keyParam, keyParam2) Then
            ElseIf currentAppKeySettings IsNot Nothing Then
                If sendFixedKey(keyString) Then
                ElseIf currentAppKeySettings.ContainsKey(keyString) Then
                    ' The mapped value may be a script or a formatted key sequence.
                    ' processKeyString decides which.
                    processKeyString(currentAppKeySettings(keyString))
                    sendProgramKey = True
                    Exit Function
                End If
            End If
            checkAppActivity()

        End If
    End Function
    ''' <summary>
    ''' When stringIsCode pulls code out of the string, that code is run as a script. Otherwise the
    ''' string is typed as a formatted key sequence.
    ''' </summary>
    Private Sub processKeyString(keyString As String)
        Dim code As String = ""
        If (stringIsCode(keyString, code)) Then
            runScript(code, False)
        Else
            KeyboardController.sendFromattedKeys(keyString)
        End If
    End Sub
    ''' <summary>
    ''' Only for WEB applications. Precondition: currentAppKeySettings is not Nothing, which
    ''' sendProgramKey checks first. Any other type or key returns False.
    ''' </summary>
    Private Function sendFixedKey(keyString As String) As Boolean
        If currentAppKeySettings("TYPE") = "WEB" Then
            If keyString = "BROWSERNEWTAB" Then
                ' Over a link (hand cursor) a modified click is posted on the link itself, using
                ' the same 2/4 down/up pair that ProcessWebRemoteClick uses for the left button.
                ' Elsewhere the keyboard shortcut is sent instead.
                If WinAPIMod.getCursorType() <> Cursors.Hand Then
                    sendKey(0, "t", "CTRL")
                Else
                    postMouseEvent(2, "ctrl")
                    postMouseEvent(4, "ctrl")
                End If
                sendFixedKey = True
            ElseIf keyString = "BROWSERNEWWINDOW" Then
                If WinAPIMod.getCursorType() <> Cursors.Hand Then
                    sendKey(0, "n", "CTRL")
                Else
                    postMouseEvent(2, "shift")
                    postMouseEvent(4, "shift")
                End If
                sendFixedKey = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs the script below in the active browser by pasting it into the address bar. It saves the
    ''' clipboard before it is overwritten and puts it back after Enter is sent.
    ''' </summary>
    Private Sub sendWebNavigation(isNext As Boolean)
        Dim spaces As String = ""
        ' 0 To 200 adds 201 spaces in front of the script text.
        For i As Integer = 0 To 200
            spaces &= " "
        Next
        Dim currentClip As IDataObject = Clipboard.GetDataObject()
        Dim searchWords As String = ""
        If isNext Then
            searchWords = "['next','older','forward']"
        Else
            searchWords = "['prev', 'newer', 'back']"
        End If
        ' The script checks every link and keeps the href of the last one whose inner HTML or href
        ' contains any of the keywords, in lower case, then navigates there. If nothing matches,
        ' the page stays as it is.
        Dim linkScript As String = spaces & "javascript:(function(){var x,n,nD,z,i,j;var k1=" & searchWords & ";function htmlEscape(s){s=s.replace(/&/g,'&amp;');s=s.replace(/>/g,'&gt;');s=s.replace(/</g,'&lt;');return s}function attrQuoteEscape(s){s=s.replace(/&/g,'&amp;');s=s.replace(/" & """" & "/g,'&quot;');return s}n=0;var found='';z=document.links;for(i=0;i<z.length;++i){for(j=0;j<k1.length;++j){x=k1[j];if((z[i].innerHTML&&z[i].innerHTML.toLowerCase().indexOf(x)!=-1)||z[i].href.toLowerCase().indexOf(x)!=-1){found=z[i].href}}}if(found!=''){window.location=found}})();"

        Clipboard.SetDataObject(linkScript)
        ' Focus the address bar, paste the script and submit it. The steps must run in this order,
        ' and the clipboard must not be restored until after the paste.
        sendKey(-1, "l", "CTRL")
        sendKey(-1, "v", "CTRL")
        sendKey(-1, "ENTER", "")
        Clipboard.SetDataObject(currentClip)
    End Sub
    ''' <summary>
    ''' Starts the program last recorded for the mode by notifyAppChange. The mode text is trimmed
    ''' first. If no program of that type has been seen yet the path is empty and nothing happens.
    ''' </summary>
    Private Sub switchToMode(mode As String)

        Select Case Trim(mode)
            Case "MEDIA"
                If currentMediaAppPath <> "" Then
                    applicationManager.runProgram(currentMediaAppPath, False)
                End If
            Case "WEB"
                If currentWebAppPath <> "" Then
                    applicationManager.runProgram(currentWebAppPath, False)
                End If
            Case "PRESENTATION"
                If currentPresentationAppPath <> "" Then
                    ' Resets the slide tracking before the presentation program is brought up.
                    slideNumber = -1
                    applicationManager.runProgram(currentPresentationAppPath, False)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Sends one key event per character, so "ab" becomes two sendKey calls.
    ''' </summary>
    Private Sub sendWord(theWord As String)
        For i As Integer = 0 To theWord.Length - 1
            sendKey(-1, theWord.Substring(i, 1), "")
        Next
    End Sub
    ''' <summary>
    ''' Handles only VOLMUTE. The ALT flag marks an incoming call and ALT+CTRL marks the end of a
    ''' call. Any other key or flag returns False and shows nothing.
    ''' </summary>
    Public Function checkSpecialKeys(keyString As String, flags As String) As Boolean
        checkSpecialKeys = False
        If keyString = "VOLMUTE" Then
            Dim currentApp As String = getCurrentAppName()
            Dim messageText As String = ""
            Dim messageTitle As String = ""
            If flags = "ALT" Then
                'incoming call
                Dim didPause As Boolean = False
                didPauseAsInterrupt = False
                ' Media is paused only if the app is supported and actually playing. In every
                ' other case the form sends itself the same message used to unmute later, so
                ' muting and unmuting both send that one message.
                If MediaController.isAppSupported(currentApp) = True Then
                    If MediaController.isMediaPlaying(currentApp) Then
                        MediaController.pauseMedia(currentApp)
                        didPauseAsInterrupt = True
                        didPause = True
                        pausedMedia = currentApp
                        messageTitle = "Incoming Call"
                        messageText = "Pausing Media"
                    End If
                End If
                If didPause = False Then
                    SendMessage(Me.Handle, New IntPtr(793),
                                             Me.Handle,
                                             New IntPtr(524288))
                    messageTitle = "Incoming Call"
                    messageText = "Muting Media"
                End If
                checkSpecialKeys = True
            ElseIf flags = "ALT+CTRL" Then
                ' Resumes only the app recorded when the call began. If the call paused nothing,
                ' the mute message is sent again instead.
                If didPauseAsInterrupt = True Then
                    If pausedMedia <> "" Then
                        MediaController.playMedia(pausedMedia)
                        messageTitle = "Call Ended"
                        messageText = "Resuming Playback"
                    End If
                Else
                    SendMessage(Me.Handle, New IntPtr(793),
                                            Me.Handle,
                                            New IntPtr(524288))
                    messageTitle = "Call Ended"
                    messageText = "Unmuting Media"
                End If
                checkSpecialKeys = True
            End If
            ' A notification appears only when a branch set both texts. The timer hides it after
            ' 4000 ms.
            If messageText <> "" And messageTitle <> "" Then
                showApplicationNotification(messageTitle, messageText, My.Resources.IncomingCallIcon)
                closeNotificationTimer.Interval = 4000
                closeNotificationTimer.Enabled = True
            End If
        End If
    End Function
    ''' <summary>
    ''' One-shot: the tick hides the notification and then stops the timer, so it does not fire
    ''' again.
    ''' </summary>
    Private Sub closeNotificationTimer_Tick(sender As Object, e As EventArgs) Handles closeNotificationTimer.Tick
        hideApplicationNotification()
        closeNotificationTimer.Enabled = False
    End Sub
    ''' <summary>
    ''' The main timer ticks once a second. Resetting pollCount puts the next IP check about 61
    ''' ticks away.
    ''' </summary>
    Private Sub startApplicationPolling()
        applicationManager.startApplicationPolling()
        pollCount = 0
        mainApplicationPollingTimer.Interval = 1000
        mainApplicationPollingTimer.Enabled = True
        startClipboardMonitoring()
    End Sub
    ''' <summary>
    ''' Runs once per disconnect, from the polling tick. It drops the client state, stops the
    ''' polling and monitoring loops, and then starts publishing again so a client can find the
    ''' service.
    ''' </summary>
    Private Sub didDisconnect()
        currentStateObject = Nothing
        updateStatus("Idle", Color.Red)
        hideApplicationNotification()
        stopPresentationPolling()
        stopClipboardMonitoring()
        stopMediaPolling()
        tabletCleanup()
        setConnected(False)
        startPublish()
    End Sub
    Private Sub stopApplicationPolling(Optional withCleanup As Boolean = True)
        hideApplicationNotification()
        applicationManager.stopApplicationPolling(withCleanup)
        mainApplicationPollingTimer.Enabled = False
    End Sub
    ''' <summary>
    ''' Each tick does four things in turn: it hides the fake pointer after 10 s without mouse
    ''' input, handles a disconnect or republishes the service, restores the status text 2 s after
    ''' the last action, and sends "1" to a connected client.
    ''' </summary>
    Private Sub mainApplicationPollingTimer_Tick(sender As Object, e As EventArgs) Handles mainApplicationPollingTimer.Tick
        Dim timeNow As TimeSpan = System.DateTime.Now.TimeOfDay
        Dim elapsed As TimeSpan = timeNow - lastMouseAction
        'let's check to see if the mouse pointer is out of date, if it is in fake mode hide it
        If elapsed.TotalMilliseconds > 10000 Then
            If emulateMousePointer Then
                If frmPointer.Visible Then frmPointer.Hide()
                restoreRealCursorForFakePointer()
            End If

        End If

        If hasConnections() = False Then
            'we are disconnected.  Is this the first time or have we already processed?
            If currentHasConnections <> hasConnections() Then
                didDisconnect()
            Else
                timeNow = System.DateTime.Now.TimeOfDay
                elapsed = timeNow - lastServicePublishTime
                ' A span across midnight is negative: a day is added. 4 min 10 s republishes, 3 min
                ' 59 s waits.
                If elapsed.Ticks < 0 Then elapsed = elapsed.Add(TimeSpan.FromDays(1))
                If elapsed.TotalMinutes > 3 Then
                    startPublish()
                End If
            End If
        Else
            ' pollCount counts up from 0 to 60 and the check runs on the following tick. With 1 s
            ' ticks that is about every 61 seconds.
            If pollCount = 60 Then
                checkIPChange()
                pollCount = 0
            Else
                pollCount += 1
            End If

        End If

        timeNow = System.DateTime.Now.TimeOfDay
        elapsed = timeNow - lastAction
        ' A zero lastAction means the status has already been restored, so this branch does
        ' nothing until another action sets it.
        If elapsed.TotalMilliseconds > 2000 And lastAction <> Nothing Then
            If hasConnections() Then
                updateStatus("Connected", Color.Green)
            Else
                updateStatus("Idle", Color.Red)
            End If
            lastAction = Nothing
        End If
        If hasConnections() Then
            sendDataToClient("1")

        End If
        currentHasConnections = hasConnections()

    End Sub
    ''' <summary>
    ''' The check depends on which transport the client used. A transport that is not connected, or
    ''' a connection type that is not recognised, counts as no connection.
    ''' </summary>
    Private Function hasConnections() As Boolean
        If clientConnectedOnType = ConnectionTypeID.SOCKET_CONNECTION_TYPE_ID Then
            Return (localServer IsNot Nothing AndAlso localServer.hasConnection())
        ElseIf clientConnectedOnType = ConnectionTypeID.WEBSOCKET_CONNECTION_TYPE_ID Then
            Return (localWebSocketServer IsNot Nothing AndAlso localWebSocketServer.hasConnection())
        ElseIf clientConnectedOnType = ConnectionTypeID.GATEWAY_CONNECTION_TYPE_ID Then
            Return (cloudManager IsNot Nothing AndAlso cloudManager.HasProtocolConnection())
        Else
            Return False
        End If
    End Function
    Private Sub checkAppActivity()
    End Sub
    Private Sub pollFrontApp()

    End Sub


    Private Sub appPollingTimer_Tick(sender As Object, e As EventArgs) Handles appPollingTimer.Tick
    End Sub
    ''' <summary>
    ''' currentAppDescription is passed in as the description argument of the foreground-process
    ''' lookup.
    ''' </summary>
    Private Function getCurrentAppName() As String
        getCurrentAppName = Me.applicationManager.GetForegroundProcessName(currentAppDescription, "", -1)
    End Function
    ''' <summary>
    ''' Returns whatever the lookup leaves in the function's own return variable. The process name
    ''' it returns is thrown away.
    ''' </summary>
    Private Function getCurrentAppDescription() As String
        getCurrentAppDescription = ""
        applicationManager.GetForegroundProcessName(getCurrentAppDescription, "", -1)
    End Function
    ''' <summary>
    ''' Managed settings win, but only if they are marked Active. Otherwise the plain ProgramKeys
    ''' entry is used. Both lookups use the lower-case app name. If neither table has the app, the
    ''' result is Nothing.
    ''' </summary>
    Private Function getSettingsForApp(appName As String) As Object

        Dim appSettings, programSettings As HashMap
        appSettings = getSettingsForKey("ProgramKeysManaged")
        programSettings = appSettings(appName.ToLower)
        If programSettings IsNot Nothing Then
            If programSettings("Active") Then
                Return programSettings
            End If
        End If
        appSettings = getSettingsForKey("ProgramKeys")
        programSettings = appSettings(appName.ToLower)
        If programSettings IsNot Nothing Then
            Return programSettings
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Reads the page URL through automation, but only for the three browser process names. If the
    ''' lower-cased URL contains any mediaWebsites entry, generic media key settings are built. Only
    ''' the URL is lowered, so entries must be lower case to match. With no URL or no match it
    ''' returns Nothing.
    ''' </summary>
    Private Function getSettingsForMediaWebsite(appName As String, appDescription As String, appPID As String, appPath As String, hwnd As IntPtr) As Object
        Dim pageURL As String = ""
        If appName.ToLower = "edge" Or appName.ToLower = "msedge" Then
            pageURL = Automation.getEdgeURLForHandle(hwnd)
        ElseIf appName.ToLower = "chrome" Then
            pageURL = Automation.getChromeURLForHandle(hwnd)
        ElseIf appName.ToLower = "firefox" Then
            pageURL = Automation.getFirefoxURLForHandle(hwnd)
        End If

        Dim foundApp As Boolean
        If pageURL <> "" Then
            For i As Integer = 0 To mediaWebsites.Count - 1
                If pageURL.ToLower.IndexOf(mediaWebsites(i)) > -1 Then
                    foundApp = True
                    Exit For
                End If
            Next
        End If
        Dim settings As HashMap = Nothing

        If foundApp Then
            settings = setSettingForMediaApp(appName, "Space", "Right", "Left", "", "Up", "Down", "Right", "Left", False, appPath, appDescription)
        End If
        Return settings
    End Function
    ''' <summary>
    ''' Picks the key settings for the new foreground app, records the last media, web or
    ''' presentation app for switchToMode, and tells the client the mode. Media-website settings are
    ''' checked first and take priority over the app's own settings.
    ''' </summary>
    Private Sub notifyAppChange(appName As String, appDescription As String, appPID As String, appPath As String, hwnd As IntPtr)
        debugPrint(appName & " " & appDescription)
        Dim appType As String = ""
        Dim mediaCustomKeysList As String = ""

        Dim websiteSettings As HashMap = getSettingsForMediaWebsite(appName, appDescription, appPID, appPath, hwnd)
        If websiteSettings IsNot Nothing Then
            currentAppKeySettings = websiteSettings
        Else
            If clsMediaInterface IsNot Nothing Then
                clsMediaInterface.checkForMediaApplication(appName)
            End If
            currentAppKeySettings = getSettingsForApp(appName)
        End If
        If currentAppKeySettings IsNot Nothing Then
            appType = currentAppKeySettings("TYPE")
            If currentAppKeySettings("TYPE") = "MEDIA" Then
                currentMediaApp = appName
                currentMediaAppPath = appPath
                'custom key names for media applications
                For keyCnt As Integer = 1 To 8
                    Dim customKeyData = currentAppKeySettings("MEDIACUSTOMKEYNAME" & keyCnt)
                    If customKeyData IsNot Nothing Then
                        If mediaCustomKeysList <> "" Then
                            mediaCustomKeysList &= EORChar
                        End If
                        mediaCustomKeysList &= customKeyData
                    End If
                Next
            End If
            If currentAppKeySettings("TYPE") = "WEB" Then
                currentWebApp = appName
                currentWebAppPath = appPath
            End If

        ElseIf pollPresentationApp(appName, appDescription) = True Then
            currentPresentationApp = appName
            currentPresentationAppPath = appPath
            currentAppKeySettings = Nothing
            appType = "PRESENTATION"
        Else
            currentAppKeySettings = Nothing
            appType = "OTHER"
        End If

        ' When notifications are suppressed, nothing is sent and currentAppType keeps its old
        ' value. The per-type app and path fields have still been updated.
        If suppressNextNotification = True Then
            Exit Sub
        Else
            currentAppType = appType
            ' appType is empty only when the settings' TYPE value was empty.
            If appType.Length > 0 Then
                hideApplicationNotification()
                sendDataToClient("SWITCHMODE" & EORChar & appType & EORChar & appDescription & EORChar & appName & EORChar & appPID)
                sendCurrentAppIconToClient(appName, appPath, hwnd)
            End If
            If mediaCustomKeysList.Length > 0 Then
                sendDataToClient("MEDIACUSTOMKEYS" & EORChar & mediaCustomKeysList)
            End If
        End If


    End Sub
    Private Sub notifyDidReceiveFile(filename As String, message As String)
        sendDataToClient("RECEIVEDFILE" & EORChar & filename & EORChar & message)
    End Sub
    ''' <summary>
    ''' Always sends exactly four fields after "HOTKEYS", one for each of HK1 to HK4. A key with no
    ''' settings sends its number instead. With only hk2 named "Mail" the fields are 1, Mail, 3, 4.
    ''' </summary>
    Private Sub initHotkeys()
        Dim functionKeys As HashMap
        functionKeys = getSettingsForKey("FunctionKeys")

        Dim message As String = "HOTKEYS"
        For keyCnt As Integer = 1 To 4
            message &= EORChar
            Dim keyName As String = "HK" & keyCnt
            If functionKeys.ContainsKey(keyName.ToLower) Then
                Dim details As HashMap = functionKeys(keyName.ToLower)
                message &= details("Name")
            Else
                message &= keyCnt
            End If
        Next
        sendDataToClient(message)
    End Sub
    ''' <summary>
    ''' Lists active managed programs first and then ProgramKeys entries not yet listed. An empty
    ''' type lists every type. Entries are separated by EOGChar, with path and description joined by
    ''' EOUChar. If no program qualifies, nothing is sent.
    ''' </summary>
    Private Sub sendProgramListOfType(type As String)
        Dim appSettings As HashMap = getSettingsForKey("ProgramKeysManaged")
        Dim alreadyAddedApp As New HashMap
        Dim addedSomeApps As Boolean
        Dim message As String = ""
        For Each appKey In appSettings.Keys
            Dim appData As HashMap = appSettings(appKey)
            If appData("Active") Then
                If type = "" Or type = appData("TYPE") Then
                    ' Only active managed keys are recorded here, so a program whose managed entry
                    ' is inactive can still appear from ProgramKeys, matching the fallback in
                    ' getSettingsForApp.
                    alreadyAddedApp.setValue(appKey, "1", True)
                    If message.Length > 0 Then
                        message &= EOGChar
                    End If
                    message &= appData("PATH") & EOUChar & appData("DESCRIPTION")
                    addedSomeApps = True
                End If
            End If
        Next

        appSettings = getSettingsForKey("ProgramKeys")

        For Each appKey In appSettings.Keys
            If Not alreadyAddedApp.ContainsKey(appKey) Then
                Dim appData As HashMap = appSettings(appKey)
                If type = "" Or type = appData("TYPE") Then
                    alreadyAddedApp.setValue(appKey, "1", True)
                    If message.Length > 0 Then
                        message &= EOGChar
                    End If
                    message &= appData("PATH") & EOUChar & appData("DESCRIPTION")
                    addedSomeApps = True
                End If
            End If
        Next
        alreadyAddedApp = Nothing
        If addedSomeApps Then
            sendDataToClient("MANAGEDPROGRAMLIST" & EORChar & message)
        End If

    End Sub
    ''' <summary>
    ''' Finds the taskbar window by class name and sends a message to its topmost child window.
    ''' </summary>
    Private Sub sendWindowsKey()
        Dim trayHandle As IntPtr = FindWindow("Shell_TrayWnd", String.Empty)
        Dim desktopHandle As IntPtr = GetTopWindow(trayHandle)
        SendMessage(desktopHandle, New IntPtr(513), IntPtr.Zero, IntPtr.Zero)
    End Sub

    Public Delegate Sub PassThroughProcessCommandDelegate(command As String)
    ''' <summary>
    ''' Runs the command on the form's thread through Invoke. Any error raised is ignored.
    ''' </summary>
    Public Sub processCommand(command As String)
        On Error Resume Next
        Dim myDelegate As New PassThroughProcessCommandDelegate(AddressOf myProcessCommand)
        Me.Invoke(myDelegate, command)
    End Sub
    Public Delegate Sub PassThroughProcessMoveDelegate(x As Single, y As Single, z As Single, absolute As Boolean)
    ''' <summary>
    ''' Same Invoke marshalling as processCommand, for movement data.
    ''' </summary>
    Public Sub processMove(x As Single, y As Single, z As Single, absolute As Boolean)
        On Error Resume Next
        Dim myDelegate As New PassThroughProcessMoveDelegate(AddressOf myProcessMove)
        Me.Invoke(myDelegate, x, y, z, absolute)
    End Sub

#Region "Web Remote Handlers"
    Public Sub ProcessWebRemoteMove(dx As Double, dy As Double)
        ' Updating lastMouseAction keeps the polling tick from hiding the fake pointer for another
        ' 10 s.
        lastMouseAction = System.DateTime.Now.TimeOfDay
        scrolling = False
        myProcessMove(CSng(dx), CSng(dy), 0, True)
    End Sub

    Public Sub ProcessWebRemoteScroll(dx As Double, dy As Double)
        lastMouseAction = System.DateTime.Now.TimeOfDay
        ' A multiplier below 1 turns that axis off. Otherwise the delta is scaled by the
        ' multiplier, so dy 2 with scrollYMult 3 posts a wheel amount of 6.
        If scrollYMult >= 1 AndAlso dy <> 0 Then
            postMouseEvent(&H800&, 0, 0, CSng(dy) * scrollYMult, "")
        End If
        If scrollXMult >= 1 AndAlso dx <> 0 Then
            postMouseEvent(&H1000&, 0, 0, CSng(dx) * scrollXMult, "")
        End If
    End Sub

    Public Sub ProcessWebRemoteClick(button As String, action As String, clickCount As Integer)
        ' Any button other than "right" uses the left pair. The click count is clamped to 1 to 3,
        ' so 0 becomes 1 and 5 becomes 3.
        Dim downEvent As Long = If(button = "right", 8, 2)
        Dim upEvent As Long = If(button = "right", 16, 4)
        Dim clicks As Integer = Math.Max(1, Math.Min(3, clickCount))

        If action = "down" Then
            postMouseEvent(downEvent, "")
        ElseIf action = "up" Then
            postMouseEvent(upEvent, "")
        Else
            For index As Integer = 1 To clicks
                postMouseEvent(downEvent, "")
                postMouseEvent(upEvent, "")
            Next
        End If
    End Sub

    Public Sub ProcessWebRemoteText(text As String)
        placeText(text)
    End Sub

    Public Sub ProcessWebRemoteKey(key As String)
        sendKey(-1, key, "")
    End Sub
#End Region

    Public Delegate Sub PassThroughDelegate(ByVal entry As String, ByVal data As String)
    Public Shared Sub passThrough(ByVal entry As String, ByVal data As String)
    End Sub
    Public Sub debugLine(str As String)
    End Sub
    ''' <summary>
    ''' Marshals the entry onto the form's thread through Invoke.
    ''' </summary>
    Public Sub writeDebugLog(ByVal entry As String, Optional ByVal data As String = "")
        Dim myDelegate As New PassThroughDelegate(AddressOf passThrough)
        Me.Invoke(myDelegate, entry, data)
    End Sub

    ''' <summary>
    ''' Records the cursor position and device coordinates at the start of a move.
    ''' </summary>
    Private Sub initMove(startX As Single, startY As Single)
        startScreenPos = System.Windows.Forms.Cursor.Position
        startDeviceX = startX
        startDeviceY = startY
    End Sub
    Private Sub globalMove()

    End Sub

    ''' <summary>
    ''' Each pair must begin with ? or &amp;, and neither key nor value may contain &amp; or =. So
    ''' "?a=1&amp;b=2" gives a=1 and b=2, while "a=1&amp;b=2" gives only b=2.
    ''' </summary>
    Private Function processQueryString(qs As String) As HashMap
        processQueryString = New HashMap
        Dim matches As MatchCollection = System.Text.RegularExpressions.Regex.Matches(qs, "[\?&]([^&=]+)=([^&=]+)")
        For i As Integer = 0 To matches.Count - 1
            processQueryString.setValue(matches(i).Groups(1).ToString, matches(i).Groups(2).ToString, True)
        Next
    End Function
    ''' <summary>
    ''' Removes every line feed from buff, even when the tag does not match. On a match it also
    ''' strips the tag and one ";" after it, so tag "PING" turns "PING;data" into "data" and returns
    ''' True. Otherwise it returns False.
    ''' </summary>
    Private Function hasTag(tag As String, ByRef buff As String) As Boolean
        buff = buff.Replace(vbLf, "")
        If strLeft(buff, Len(tag)) = tag Then
            buff = strRight(buff, Len(buff) - Len(tag))
            If strLeft(buff, Len(";")) = ";" Then
                buff = strRight(buff, Len(buff) - Len(";"))
            End If
            hasTag = True
        End If
    End Function
    ''' <summary>
    ''' The first call only records the address count, because IPCnt starts at 0. After that, a
    ''' change in count disconnects the client only when usesTetheredIP reports True.
    ''' </summary>
    Private Function checkIPChange() As Boolean
        Dim ips As System.Net.IPAddress() = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList
        If ips.Length <> IPCnt And IPCnt <> 0 Then
            If usesTetheredIP() Then
                disconnectClient()
            End If
        End If
        IPCnt = ips.Length
    End Function
    Private Function usesTetheredIP() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Looks for any address in the 1-based IPList that belongs to an adapter whose description
    ''' contains "bluetooth". If an exception occurs, the scan stops and the result found so far is
    ''' returned.
    ''' </summary>
    Private Function isTetheredIP(IPList As Collection) As Boolean
        Dim usesTethered As Boolean = False
        Try
            Dim interfaces() As System.Net.NetworkInformation.NetworkInterface
            Dim adapterProp As System.Net.NetworkInformation.IPInterfaceProperties
            Dim uniCast As System.Net.NetworkInformation.UnicastIPAddressInformation
            interfaces = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            For Each cNetworkInterface As System.Net.NetworkInformation.NetworkInterface In interfaces
                If cNetworkInterface.Description.ToLower.IndexOf("bluetooth") >= 0 Then
                    adapterProp = cNetworkInterface.GetIPProperties
                    If adapterProp.UnicastAddresses.Count > 0 Then
                        For i As Integer = 1 To IPList.Count
                            For Each uniCast In adapterProp.UnicastAddresses
                                If IPList(i).ToString = uniCast.Address.ToString Then
                                    usesTethered = True
                                End If
                            Next
                        Next

                    End If

                End If
            Next
        Catch ex As Exception
        End Try
        Return usesTethered
    End Function

End Class
