' Holds the form's control fields, a routine that revokes Web Remote access, a nested helper that
' types single keys through the Windows keybd_event API, and a delegate type over lists of
' HashMap. The controls are declared WithEvents, so handlers in other parts of this partial class
' can bind to them with Handles clauses. Revocation stores the cloud settings from the UI before
' revoking access, then confirms to the user.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because each field is WithEvents, assigning a different control instance detaches handlers
    ''' from the old one and attaches them to the new one.
    ''' </summary>
    Friend WithEvents cmdSelectApplicationDir As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CheckForUpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PresentationTimer As System.Windows.Forms.Timer
    Friend WithEvents mnuStartStopService As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblUACLabel As System.Windows.Forms.Label
    Friend WithEvents lblUACStatus As System.Windows.Forms.Label
    Friend WithEvents windowShowingTimer As System.Windows.Forms.Timer
    Friend WithEvents mnuDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkEmulateCursor As System.Windows.Forms.CheckBox
    Friend WithEvents mnuScreenshot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectedText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sendSyncSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuWebRemoteQR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblCloudState As System.Windows.Forms.Label
    Friend WithEvents lblMouseMovementStatusLabel As System.Windows.Forms.Label
    Friend WithEvents lblMouseMovementStatus As System.Windows.Forms.Label
    Friend WithEvents lblCloudSubscriptionStatus As System.Windows.Forms.Label
    Friend WithEvents lblCloudAccount As System.Windows.Forms.Label
    Friend WithEvents btnCloudSignIn As System.Windows.Forms.Button
    Friend WithEvents btnShowWebRemoteQR As System.Windows.Forms.Button
    Friend WithEvents tabWebRemote As System.Windows.Forms.TabPage
    Friend WithEvents chkWRPersistent As System.Windows.Forms.CheckBox
    Friend WithEvents lblWRQRSize As System.Windows.Forms.Label
    Friend WithEvents cmbWRQRSize As System.Windows.Forms.ComboBox
    Friend WithEvents cmbWRQRCorner As System.Windows.Forms.ComboBox
    Friend WithEvents lblWRLabel As System.Windows.Forms.Label
    Friend WithEvents txtWRLabel As System.Windows.Forms.TextBox
    Friend WithEvents cmbWRLabelPosition As System.Windows.Forms.ComboBox
    Friend WithEvents chkWRShowTitle As System.Windows.Forms.CheckBox
    Friend WithEvents lblWRIcon As System.Windows.Forms.Label
    Friend WithEvents btnWRChooseIcon As System.Windows.Forms.Button
    Friend WithEvents btnWRResetIcon As System.Windows.Forms.Button
    Friend WithEvents lblWRNewScan As System.Windows.Forms.Label
    Friend WithEvents cmbWRConflict As System.Windows.Forms.ComboBox
    Friend WithEvents lblWRIdleTimeout As System.Windows.Forms.Label
    Friend WithEvents txtWRIdle As System.Windows.Forms.TextBox
    Friend WithEvents lblWRIdleSeconds As System.Windows.Forms.Label
    Friend WithEvents chkWRIdleUnlimited As System.Windows.Forms.CheckBox
    Friend WithEvents lblWRMaxSession As System.Windows.Forms.Label
    Friend WithEvents txtWRMaxSession As System.Windows.Forms.TextBox
    Friend WithEvents lblWRMaxSeconds As System.Windows.Forms.Label
    Friend WithEvents chkWRMaxUnlimited As System.Windows.Forms.CheckBox
    Friend WithEvents btnWRRegenerate As System.Windows.Forms.Button
    Friend WithEvents txtWRReusableUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblWRPassword As System.Windows.Forms.Label
    Friend WithEvents txtWRPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnWRRevoke As System.Windows.Forms.Button
    Friend WithEvents chkUseRoundPointer As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Runs three steps in fixed order: store UI settings, revoke, then report; the message appears
    ''' only if RevokeAccess returns without throwing.
    ''' </summary>
    Private Sub RevokeWebRemoteAccess()
        ' Called before RevokeAccess so settings edited in the form are stored before access is
        ' revoked.
        saveCloudSettingsFromUI()
        cloudManager.WebRemote.RevokeAccess()
        ' Passing Me as owner keeps the box modal over this form; StartupValueName supplies the
        ' caption.
        MessageBox.Show(Me, "Web Remote access has been revoked.", StartupValueName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    'declare the keyboard api
    Public Class Keyboard

        'This is the API for sending key presses
        Public Declare Sub keybd_event Lib "user32.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer,
                                      ByVal dwExtraInfo As Integer)

        'This sub calls the API and passes the key to be pressed
        'Virtual Key Codes are a list of all the keys on the keyboard and can be found on the MSDN website
        Public Shared Sub SendKey(ByVal key As Keys)
            'Virtual Key Codes are a list of all the keys on the keyboard and can be found on the MSDN website
            Keyboard.keybd_event(CByte(key), 0, 0, 0)
            ' Flag 2 is KEYEVENTF_KEYUP, so the first call presses the key and this one releases
            ' it; without it the key would stay down. CByte throws OverflowException for values
            ' above 255, so key must be a bare key code: Keys.A (65) works, but Keys.Control Or
            ' Keys.A (131137) fails before any event is sent.
            Keyboard.keybd_event(CByte(key), 0, 2, 0)
        End Sub

    End Class

    ''' <summary>
    ''' Takes a list in which each HashMap is one entry; a method matching this signature can be
    ''' passed to Control.Invoke to run on the form's UI thread.
    ''' </summary>
    Public Delegate Sub PassThroughSendIconDelegate(ByVal appList As List(Of HashMap))


End Class
