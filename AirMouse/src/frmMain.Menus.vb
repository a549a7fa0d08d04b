Imports System.IO

''' <summary>
''' The settings window's and tray menu's handlers, the first-run defaults, the window's status
''' lines and the update check against the maker's server.
''' </summary>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private isLoaded As Boolean
    ' The last absolute pointer position; -1 while none is known.
    Private globalX As Integer
    Private globalY As Integer
    ' Raised while code sets startWithWindowsCheckbox, so its CheckedChanged leaves the Run value alone.
    Private updatingStartWithWindowsCheckbox As Boolean

    Private Function PrevInstance() As Boolean
        Return New clsProcessMonitor().PrevInstance()
    End Function

    ''' <summary>
    ''' Writes the default ProgramKeys: key maps for a few media players and browsers, keyed by the
    ''' lower-cased process name as getSettingsForApp looks them up. With resetAll every other
    ''' setting returns to its default first, except the e-mail address, and the window is reloaded:
    ''' loadSettings then saves the controls' defaults and restarts the server on a changed port.
    ''' </summary>
    Private Sub reloadDefaultSettings(resetAll As Boolean)
        If resetAll Then
            Dim email As String = My.Settings.EmailAddress
            My.Settings.Reset()
            My.Settings.EmailAddress = email
        End If

        Dim programFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        Dim programKeys As New HashMap
        programKeys.setValue("itunes", setSettingForMediaApp("iTunes", "Space", "Control+Right", "Control+Left", "", "Control+Up", "Control+Down", "Control+Alt+Right", "Control+Alt+Left", False, programFiles & "\iTunes\iTunes.exe", "iTunes"))
        programKeys.setValue("wmplayer", setSettingForMediaApp("wmplayer", "Control+P", "Control+F", "Control+B", "", "F10", "F9", "Control+Shift+F", "Control+Shift+B", False, programFiles & "\Windows Media Player\wmplayer.exe", "Windows Media Player"))
        programKeys.setValue("vlc", setSettingForMediaApp("vlc", "Space", "n", "p", "", "Control+Up", "Control+Down", "Alt+Right", "Alt+Left", False, programFiles & "\VideoLAN\VLC\vlc.exe", "VLC media player"))
        programKeys.setValue("chrome", defaultWebKeys("chrome", programFiles & "\Google\Chrome\Application\chrome.exe", "Google Chrome"))
        programKeys.setValue("firefox", defaultWebKeys("firefox", programFiles & "\Mozilla Firefox\firefox.exe", "Firefox"))
        programKeys.setValue("msedge", defaultWebKeys("msedge", programFiles & "\Microsoft\Edge\Application\msedge.exe", "Microsoft Edge"))
        saveSettingsForKey("ProgramKeys", programKeys)

        If resetAll Then
            ' loadSettings' defaults branch leaves these controls as they are and saves them.
            txtPass.Text = ""
            txtApplicationDir.Text = ""
            mnuNonUSKeyboard.Checked = False
            loadSettings()
        End If
    End Sub

    ''' <summary>
    ''' The browser keys every listed browser shares.
    ''' </summary>
    Private Function defaultWebKeys(name As String, programPath As String, description As String) As HashMap
        Return setSettingForWebApp(name, "Alt+Home", "Control+E", "Alt+Left", "Alt+Right", "F5", "Escape", "Control+=", "Control+-", "Control+Shift+O", "Control+L", programPath, description)
    End Function

    Private Sub restoreWindow()
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Ends the program: the phone is disconnected first, then the UAC helper is stopped.
    ''' </summary>
    Private Sub shutdown()
        disconnectClient()
        [exit]()
    End Sub

    Private Sub updateStatus(status As String, statusColor As Color)
        ' Server callbacks arrive on their own threads.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(Sub() updateStatus(status, statusColor)))
            Return
        End If
        lblStatus.Text = status
        lblStatus.ForeColor = statusColor
    End Sub

    ''' <summary>
    ''' In a remote desktop session the phone moves an emulated pointer rather than the real one.
    ''' </summary>
    Private Sub updateMouseMovementStatus()
        If rdpFakeMousePointer Then
            lblMouseMovementStatus.Text = "Remote desktop session"
            lblMouseMovementStatus.ForeColor = Color.DarkOrange
        Else
            lblMouseMovementStatus.Text = "Ready"
            lblMouseMovementStatus.ForeColor = Color.Green
        End If
    End Sub

    ''' <summary>
    ''' At start only a newer version is reported; a failed check says nothing.
    ''' </summary>
    Private Sub checkForUpdateAuto()
        reportLatestVersion(True)
    End Sub

    Private Sub checkForUpdate()
        reportLatestVersion(False)
    End Sub

    ''' <summary>
    ''' Asks the maker's server with MOD=CHECK_UPDATE; it answers {"Success":"1","Version":"x.y.z.w"}
    ''' and that version is compared with this file's version.
    ''' </summary>
    Private Sub reportLatestVersion(onlyNewer As Boolean)
        Dim answer As StringStringDictionary = HTTPSendWithJSONResponse(SERVER_APP_URL, "MOD=CHECK_UPDATE&OSTypeID=1")
        Dim current As New Version(lblVersion.Text)
        Dim latest As Version = Nothing
        Dim message As String
        If answer Is Nothing OrElse Not answer.ContainsKey("Version") OrElse Not Version.TryParse(answer("Version"), latest) Then
            message = "The update server could not be reached. Please try again later."
        ElseIf latest > current Then
            message = "Version " & latest.ToString() & " is available. This is version " & current.ToString() & "."
            onlyNewer = False ' a newer version is always reported
        Else
            message = "This is the latest version (" & current.ToString() & ")."
        End If
        debugPrint("Update check: " & message)
        If Not onlyNewer Then MsgBox(message, MsgBoxStyle.Information, "Check For Updates")
    End Sub

    Private Sub CheckForUpdatesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        checkForUpdate()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click, mnuQuit.Click
        shutdown()
    End Sub

    Private Sub mnuName_Click(sender As Object, e As EventArgs) Handles mnuName.Click
        restoreWindow()
    End Sub

    Private Sub ResetSettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ResetSettingsToolStripMenuItem.Click
        If MsgBox("Reset all settings to their defaults?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Reset settings") = MsgBoxResult.Yes Then
            reloadDefaultSettings(True)
        End If
    End Sub

    ''' <summary>
    ''' Takes effect at once: startPublish publishes while BonjourEnabled and withdraws otherwise.
    ''' </summary>
    Private Sub mnuBonjour_Click(sender As Object, e As EventArgs) Handles mnuBonjour.Click
        mnuBonjour.Checked = Not mnuBonjour.Checked
        My.Settings.BonjourEnabled = mnuBonjour.Checked
        My.Settings.Save()
        startPublish()
    End Sub

    Private Sub mnuDiagnostics_Click(sender As Object, e As EventArgs) Handles mnuDiagnostics.Click
        MsgBox("Version: " & lblVersion.Text & vbCrLf &
               "Address: " & lblIP.Text & vbCrLf &
               "Ports: TCP " & localPort & ", UDP " & (localPort + 1) & ", WebSocket " & WEBSOCKET_PORT & vbCrLf &
               "Connected: " & If(hasConnections(), "Yes", "No") & vbCrLf &
               "Bonjour: " & If(mnuBonjour.Checked, "On", "Off") & vbCrLf &
               "UAC access: " & lblUACStatus.Text, MsgBoxStyle.Information, "Diagnostics")
    End Sub

    Private Sub mnuStartStopService_Click(sender As Object, e As EventArgs) Handles mnuStartStopService.Click
        ServiceConnection.setServiceRunning(lblUACStatus.Text <> "Enabled")
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        saveSettings()
    End Sub

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        saveSettings()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A connected phone gets the new hotkey names at once.
    ''' </summary>
    Private Sub cmdShowHotkeys_Click(sender As Object, e As EventArgs) Handles cmdShowHotkeys.Click
        frmHotKeys.ShowDialog(Me)
        If hasConnections() Then initHotkeys()
    End Sub

    ''' <summary>
    ''' Adds a chosen program's key map to ProgramKeys under its lower-cased file name: a media
    ''' player's keys (Yes) or a browser's (No).
    ''' </summary>
    Private Sub cmdProgramSetup_Click(sender As Object, e As EventArgs) Handles cmdProgramSetup.Click
        Using picker As New OpenFileDialog()
            picker.Filter = "Programs|*.exe"
            If picker.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim name As String = Path.GetFileNameWithoutExtension(picker.FileName)
            Dim kind = MsgBox("Is " & name & " a media player? Yes adds media keys, No adds browser keys.", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "Program Setup")
            If kind = MsgBoxResult.Cancel Then Return
            Dim programKeys As HashMap = getSettingsForKey("ProgramKeys")
            If kind = MsgBoxResult.Yes Then
                programKeys.setValue(name.ToLower, setSettingForMediaApp(name, "Space", "Right", "Left", "", "Up", "Down", "Right", "Left", False, picker.FileName, name))
            Else
                programKeys.setValue(name.ToLower, defaultWebKeys(name, picker.FileName, name))
            End If
            saveSettingsForKey("ProgramKeys", programKeys)
        End Using
    End Sub

    Private Sub cmdShowMediaKeys_Click(sender As Object, e As EventArgs) Handles cmdShowMediaKeys.Click
        showProgramKeys("MEDIA")
    End Sub

    Private Sub cmdShowWebKeys_Click(sender As Object, e As EventArgs) Handles cmdShowWebKeys.Click
        showProgramKeys("WEB")
    End Sub

    ''' <summary>
    ''' Lists the ProgramKeys maps of one TYPE: each program's description, then its keys.
    ''' </summary>
    Private Sub showProgramKeys(type As String)
        Dim text As String = ""
        Dim programKeys As HashMap = getSettingsForKey("ProgramKeys")
        For Each program As HashMap In programKeys.Values
            If program("TYPE") <> type Then Continue For
            text &= program("DESCRIPTION") & vbCrLf
            For Each key As String In program.Keys
                If key <> "KEY" And key <> "TYPE" And key <> "PATH" And key <> "DESCRIPTION" Then text &= "    " & key & ": " & program(key) & vbCrLf
            Next
        Next
        MsgBox(If(text = "", "No programs are set up.", text), MsgBoxStyle.Information, "Program Keys")
    End Sub

    Private Sub cmdSelectApplicationDir_Click(sender As Object, e As EventArgs) Handles cmdSelectApplicationDir.Click
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then
            txtApplicationDir.Text = FolderBrowserDialog1.SelectedPath
            radioUseApplicationsFromDir.Checked = True
        End If
    End Sub

    Private Sub radioUsePinnedApplications_CheckedChanged(sender As Object, e As EventArgs) Handles radioUsePinnedApplications.CheckedChanged
        txtApplicationDir.Enabled = Not radioUsePinnedApplications.Checked
    End Sub

    ''' <summary>
    ''' A click takes effect at once: the setting is saved and the Run value written or removed.
    ''' </summary>
    Private Sub startWithWindowsCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles startWithWindowsCheckbox.CheckedChanged
        If updatingStartWithWindowsCheckbox Then Return
        My.Settings.StartWithWindows = startWithWindowsCheckbox.Checked
        My.Settings.Save()
        applyStartWithWindowsSetting()
    End Sub

    ''' <summary>
    ''' The port box takes digits only, and no more than 65535.
    ''' </summary>
    Private Sub txtPort_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPort.KeyPress
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub

    Private Sub txtPort_KeyUp(sender As Object, e As KeyEventArgs) Handles txtPort.KeyUp
        If Val(txtPort.Text) > 65535 Then
            txtPort.Text = "65535"
            txtPort.SelectionStart = txtPort.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Once a minute, while the window is showing, its pointer status follows a remote desktop
    ''' session that began or ended since.
    ''' </summary>
    Private Sub windowShowingTimer_Tick(sender As Object, e As EventArgs) Handles windowShowingTimer.Tick
        If Not Me.Visible Then Return
        rdpFakeMousePointer = isRemoteDesktopSession()
        updateMouseMovementStatus()
    End Sub

    Private Sub Label_Click(sender As Object, e As EventArgs) Handles Label1.Click, Label3.Click, Label5.Click, Label6.Click, Label7.Click, Label8.Click, Label9.Click, Label10.Click,
        Label11.Click, Label12.Click, Label13.Click, Label14.Click, Label15.Click, Label16.Click, Label17.Click, Label18.Click, Label19.Click,
        TabPage1.Click, TabPage4.Click, TabPage5.Click
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
    End Sub

End Class
