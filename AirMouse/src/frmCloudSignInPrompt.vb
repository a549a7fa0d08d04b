''' <summary>
''' The first-run offer of cloud sign-in. ShowPrompt answers "signin" or "dontask" for those
''' buttons, and "" for Not Now or any other way of closing it.
''' </summary>
Public Class frmCloudSignInPrompt

    Private choice As String = ""

    Public Shared Function ShowPrompt(owner As IWin32Window) As String
        Using prompt As New frmCloudSignInPrompt()
            prompt.ShowDialog(owner)
            Return prompt.choice
        End Using
    End Function

    Private Sub btnSignIn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSignIn.Click
        choice = "signin"
        Me.Close()
    End Sub

    Private Sub btnDontAsk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDontAsk.Click
        choice = "dontask"
        Me.Close()
    End Sub

End Class
