' Connects the desktop app to a cloud gateway and keeps that connection in step with the signed-in
' state. Sign-in runs on a background task: it obtains a token, registers the device, and saves
' the returned device ID and credential in storage. While signed in and enabled, the app sends a
' heartbeat every 30 seconds, runs the WebRTC protocol server, and fetches the subscription
' status, which decides whether web remote sessions run. Background results reach the UI thread
' through owner.BeginInvoke, and StateChanged is raised so the UI can re-read the properties.
' GatewayException carries the HTTP status and error code that the heartbeat uses to detect a
' rejected credential.
Imports System.IO
Imports Newtonsoft.Json.Linq

Public Class CloudConnectionManager
    ''' <summary>
    ''' Shared across all instances so that log appends from the UI thread, timer callbacks and
    ''' background tasks are serialized onto the single log file.
    ''' </summary>
    Private Shared ReadOnly LogLock As New Object()

    Private ReadOnly owner As frmMain
    Private ReadOnly storage As CloudStorage
    Private ReadOnly client As CloudGatewayClient
    Private ReadOnly signInManager As AppleDesktopSignInManager
    ''' <summary>
    ''' Created by StartCloudServices and disposed by StopHeartbeat; it is Nothing whenever the
    ''' services are stopped.
    ''' </summary>
    Private heartbeatTimer As System.Threading.Timer
    Private webRtcServer As CloudWebRTCServer
    Private webRemoteServer As CloudWebRemoteServer
    ''' <summary>
    ''' Cancellation source for the sign-in attempt now running; a new attempt cancels the previous
    ''' one, and only the attempt that owns the source sets this back to Nothing.
    ''' </summary>
    Private signInCts As Threading.CancellationTokenSource
    ''' <summary>
    ''' Set to True only after a successful status fetch. The fields below it are written only on
    ''' the UI thread, and each path that sets this to False also resets them to False or 0.
    ''' </summary>
    Private subscriptionStatusKnown As Boolean
    Private hasActiveSubscription As Boolean
    Private hasCommercialPlan As Boolean
    Private persistentGuestLimitValue As Integer
    Private persistentGuestWindowHoursValue As Integer

    Public Event StateChanged()

    ''' <summary>
    ''' The legacy identity is cleared before either server is constructed, so both servers start
    ''' from the cleaned storage. That step may make a blocking logout call inside the constructor.
    ''' </summary>
    Public Sub New(form As frmMain)
        owner = form
        storage = New CloudStorage()
        client = New CloudGatewayClient(CLOUD_GATEWAY_BASE_URL)
        signInManager = New AppleDesktopSignInManager(client)
        ClearLegacyCloudIdentityIfNeeded()
        webRtcServer = New CloudWebRTCServer(client, storage, form)
        AddHandler webRtcServer.WebRemoteSessionRequested, AddressOf StartPortalWebRemoteSession
        AddHandler webRtcServer.SubscriptionStatusRefreshRequested, AddressOf RefreshSubscriptionStatus
        webRemoteServer = New CloudWebRemoteServer(form, client, storage)
    End Sub

    Public ReadOnly Property Settings As CloudStorage
        Get
            Return storage
        End Get
    End Property

    Public ReadOnly Property WebRemote As CloudWebRemoteServer
        Get
            Return webRemoteServer
        End Get
    End Property

    Public ReadOnly Property IsSignedIn As Boolean
        Get
            Return storage.IsSignedIn()
        End Get
    End Property

    Public ReadOnly Property SubscriptionKnown As Boolean
        Get
            Return subscriptionStatusKnown
        End Get
    End Property

    Public ReadOnly Property SubscriptionActive As Boolean
        Get
            Return hasActiveSubscription
        End Get
    End Property

    Public ReadOnly Property CommercialPlanActive As Boolean
        Get
            ' This getter checks the known flag. SubscriptionActive does not need the check,
            ' because hasActiveSubscription is False whenever the status is unknown.
            Return subscriptionStatusKnown AndAlso hasCommercialPlan
        End Get
    End Property

    Public ReadOnly Property PersistentGuestLimit As Integer
        Get
            Return If(subscriptionStatusKnown, persistentGuestLimitValue, 0)
        End Get
    End Property

    Public ReadOnly Property PersistentGuestWindowHours As Integer
        Get
            Return If(subscriptionStatusKnown, persistentGuestWindowHoursValue, 0)
        End Get
    End Property

    Public ReadOnly Property CanUseWebRemote As Boolean
        Get
            ' Needs a sign-in, a successfully fetched status, and either an active subscription or
            ' a commercial plan; a failed status fetch therefore turns this False.
            Return storage.IsSignedIn() AndAlso subscriptionStatusKnown AndAlso (hasActiveSubscription OrElse hasCommercialPlan)
        End Get
    End Property

    ''' <summary>
    ''' Cloud services start only when the user is signed in and the enabled flag is True; a missing
    ''' flag counts as True. StateChanged is raised on both branches.
    ''' </summary>
    Public Sub Initialize()
        DebugLog("cloud initialize gateway=" & CLOUD_GATEWAY_BASE_URL &
                 " signedIn=" & storage.IsSignedIn().ToString() &
                 " enabled=" & storage.GetBoolean("CloudConnectionEnabled", True).ToString() &
                 " deviceId=" & storage.GetString("CloudGatewayDeviceID", ""))
        If storage.IsSignedIn() AndAlso storage.GetBoolean("CloudConnectionEnabled", True) Then
            StartCloudServices()
        Else
            ClearSubscriptionStatus()
        End If
        RaiseEvent StateChanged()
    End Sub

    Public Sub MaybeShowFirstRunPrompt()
        ' The prompt appears at most until a choice is recorded or the user signs in. A dismissal
        ' that returns neither "signin" nor "dontask" records nothing, so the prompt returns on
        ' the next call.
        If storage.GetString("CloudPairingPromptChoice", "") <> "" OrElse storage.IsSignedIn() Then
            Return
        End If

        Dim choice = frmCloudSignInPrompt.ShowPrompt(owner)
        If choice = "signin" Then
            ' "paired" is saved before the sign-in result is known, so a failed sign-in still
            ' suppresses the prompt later.
            storage.SetString("CloudPairingPromptChoice", "paired")
            storage.Save()
            SignInFromUi()
        ElseIf choice = "dontask" Then
            storage.SetString("CloudPairingPromptChoice", "localOnly")
            storage.Save()
        End If
    End Sub

    ''' <summary>
    ''' Returns at once; the sign-in, registration and storage writes run on the thread pool, and
    ''' only UI work is marshalled back.
    ''' </summary>
    Public Sub SignInFromUi()
        If signInCts IsNot Nothing Then
            signInCts.Cancel()
        End If
        Dim cts = New Threading.CancellationTokenSource()
        ' The local cts is captured by the task so the Finally block can tell whether the field
        ' still refers to this attempt.
        signInCts = cts

        Task.Run(Async Function()
                     Try
                         Dim result = Await signInManager.SignInAsync(storage.GetString("CloudDesktopDeviceID", ""), Environment.MachineName, AppVersion(), cts.Token)
                         ' Registration uses the token from the sign-in result and the same
                         ' desktop device ID passed to SignInAsync.
                         Dim registration = client.RegisterDevice(result.Token, storage.GetString("CloudDesktopDeviceID", ""), Environment.MachineName, AppVersion())
                         ' A missing "device" key yields Nothing and reaches the explicit throw;
                         ' any exception here is shown to the user as a sign-in failure.
                         Dim device As JObject = CType(registration("device"), JObject)
                         If device Is Nothing Then
                             Throw New Exception("The gateway did not return a registered device.")
                         End If
                         storage.SetString("CloudGatewayDeviceID", device.Value(Of String)("id"))
                         storage.SetDeviceCredential(device.Value(Of String)("credential"))
                         ' Uses the email when it is non-empty, otherwise the full name.
                         Dim accountName = If(result.Email <> "", result.Email, result.FullName)
                         storage.SetString("CloudPairedAccountName", accountName)
                         storage.SetBoolean("CloudAppleSignInCompleted", True)
                         storage.SetBoolean("CloudConnectionEnabled", True)
                         storage.Save()
                         owner.BeginInvoke(New MethodInvoker(Sub()
                                                                 StartCloudServices()
                                                                 RaiseEvent StateChanged()
                                                                 MessageBox.Show(owner, "Mobile Mouse is signed in.", "Mobile Mouse", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                             End Sub))
                     Catch ex As OperationCanceledException
                         DebugLog("cloud sign in cancelled")
                     Catch ex As Exception
                         owner.BeginInvoke(New MethodInvoker(Sub()
                                                                 MessageBox.Show(owner, ex.Message, "Sign In Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                                 RaiseEvent StateChanged()
                                                             End Sub))
                     Finally
                         ' A later SignInFromUi may already have replaced the field; clearing it
                         ' then would lose the newer attempt's cancellation handle. This attempt's
                         ' own source is disposed in either case.
                         If ReferenceEquals(signInCts, cts) Then
                             signInCts = Nothing
                         End If
                         cts.Dispose()
                     End Try
                 End Function)
    End Sub

    Public Sub SignOutFromUi()
        ' Stopping and logging out are best-effort; any failure is swallowed so the local identity
        ' and status are still cleared below.
        Try
            StopCloudServices()
            If storage.GetString("CloudGatewayDeviceID", "") <> "" AndAlso storage.GetDeviceCredential() <> "" Then
                client.Logout(storage.GetString("CloudGatewayDeviceID", ""), storage.GetDeviceCredential())
            End If
        Catch
        End Try

        storage.ClearCloudIdentity()
        ClearSubscriptionStatus()
        RaiseEvent StateChanged()
    End Sub

    ''' <summary>
    ''' Settings are saved first. The enabled flag is applied only while signed in, and a signed-out
    ''' user's services are left as they are.
    ''' </summary>
    Public Sub SaveSettings()
        storage.Save()
        If storage.IsSignedIn() Then
            If storage.GetBoolean("CloudConnectionEnabled", True) Then
                StartCloudServices()
            Else
                StopCloudServices()
            End If
        End If
    End Sub

    Public Sub SendProtocolText(message As String)
        If webRtcServer IsNot Nothing Then
            webRtcServer.SendText(message)
        End If
    End Sub

    Public Sub SendProtocolBinary(bytes As Byte())
        If webRtcServer IsNot Nothing Then
            webRtcServer.SendBinary(bytes)
        End If
    End Sub

    Public Function HasProtocolConnection() As Boolean
        Return webRtcServer IsNot Nothing AndAlso webRtcServer.HasAuthenticatedSession()
    End Function

    ''' <summary>
    ''' StopHeartbeat runs first so that repeated starts, for example from SaveSettings, never leave
    ''' two timers running. One heartbeat is sent at once and the timer's first tick comes after 30
    ''' seconds, so a start at t=0 sends beats at 0, 30 and 60 s.
    ''' </summary>
    Private Sub StartCloudServices()
        DebugLog("cloud services start gateway=" & CLOUD_GATEWAY_BASE_URL &
                 " signedIn=" & storage.IsSignedIn().ToString() &
                 " deviceId=" & storage.GetString("CloudGatewayDeviceID", "") &
                 " hasCredential=" & (storage.GetDeviceCredential() <> "").ToString())
        StopHeartbeat()
        SendHeartbeat()
        heartbeatTimer = New System.Threading.Timer(AddressOf HeartbeatTick, Nothing, TimeSpan.FromSeconds(30), TimeSpan.FromSeconds(30))
        webRtcServer.Start()
        RefreshSubscriptionStatus()
    End Sub

    ''' <summary>
    ''' Subscription status is not cleared here; callers that sign out clear it themselves.
    ''' </summary>
    Private Sub StopCloudServices()
        DebugLog("cloud services stop")
        StopHeartbeat()
        webRtcServer.StopServer()
        webRemoteServer.StopAll()
    End Sub

    ''' <summary>
    ''' The signed-out and missing-credential cases clear the status synchronously on the calling
    ''' thread. Otherwise the fetch runs on the thread pool and the result is applied on the UI
    ''' thread.
    ''' </summary>
    Public Sub RefreshSubscriptionStatus()
        If Not storage.IsSignedIn() Then
            ClearSubscriptionStatus()
            RaiseEvent StateChanged()
            Return
        End If

        ' Device ID and credential are read once here, so the background task uses this snapshot
        ' even if storage changes meanwhile.
        Dim deviceId = storage.GetString("CloudGatewayDeviceID", "")
        Dim credential = storage.GetDeviceCredential()
        If deviceId = "" OrElse credential = "" Then
            ClearSubscriptionStatus()
            RaiseEvent StateChanged()
            Return
        End If

        Task.Run(Sub()
                     Try
                         Dim status = client.GetWebRemoteStatus(deviceId, credential)
                         Dim subscribedToken As JToken = status("subscribed")
                         ' Only a JSON boolean true counts; a missing key, null, or a string such
                         ' as "true" gives False.
                         Dim isActive = subscribedToken IsNot Nothing AndAlso subscribedToken.Type = JTokenType.Boolean AndAlso subscribedToken.Value(Of Boolean)()
                         Dim commercialPlanToken As JToken = status("commercialPlanActive")
                         Dim isCommercialPlan = commercialPlanToken IsNot Nothing AndAlso commercialPlanToken.Type = JTokenType.Boolean AndAlso commercialPlanToken.Value(Of Boolean)()
                         Dim persistentGuestLimitToken As JToken = status("persistentGuestLimit")
                         ' Only JSON integer tokens are accepted, and negatives are clamped: 5
                         ' gives 5, -3 gives 0, and a float 5.0 or a string "5" gives 0.
                         Dim guestLimit = If(persistentGuestLimitToken IsNot Nothing AndAlso persistentGuestLimitToken.Type = JTokenType.Integer, Math.Max(0, persistentGuestLimitToken.Value(Of Integer)()), 0)
                         Dim persistentGuestWindowToken As JToken = status("persistentGuestWindowHours")
                         Dim guestWindowHours = If(persistentGuestWindowToken IsNot Nothing AndAlso persistentGuestWindowToken.Type = JTokenType.Integer, Math.Max(0, persistentGuestWindowToken.Value(Of Integer)()), 0)
                         Dim hasPaidPlan = isActive OrElse isCommercialPlan

                         owner.BeginInvoke(New MethodInvoker(Sub()
                                                                 ' A sign-out may have run while the request was in
                                                                 ' flight, so a late result is dropped rather than
                                                                 ' restoring status for a signed-out user.
                                                                 If Not storage.IsSignedIn() Then
                                                                     Return
                                                                 End If
                                                                 subscriptionStatusKnown = True
                                                                 hasActiveSubscription = isActive
                                                                 hasCommercialPlan = isCommercialPlan
                                                                 persistentGuestLimitValue = guestLimit
                                                                 persistentGuestWindowHoursValue = guestWindowHours
                                                                 If hasPaidPlan Then
                                                                     ' A failure to start configured sessions is only
                                                                     ' logged, so the status fields stay set and
                                                                     ' StateChanged is still raised.
                                                                     Try
                                                                         webRemoteServer.StartConfiguredSessions()
                                                                     Catch startEx As Exception
                                                                         DebugLog("web remote configured session start failed: " & startEx.GetType().Name & ": " & startEx.Message)
                                                                     End Try
                                                                 Else
                                                                     webRemoteServer.StopAll()
                                                                 End If
                                                                 RaiseEvent StateChanged()
                                                             End Sub))
                     Catch ex As Exception
                         DebugLog("subscription status refresh failed: " & ex.GetType().Name & ": " & ex.Message)
                         owner.BeginInvoke(New MethodInvoker(Sub()
                                                                 If Not storage.IsSignedIn() Then
                                                                     Return
                                                                 End If
                                                                 ' A failed fetch marks the status unknown, so
                                                                 ' CanUseWebRemote turns False. Unlike the non-paid
                                                                 ' branch, this path does not call StopAll.
                                                                 subscriptionStatusKnown = False
                                                                 hasActiveSubscription = False
                                                                 hasCommercialPlan = False
                                                                 persistentGuestLimitValue = 0
                                                                 persistentGuestWindowHoursValue = 0
                                                                 RaiseEvent StateChanged()
                                                             End Sub))
                     End Try
                 End Sub)
    End Sub

    Private Sub ClearSubscriptionStatus()
        subscriptionStatusKnown = False
        hasActiveSubscription = False
        hasCommercialPlan = False
        persistentGuestLimitValue = 0
        persistentGuestWindowHoursValue = 0
    End Sub

    ''' <summary>
    ''' Handler for the WebRTC server's session request; exceptions are logged rather than passed
    ''' back to the code that raised the event.
    ''' </summary>
    Private Sub StartPortalWebRemoteSession(sessionId As String)
        Try
            DebugLog("portal web remote session requested session=" & sessionId)
            webRemoteServer.StartPortalSession(sessionId)
        Catch ex As Exception
            DebugLog("portal web remote session failed: " & ex.GetType().Name & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Can be called when no timer exists; the field is always left as Nothing.
    ''' </summary>
    Private Sub StopHeartbeat()
        If heartbeatTimer IsNot Nothing Then
            heartbeatTimer.Dispose()
        End If
        heartbeatTimer = Nothing
    End Sub

    ''' <summary>
    ''' Runs only when storage reports a legacy identity. The logout attempt is best-effort and its
    ''' failure is ignored, while the stored identity is cleared in every case.
    ''' </summary>
    Private Sub ClearLegacyCloudIdentityIfNeeded()
        If Not storage.HasLegacyCloudIdentity() Then
            Return
        End If

        Try
            Dim deviceId = storage.GetString("CloudGatewayDeviceID", "")
            Dim credential = storage.GetDeviceCredential()
            If deviceId <> "" AndAlso credential <> "" Then
                client.Logout(deviceId, credential)
            End If
        Catch
        End Try
        storage.ClearCloudIdentity()
    End Sub

    ''' <summary>
    ''' Timer callbacks run on thread-pool threads; each tick only queues another task through
    ''' SendHeartbeat.
    ''' </summary>
    Private Sub HeartbeatTick(state As Object)
        SendHeartbeat()
    End Sub

    Private Sub SendHeartbeat()
        Task.Run(Sub()
                     Try
                         ' Storage is read again on each tick, so a sign-out that clears the
                         ' identity makes later ticks log a skip instead of calling the gateway.
                         If storage.GetString("CloudGatewayDeviceID", "") <> "" AndAlso storage.GetDeviceCredential() <> "" Then
                             Dim response = client.Heartbeat(storage.GetString("CloudGatewayDeviceID", ""), storage.GetDeviceCredential(), AppVersion())
                             Dim device As JObject = TryCast(response("device"), JObject)
                             DebugLog("heartbeat ok deviceId=" & storage.GetString("CloudGatewayDeviceID", "") & " onlineUntil=" & If(device Is Nothing, "", device.Value(Of String)("onlineUntil")))
                         Else
                             DebugLog("heartbeat skipped missing credentials deviceId=" & storage.GetString("CloudGatewayDeviceID", "") & " hasCredential=" & (storage.GetDeviceCredential() <> "").ToString())
                         End If
                     Catch ex As GatewayException
                         DebugLog("heartbeat gateway failed status=" & ex.StatusCode.ToString() & " code=" & ex.ErrorCode & " message=" & ex.Message)
                         ' A 401 from the heartbeat is treated as a rejected device credential.
                         ' The stored identity is cleared, and the services stop and the
                         ' subscription status is cleared on the UI thread, which leaves the app
                         ' signed out.
                         If ex.StatusCode = 401 Then
                             ' The identity is cleared at once on the background thread, so
                             ' IsSignedIn turns False before the UI-thread cleanup below runs.
                             storage.ClearCloudIdentity()
                             owner.BeginInvoke(New MethodInvoker(Sub()
                                                                     StopCloudServices()
                                                                     ClearSubscriptionStatus()
                                                                     RaiseEvent StateChanged()
                                                                 End Sub))
                         End If
                     Catch ex As Exception
                         DebugLog("heartbeat failed: " & ex.GetType().Name & ": " & ex.Message)
                     End Try
                 End Sub)
    End Sub

    Private Function AppVersion() As String
        Try
            ' If the executable has no file version, FileVersion is Nothing and ToString throws,
            ' which selects the ProductVersion fallback.
            Return FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion.ToString()
        Catch
            Return Application.ProductVersion
        End Try
    End Function

    ''' <summary>
    ''' Appends a timestamped line, for example "2024-01-02 03:04:05.678 cloud services stop", to a
    ''' log file under local application data. Any failure is swallowed so logging never throws into
    ''' its callers.
    ''' </summary>
    Private Shared Sub DebugLog(message As String)
        Try
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SELBEZA Technology", "Mobile Mouse Server")
            Directory.CreateDirectory(folder)
            Dim logPath = Path.Combine(folder, "webrtc-debug.log")
            Dim line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & message & Environment.NewLine
            SyncLock LogLock
                File.AppendAllText(logPath, line, System.Text.Encoding.UTF8)
            End SyncLock
        Catch
        End Try
    End Sub

End Class


''' <summary>
''' StatusCode is 0 and ErrorCode is empty unless supplied; the heartbeat treats a StatusCode of 401
''' as a rejected device credential.
''' </summary>
Public Class GatewayException
    Inherits Exception

    Public ReadOnly StatusCode As Integer
    Public ReadOnly ErrorCode As String

    Public Sub New(message As String, Optional status As Integer = 0, Optional code As String = "")
        MyBase.New(message)
        StatusCode = status
        ErrorCode = code
    End Sub
End Class
