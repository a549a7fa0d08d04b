Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuName = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuScreenshot = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectedText = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWebRemoteQR = New System.Windows.Forms.ToolStripMenuItem()
        Me.sendSyncSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuQuit = New System.Windows.Forms.ToolStripMenuItem()
        Me.clickDelayTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cmdShowWebKeys = New System.Windows.Forms.Button()
        Me.cmdShowMediaKeys = New System.Windows.Forms.Button()
        Me.appPollingTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBonjour = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNonUSKeyboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStartStopService = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckForUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.iconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.mainApplicationPollingTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblMouseMovementStatusLabel = New System.Windows.Forms.Label()
        Me.lblMouseMovementStatus = New System.Windows.Forms.Label()
        Me.lblCloudSubscriptionStatus = New System.Windows.Forms.Label()
        Me.btnCloudSignIn = New System.Windows.Forms.Button()
        Me.lblCloudAccount = New System.Windows.Forms.Label()
        Me.txtPass = New System.Windows.Forms.TextBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkIPAll = New System.Windows.Forms.CheckBox()
        Me.startWithWindowsCheckbox = New System.Windows.Forms.CheckBox()
        Me.cmbIP = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblIP = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.trackScrollXSpeed = New System.Windows.Forms.TrackBar()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.trackScrollYSpeed = New System.Windows.Forms.TrackBar()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.trackAccelerationAir = New System.Windows.Forms.TrackBar()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.trackPointerSpeedAirY = New System.Windows.Forms.TrackBar()
        Me.trackPointerSpeedAirX = New System.Windows.Forms.TrackBar()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.trackAccelerationTouch = New System.Windows.Forms.TrackBar()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.trackPointerSpeedTouch = New System.Windows.Forms.TrackBar()
        Me.tabWebRemote = New System.Windows.Forms.TabPage()
        Me.chkWRPersistent = New System.Windows.Forms.CheckBox()
        Me.lblWRQRSize = New System.Windows.Forms.Label()
        Me.cmbWRQRSize = New System.Windows.Forms.ComboBox()
        Me.cmbWRQRCorner = New System.Windows.Forms.ComboBox()
        Me.lblWRLabel = New System.Windows.Forms.Label()
        Me.txtWRLabel = New System.Windows.Forms.TextBox()
        Me.btnShowWebRemoteQR = New System.Windows.Forms.Button()
        Me.cmbWRLabelPosition = New System.Windows.Forms.ComboBox()
        Me.chkWRShowTitle = New System.Windows.Forms.CheckBox()
        Me.lblWRIcon = New System.Windows.Forms.Label()
        Me.picWRIcon = New System.Windows.Forms.PictureBox()
        Me.btnWRChooseIcon = New System.Windows.Forms.Button()
        Me.btnWRResetIcon = New System.Windows.Forms.Button()
        Me.lblWRNewScan = New System.Windows.Forms.Label()
        Me.cmbWRConflict = New System.Windows.Forms.ComboBox()
        Me.lblWRIdleTimeout = New System.Windows.Forms.Label()
        Me.txtWRIdle = New System.Windows.Forms.TextBox()
        Me.lblWRIdleSeconds = New System.Windows.Forms.Label()
        Me.chkWRIdleUnlimited = New System.Windows.Forms.CheckBox()
        Me.lblWRMaxSession = New System.Windows.Forms.Label()
        Me.txtWRMaxSession = New System.Windows.Forms.TextBox()
        Me.lblWRMaxSeconds = New System.Windows.Forms.Label()
        Me.chkWRMaxUnlimited = New System.Windows.Forms.CheckBox()
        Me.lblWRPassword = New System.Windows.Forms.Label()
        Me.txtWRPassword = New System.Windows.Forms.TextBox()
        Me.btnWRRevoke = New System.Windows.Forms.Button()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.radioUseApplicationsFromDir = New System.Windows.Forms.RadioButton()
        Me.radioUsePinnedApplications = New System.Windows.Forms.RadioButton()
        Me.cmdSelectApplicationDir = New System.Windows.Forms.Button()
        Me.txtApplicationDir = New System.Windows.Forms.TextBox()
        Me.chkWRReusable = New System.Windows.Forms.CheckBox()
        Me.btnWRRegenerate = New System.Windows.Forms.Button()
        Me.txtWRReusableUrl = New System.Windows.Forms.TextBox()
        Me.chkUseRoundPointer = New System.Windows.Forms.CheckBox()
        Me.chkEmulateCursor = New System.Windows.Forms.CheckBox()
        Me.lblCloudState = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.keyGroup = New System.Windows.Forms.GroupBox()
        Me.cmdShowHotkeys = New System.Windows.Forms.Button()
        Me.cmdProgramSetup = New System.Windows.Forms.Button()
        Me.lblUrlHelp = New System.Windows.Forms.LinkLabel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblUACLabel = New System.Windows.Forms.Label()
        Me.lblUACStatus = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.PresentationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.closeNotificationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.windowShowingTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.trackScrollXSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackScrollYSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackAccelerationAir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackPointerSpeedAirY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackPointerSpeedAirX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackAccelerationTouch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackPointerSpeedTouch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabWebRemote.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.keyGroup.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Server Settings"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuName, Me.ToolStripSeparator1, Me.mnuScreenshot, Me.mnuSelectedText, Me.mnuWebRemoteQR, Me.sendSyncSeparator, Me.mnuQuit})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(234, 126)
        '
        'mnuName
        '
        Me.mnuName.Name = "mnuName"
        Me.mnuName.Size = New System.Drawing.Size(233, 22)
        Me.mnuName.Text = "Restore"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(230, 6)
        '
        'mnuScreenshot
        '
        Me.mnuScreenshot.Name = "mnuScreenshot"
        Me.mnuScreenshot.Size = New System.Drawing.Size(233, 22)
        Me.mnuScreenshot.Text = "Send Screen Clip"
        '
        'mnuSelectedText
        '
        Me.mnuSelectedText.Name = "mnuSelectedText"
        Me.mnuSelectedText.Size = New System.Drawing.Size(233, 22)
        Me.mnuSelectedText.Text = "Send Selected Text"
        '
        'mnuWebRemoteQR
        '
        Me.mnuWebRemoteQR.Name = "mnuWebRemoteQR"
        Me.mnuWebRemoteQR.Size = New System.Drawing.Size(233, 22)
        Me.mnuWebRemoteQR.Text = "Show Web Remote QR Code..."
        '
        'sendSyncSeparator
        '
        Me.sendSyncSeparator.Name = "sendSyncSeparator"
        Me.sendSyncSeparator.Size = New System.Drawing.Size(230, 6)
        '
        'mnuQuit
        '
        Me.mnuQuit.Name = "mnuQuit"
        Me.mnuQuit.Size = New System.Drawing.Size(233, 22)
        Me.mnuQuit.Text = "Exit"
        '
        'cmdShowWebKeys
        '
        Me.cmdShowWebKeys.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdShowWebKeys.Location = New System.Drawing.Point(248, 524)
        Me.cmdShowWebKeys.Name = "cmdShowWebKeys"
        Me.cmdShowWebKeys.Size = New System.Drawing.Size(86, 25)
        Me.cmdShowWebKeys.TabIndex = 20
        Me.cmdShowWebKeys.Text = "Web"
        Me.cmdShowWebKeys.UseVisualStyleBackColor = True
        Me.cmdShowWebKeys.Visible = False
        '
        'cmdShowMediaKeys
        '
        Me.cmdShowMediaKeys.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdShowMediaKeys.Location = New System.Drawing.Point(156, 524)
        Me.cmdShowMediaKeys.Name = "cmdShowMediaKeys"
        Me.cmdShowMediaKeys.Size = New System.Drawing.Size(86, 25)
        Me.cmdShowMediaKeys.TabIndex = 19
        Me.cmdShowMediaKeys.Text = "Media"
        Me.cmdShowMediaKeys.UseVisualStyleBackColor = True
        Me.cmdShowMediaKeys.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(510, 24)
        Me.MenuStrip1.TabIndex = 22
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ResetSettingsToolStripMenuItem, Me.mnuBonjour, Me.mnuNonUSKeyboard, Me.mnuStartStopService, Me.mnuDiagnostics, Me.CheckForUpdatesToolStripMenuItem, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
        Me.ToolStripMenuItem1.Text = "File"
        '
        'ResetSettingsToolStripMenuItem
        '
        Me.ResetSettingsToolStripMenuItem.Name = "ResetSettingsToolStripMenuItem"
        Me.ResetSettingsToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.ResetSettingsToolStripMenuItem.Text = "Reset settings..."
        '
        'mnuBonjour
        '
        Me.mnuBonjour.Checked = True
        Me.mnuBonjour.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuBonjour.Name = "mnuBonjour"
        Me.mnuBonjour.Size = New System.Drawing.Size(175, 22)
        Me.mnuBonjour.Text = "Bonjour"
        '
        'mnuNonUSKeyboard
        '
        Me.mnuNonUSKeyboard.CheckOnClick = True
        Me.mnuNonUSKeyboard.Name = "mnuNonUSKeyboard"
        Me.mnuNonUSKeyboard.Size = New System.Drawing.Size(175, 22)
        Me.mnuNonUSKeyboard.Text = "Non-US Keyboard"
        '
        'mnuStartStopService
        '
        Me.mnuStartStopService.Name = "mnuStartStopService"
        Me.mnuStartStopService.Size = New System.Drawing.Size(175, 22)
        Me.mnuStartStopService.Text = "Enable UAC Access"
        Me.mnuStartStopService.Visible = False
        '
        'mnuDiagnostics
        '
        Me.mnuDiagnostics.Name = "mnuDiagnostics"
        Me.mnuDiagnostics.Size = New System.Drawing.Size(175, 22)
        Me.mnuDiagnostics.Text = "Diagnostics..."
        '
        'CheckForUpdatesToolStripMenuItem
        '
        Me.CheckForUpdatesToolStripMenuItem.Name = "CheckForUpdatesToolStripMenuItem"
        Me.CheckForUpdatesToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.CheckForUpdatesToolStripMenuItem.Text = "Check For Updates"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(172, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'iconImageList
        '
        Me.iconImageList.ImageStream = CType(resources.GetObject("iconImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.iconImageList.Images.SetKeyName(0, "WindowsIcon.png")
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.tabWebRemote)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(21, 84)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(478, 341)
        Me.TabControl1.TabIndex = 19
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPage4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage4.Controls.Add(Me.GroupBox1)
        Me.TabPage4.Controls.Add(Me.Panel2)
        Me.TabPage4.Controls.Add(Me.lblMouseMovementStatusLabel)
        Me.TabPage4.Controls.Add(Me.lblMouseMovementStatus)
        Me.TabPage4.Controls.Add(Me.lblCloudSubscriptionStatus)
        Me.TabPage4.Controls.Add(Me.btnCloudSignIn)
        Me.TabPage4.Controls.Add(Me.lblCloudAccount)
        Me.TabPage4.Controls.Add(Me.txtPass)
        Me.TabPage4.Controls.Add(Me.txtPort)
        Me.TabPage4.Controls.Add(Me.Label1)
        Me.TabPage4.Controls.Add(Me.chkIPAll)
        Me.TabPage4.Controls.Add(Me.startWithWindowsCheckbox)
        Me.TabPage4.Controls.Add(Me.cmbIP)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.lblIP)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(470, 315)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Server"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(22, 117)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(419, 2)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.lblName)
        Me.Panel2.Location = New System.Drawing.Point(22, 153)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(423, 35)
        Me.Panel2.TabIndex = 21
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(0, 4)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(422, 30)
        Me.lblName.TabIndex = 15
        Me.lblName.Text = "-"
        '
        'lblMouseMovementStatusLabel
        '
        Me.lblMouseMovementStatusLabel.AutoSize = True
        Me.lblMouseMovementStatusLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMouseMovementStatusLabel.Location = New System.Drawing.Point(23, 28)
        Me.lblMouseMovementStatusLabel.Name = "lblMouseMovementStatusLabel"
        Me.lblMouseMovementStatusLabel.Size = New System.Drawing.Size(46, 14)
        Me.lblMouseMovementStatusLabel.TabIndex = 23
        Me.lblMouseMovementStatusLabel.Text = "Status:"
        '
        'lblMouseMovementStatus
        '
        Me.lblMouseMovementStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMouseMovementStatus.ForeColor = System.Drawing.Color.Green
        Me.lblMouseMovementStatus.Location = New System.Drawing.Point(74, 28)
        Me.lblMouseMovementStatus.Name = "lblMouseMovementStatus"
        Me.lblMouseMovementStatus.Size = New System.Drawing.Size(225, 18)
        Me.lblMouseMovementStatus.TabIndex = 24
        Me.lblMouseMovementStatus.Text = "Ready"
        '
        'lblCloudSubscriptionStatus
        '
        Me.lblCloudSubscriptionStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCloudSubscriptionStatus.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblCloudSubscriptionStatus.Location = New System.Drawing.Point(25, 85)
        Me.lblCloudSubscriptionStatus.Name = "lblCloudSubscriptionStatus"
        Me.lblCloudSubscriptionStatus.Size = New System.Drawing.Size(416, 18)
        Me.lblCloudSubscriptionStatus.TabIndex = 25
        Me.lblCloudSubscriptionStatus.Text = "Subscription: Active"
        Me.lblCloudSubscriptionStatus.Visible = False
        '
        'btnCloudSignIn
        '
        Me.btnCloudSignIn.Location = New System.Drawing.Point(329, 51)
        Me.btnCloudSignIn.Name = "btnCloudSignIn"
        Me.btnCloudSignIn.Size = New System.Drawing.Size(116, 26)
        Me.btnCloudSignIn.TabIndex = 2
        Me.btnCloudSignIn.Text = "Sign In"
        Me.btnCloudSignIn.UseVisualStyleBackColor = True
        '
        'lblCloudAccount
        '
        Me.lblCloudAccount.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCloudAccount.Location = New System.Drawing.Point(23, 57)
        Me.lblCloudAccount.Name = "lblCloudAccount"
        Me.lblCloudAccount.Size = New System.Drawing.Size(276, 18)
        Me.lblCloudAccount.TabIndex = 1
        Me.lblCloudAccount.Text = "Account:"
        '
        'txtPass
        '
        Me.txtPass.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPass.Location = New System.Drawing.Point(87, 253)
        Me.txtPass.MaxLength = 7
        Me.txtPass.Name = "txtPass"
        Me.txtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPass.Size = New System.Drawing.Size(207, 22)
        Me.txtPass.TabIndex = 18
        Me.txtPass.UseSystemPasswordChar = True
        '
        'txtPort
        '
        Me.txtPort.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPort.Location = New System.Drawing.Point(234, 212)
        Me.txtPort.MaxLength = 5
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(61, 22)
        Me.txtPort.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 256)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 14)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Password:"
        '
        'chkIPAll
        '
        Me.chkIPAll.AutoSize = True
        Me.chkIPAll.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIPAll.Location = New System.Drawing.Point(310, 215)
        Me.chkIPAll.Name = "chkIPAll"
        Me.chkIPAll.Size = New System.Drawing.Size(99, 18)
        Me.chkIPAll.TabIndex = 16
        Me.chkIPAll.Text = "Listen on any"
        Me.chkIPAll.UseVisualStyleBackColor = True
        '
        'startWithWindowsCheckbox
        '
        Me.startWithWindowsCheckbox.AutoSize = True
        Me.startWithWindowsCheckbox.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.startWithWindowsCheckbox.Location = New System.Drawing.Point(310, 24)
        Me.startWithWindowsCheckbox.Name = "startWithWindowsCheckbox"
        Me.startWithWindowsCheckbox.Size = New System.Drawing.Size(135, 18)
        Me.startWithWindowsCheckbox.TabIndex = 26
        Me.startWithWindowsCheckbox.Text = "Start with Windows"
        Me.startWithWindowsCheckbox.UseVisualStyleBackColor = True
        '
        'cmbIP
        '
        Me.cmbIP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIP.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbIP.FormattingEnabled = True
        Me.cmbIP.Location = New System.Drawing.Point(51, 212)
        Me.cmbIP.Name = "cmbIP"
        Me.cmbIP.Size = New System.Drawing.Size(125, 22)
        Me.cmbIP.TabIndex = 14
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(19, 136)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(42, 14)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Name:"
        '
        'lblIP
        '
        Me.lblIP.AutoSize = True
        Me.lblIP.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIP.Location = New System.Drawing.Point(326, 261)
        Me.lblIP.Name = "lblIP"
        Me.lblIP.Size = New System.Drawing.Size(67, 14)
        Me.lblIP.TabIndex = 12
        Me.lblIP.Text = "191.1.1.1"
        Me.lblIP.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(23, 215)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(22, 14)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "IP:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(194, 215)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 14)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Port:"
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.trackScrollXSpeed)
        Me.TabPage1.Controls.Add(Me.Label18)
        Me.TabPage1.Controls.Add(Me.trackScrollYSpeed)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.trackAccelerationAir)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.trackPointerSpeedAirY)
        Me.TabPage1.Controls.Add(Me.trackPointerSpeedAirX)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.trackAccelerationTouch)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.trackPointerSpeedTouch)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(470, 315)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Motion"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(22, 232)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(65, 13)
        Me.Label19.TabIndex = 10
        Me.Label19.Text = "Scroll Speed"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(418, 251)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(13, 13)
        Me.Label17.TabIndex = 14
        Me.Label17.Text = "Y"
        '
        'trackScrollXSpeed
        '
        Me.trackScrollXSpeed.LargeChange = 1
        Me.trackScrollXSpeed.Location = New System.Drawing.Point(18, 251)
        Me.trackScrollXSpeed.Minimum = 1
        Me.trackScrollXSpeed.Name = "trackScrollXSpeed"
        Me.trackScrollXSpeed.Size = New System.Drawing.Size(185, 45)
        Me.trackScrollXSpeed.TabIndex = 11
        Me.trackScrollXSpeed.Value = 1
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(208, 251)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(13, 13)
        Me.Label18.TabIndex = 13
        Me.Label18.Text = "X"
        '
        'trackScrollYSpeed
        '
        Me.trackScrollYSpeed.LargeChange = 1
        Me.trackScrollYSpeed.Location = New System.Drawing.Point(227, 251)
        Me.trackScrollYSpeed.Minimum = 1
        Me.trackScrollYSpeed.Name = "trackScrollYSpeed"
        Me.trackScrollYSpeed.Size = New System.Drawing.Size(185, 45)
        Me.trackScrollYSpeed.TabIndex = 12
        Me.trackScrollYSpeed.Value = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(22, 184)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(116, 13)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "Air Mouse Acceleration"
        '
        'trackAccelerationAir
        '
        Me.trackAccelerationAir.LargeChange = 1
        Me.trackAccelerationAir.Location = New System.Drawing.Point(18, 200)
        Me.trackAccelerationAir.Minimum = 1
        Me.trackAccelerationAir.Name = "trackAccelerationAir"
        Me.trackAccelerationAir.Size = New System.Drawing.Size(422, 45)
        Me.trackAccelerationAir.TabIndex = 7
        Me.trackAccelerationAir.Value = 1
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(22, 135)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(124, 13)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "Air Mouse Pointer Speed"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(418, 152)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(13, 13)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Y"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(214, 152)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(13, 13)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "X"
        '
        'trackPointerSpeedAirY
        '
        Me.trackPointerSpeedAirY.LargeChange = 1
        Me.trackPointerSpeedAirY.Location = New System.Drawing.Point(227, 152)
        Me.trackPointerSpeedAirY.Minimum = 1
        Me.trackPointerSpeedAirY.Name = "trackPointerSpeedAirY"
        Me.trackPointerSpeedAirY.Size = New System.Drawing.Size(185, 45)
        Me.trackPointerSpeedAirY.TabIndex = 3
        Me.trackPointerSpeedAirY.Value = 1
        '
        'trackPointerSpeedAirX
        '
        Me.trackPointerSpeedAirX.LargeChange = 1
        Me.trackPointerSpeedAirX.Location = New System.Drawing.Point(18, 152)
        Me.trackPointerSpeedAirX.Minimum = 1
        Me.trackPointerSpeedAirX.Name = "trackPointerSpeedAirX"
        Me.trackPointerSpeedAirX.Size = New System.Drawing.Size(190, 45)
        Me.trackPointerSpeedAirX.TabIndex = 2
        Me.trackPointerSpeedAirX.Value = 1
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(21, 69)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(113, 13)
        Me.Label15.TabIndex = 8
        Me.Label15.Text = "Trackpad Acceleration"
        '
        'trackAccelerationTouch
        '
        Me.trackAccelerationTouch.LargeChange = 1
        Me.trackAccelerationTouch.Location = New System.Drawing.Point(17, 90)
        Me.trackAccelerationTouch.Minimum = 1
        Me.trackAccelerationTouch.Name = "trackAccelerationTouch"
        Me.trackAccelerationTouch.Size = New System.Drawing.Size(423, 45)
        Me.trackAccelerationTouch.TabIndex = 7
        Me.trackAccelerationTouch.Value = 1
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(21, 20)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(117, 13)
        Me.Label16.TabIndex = 6
        Me.Label16.Text = "Tackpad Pointer Speed"
        '
        'trackPointerSpeedTouch
        '
        Me.trackPointerSpeedTouch.LargeChange = 1
        Me.trackPointerSpeedTouch.Location = New System.Drawing.Point(17, 37)
        Me.trackPointerSpeedTouch.Minimum = 1
        Me.trackPointerSpeedTouch.Name = "trackPointerSpeedTouch"
        Me.trackPointerSpeedTouch.Size = New System.Drawing.Size(423, 45)
        Me.trackPointerSpeedTouch.TabIndex = 5
        Me.trackPointerSpeedTouch.Value = 1
        '
        'tabWebRemote
        '
        Me.tabWebRemote.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.tabWebRemote.Controls.Add(Me.chkWRPersistent)
        Me.tabWebRemote.Controls.Add(Me.lblWRQRSize)
        Me.tabWebRemote.Controls.Add(Me.cmbWRQRSize)
        Me.tabWebRemote.Controls.Add(Me.cmbWRQRCorner)
        Me.tabWebRemote.Controls.Add(Me.lblWRLabel)
        Me.tabWebRemote.Controls.Add(Me.txtWRLabel)
        Me.tabWebRemote.Controls.Add(Me.btnShowWebRemoteQR)
        Me.tabWebRemote.Controls.Add(Me.cmbWRLabelPosition)
        Me.tabWebRemote.Controls.Add(Me.chkWRShowTitle)
        Me.tabWebRemote.Controls.Add(Me.lblWRIcon)
        Me.tabWebRemote.Controls.Add(Me.picWRIcon)
        Me.tabWebRemote.Controls.Add(Me.btnWRChooseIcon)
        Me.tabWebRemote.Controls.Add(Me.btnWRResetIcon)
        Me.tabWebRemote.Controls.Add(Me.lblWRNewScan)
        Me.tabWebRemote.Controls.Add(Me.cmbWRConflict)
        Me.tabWebRemote.Controls.Add(Me.lblWRIdleTimeout)
        Me.tabWebRemote.Controls.Add(Me.txtWRIdle)
        Me.tabWebRemote.Controls.Add(Me.lblWRIdleSeconds)
        Me.tabWebRemote.Controls.Add(Me.chkWRIdleUnlimited)
        Me.tabWebRemote.Controls.Add(Me.lblWRMaxSession)
        Me.tabWebRemote.Controls.Add(Me.txtWRMaxSession)
        Me.tabWebRemote.Controls.Add(Me.lblWRMaxSeconds)
        Me.tabWebRemote.Controls.Add(Me.chkWRMaxUnlimited)
        Me.tabWebRemote.Controls.Add(Me.lblWRPassword)
        Me.tabWebRemote.Controls.Add(Me.txtWRPassword)
        Me.tabWebRemote.Controls.Add(Me.btnWRRevoke)
        Me.tabWebRemote.Location = New System.Drawing.Point(4, 22)
        Me.tabWebRemote.Name = "tabWebRemote"
        Me.tabWebRemote.Size = New System.Drawing.Size(470, 315)
        Me.tabWebRemote.TabIndex = 6
        Me.tabWebRemote.Text = "Web Remote"
        '
        'chkWRPersistent
        '
        Me.chkWRPersistent.Location = New System.Drawing.Point(18, 58)
        Me.chkWRPersistent.Name = "chkWRPersistent"
        Me.chkWRPersistent.Size = New System.Drawing.Size(210, 22)
        Me.chkWRPersistent.TabIndex = 0
        Me.chkWRPersistent.Text = "Display QR code"
        Me.chkWRPersistent.UseVisualStyleBackColor = True
        '
        'chkWRShowTitle
        '
        Me.chkWRShowTitle.Checked = True
        Me.chkWRShowTitle.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWRShowTitle.Location = New System.Drawing.Point(260, 58)
        Me.chkWRShowTitle.Name = "chkWRShowTitle"
        Me.chkWRShowTitle.Size = New System.Drawing.Size(190, 22)
        Me.chkWRShowTitle.TabIndex = 23
        Me.chkWRShowTitle.Text = "Show Mobile Mouse title"
        Me.chkWRShowTitle.UseVisualStyleBackColor = True
        '
        'lblWRQRSize
        '
        Me.lblWRQRSize.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRQRSize.Location = New System.Drawing.Point(18, 95)
        Me.lblWRQRSize.Name = "lblWRQRSize"
        Me.lblWRQRSize.Size = New System.Drawing.Size(80, 22)
        Me.lblWRQRSize.TabIndex = 1
        Me.lblWRQRSize.Text = "QR size"
        '
        'cmbWRQRSize
        '
        Me.cmbWRQRSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWRQRSize.Items.AddRange(New Object() {"Small", "Medium", "Large"})
        Me.cmbWRQRSize.Location = New System.Drawing.Point(104, 91)
        Me.cmbWRQRSize.Name = "cmbWRQRSize"
        Me.cmbWRQRSize.Size = New System.Drawing.Size(154, 21)
        Me.cmbWRQRSize.TabIndex = 2
        '
        'cmbWRQRCorner
        '
        Me.cmbWRQRCorner.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWRQRCorner.Items.AddRange(New Object() {"Bottom Left", "Bottom Right", "Top Left", "Top Right"})
        Me.cmbWRQRCorner.Location = New System.Drawing.Point(280, 91)
        Me.cmbWRQRCorner.Name = "cmbWRQRCorner"
        Me.cmbWRQRCorner.Size = New System.Drawing.Size(172, 21)
        Me.cmbWRQRCorner.TabIndex = 3
        '
        'lblWRLabel
        '
        Me.lblWRLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRLabel.Location = New System.Drawing.Point(18, 127)
        Me.lblWRLabel.Name = "lblWRLabel"
        Me.lblWRLabel.Size = New System.Drawing.Size(80, 22)
        Me.lblWRLabel.TabIndex = 4
        Me.lblWRLabel.Text = "Label"
        '
        'txtWRLabel
        '
        Me.txtWRLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWRLabel.Location = New System.Drawing.Point(104, 123)
        Me.txtWRLabel.Name = "txtWRLabel"
        Me.txtWRLabel.Size = New System.Drawing.Size(230, 22)
        Me.txtWRLabel.TabIndex = 5
        '
        'btnShowWebRemoteQR
        '
        Me.btnShowWebRemoteQR.Location = New System.Drawing.Point(17, 22)
        Me.btnShowWebRemoteQR.Name = "btnShowWebRemoteQR"
        Me.btnShowWebRemoteQR.Size = New System.Drawing.Size(170, 26)
        Me.btnShowWebRemoteQR.TabIndex = 4
        Me.btnShowWebRemoteQR.Text = "Show Temporary QR Code"
        Me.btnShowWebRemoteQR.UseVisualStyleBackColor = True
        '
        'cmbWRLabelPosition
        '
        Me.cmbWRLabelPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWRLabelPosition.Items.AddRange(New Object() {"Below QR", "Above QR"})
        Me.cmbWRLabelPosition.Location = New System.Drawing.Point(344, 123)
        Me.cmbWRLabelPosition.Name = "cmbWRLabelPosition"
        Me.cmbWRLabelPosition.Size = New System.Drawing.Size(108, 21)
        Me.cmbWRLabelPosition.TabIndex = 6
        '
        'lblWRIcon
        '
        Me.lblWRIcon.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRIcon.Location = New System.Drawing.Point(18, 293)
        Me.lblWRIcon.Name = "lblWRIcon"
        Me.lblWRIcon.Size = New System.Drawing.Size(80, 22)
        Me.lblWRIcon.TabIndex = 24
        Me.lblWRIcon.Text = "QR icon"
        '
        'picWRIcon
        '
        Me.picWRIcon.BackColor = System.Drawing.Color.Transparent
        Me.picWRIcon.Location = New System.Drawing.Point(104, 289)
        Me.picWRIcon.Name = "picWRIcon"
        Me.picWRIcon.Size = New System.Drawing.Size(24, 24)
        Me.picWRIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picWRIcon.TabIndex = 25
        Me.picWRIcon.TabStop = False
        '
        'btnWRChooseIcon
        '
        Me.btnWRChooseIcon.Location = New System.Drawing.Point(136, 288)
        Me.btnWRChooseIcon.Name = "btnWRChooseIcon"
        Me.btnWRChooseIcon.Size = New System.Drawing.Size(112, 26)
        Me.btnWRChooseIcon.TabIndex = 26
        Me.btnWRChooseIcon.Text = "Choose..."
        Me.btnWRChooseIcon.UseVisualStyleBackColor = True
        '
        'btnWRResetIcon
        '
        Me.btnWRResetIcon.Location = New System.Drawing.Point(256, 288)
        Me.btnWRResetIcon.Name = "btnWRResetIcon"
        Me.btnWRResetIcon.Size = New System.Drawing.Size(144, 26)
        Me.btnWRResetIcon.TabIndex = 27
        Me.btnWRResetIcon.Text = "Use App Icon"
        Me.btnWRResetIcon.UseVisualStyleBackColor = True
        '
        'lblWRNewScan
        '
        Me.lblWRNewScan.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRNewScan.Location = New System.Drawing.Point(18, 159)
        Me.lblWRNewScan.Name = "lblWRNewScan"
        Me.lblWRNewScan.Size = New System.Drawing.Size(80, 22)
        Me.lblWRNewScan.TabIndex = 7
        Me.lblWRNewScan.Text = "New scan"
        '
        'cmbWRConflict
        '
        Me.cmbWRConflict.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWRConflict.Items.AddRange(New Object() {"Reject while in use", "Replace active browser"})
        Me.cmbWRConflict.Location = New System.Drawing.Point(104, 155)
        Me.cmbWRConflict.Name = "cmbWRConflict"
        Me.cmbWRConflict.Size = New System.Drawing.Size(292, 21)
        Me.cmbWRConflict.TabIndex = 8
        '
        'lblWRIdleTimeout
        '
        Me.lblWRIdleTimeout.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRIdleTimeout.Location = New System.Drawing.Point(18, 191)
        Me.lblWRIdleTimeout.Name = "lblWRIdleTimeout"
        Me.lblWRIdleTimeout.Size = New System.Drawing.Size(80, 22)
        Me.lblWRIdleTimeout.TabIndex = 9
        Me.lblWRIdleTimeout.Text = "Idle timeout"
        '
        'txtWRIdle
        '
        Me.txtWRIdle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWRIdle.Location = New System.Drawing.Point(104, 187)
        Me.txtWRIdle.Name = "txtWRIdle"
        Me.txtWRIdle.Size = New System.Drawing.Size(72, 22)
        Me.txtWRIdle.TabIndex = 10
        '
        'lblWRIdleSeconds
        '
        Me.lblWRIdleSeconds.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRIdleSeconds.Location = New System.Drawing.Point(184, 191)
        Me.lblWRIdleSeconds.Name = "lblWRIdleSeconds"
        Me.lblWRIdleSeconds.Size = New System.Drawing.Size(60, 22)
        Me.lblWRIdleSeconds.TabIndex = 11
        Me.lblWRIdleSeconds.Text = "seconds"
        '
        'chkWRIdleUnlimited
        '
        Me.chkWRIdleUnlimited.Location = New System.Drawing.Point(260, 189)
        Me.chkWRIdleUnlimited.Name = "chkWRIdleUnlimited"
        Me.chkWRIdleUnlimited.Size = New System.Drawing.Size(100, 22)
        Me.chkWRIdleUnlimited.TabIndex = 12
        Me.chkWRIdleUnlimited.Text = "Unlimited"
        Me.chkWRIdleUnlimited.UseVisualStyleBackColor = True
        '
        'lblWRMaxSession
        '
        Me.lblWRMaxSession.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRMaxSession.Location = New System.Drawing.Point(18, 223)
        Me.lblWRMaxSession.Name = "lblWRMaxSession"
        Me.lblWRMaxSession.Size = New System.Drawing.Size(80, 22)
        Me.lblWRMaxSession.TabIndex = 13
        Me.lblWRMaxSession.Text = "Max session"
        '
        'txtWRMaxSession
        '
        Me.txtWRMaxSession.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWRMaxSession.Location = New System.Drawing.Point(104, 219)
        Me.txtWRMaxSession.Name = "txtWRMaxSession"
        Me.txtWRMaxSession.Size = New System.Drawing.Size(72, 22)
        Me.txtWRMaxSession.TabIndex = 14
        '
        'lblWRMaxSeconds
        '
        Me.lblWRMaxSeconds.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRMaxSeconds.Location = New System.Drawing.Point(184, 223)
        Me.lblWRMaxSeconds.Name = "lblWRMaxSeconds"
        Me.lblWRMaxSeconds.Size = New System.Drawing.Size(60, 22)
        Me.lblWRMaxSeconds.TabIndex = 15
        Me.lblWRMaxSeconds.Text = "seconds"
        '
        'chkWRMaxUnlimited
        '
        Me.chkWRMaxUnlimited.Location = New System.Drawing.Point(260, 221)
        Me.chkWRMaxUnlimited.Name = "chkWRMaxUnlimited"
        Me.chkWRMaxUnlimited.Size = New System.Drawing.Size(100, 22)
        Me.chkWRMaxUnlimited.TabIndex = 16
        Me.chkWRMaxUnlimited.Text = "Unlimited"
        Me.chkWRMaxUnlimited.UseVisualStyleBackColor = True
        '
        'lblWRPassword
        '
        Me.lblWRPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWRPassword.Location = New System.Drawing.Point(20, 265)
        Me.lblWRPassword.Name = "lblWRPassword"
        Me.lblWRPassword.Size = New System.Drawing.Size(70, 22)
        Me.lblWRPassword.TabIndex = 20
        Me.lblWRPassword.Text = "Password"
        '
        'txtWRPassword
        '
        Me.txtWRPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWRPassword.Location = New System.Drawing.Point(106, 262)
        Me.txtWRPassword.Name = "txtWRPassword"
        Me.txtWRPassword.Size = New System.Drawing.Size(233, 22)
        Me.txtWRPassword.TabIndex = 21
        Me.txtWRPassword.UseSystemPasswordChar = True
        '
        'btnWRRevoke
        '
        Me.btnWRRevoke.Location = New System.Drawing.Point(355, 259)
        Me.btnWRRevoke.Name = "btnWRRevoke"
        Me.btnWRRevoke.Size = New System.Drawing.Size(88, 26)
        Me.btnWRRevoke.TabIndex = 22
        Me.btnWRRevoke.Text = "Revoke"
        Me.btnWRRevoke.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPage5.Controls.Add(Me.radioUseApplicationsFromDir)
        Me.TabPage5.Controls.Add(Me.radioUsePinnedApplications)
        Me.TabPage5.Controls.Add(Me.cmdSelectApplicationDir)
        Me.TabPage5.Controls.Add(Me.txtApplicationDir)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(470, 315)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Launcher"
        '
        'radioUseApplicationsFromDir
        '
        Me.radioUseApplicationsFromDir.AutoSize = True
        Me.radioUseApplicationsFromDir.Location = New System.Drawing.Point(13, 40)
        Me.radioUseApplicationsFromDir.Name = "radioUseApplicationsFromDir"
        Me.radioUseApplicationsFromDir.Size = New System.Drawing.Size(241, 17)
        Me.radioUseApplicationsFromDir.TabIndex = 5
        Me.radioUseApplicationsFromDir.Text = "Use applications from the following directory:"
        Me.radioUseApplicationsFromDir.UseVisualStyleBackColor = True
        '
        'radioUsePinnedApplications
        '
        Me.radioUsePinnedApplications.AutoSize = True
        Me.radioUsePinnedApplications.Checked = True
        Me.radioUsePinnedApplications.Location = New System.Drawing.Point(13, 17)
        Me.radioUsePinnedApplications.Name = "radioUsePinnedApplications"
        Me.radioUsePinnedApplications.Size = New System.Drawing.Size(224, 17)
        Me.radioUsePinnedApplications.TabIndex = 4
        Me.radioUsePinnedApplications.TabStop = True
        Me.radioUsePinnedApplications.Text = "Use pinned and Quick Launch applications"
        Me.radioUsePinnedApplications.UseVisualStyleBackColor = True
        '
        'cmdSelectApplicationDir
        '
        Me.cmdSelectApplicationDir.Location = New System.Drawing.Point(244, 76)
        Me.cmdSelectApplicationDir.Name = "cmdSelectApplicationDir"
        Me.cmdSelectApplicationDir.Size = New System.Drawing.Size(37, 19)
        Me.cmdSelectApplicationDir.TabIndex = 3
        Me.cmdSelectApplicationDir.Text = "..."
        Me.cmdSelectApplicationDir.UseVisualStyleBackColor = True
        '
        'txtApplicationDir
        '
        Me.txtApplicationDir.Location = New System.Drawing.Point(29, 76)
        Me.txtApplicationDir.Name = "txtApplicationDir"
        Me.txtApplicationDir.Size = New System.Drawing.Size(209, 21)
        Me.txtApplicationDir.TabIndex = 2
        '
        'chkWRReusable
        '
        Me.chkWRReusable.Location = New System.Drawing.Point(698, 324)
        Me.chkWRReusable.Name = "chkWRReusable"
        Me.chkWRReusable.Size = New System.Drawing.Size(150, 22)
        Me.chkWRReusable.TabIndex = 17
        Me.chkWRReusable.Text = "Enable reusable link"
        Me.chkWRReusable.UseVisualStyleBackColor = True
        Me.chkWRReusable.Visible = False
        '
        'btnWRRegenerate
        '
        Me.btnWRRegenerate.Location = New System.Drawing.Point(1024, 320)
        Me.btnWRRegenerate.Name = "btnWRRegenerate"
        Me.btnWRRegenerate.Size = New System.Drawing.Size(90, 26)
        Me.btnWRRegenerate.TabIndex = 18
        Me.btnWRRegenerate.Text = "Regenerate"
        Me.btnWRRegenerate.UseVisualStyleBackColor = True
        Me.btnWRRegenerate.Visible = False
        '
        'txtWRReusableUrl
        '
        Me.txtWRReusableUrl.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWRReusableUrl.Location = New System.Drawing.Point(698, 354)
        Me.txtWRReusableUrl.Name = "txtWRReusableUrl"
        Me.txtWRReusableUrl.ReadOnly = True
        Me.txtWRReusableUrl.Size = New System.Drawing.Size(416, 22)
        Me.txtWRReusableUrl.TabIndex = 19
        Me.txtWRReusableUrl.Visible = False
        '
        'chkUseRoundPointer
        '
        Me.chkUseRoundPointer.AutoSize = True
        Me.chkUseRoundPointer.Location = New System.Drawing.Point(963, 448)
        Me.chkUseRoundPointer.Name = "chkUseRoundPointer"
        Me.chkUseRoundPointer.Size = New System.Drawing.Size(105, 17)
        Me.chkUseRoundPointer.TabIndex = 20
        Me.chkUseRoundPointer.Text = "Use Pointer Icon"
        Me.chkUseRoundPointer.UseVisualStyleBackColor = True
        Me.chkUseRoundPointer.Visible = False
        '
        'chkEmulateCursor
        '
        Me.chkEmulateCursor.AutoSize = True
        Me.chkEmulateCursor.Location = New System.Drawing.Point(792, 449)
        Me.chkEmulateCursor.Name = "chkEmulateCursor"
        Me.chkEmulateCursor.Size = New System.Drawing.Size(159, 17)
        Me.chkEmulateCursor.TabIndex = 19
        Me.chkEmulateCursor.Text = "Show Hidden Mouse Pointer"
        Me.chkEmulateCursor.UseVisualStyleBackColor = True
        Me.chkEmulateCursor.Visible = False
        '
        'lblCloudState
        '
        Me.lblCloudState.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCloudState.Location = New System.Drawing.Point(829, 214)
        Me.lblCloudState.Name = "lblCloudState"
        Me.lblCloudState.Size = New System.Drawing.Size(70, 22)
        Me.lblCloudState.TabIndex = 0
        Me.lblCloudState.Text = "Status:"
        Me.lblCloudState.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(139, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(42, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Status:"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(181, 58)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(11, 13)
        Me.lblStatus.TabIndex = 9
        Me.lblStatus.Text = "-"
        '
        'btnDone
        '
        Me.btnDone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDone.Location = New System.Drawing.Point(419, 511)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(76, 24)
        Me.btnDone.TabIndex = 11
        Me.btnDone.Text = "Done"
        Me.btnDone.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(23, 34)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(108, 11)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "© SELBEZA Technology, Inc."
        '
        'keyGroup
        '
        Me.keyGroup.Controls.Add(Me.cmdShowHotkeys)
        Me.keyGroup.Controls.Add(Me.cmdProgramSetup)
        Me.keyGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.keyGroup.Location = New System.Drawing.Point(25, 431)
        Me.keyGroup.Name = "keyGroup"
        Me.keyGroup.Size = New System.Drawing.Size(470, 65)
        Me.keyGroup.TabIndex = 21
        Me.keyGroup.TabStop = False
        Me.keyGroup.Text = "Key Setup"
        '
        'cmdShowHotkeys
        '
        Me.cmdShowHotkeys.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdShowHotkeys.Location = New System.Drawing.Point(17, 25)
        Me.cmdShowHotkeys.Name = "cmdShowHotkeys"
        Me.cmdShowHotkeys.Size = New System.Drawing.Size(212, 25)
        Me.cmdShowHotkeys.TabIndex = 18
        Me.cmdShowHotkeys.Text = "Hot Key Setup"
        Me.cmdShowHotkeys.UseVisualStyleBackColor = True
        '
        'cmdProgramSetup
        '
        Me.cmdProgramSetup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdProgramSetup.Location = New System.Drawing.Point(246, 25)
        Me.cmdProgramSetup.Name = "cmdProgramSetup"
        Me.cmdProgramSetup.Size = New System.Drawing.Size(215, 25)
        Me.cmdProgramSetup.TabIndex = 23
        Me.cmdProgramSetup.Text = "Program Setup"
        Me.cmdProgramSetup.UseVisualStyleBackColor = True
        '
        'lblUrlHelp
        '
        Me.lblUrlHelp.AutoSize = True
        Me.lblUrlHelp.Location = New System.Drawing.Point(467, 11)
        Me.lblUrlHelp.Name = "lblUrlHelp"
        Me.lblUrlHelp.Size = New System.Drawing.Size(28, 13)
        Me.lblUrlHelp.TabIndex = 17
        Me.lblUrlHelp.TabStop = True
        Me.lblUrlHelp.Text = "Help"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(19, 11)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(209, 23)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Mobile Mouse Server"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(22, 58)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Version:"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(68, 58)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(11, 13)
        Me.lblVersion.TabIndex = 16
        Me.lblVersion.Text = "-"
        '
        'btnApply
        '
        Me.btnApply.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApply.Location = New System.Drawing.Point(336, 511)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(76, 24)
        Me.btnApply.TabIndex = 10
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblUACLabel)
        Me.Panel1.Controls.Add(Me.lblUACStatus)
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.btnApply)
        Me.Panel1.Controls.Add(Me.lblStatus)
        Me.Panel1.Controls.Add(Me.lblVersion)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.btnDone)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.lblUrlHelp)
        Me.Panel1.Controls.Add(Me.keyGroup)
        Me.Panel1.Location = New System.Drawing.Point(0, 27)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(512, 552)
        Me.Panel1.TabIndex = 24
        '
        'lblUACLabel
        '
        Me.lblUACLabel.AutoSize = True
        Me.lblUACLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUACLabel.Location = New System.Drawing.Point(257, 58)
        Me.lblUACLabel.Name = "lblUACLabel"
        Me.lblUACLabel.Size = New System.Drawing.Size(68, 13)
        Me.lblUACLabel.TabIndex = 24
        Me.lblUACLabel.Text = "UAC Access:"
        Me.lblUACLabel.Visible = False
        '
        'lblUACStatus
        '
        Me.lblUACStatus.AutoSize = True
        Me.lblUACStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUACStatus.Location = New System.Drawing.Point(325, 58)
        Me.lblUACStatus.Name = "lblUACStatus"
        Me.lblUACStatus.Size = New System.Drawing.Size(11, 13)
        Me.lblUACStatus.TabIndex = 25
        Me.lblUACStatus.Text = "-"
        Me.lblUACStatus.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.ClientSize = New System.Drawing.Size(510, 577)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblCloudState)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdShowWebKeys)
        Me.Controls.Add(Me.chkUseRoundPointer)
        Me.Controls.Add(Me.chkEmulateCursor)
        Me.Controls.Add(Me.cmdShowMediaKeys)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.txtWRReusableUrl)
        Me.Controls.Add(Me.btnWRRegenerate)
        Me.Controls.Add(Me.chkWRReusable)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Server Settings"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.trackScrollXSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackScrollYSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackAccelerationAir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackPointerSpeedAirY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackPointerSpeedAirX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackAccelerationTouch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackPointerSpeedTouch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabWebRemote.ResumeLayout(False)
        Me.tabWebRemote.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.keyGroup.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
