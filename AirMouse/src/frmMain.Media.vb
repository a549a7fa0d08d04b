''' <summary>
''' The media players (clsMediaInterface) and PowerPoint's slide show (clsPowerpointInterface)
''' while a phone is connected: their polling, the presentation keys and their messages to the
''' phone.
''' </summary>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Delegate Sub PassThroughSendFileDelegate(byteData As Byte(), filename As String)

    ''' <summary>
    ''' Called on each accepted CONNECT; a second call restarts the one polling thread.
    ''' </summary>
    Private Sub startMediaPolling()
        If clsMediaInterface Is Nothing Then clsMediaInterface = New clsMediaInterface
        clsMediaInterface.startPolling()
    End Sub

    ''' <summary>
    ''' The polling thread ends after its current sleep (up to 7 s).
    ''' </summary>
    Private Sub stopMediaPolling()
        If clsMediaInterface Is Nothing Then Exit Sub
        clsMediaInterface.stopPolling()
        clsMediaInterface = Nothing
    End Sub

    ''' <summary>
    ''' Raised on the polling thread as well as the form's; sent on the form's thread, in order. As
    ''' in applicationManager_SendData, an error (the form already gone) is dropped.
    ''' </summary>
    Private Sub clsMediaInterface_SendData(command As String) Handles clsMediaInterface.SendData
        On Error Resume Next
        Me.Invoke(New PassThroughSendDataDelegate(AddressOf sendDataToClient), command)
    End Sub

    Private Sub clsMediaInterface_sendFileToClient(byteData() As Byte, filename As String) Handles clsMediaInterface.sendFileToClient
        On Error Resume Next
        Me.Invoke(New PassThroughSendFileDelegate(AddressOf sendFileToClient), byteData, filename)
    End Sub

    ''' <summary>
    ''' From notifyAppChange for a front app with no key map: True for PowerPoint, which turns
    ''' presentation mode on and polls its slide show each second (the first poll always sends
    ''' the slide); any other app turns it off.
    ''' </summary>
    Private Function pollPresentationApp(appName As String, appDescription As String) As Boolean
        If clsPowerpoint Is Nothing Then clsPowerpoint = New clsPowerpointInterface
        If Not clsPowerpoint.isPresentationApp(appName) Then
            stopPresentationPolling()
            Return False
        End If
        If Not presentationModeEnabled Then
            presentationModeEnabled = True
            slideNumber = -1
            PresentationTimer.Interval = 1000
            PresentationTimer.Enabled = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' In presentation mode, the keys PRESENTATIONNEXT, PRESENTATIONPREV, PRESENTATIONSTART and
    ''' PRESENTATIONEND drive the slide show and the slide on show is sent at once; False for any
    ''' other key, or out of presentation mode.
    ''' </summary>
    Private Function sendPresentationKeyForCommand(keyString As String, keyParam As String, keyParam2 As String) As Boolean
        If Not presentationModeEnabled Then Return False
        If Not clsPowerpoint.processCommand(keyString) Then Return False
        clsPowerpoint.pollSlideShow(slideNumber)
        Return True
    End Function

    Private Sub stopPresentationPolling()
        PresentationTimer.Enabled = False
        presentationModeEnabled = False
    End Sub

    Private Sub PresentationTimer_Tick(sender As Object, e As EventArgs) Handles PresentationTimer.Tick
        If clsPowerpoint IsNot Nothing Then clsPowerpoint.pollSlideShow(slideNumber)
    End Sub

    ' clsPowerpoint raises its events on the form's thread (the timer and the phone's keys).
    Private Sub clsPowerpoint_SendData(command As String) Handles clsPowerpoint.SendData
        sendDataToClient(command)
    End Sub

    Private Sub clsPowerpoint_SendKey(code As Integer, key As String, modifiers As String) Handles clsPowerpoint.SendKey
        sendKey(code, key, modifiers)
    End Sub

    Private Sub clsPowerpoint_sendFileToClient(byteData() As Byte, filename As String) Handles clsPowerpoint.sendFileToClient
        sendFileToClient(byteData, filename)
    End Sub

End Class
