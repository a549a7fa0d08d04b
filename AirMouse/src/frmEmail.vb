''' <summary>
''' First-run dialog: asks for the user's e-mail address and stores it in EmailAddress, which
''' frmMain_Load reads to tell a first run. An empty address is refused and the dialog stays open.
''' </summary>
Public Class frmEmail

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim address As String = txtEmail.Text.Trim()
        If address = "" Then
            MsgBox("Please enter your e-mail address")
            txtEmail.Focus()
            Return
        End If
        My.Settings.EmailAddress = address
        My.Settings.Save()
        Me.Close()
    End Sub

End Class
