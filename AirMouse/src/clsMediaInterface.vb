Imports SpotifyAPI.SpotifyLocalAPI
Imports iTunesLib
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' Tracks which desktop music player is running, relays remote commands to it and pushes track and
''' album details to the phone through the SendData and sendFileToClient events.
''' </summary>
Public Class clsMediaInterface

    ''' <summary>
    ''' Seconds between polls; the runner sleeps 7 * 1000 = 7000 ms per cycle.
    ''' </summary>
    Private Const MEDIA_POLLING_INTERVAL As Integer = 7

    Public Enum MEDIA_PROGRAM_TYPE
        MEDIA_TYPE_ITUNES
        MEDIA_TYPE_SPOTIFY
        MEDIA_TYPE_OTHER
    End Enum

    ''' <summary>
    ''' Both events are raised on the calling thread, which may be the background polling thread, so
    ''' handlers that touch the UI must marshal to it themselves.
    ''' </summary>
    Public Event SendData(ByVal command As String)
    Public Event sendFileToClient(ByVal byteData() As Byte, ByVal filename As String)

    Private pollingThread As Threading.Thread
    Private isAppPolling As Boolean

    Public currentMediaApp As String
    Public currentMediaAppType As MEDIA_PROGRAM_TYPE
    Public isSpotifyRunning As Boolean
    Public isItunesRunning As Boolean

    'Public track information
    Public artistName As String
    Public albumName As String
    Public trackName As String
    Public trackNumber As Integer
    Public trackDuration As Double
    Public trackPosition As Double
    Public albumArtwork As Bitmap
    Public artworkFormat As String
    Public isMediaPlaying As Boolean
    Public appName As String

    Private lastActiveMediaUpdateTime As Date

    Private WithEvents iTunesObject As iTunesLib.iTunesApp = Nothing
    Private spotifyObject As SpotifyLocalAPIClass = Nothing
    Private spotifyMusicHandler As SpotifyMusicHandler
    Private spotifyEventHandler As SpotifyEventHandler


    Public Sub New()
        initMedia()
    End Sub

    Private Sub initMedia()
        checkMediaAppRunning()
    End Sub

    Public Sub startMediaPolling()

    End Sub

    Public Sub startPolling()

        resetFlags()

        ' Only one polling thread is kept; a live earlier thread is aborted before it is replaced.
        If pollingThread IsNot Nothing Then

            If pollingThread.IsAlive Then
                Utils.writeDebugLog("Abort thread")
                pollingThread.Abort()
            End If

        End If

        ' Set before Start so the runner's loop condition is already true on its first check.
        isAppPolling = True

        pollingThread = New Threading.Thread(AddressOf backgroundPollingRunner)
        pollingThread.IsBackground = True
        ' STA because the iTunes COM object is created and used on this thread.
        pollingThread.SetApartmentState(Threading.ApartmentState.STA)
        pollingThread.Start()

        Utils.writeDebugLog("Thread Started")

    End Sub

    Public Sub stopPolling()
        isAppPolling = False
        resetMediaRunningFlags()
        resetFlags()
    End Sub

    Private Sub backgroundPollingRunner()


        ' Clearing isAppPolling ends the loop only after the current sleep, so stopping can take
        ' up to 7 seconds.
        Do While isAppPolling


            checkMediaAppRunning()

            pollMediaApp()

            Threading.Thread.Sleep(MEDIA_POLLING_INTERVAL * 1000)

        Loop

        Try
            If pollingThread.IsAlive Then pollingThread.Abort()
        Catch ex As Exception
        End Try

        pollingThread = Nothing

        Utils.writeDebugLog("Thread Ended")

    End Sub


    Public Sub resetMediaRunningFlags()
        isSpotifyRunning = False
        isItunesRunning = False
    End Sub

    Public Sub completeMediaRunningFlags()

        ' currentMediaApp must not be Nothing here. If the selected player is no longer flagged as
        ' running, the state is cleared and an empty track update is sent. VB And/Or do not
        ' short-circuit, so every comparison is evaluated.
        If (currentMediaApp.ToLower = "spotify" And Not isSpotifyRunning) Or (currentMediaApp.ToLower = "itunes" And Not isItunesRunning) Then
            resetFlags()
            sendMediaTrackUpdate()
        End If

    End Sub


    Public Sub resetFlags()
        currentMediaApp = Nothing
        artistName = Nothing
        albumName = Nothing
        trackName = Nothing
        ' Assigning Nothing to an Integer stores 0.
        trackNumber = Nothing
        ' -1 marks duration and position as unknown.
        trackDuration = -1
        trackPosition = -1
        isMediaPlaying = False
        lastActiveMediaUpdateTime = Nothing
    End Sub


    ''' <summary>
    ''' Returns True only for a known command while iTunes or Spotify is managed; anything else
    ''' returns False.
    ''' </summary>
    Public Function processCommand(ByVal command As String)

        If getManagedMediaProgram() <> MEDIA_PROGRAM_TYPE.MEDIA_TYPE_OTHER Then

            Select Case command

                Case "PLAYPAUSE"
                    playPauseMediaTrack()
                    Return True

                Case "TRACKNEXT"
                    nextMediaTrack()
                    Return True

                Case "TRACKPREV"
                    previousMediaTrack()
                    Return True

            End Select

        End If

        Return False

    End Function


    Public Function isMediaProgramSupported()

        If currentMediaApp Is Nothing Then Return False
        If currentMediaApp.ToLower = "spotify" Or currentMediaApp.ToLower = "itunes" Then Return True
        Return False


    End Function

    Public Sub checkForMediaApplication(ByVal applicationName As String)

        If applicationName.ToLower = "spotify" Then
            currentMediaAppType = MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY
        ElseIf applicationName.ToLower = "itunes" Then
            currentMediaAppType = MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES
        Else
            currentMediaAppType = MEDIA_PROGRAM_TYPE.MEDIA_TYPE_OTHER
        End If

    End Sub

    Public Sub checkForMediaProcess(ByVal processName As String)

        If processName.ToLower = "spotify" Then isSpotifyRunning = True
        If processName.ToLower = "itunes" Then isItunesRunning = True

    End Sub


    ''' <summary>
    ''' With no app chosen, Spotify wins over iTunes when both are running.
    ''' </summary>
    Public Function getManagedMediaProgram()

        If currentMediaApp Is Nothing Then

            If isSpotifyRunning Then
                Return MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY
            ElseIf isItunesRunning Then
                Return MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES
            End If

        Else

            If currentMediaApp.ToLower = "spotify" Then
                Return MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY
            ElseIf currentMediaApp.ToLower = "itunes" Then
                Return MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES
            End If

        End If

        Return MEDIA_PROGRAM_TYPE.MEDIA_TYPE_OTHER

    End Function

    Public Function playPauseMediaTrack()

        Select Case getManagedMediaProgram()

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY

                playPauseSpotify()
                pollMediaApp()

                Return True

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES

                playPauseItunes()
                pollMediaApp()

                Return True

            Case Else

                ' Reports success even though no player handled the command.
                Return True

        End Select

    End Function

    Public Function nextMediaTrack()

        Select Case getManagedMediaProgram()

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY

                nextTrackSpotify()
                pollMediaApp()

                Return True

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES

                nextTrackItunes()
                pollMediaApp()

                Return True

            Case Else

                Return True

        End Select

    End Function

    Public Function previousMediaTrack()

        Select Case getManagedMediaProgram()

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY

                previousTrackSpotify()
                pollMediaApp()

                Return True

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES

                previousTrackItunes()
                pollMediaApp()

                Return True

            Case Else

                Return True

        End Select

    End Function

    Public Sub pollMediaApp()

        Select Case getManagedMediaProgram()

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_SPOTIFY

            Case MEDIA_PROGRAM_TYPE.MEDIA_TYPE_ITUNES

                pollItunes()

            Case Else


        End Select

    End Sub

    Public Sub setIsMediaPlaying(ByVal isPlaying As Boolean)
        ' Only a playing state refreshes the timestamp, so a pause lets the timeout below run.
        If isPlaying Then lastActiveMediaUpdateTime = Now
        isMediaPlaying = isPlaying
    End Sub

    Public Sub hasPauseTimedOut()
        ' lastActiveMediaUpdateTime of Nothing is Date.MinValue, which makes this difference huge,
        ' so a cleared timestamp counts as timed out.
        If DateDiff(DateInterval.Second, lastActiveMediaUpdateTime, Now) > 10 Then
            resetFlags()
            sendMediaTrackUpdate()
        End If
    End Sub

    Public Function forceTrackUpdate()
        ' Same rule as above: after a reset this returns True until setIsMediaPlaying(True) stores
        ' the current time.
        Return DateDiff(DateInterval.Second, lastActiveMediaUpdateTime, Now) > 30
    End Function

    Public Sub sendMediaTrackUpdate()

        Dim isPlayingString As String = "0"
        If isMediaPlaying Then isPlayingString = "1"

        ' Fields are name, number, duration, position and 1 or 0 for playing. After resetFlags
        ' this sends an empty name, 0, -1, -1 and 0.
        sendDataToClient("MEDIATRACKUPDATE" & Globals.EORChar & trackName & Globals.EORChar & trackNumber & Globals.EORChar & trackDuration & Globals.EORChar & trackPosition & Globals.EORChar & isPlayingString)

    End Sub

    Public Sub sendMediaAlbumUpdate(ByVal mediaAppName As String)

        'Send album art first
        Dim fileName As String = ""

        If albumArtwork IsNot Nothing Then

            Dim bytArr As Byte() = Nothing
            ' The artwork is always sent JPEG-encoded, whatever artworkFormat says.
            ImageMod.setJPEGDataFromImage(albumArtwork, bytArr)

            ' When no bytes are produced, fileName stays empty, which tells the client there is no
            ' artwork file.
            If bytArr.Length > 0 Then
                fileName = "AlbumArtwork.jpg"
                sendFile(bytArr, fileName)
            End If


        End If

        sendDataToClient("MEDIAALBUMUPDATE" & Globals.EORChar & albumName & Globals.EORChar & artistName & Globals.EORChar & fileName & Globals.EORChar & mediaAppName)


    End Sub

    Public Sub sendDataToClient(ByVal command As String)
        RaiseEvent SendData(command)
    End Sub

    Public Sub sendFile(ByVal byteData() As Byte, ByVal filename As String)
        RaiseEvent sendFileToClient(byteData, filename)
    End Sub

    Public Sub pollItunes()

        Dim needsTrackUpdate As Boolean
        Dim needsAlbumUpdate As Boolean

        If iTunesApp() IsNot Nothing Then

            Dim hasCurrentTrack As Boolean = False

            Try
                hasCurrentTrack = iTunesApp().CurrentTrack IsNot Nothing
            Catch ex As Exception
            End Try

            If hasCurrentTrack Then

                Try
                    ' Position drift is compared with the last sent position. With 7-second polls
                    ' and steady playback from 100, checks see 107 and 114 (not over 14) and then
                    ' 121, so a periodic refresh goes out about every third poll.
                    If trackName <> iTunesApp().CurrentTrack.Name Or isMediaPlaying <> (iTunesApp().PlayerState = ITPlayerState.ITPlayerStatePlaying) Or Math.Abs(iTunesApp().PlayerPosition - trackPosition) > 14 Then
                        isMediaPlaying = (iTunesApp().PlayerState = ITPlayerState.ITPlayerStatePlaying)
                        trackName = iTunesApp().CurrentTrack.Name
                        trackNumber = iTunesApp().CurrentTrack.TrackNumber
                        trackDuration = iTunesApp().CurrentTrack.Duration
                        trackPosition = iTunesApp().PlayerPosition
                        needsTrackUpdate = True
                    End If

                Catch ex As Exception

                    Try
                        isMediaPlaying = (iTunesApp().PlayerState = ITPlayerState.ITPlayerStatePlaying)
                        trackName = iTunesApp().CurrentTrack.Name
                        trackNumber = iTunesApp().CurrentTrack.TrackNumber
                        trackDuration = iTunesApp().CurrentTrack.Duration
                        trackPosition = iTunesApp().PlayerPosition
                        needsTrackUpdate = True
                    Catch
                    End Try

                End Try


                ' Artwork is re-read only when artist or album changes, so tracks from the same
                ' album keep the cached bitmap.
                Try
                    If artistName <> iTunesApp().CurrentTrack.Artist Or albumName <> iTunesApp().CurrentTrack.Album Then
                        artistName = iTunesApp().CurrentTrack.Artist
                        albumName = iTunesApp().CurrentTrack.Album

                        Dim artWorkCollection As IITArtworkCollection = iTunesApp().CurrentTrack.Artwork
                        albumArtwork = Nothing

                        If Not artWorkCollection Is Nothing Then

                            If artWorkCollection.Count > 0 Then

                                ' The collection is indexed from 1, so this takes the first artwork.
                                Dim artWork As IITArtwork = artWorkCollection(1)

                                If Not artWork Is Nothing Then

                                    Dim imgTemp As String = Path.GetTempFileName()

                                    artWork.SaveArtworkToFile(imgTemp)

                                    If artWork.Format = ITArtworkFormat.ITArtworkFormatJPEG Then
                                        artworkFormat = "jpg"
                                    ElseIf artWork.Format = ITArtworkFormat.ITArtworkFormatPNG Then
                                        artworkFormat = "png"
                                    ElseIf artWork.Format = ITArtworkFormat.ITArtworkFormatBMP Then
                                        artworkFormat = "bmp"
                                    End If

                                    ' A copy, so the temporary file can be deleted.
                                    Using img As Image = Image.FromFile(imgTemp)
                                        albumArtwork = New Bitmap(img)
                                    End Using
                                    File.Delete(imgTemp)

                                    ' COM wrappers are released at once rather than waiting for
                                    ' garbage collection.
                                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(artWork)

                                    artWork = Nothing

                                End If

                            End If

                            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(artWorkCollection)
                            artWorkCollection = Nothing

                        Else

                            albumArtwork = Nothing

                        End If

                        needsAlbumUpdate = True

                    End If
                Catch ex As Exception
                End Try

                ' The iTunes object is released before sending; the next iTunesApp() call creates
                ' a new one.
                disposeiTunesObject()


                If needsAlbumUpdate Then

                    sendMediaAlbumUpdate("iTunes")

                End If

                If needsTrackUpdate Then

                    sendMediaTrackUpdate()

                End If

                If needsAlbumUpdate Or needsTrackUpdate Then
                    ' Resets the timestamp to Date.MinValue, so forceTrackUpdate and
                    ' hasPauseTimedOut report True until playback sets it again.
                    lastActiveMediaUpdateTime = Nothing
                End If

            End If

        End If

        disposeiTunesObject()

    End Sub


    Public Sub playPauseItunes()

        Try

            If iTunesApp() Is Nothing Then Exit Sub

            iTunesApp().PlayPause()

            disposeiTunesObject()

        Catch ex As Exception

        End Try

    End Sub

    Public Sub nextTrackItunes()

        Try

            If iTunesApp() Is Nothing Then Exit Sub

            iTunesApp().NextTrack()

            disposeiTunesObject()

        Catch ex As Exception

        End Try

    End Sub


    Public Sub previousTrackItunes()

        Try

            If iTunesApp() Is Nothing Then Exit Sub

            iTunesApp().PreviousTrack()

            disposeiTunesObject()

        Catch ex As Exception

        End Try

    End Sub

    Private Function iTunesApp() As iTunesLib.iTunesApp

        ' No iTunes COM object is created unless the process check has flagged iTunes as running.
        If Not isItunesRunning Then Return Nothing

        If iTunesObject Is Nothing Then
            iTunesObject = createiTunesObject()
        End If

        Return iTunesObject

    End Function

    Private Sub disposeiTunesObject()

        If iTunesObject IsNot Nothing Then
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(iTunesObject)
            iTunesObject = Nothing
        End If

    End Sub


    Private Function createiTunesObject()

        Try
            Return New iTunesLib.iTunesApp
        Catch ex As Exception
            MsgBox("Problem with iTunes" & vbCrLf & ex.Message)
        End Try

        Return Nothing

    End Function

    Public Sub playPauseSpotify()

        If spotifyApp() Is Nothing Then Exit Sub
        If spotifyMusicHandler Is Nothing Then Exit Sub

        ' Toggles based on Spotify's own reported state, not isMediaPlaying.
        If spotifyMusicHandler.IsPlaying() Then
            spotifyMusicHandler.Pause()
        Else
            spotifyMusicHandler.Play()
        End If

    End Sub

    Public Sub nextTrackSpotify()

        If spotifyApp() Is Nothing Then Exit Sub
        If spotifyMusicHandler Is Nothing Then Exit Sub

        spotifyMusicHandler.Skip()

    End Sub

    Public Sub previousTrackSpotify()

        If spotifyApp() Is Nothing Then Exit Sub
        If spotifyMusicHandler Is Nothing Then Exit Sub

        spotifyMusicHandler.Previous()

    End Sub


    Private Function spotifyApp() As SpotifyLocalAPIClass

        If Not isSpotifyRunning Then Return Nothing

        ' The music and event handlers are obtained only when a new Spotify connection succeeds.
        If spotifyObject Is Nothing Then
            spotifyObject = createSpotifyObject()

            If spotifyObject IsNot Nothing AndAlso spotifyObject.Connect() Then
                spotifyMusicHandler = spotifyObject.GetMusicHandler()
                spotifyEventHandler = spotifyObject.GetEventHandler()


            Else
                spotifyObject = Nothing
                Return Nothing
            End If

        End If

        Return spotifyObject

    End Function

    Private Function createSpotifyObject() As SpotifyLocalAPIClass

        Try
            Return New SpotifyAPI.SpotifyLocalAPI.SpotifyLocalAPIClass
        Catch ex As Exception
            MsgBox("Problem with Spotify" & vbCrLf & ex.Message)
        End Try

        Return Nothing

    End Function

    Public Sub checkMediaAppRunning()

        Try

            ' Both running flags are recomputed on every poll from the process list; process names
            ' are given without the .exe extension.
            Dim processListItunes As Process() = System.Diagnostics.Process.GetProcessesByName("iTunes")

            If processListItunes.Length > 0 Then
                isItunesRunning = True
            Else
                isItunesRunning = False
            End If


            Dim processListSpotify As Process() = System.Diagnostics.Process.GetProcessesByName("Spotify")

            If processListSpotify.Length > 0 Then
                isSpotifyRunning = True
            Else
                isSpotifyRunning = False
            End If

        Catch ex As Exception

            ' Any failure while listing processes treats both players as not running.
            isItunesRunning = False
            isSpotifyRunning = False

        End Try


    End Sub

End Class
