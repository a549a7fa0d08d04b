Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' Desktop sign-in through the gateway: it starts a sign-in request, opens the request's sign-in
''' page in the default browser, and polls the request's status until the page completes it.
''' </summary>
Public Class AppleDesktopSignInManager

    Private Const PollIntervalSeconds As Integer = 2

    Private ReadOnly client As CloudGatewayClient

    Public Sub New(gatewayClient As CloudGatewayClient)
        client = gatewayClient
    End Sub

    ''' <summary>
    ''' Ends with the account's token, or throws when the gateway reports the request as anything
    ''' other than pending or completed (for example expired). Cancelling ends the polling with an
    ''' OperationCanceledException.
    ''' </summary>
    Public Async Function SignInAsync(desktopDeviceId As String, desktopName As String, appVersion As String, cancellationToken As CancellationToken) As Task(Of AppleDesktopSignInResult)
        Dim start = Await Task.Run(Function() client.StartDesktopAppleAuth(desktopDeviceId, desktopName, appVersion), cancellationToken)
        Dim requestId = start.Value(Of String)("requestId")
        Dim pollSecret = start.Value(Of String)("pollSecret")
        Dim authUrl = start.Value(Of String)("authUrl")
        If requestId = "" OrElse pollSecret = "" OrElse authUrl = "" Then
            Throw New Exception("The gateway did not start a sign-in.")
        End If

        Try
            Process.Start(authUrl)
        Catch ex As System.ComponentModel.Win32Exception
            ' Mono on Linux does not pass a URL on to the desktop's opener; xdg-open is that opener.
            Process.Start("xdg-open", """" & authUrl & """")
        End Try

        Do
            Await Task.Delay(TimeSpan.FromSeconds(PollIntervalSeconds), cancellationToken)
            Dim status = Await Task.Run(Function() client.GetDesktopAppleAuthStatus(requestId, pollSecret), cancellationToken)
            Dim state = status.Value(Of String)("status")
            If state = "completed" Then
                Dim token = status.Value(Of String)("token")
                If token = "" Then Throw New Exception("The gateway did not return a sign-in token.")
                Return New AppleDesktopSignInResult With {
                    .Token = token,
                    .Email = If(status.Value(Of String)("email"), ""),
                    .FullName = If(status.Value(Of String)("fullName"), "")
                }
            End If
            If state <> "pending" Then
                Throw New Exception("The sign-in did not complete (" & If(state, "no status") & ").")
            End If
        Loop
    End Function

End Class

Public Class AppleDesktopSignInResult
    Public Property Token As String
    Public Property Email As String
    Public Property FullName As String
End Class
