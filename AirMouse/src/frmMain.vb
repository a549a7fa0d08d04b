' Main settings window that starts the app and moves stored settings between its controls and the
' running services. On load it sets the server URL scheme, sets the protocol separator globals,
' and exits if another instance is running. It then fills the pointer, scroll and network controls
' from saved settings, starts the cloud connection manager and the local server, and asks for an
' email address on first run. Cloud web remote options flow from cloudManager.Settings into the
' controls in loadCloudSettingsUI and back in saveCloudSettingsFromUI. updateCloudSettingsUI
' reflects sign-in state and enables or disables the QR controls, and the fake-pointer helpers
' keep a hide depth so the real cursor can be shown again.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Makaretu.Dns
Imports System.Net.Sockets

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Created during load; its StateChanged event drives updateCloudSettingsUI, and the cloud
    ''' handlers below return early while it is Nothing.
    ''' </summary>
    Private WithEvents cloudManager As CloudConnectionManager

    Private WithEvents localServer As Server

    Private WithEvents localWebSocketServer As clsWebsocketServer

    Private WithEvents clsPowerpoint As clsPowerpointInterface

    Private WithEvents clsMediaInterface As clsMediaInterface

    Private WithEvents applicationManager As clsProcessMonitor

    Dim eventQueue As New Collection
    Dim handlers As New Dictionary(Of String, StateObject)
    Dim dataStack As New Collection

    Dim mediaWebsites As New ArrayList


    ''' <summary>
    ''' Steps here depend on order: the scheme is prepended to the URL globals, so this must run
    ''' once, and cloud UI loading needs cloudManager to exist first.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Systems reporting major version 5 get an http prefix; every other version gets https.
        If Environment.OSVersion.Version.Major = 5 Then
            Globals.SERVER_APP_URL = "http://" + Globals.SERVER_APP_URL
            Globals.SERVER_APP_URL_UPLOAD = "http://" + Globals.SERVER_APP_URL_UPLOAD
        Else
            Globals.SERVER_APP_URL = "https://" + Globals.SERVER_APP_URL
            Globals.SERVER_APP_URL_UPLOAD = "https://" + Globals.SERVER_APP_URL_UPLOAD
        End If

        Globals.EOFChar = Chr(4) 'end of transmission char (ASCII 4)
        Globals.EORChar = Chr(30) 'end of record char (ASCII 30)
        Globals.EOUChar = Chr(31) 'Separator char (ASCII 31)
        Globals.EOGChar = Chr(29) 'group separator char ((ASCII 29)
        Globals.FileStartChar = "$$FILESTART$$"
        Globals.FileEndChar = "$$FILEEND$$"
        Globals.FileInfoChar = "$$FILEINFO$$"

        mnuScreenshot.Visible = False
        mnuSelectedText.Visible = False
        sendSyncSeparator.Visible = False
        ' The single-instance check comes before any server, timer or cloud object is created, so
        ' a second copy exits without starting any of them.
        If PrevInstance() Then
            Console.WriteLine("An instance is already running")
            Application.[Exit]()
            Exit Sub
        End If
        ' Combines the two error-mode flags so critical-error and missing-file system dialogs are
        ' not shown for this process.
        WinAPIMod.SetErrorMode(WinAPIMod.ErrorModes.SEM_FAILCRITICALERRORS Or WinAPIMod.ErrorModes.SEM_NOOPENFILEERRORBOX)
        applicationManager = New clsProcessMonitor(Me)
        ' An empty ProgramKeys list is treated as missing settings, so defaults are reloaded.
        If getSettingsForKey("ProgramKeys").Count = 0 Then
            reloadDefaultSettings(False)
        End If
        allowedIPs = New HashMap()

        lblVersion.Text = FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion.ToString()
        lblName.Text = System.Environment.MachineName
        For Each address As System.Net.IPAddress In getLocalIPs()
            cmbIP.Items.Add(address.ToString())
        Next

        globalX = -1
        globalY = -1

        'Load Previous Settings
        loadSettings()
        applyRemoteCursorPolicy()
        initCloudSettingsUI()
        ' The cloud buttons are wired before the manager exists, but loadCloudSettingsUI returns
        ' early without it, so it must follow this line. The StateChanged handler is attached
        ' before Initialize so early state changes reach the UI.
        cloudManager = New CloudConnectionManager(Me)
        AddHandler cloudManager.StateChanged, AddressOf updateCloudSettingsUI
        loadCloudSettingsUI()
        cloudManager.Initialize()

        updateStatus("Starting service", Color.Red)

        ServiceConnection.initServiceServer()
        updateMouseMovementStatus()

        ' 60000 ms gives the window timer a one-minute period.
        windowShowingTimer.Interval = 60000
        windowShowingTimer.Enabled = True

        updateStatus("Idle", Color.Red)

        If startServer(True) Then
            'start the websocket server and set its settings
        End If

        ' An empty stored email address is taken as the first run; the window is restored and the
        ' modal dialog blocks this handler until it closes.
        If My.Settings.Item("EmailAddress") = "" Then
            'this is the first time the app has run. Have the user enter their email address.
            restoreWindow()
            frmEmail.ShowDialog()
        End If

        'check for updates
        checkForUpdateAuto()

        presentationModeEnabled = False

        ' handles SessionEnding
        AddHandler Microsoft.Win32.SystemEvents.SessionEnding, AddressOf Me.SessionEnding

        mediaWebsites.Add("netflix.com")
        mediaWebsites.Add("hulu.com")
        mediaWebsites.Add("youtube.com")
        mediaWebsites.Add("amazon.com/gp/video")
        mediaWebsites.Add("vimeo.com")
        mediaWebsites.Add("pandora.com")
        mediaWebsites.Add("spotify.com")
        mediaWebsites.Add("metacafe.com")
        mediaWebsites.Add("dailymotion.com")

        ' BeginInvoke queues the first-run cloud prompt to run after Load returns, so the form
        ' finishes loading and showing first.
        BeginInvoke(New MethodInvoker(Sub()
            cloudManager.MaybeShowFirstRunPrompt()
        End Sub))

    End Sub

    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If isLoaded = False Then
            isLoaded = True
        End If
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

    Private Sub frmMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    End Sub

    Private Sub frmMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
    End Sub

    ''' <summary>
    ''' Both session-end reasons, logoff and system shutdown, run the same shutdown routine.
    ''' </summary>
    Private Sub SessionEnding(sender As Object, e As Microsoft.Win32.SessionEndingEventArgs)
        Select Case e.Reason
            Case SessionEndReasons.Logoff
                ' User is logging off
                shutdown()
            Case SessionEndReasons.SystemShutdown
                ' System is being shutdown
                shutdown()
        End Select
    End Sub

    Private Function getStartWithWindowsCommand() As String
        ' The executable path is wrapped in quotes so a path with spaces, such as one under
        ' Program Files, is read by the Run entry as a single command.
        Return """" & Application.ExecutablePath & """"
    End Function

    Private Sub setStartWithWindows(enabled As Boolean)
        ' CreateSubKey opens the Run key or creates it. Disabling passes False to DeleteValue, so
        ' a missing entry is not an error.
        Using key = Registry.CurrentUser.CreateSubKey(StartupRunKey)
            If key Is Nothing Then
                Throw New InvalidOperationException("Could not open the Windows Run registry key.")
            End If

            If enabled Then
                key.SetValue(StartupValueName, getStartWithWindowsCommand(), RegistryValueKind.String)
            Else
                key.DeleteValue(StartupValueName, False)
            End If
        End Using
    End Sub

    Private Sub applyStartWithWindowsSetting()
        ' The flag is raised only while the checkbox is set from code, so code watching it can
        ' tell this change from a user click.
        updatingStartWithWindowsCheckbox = True
        startWithWindowsCheckbox.Checked = My.Settings.StartWithWindows
        updatingStartWithWindowsCheckbox = False

        ' A registry failure is reported in a message box instead of propagating, so loading
        ' continues with the checkbox still showing the saved setting.
        Try
            setStartWithWindows(My.Settings.StartWithWindows)
        Catch ex As Exception
            MessageBox.Show(Me, "Windows startup could not be updated: " & ex.Message, StartupValueName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub loadSettings()
        applyStartWithWindowsSetting()
        ' A stored ServerPort of 0 means settings were never saved. Defaults are written to the
        ' controls and saved at once, so the next launch takes the Else branch.
        If My.Settings.Item("ServerPort") = 0 Then
            'all settings are defaults. choose the defaults
            'if the settings are going to be zero (the default value) then you need to manually set values here
            trackPointerSpeedTouch.Value = 5
            trackAccelerationTouch.Value = 5
            trackScrollYSpeed.Value = 5
            trackScrollXSpeed.Value = 5
            trackPointerSpeedAirX.Value = 5
            trackPointerSpeedAirY.Value = 5
            trackAccelerationAir.Value = 5
            chkIPAll.Checked = True
            txtPort.Text = "9099"
            chkEmulateCursor.Checked = False
            chkUseRoundPointer.Checked = False
            setIPVar()
            saveSettings()
        Else

            trackPointerSpeedTouch.Value = CType(My.Settings.Item("PointerSpeed"), Integer)
            trackAccelerationTouch.Value = CType(My.Settings.Item("PointerAcceleration"), Integer)
            trackScrollYSpeed.Value = CType(My.Settings.Item("ScrollYSpeed"), Integer)
            trackScrollXSpeed.Value = CType(My.Settings.Item("ScrollXSpeed"), Integer)
            trackPointerSpeedAirX.Value = CType(My.Settings.Item("PointerSpeedAirX"), Integer)
            trackPointerSpeedAirY.Value = CType(My.Settings.Item("PointerSpeedAirY"), Integer)
            trackAccelerationAir.Value = CType(My.Settings.Item("PointerAccelerationAir"), Integer)
            txtPort.Text = CType(My.Settings.Item("ServerPort"), String)
            txtPass.Text = CType(My.Settings.Item("Pass"), String)
            chkEmulateCursor.Checked = My.Settings.EmulateMousePointer
            chkUseRoundPointer.Checked = My.Settings.UsePointerIcon

            ' UseIP "0" means listen on all addresses. Any other value is selected in cmbIP, which
            ' only matches if that address is still among the local IPs added during load.
            If My.Settings.UseIP = "0" Then
                chkIPAll.Checked = True
            Else
                chkIPAll.Checked = False
                cmbIP.SelectedItem = My.Settings.UseIP
            End If


            ' An empty application directory selects pinned applications; a non-empty one selects
            ' loading applications from that directory.
            If My.Settings.Item("UseApplicationDir") = "" Then
                txtApplicationDir.Text = ""
                'use pinned applications
                radioUsePinnedApplications.Checked = True
                radioUseApplicationsFromDir.Checked = False
            Else
                txtApplicationDir.Text = CType(My.Settings.Item("UseApplicationDir"), String)
                radioUsePinnedApplications.Checked = False
                radioUseApplicationsFromDir.Checked = True
            End If

            setSettingsVars()
        End If


        ' The Bonjour and non-US keyboard menu checks are applied whether or not defaults were
        ' just written.
        mnuBonjour.Checked = CType(My.Settings.Item("BonjourEnabled"), Boolean)
        mnuNonUSKeyboard.Checked = CType(My.Settings.Item("NonUSKeyboard"), Boolean)
    End Sub

    ''' <summary>
    ''' Pointer emulation is always switched off at startup, and the fake pointer is hidden.
    ''' rdpFakeMousePointer only records whether this is a remote session.
    ''' </summary>
    Private Sub applyRemoteCursorPolicy()
        rdpFakeMousePointer = isRemoteDesktopSession()
        emulateMousePointer = False
        chkEmulateCursor.Checked = emulateMousePointer

        If frmPointer.Visible Then
            frmPointer.Hide()
        End If

        restoreRealCursorForFakePointer()
    End Sub

    Private Function isRemoteDesktopSession() As Boolean
        Dim sessionName As String = Environment.GetEnvironmentVariable("SESSIONNAME")

        ' Either the system terminal-server flag or a SESSIONNAME starting with "RDP-" in any case
        ' counts. For example, "RDP-Tcp#2" returns True, and a missing variable leaves only the
        ' first test.
        Return SystemInformation.TerminalServerSession OrElse
            (sessionName IsNot Nothing AndAlso sessionName.StartsWith("RDP-", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The first hide delegates to EnsureCursorHidden(10) and records depth 1. Each later call
    ''' lowers the Win32 display counter once more, up to a depth of 16, so the restore loop knows
    ''' roughly how many shows to undo.
    ''' </summary>
    Private Sub hideRealCursorForFakePointer()
        If Not realCursorHiddenForFakePointer Then
            WinAPIMod.EnsureCursorHidden(10)
            fakePointerHideDepth = 1
        ElseIf fakePointerHideDepth < 16 Then
            WinAPIMod.ShowCursor(False)
            fakePointerHideDepth += 1
        End If

        realCursorHiddenForFakePointer = True
    End Sub

    Private Sub restoreRealCursorForFakePointer()
        If Not realCursorHiddenForFakePointer Then
            Return
        End If

        Dim restores As Integer = 0
        ' ShowCursor(True) is called until the display counter returns to 0 or above, with the
        ' loop capped at depth + 17 calls. For example, depth 3 allows at most 20 calls, so an
        ' unexpected counter state cannot make it loop forever.
        While restores <= fakePointerHideDepth + 16
            Dim cursorVisibilityCount As Integer = WinAPIMod.ShowCursor(True)
            restores += 1
            If cursorVisibilityCount >= 0 Then
                Exit While
            End If
        End While

        fakePointerHideDepth = 0
        realCursorHiddenForFakePointer = False
    End Sub

    ''' <summary>
    ''' The handlers are added with AddHandler and never removed, so this must run only once or each
    ''' click would fire twice. Revoke is wired through a lambda.
    ''' </summary>
    Private Sub initCloudSettingsUI()
        AddHandler mnuWebRemoteQR.Click, AddressOf showWebRemoteQrClick
        AddHandler btnCloudSignIn.Click, AddressOf cloudAccountButtonClick
        AddHandler btnShowWebRemoteQR.Click, AddressOf showWebRemoteQrClick
        AddHandler btnWRChooseIcon.Click, AddressOf chooseWebRemoteQrIconClick
        AddHandler btnWRResetIcon.Click, AddressOf resetWebRemoteQrIconClick
        AddHandler btnWRRegenerate.Click, AddressOf regenerateReusableLinkClick
        AddHandler chkWRReusable.CheckedChanged, AddressOf reusableLinkCheckedChanged
        AddHandler btnWRRevoke.Click, Sub() RevokeWebRemoteAccess()
    End Sub

    ''' <summary>
    ''' One button toggles: it signs out when signed in and otherwise starts sign-in.
    ''' </summary>
    Private Sub cloudAccountButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        If cloudManager Is Nothing Then Return

        If cloudManager.IsSignedIn Then
            cloudManager.SignOutFromUi()
        Else
            cloudManager.SignInFromUi()
        End If
    End Sub

    ''' <summary>
    ''' The show-title checkbox is hidden but still loaded and saved. chkWRPersistent being Nothing
    ''' is used as the sign that the cloud controls are absent.
    ''' </summary>
    Private Sub loadCloudSettingsUI()
        If chkWRShowTitle IsNot Nothing Then
            chkWRShowTitle.Visible = False
        End If

        If cloudManager Is Nothing OrElse chkWRPersistent Is Nothing Then Return

        Dim storage = cloudManager.Settings

        chkWRPersistent.Checked = storage.GetBoolean("WebRemotePersistentQREnabled", False)
        cmbWRQRSize.SelectedItem = qrSizeName(storage.GetInteger("WebRemoteQRSize", 180))
        cmbWRQRCorner.SelectedItem = cornerDisplay(storage.GetString("WebRemoteQRCorner", "bottom_left"))
        txtWRLabel.Text = storage.GetString("WebRemoteQRLabel", "Scan to control")
        ' Any stored position other than "above" shows as "Below QR".
        cmbWRLabelPosition.SelectedItem = If(storage.GetString("WebRemoteQRTextPosition", "below") = "above", "Above QR", "Below QR")
        chkWRShowTitle.Checked = storage.GetBoolean("WebRemoteQRShowTitle", True)
        updateWebRemoteQrIconPreview()
        cmbWRConflict.SelectedItem = If(storage.GetString("WebRemoteConflictPolicy", "reject_new") = "kick_existing", "Replace active browser", "Reject while in use")
        txtWRIdle.Text = storage.GetInteger("WebRemoteIdleTimeoutSeconds", 90).ToString()
        chkWRIdleUnlimited.Checked = storage.GetBoolean("WebRemoteIdleTimeoutUnlimited", True)
        txtWRMaxSession.Text = storage.GetInteger("WebRemoteMaxSessionSeconds", 900).ToString()
        chkWRMaxUnlimited.Checked = storage.GetBoolean("WebRemoteMaxSessionUnlimited", True)
        chkWRReusable.Checked = storage.GetBoolean("WebRemoteReusableLinkEnabled", False)
        txtWRReusableUrl.Text = storage.GetString("WebRemoteReusableLinkURL", "")
        txtWRPassword.Text = storage.GetString("WebRemotePassword", "")

        ' Ends by applying sign-in and subscription state, which can disable the QR controls just
        ' loaded.
        updateCloudSettingsUI()
    End Sub

    ''' <summary>
    ''' The previous stored values are read before anything is written so they can be compared
    ''' afterwards to decide on a password-token rotation and a QR reapply.
    ''' </summary>
    Private Sub saveCloudSettingsFromUI()
        If cloudManager Is Nothing OrElse chkWRPersistent Is Nothing Then Return

        Dim storage = cloudManager.Settings
        Dim previousPassword As String = storage.GetString("WebRemotePassword", "")
        Dim previousPersistentQrEnabled = storage.GetBoolean("WebRemotePersistentQREnabled", False)
        Dim previousQrSize As Integer = storage.GetInteger("WebRemoteQRSize", 180)
        Dim previousQrCorner As String = storage.GetString("WebRemoteQRCorner", "bottom_left")
        Dim previousQrLabel As String = storage.GetString("WebRemoteQRLabel", "Scan to control")
        Dim previousQrLabelPosition As String = storage.GetString("WebRemoteQRTextPosition", "below")
        Dim previousQrShowTitle As Boolean = storage.GetBoolean("WebRemoteQRShowTitle", True)
        Dim newQrSize As Integer = qrSizeValue(CStr(cmbWRQRSize.SelectedItem))
        Dim newQrCorner As String = cornerValue(CStr(cmbWRQRCorner.SelectedItem))
        ' If() turns a Nothing label into an empty string before trimming.
        Dim newQrLabel As String = (If(txtWRLabel.Text, "")).Trim()
        Dim newQrLabelPosition As String = If(CStr(cmbWRLabelPosition.SelectedItem) = "Above QR", "above", "below")

        ' The guest-limit notice appears only when persistence is being switched on now, the plan
        ' is not commercial and a positive limit is set. The acknowledgement key is limit and
        ' hours joined by a colon; for example, a limit of 5 over 24 hours gives "5:24". Once
        ' stored, the same policy is not shown again, while a changed limit or window prompts
        ' again.
        If chkWRPersistent.Checked AndAlso Not previousPersistentQrEnabled AndAlso
            Not cloudManager.CommercialPlanActive AndAlso cloudManager.PersistentGuestLimit > 0 Then
            Dim persistentGuestPolicyAcknowledgement As String = cloudManager.PersistentGuestLimit.ToString() & ":" & cloudManager.PersistentGuestWindowHours.ToString()
            If storage.GetString("WebRemotePersistentGuestPolicyAcknowledgement", "") <> persistentGuestPolicyAcknowledgement Then
                ' A window of zero or fewer hours falls back to a generic phrase instead of an
                ' hour count.
                Dim persistentGuestWindow As String = If(cloudManager.PersistentGuestWindowHours > 0,
                    "within any " & cloudManager.PersistentGuestWindowHours.ToString() & "-hour period",
                    "within the gateway's rolling usage window")
                Dim persistentGuestMessage As String = "Persistent QR Code supports up to " &
                    cloudManager.PersistentGuestLimit.ToString() & " different guest devices " &
                    persistentGuestWindow & "." &
                    Environment.NewLine & Environment.NewLine &
                    "For higher-volume or commercial use, contact Mobile Mouse."
                Dim continueEnable = MessageBox.Show(Me, persistentGuestMessage, "Guest Usage Limit",
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Information)

                If continueEnable = DialogResult.OK Then
                    storage.SetString("WebRemotePersistentGuestPolicyAcknowledgement", persistentGuestPolicyAcknowledgement)
                Else
                    ' Cancel unchecks the box before the save below, so persistence is stored as
                    ' off.
                    chkWRPersistent.Checked = False
                End If
            End If
        End If

        storage.SetBoolean("WebRemotePersistentQREnabled", chkWRPersistent.Checked)
        storage.SetInteger("WebRemoteQRSize", newQrSize)
        storage.SetString("WebRemoteQRCorner", newQrCorner)
        storage.SetString("WebRemoteQRLabel", newQrLabel)
        storage.SetString("WebRemoteQRTextPosition", newQrLabelPosition)
        storage.SetBoolean("WebRemoteQRShowTitle", chkWRShowTitle.Checked)
        storage.SetString("WebRemoteConflictPolicy", If(CStr(cmbWRConflict.SelectedItem) = "Replace active browser", "kick_existing", "reject_new"))
        ' Unparsable timeout text falls back to 90 seconds idle and 900 seconds maximum session,
        ' matching the load defaults.
        storage.SetInteger("WebRemoteIdleTimeoutSeconds", parseInteger(txtWRIdle.Text, 90))
        storage.SetBoolean("WebRemoteIdleTimeoutUnlimited", chkWRIdleUnlimited.Checked)
        storage.SetInteger("WebRemoteMaxSessionSeconds", parseInteger(txtWRMaxSession.Text, 900))
        storage.SetBoolean("WebRemoteMaxSessionUnlimited", chkWRMaxUnlimited.Checked)
        storage.SetString("WebRemotePassword", txtWRPassword.Text)

        ' The access token is rotated only when the password text differs from the stored one, and
        ' this happens before the settings are saved.
        If previousPassword <> txtWRPassword.Text Then
            cloudManager.WebRemote.RotateAccessToken()
        End If

        storage.Save()
        cloudManager.SaveSettings()

        ' QR settings are reapplied only if a display-related value changed and either persistence
        ' is now off or the account can use web remote. Turning persistence off therefore always
        ' applies, while turning it on without entitlement saves but does not apply.
        If (previousPersistentQrEnabled <> chkWRPersistent.Checked OrElse
            previousQrSize <> newQrSize OrElse
            previousQrCorner <> newQrCorner OrElse
            previousQrLabel <> newQrLabel OrElse
            previousQrLabelPosition <> newQrLabelPosition OrElse
            previousQrShowTitle <> chkWRShowTitle.Checked) AndAlso
            (Not chkWRPersistent.Checked OrElse cloudManager.CanUseWebRemote) Then
            cloudManager.WebRemote.ApplyPersistentQrSettings()
        End If
    End Sub

    ''' <summary>
    ''' StateChanged can arrive off the UI thread, so the call is re-posted with BeginInvoke and
    ''' this call returns; the rest of the method only runs on the UI thread.
    ''' </summary>
    Private Sub updateCloudSettingsUI()
        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(Sub() updateCloudSettingsUI()))
            Return
        End If

        If cloudManager Is Nothing OrElse lblCloudAccount Is Nothing Then Return

        If cloudManager.IsSignedIn Then
            lblCloudAccount.Text = "Signed in: " & cloudManager.Settings.GetString("CloudPairedAccountName", "")
            btnCloudSignIn.Text = "Sign Out"
            btnCloudSignIn.Enabled = True
            If cloudManager.SubscriptionKnown Then
                ' Commercial status takes precedence over active; the label is hidden while the
                ' subscription state is unknown.
                lblCloudSubscriptionStatus.Text = If(cloudManager.CommercialPlanActive,
                    "Subscription: Commercial",
                    If(cloudManager.SubscriptionActive,
                    "Subscription: Active",
                    "Subscription: Inactive"))
                lblCloudSubscriptionStatus.Visible = True
            Else
                lblCloudSubscriptionStatus.Visible = False
            End If
            setWebRemoteQrControlsEnabled(cloudManager.CanUseWebRemote)
        Else
            lblCloudAccount.Text = "Not signed in"
            btnCloudSignIn.Text = "Sign In"
            btnCloudSignIn.Enabled = True
            If lblCloudSubscriptionStatus IsNot Nothing Then
                lblCloudSubscriptionStatus.Visible = False
            End If
            setWebRemoteQrControlsEnabled(False)
        End If

        ' The reusable link URL is refreshed from storage whether or not the user is signed in.
        If txtWRReusableUrl IsNot Nothing Then
            txtWRReusableUrl.Text = cloudManager.Settings.GetString("WebRemoteReusableLinkURL", "")
        End If
    End Sub

    ''' <summary>
    ''' Each control is checked for Nothing on its own, so a layout missing any of them still works.
    ''' </summary>
    Private Sub setWebRemoteQrControlsEnabled(ByVal enabled As Boolean)
        If btnShowWebRemoteQR IsNot Nothing Then
            btnShowWebRemoteQR.Enabled = enabled
        End If

        If mnuWebRemoteQR IsNot Nothing Then
            mnuWebRemoteQR.Enabled = enabled
        End If

        If chkWRPersistent IsNot Nothing Then
            chkWRPersistent.Enabled = enabled
        End If

        If lblWRQRSize IsNot Nothing Then
            lblWRQRSize.Enabled = enabled
        End If

        If cmbWRQRSize IsNot Nothing Then
            cmbWRQRSize.Enabled = enabled
        End If

        If cmbWRQRCorner IsNot Nothing Then
            cmbWRQRCorner.Enabled = enabled
        End If

        If lblWRLabel IsNot Nothing Then
            lblWRLabel.Enabled = enabled
        End If

        If txtWRLabel IsNot Nothing Then
            txtWRLabel.Enabled = enabled
        End If

        If cmbWRLabelPosition IsNot Nothing Then
            cmbWRLabelPosition.Enabled = enabled
        End If

        If chkWRShowTitle IsNot Nothing Then
            chkWRShowTitle.Enabled = enabled
        End If

        If lblWRIcon IsNot Nothing Then
            lblWRIcon.Enabled = enabled
        End If

        If picWRIcon IsNot Nothing Then
            picWRIcon.Enabled = enabled
        End If

        If btnWRChooseIcon IsNot Nothing Then
            btnWRChooseIcon.Enabled = enabled
        End If

        If btnWRResetIcon IsNot Nothing Then
            btnWRResetIcon.Enabled = enabled
        End If
    End Sub

    ''' <summary>
    ''' The chosen image is normalized and saved as PNG to one fixed storage path, replacing any
    ''' earlier icon. The path setting is saved, the preview refreshed, and the persistent QR
    ''' reapplied only when web remote is allowed.
    ''' </summary>
    Private Sub chooseWebRemoteQrIconClick(ByVal sender As Object, ByVal e As EventArgs)
        If cloudManager Is Nothing Then Return

        Using picker As New OpenFileDialog()
            picker.Title = "Choose QR Icon"
            picker.Filter = "Image files|*.png;*.jpg;*.jpeg;*.bmp;*.gif;*.ico|All files|*.*"
            picker.Multiselect = False

            If picker.ShowDialog(Me) <> DialogResult.OK Then Return

            ' Any failure, from an unreadable image to a write error, shows one generic warning.
            ' Because the setting is written after the PNG is saved, a failed save leaves the
            ' stored path unchanged.
            Try
                Dim iconPath As String = webRemoteQrIconStoragePath()
                ' Using disposes the loaded image, releasing the file lock that Image.FromFile
                ' holds on the source file.
                Using selectedImage As Image = Image.FromFile(picker.FileName)
                    Using iconImage As Bitmap = normalizedWebRemoteQrIcon(selectedImage)
                        iconImage.Save(iconPath, Imaging.ImageFormat.Png)
                    End Using
                End Using

                cloudManager.Settings.SetString("WebRemoteQRIconPath", iconPath)
                cloudManager.Settings.Save()
                updateWebRemoteQrIconPreview()
                If cloudManager.CanUseWebRemote Then
                    cloudManager.WebRemote.ApplyPersistentQrSettings()
                End If
            Catch ex As Exception
                MessageBox.Show(Me, "The selected image could not be used as the QR icon.", StartupValueName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Sub

End Class
