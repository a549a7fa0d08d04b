<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCloudSignInPrompt
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnSignIn = New System.Windows.Forms.Button()
        Me.btnDontAsk = New System.Windows.Forms.Button()
        Me.btnNotNow = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(18, 16)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(390, 24)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Connect from anywhere"
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(18, 48)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(390, 64)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "Sign in to reach this computer from your phone through the cloud, even when they are not on the same network. You can also sign in later from the settings window."
        '
        'btnSignIn
        '
        Me.btnSignIn.Location = New System.Drawing.Point(72, 124)
        Me.btnSignIn.Name = "btnSignIn"
        Me.btnSignIn.Size = New System.Drawing.Size(100, 26)
        Me.btnSignIn.TabIndex = 2
        Me.btnSignIn.Text = "Sign In"
        Me.btnSignIn.UseVisualStyleBackColor = True
        '
        'btnDontAsk
        '
        Me.btnDontAsk.Location = New System.Drawing.Point(180, 124)
        Me.btnDontAsk.Name = "btnDontAsk"
        Me.btnDontAsk.Size = New System.Drawing.Size(120, 26)
        Me.btnDontAsk.TabIndex = 3
        Me.btnDontAsk.Text = "Don't Ask Again"
        Me.btnDontAsk.UseVisualStyleBackColor = True
        '
        'btnNotNow
        '
        Me.btnNotNow.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnNotNow.Location = New System.Drawing.Point(308, 124)
        Me.btnNotNow.Name = "btnNotNow"
        Me.btnNotNow.Size = New System.Drawing.Size(100, 26)
        Me.btnNotNow.TabIndex = 4
        Me.btnNotNow.Text = "Not Now"
        Me.btnNotNow.UseVisualStyleBackColor = True
        '
        'frmCloudSignInPrompt
        '
        Me.AcceptButton = Me.btnSignIn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnNotNow
        Me.ClientSize = New System.Drawing.Size(426, 166)
        Me.Controls.Add(Me.btnNotNow)
        Me.Controls.Add(Me.btnDontAsk)
        Me.Controls.Add(Me.btnSignIn)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCloudSignInPrompt"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AirMouse Cloud"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnSignIn As System.Windows.Forms.Button
    Friend WithEvents btnDontAsk As System.Windows.Forms.Button
    Friend WithEvents btnNotNow As System.Windows.Forms.Button
End Class
