' Shared by the iTunes and Spotify stand-ins (stubs/iTunesLib, stubs/SpotifyAPI link this file):
' the music player program. It holds the player's state (playing or paused, the current track
' of a few built-in tracks, the play position) and draws each album's art into a PNG file at
' start. Requests, one line each (LineServer): STATE, PLAYPAUSE, PLAY, PAUSE, NEXT, PREV. Each
' answers the state after it, tab separated: playing (1 or 0), position in seconds, track name,
' artist, album, track number, duration in seconds, album art file.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Friend Class MediaPlayer

    Private ReadOnly playerName As String
    Private ReadOnly tracks As New List(Of String())
    Private index As Integer
    Private playing As Boolean
    Private position As Double
    Private ReadOnly clock As New Stopwatch

    ''' <summary>Runs the player program: serves requests on the port until killed.</summary>
    Public Shared Sub run(ByVal name As String, ByVal port As Integer)
        Dim player As New MediaPlayer(name)
        Console.WriteLine(name & " stand-in on port " & port)
        player.report()
        LineServer.serve(port, AddressOf player.answer)
    End Sub

    ''' <summary>Asks the player on the port; returns the state fields.</summary>
    Public Shared Function ask(ByVal port As Integer, ByVal request As String) As String()
        Return LineServer.ask(port, request).Split(vbTab)
    End Function

    Private Sub New(ByVal name As String)
        playerName = name
        Dim artDir As String = Path.Combine(Path.GetTempPath(), name & "-standin-art")
        Directory.CreateDirectory(artDir)
        addTrack("Morning Light", "The Stand-Ins", "First Light", 1, 200, artDir, Color.SteelBlue)
        addTrack("Second Song", "The Stand-Ins", "First Light", 2, 180, artDir, Color.SteelBlue)
        addTrack("Loopback", "Port Authority", "Local Host", 1, 240, artDir, Color.DarkOrange)
    End Sub

    Private Sub addTrack(ByVal name As String, ByVal artist As String, ByVal album As String, ByVal number As Integer, ByVal duration As Integer, ByVal artDir As String, ByVal color As Color)
        Dim artFile As String = Path.Combine(artDir, album & ".png")
        Using art As New Bitmap(300, 300)
            Using g As Graphics = Graphics.FromImage(art)
                g.Clear(color)
                g.DrawString(album, New Font(FontFamily.GenericSansSerif, 24), Brushes.White, 20, 130)
            End Using
            art.Save(artFile, ImageFormat.Png)
        End Using
        tracks.Add(New String() {name, artist, album, CStr(number), CStr(duration), artFile})
    End Sub

    Private Function currentPosition() As Double
        Return position + clock.Elapsed.TotalSeconds
    End Function

    Private Sub moveTo(ByVal newIndex As Integer, ByVal newPosition As Double)
        index = (newIndex + tracks.Count) Mod tracks.Count
        position = newPosition
        If playing Then clock.Restart() Else clock.Reset()
    End Sub

    Private Function answer(ByVal request As String) As String
        ' A track played to its end moves on to the next.
        Do While playing AndAlso currentPosition() >= CInt(tracks(index)(4))
            moveTo(index + 1, currentPosition() - CInt(tracks(index)(4)))
        Loop
        Select Case request.Trim().ToUpper()
            Case "PLAYPAUSE"
                playing = Not playing
                moveTo(index, currentPosition())
            Case "PLAY"
                playing = True
                moveTo(index, currentPosition())
            Case "PAUSE"
                playing = False
                moveTo(index, currentPosition())
            Case "NEXT"
                moveTo(index + 1, 0)
            Case "PREV"
                moveTo(index - 1, 0)
        End Select
        If request.Trim().ToUpper() <> "STATE" Then report()
        Return stateLine()
    End Function

    Private Function stateLine() As String
        Dim track As String() = tracks(index)
        Return If(playing, "1", "0") & vbTab & CInt(Math.Floor(currentPosition())) & vbTab & String.Join(vbTab, track)
    End Function

    Private Sub report()
        Console.WriteLine(playerName & ": " & If(playing, "playing", "paused") & " track " & (index + 1) & " " & tracks(index)(0))
    End Sub

End Class
