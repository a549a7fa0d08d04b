' Stand-in for Spotify and the SpotifyAPI.SpotifyLocalAPI library. This
' assembly is named Spotify. Started ("mono Spotify.exe"), it is the player
' (stubs/StandInProcess/MediaPlayer.vb) on loopback port AIRMOUSE_SPOTIFY_PORT (default 48112), in
' a process named Spotify (NamedProcess), the name clsMediaInterface looks for. Referenced, it is
' the library: only the types and members clsMediaInterface uses, each call asking the player.
Namespace SpotifyAPI.SpotifyLocalAPI

    Public Class SpotifyLocalAPIClass

        Private Shared ReadOnly port As Integer = LineServer.portFor("AIRMOUSE_SPOTIFY_PORT", 48112)

        ''' <summary>True when the player answers.</summary>
        Public Function Connect() As Boolean
            Try
                MediaPlayer.ask(port, "STATE")
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetMusicHandler() As SpotifyMusicHandler
            Return New SpotifyMusicHandler(port)
        End Function

        Public Function GetEventHandler() As SpotifyEventHandler
            Return New SpotifyEventHandler()
        End Function

    End Class

    Public Class SpotifyMusicHandler

        Private ReadOnly port As Integer

        Friend Sub New(ByVal playerPort As Integer)
            port = playerPort
        End Sub

        Public Function IsPlaying() As Boolean
            Return MediaPlayer.ask(port, "STATE")(0) = "1"
        End Function

        Public Sub Play()
            MediaPlayer.ask(port, "PLAY")
        End Sub

        Public Sub Pause()
            MediaPlayer.ask(port, "PAUSE")
        End Sub

        Public Sub Skip()
            MediaPlayer.ask(port, "NEXT")
        End Sub

        Public Sub Previous()
            MediaPlayer.ask(port, "PREV")
        End Sub

    End Class

    ''' <summary>clsMediaInterface only keeps it; it has no members here.</summary>
    Public Class SpotifyEventHandler
    End Class

    Friend Module Program
        Sub Main(ByVal args As String())
            NamedProcess.runAs("Spotify", args)
            MediaPlayer.run("Spotify", LineServer.portFor("AIRMOUSE_SPOTIFY_PORT", 48112))
        End Sub
    End Module

End Namespace
