''' <summary>
''' Pauses and resumes the front player around a phone call (frmMain.checkSpecialKeys), through the
''' media interface frmMain keeps while a phone is connected. An app is supported while it is the
''' player that interface manages (iTunes or Spotify, by process name).
''' </summary>
Public Class MediaController

    Public Shared Function isAppSupported(appName As String) As Boolean
        Dim media As clsMediaInterface = frmMain.mediaInterface
        If media Is Nothing Then Return False
        media.checkMediaAppRunning()
        Select Case CType(media.getManagedMediaProgram(), clsMediaInterface.MEDIA_PROGRAM_TYPE)
            Case clsMediaInterface.MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES
                Return LCase(appName) = "itunes"
            Case clsMediaInterface.MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY
                Return LCase(appName) = "spotify"
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The player's state polled now, not at the last background poll.
    ''' </summary>
    Public Shared Function isMediaPlaying(appName As String) As Boolean
        If Not isAppSupported(appName) Then Return False
        frmMain.mediaInterface.pollMediaApp()
        Return frmMain.mediaInterface.isMediaPlaying
    End Function

    Public Shared Sub pauseMedia(appName As String)
        If isMediaPlaying(appName) Then frmMain.mediaInterface.playPauseMediaTrack()
    End Sub

    Public Shared Sub playMedia(appName As String)
        If isAppSupported(appName) AndAlso Not isMediaPlaying(appName) Then frmMain.mediaInterface.playPauseMediaTrack()
    End Sub

End Class
