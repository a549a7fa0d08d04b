' Stand-in for iTunes and its COM type library iTunesLib. This assembly is
' named iTunes. Started ("mono iTunes.exe"), it is the player (stubs/StandInProcess/MediaPlayer.vb)
' on loopback port AIRMOUSE_ITUNES_PORT (default 48111), in a process named iTunes
' (NamedProcess), the name clsMediaInterface looks for. Referenced, it is the type library: only
' the types and members clsMediaInterface uses, each call asking the running player.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace iTunesLib

    Public Enum ITPlayerState
        ITPlayerStateStopped = 0
        ITPlayerStatePlaying = 1
    End Enum

    Public Enum ITArtworkFormat
        ITArtworkFormatUnknown = 0
        ITArtworkFormatJPEG = 1
        ITArtworkFormatPNG = 2
        ITArtworkFormatBMP = 3
    End Enum

    <ComImport, Guid("98ae90a7-546e-448d-a332-cfe616387cde"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), CoClass(GetType(iTunesAppClass))>
    Public Interface iTunesApp
        Sub PlayPause()
        Sub NextTrack()
        Sub PreviousTrack()
        ReadOnly Property PlayerState As ITPlayerState
        ''' <summary>Seconds into the current track.</summary>
        ReadOnly Property PlayerPosition As Integer
        ReadOnly Property CurrentTrack As IITTrack
    End Interface

    <ComImport, Guid("153c6886-c1fb-4d8e-ad6a-729786d67887"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IITTrack
        ReadOnly Property Name As <MarshalAs(UnmanagedType.BStr)> String
        ReadOnly Property Artist As <MarshalAs(UnmanagedType.BStr)> String
        ReadOnly Property Album As <MarshalAs(UnmanagedType.BStr)> String
        ReadOnly Property TrackNumber As Integer
        ''' <summary>Seconds.</summary>
        ReadOnly Property Duration As Integer
        ReadOnly Property Artwork As IITArtworkCollection
    End Interface

    <ComImport, Guid("2694e1df-bd0a-4b80-9ca2-7eb9e92ec66a"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IITArtworkCollection
        ReadOnly Property Count As Integer
        ''' <summary>Indexed from 1.</summary>
        Default ReadOnly Property Item(ByVal index As Integer) As IITArtwork
    End Interface

    <ComImport, Guid("00d06463-3143-4401-9d9b-026eb7dc81e7"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IITArtwork
        Sub SaveArtworkToFile(<MarshalAs(UnmanagedType.BStr)> ByVal filePath As String)
        ReadOnly Property Format As ITArtworkFormat
    End Interface

    ''' <summary>The COM class; New iTunesApp makes an iTunesAppClass.</summary>
    <ComImport, Guid("cbb13021-44b5-4614-957a-09e8ed8af65d")>
    Public Class iTunesAppBase
    End Class

    ''' <summary>
    ''' Mono makes a COM object of this class from the IUnknown its creation callback returns: a
    ''' stand-in App, asking the player.
    ''' </summary>
    Public Class iTunesAppClass
        Inherits iTunesAppBase

        Private Delegate Sub NoConstructor(ByVal self As IntPtr)
        Private Shared ReadOnly noBaseConstructor As NoConstructor = Sub(self As IntPtr)
                                                                     End Sub

        <DllImport("__Internal")>
        Private Shared Sub mono_add_internal_call(ByVal name As IntPtr, ByVal method As IntPtr)
        End Sub

        Shared Sub New()
            ' The constructor here calls iTunesAppBase's, which the compiler leaves to the
            ' runtime; Mono has no body for it and prints a warning on first use. The object is
            ' complete without it, so it is given an empty body. The name string stays allocated:
            ' Mono keeps the pointer.
            Try
                mono_add_internal_call(Marshal.StringToHGlobalAnsi("iTunesLib.iTunesAppBase::.ctor"), Marshal.GetFunctionPointerForDelegate(noBaseConstructor))
            Catch ex As Exception
            End Try
            ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) ComObjects.create(New App(), GetType(iTunesApp)))
        End Sub

    End Class

    Friend Class App
        Implements iTunesApp

        Private Shared ReadOnly port As Integer = LineServer.portFor("AIRMOUSE_ITUNES_PORT", 48111)

        Private Function state(Optional ByVal request As String = "STATE") As String()
            Return MediaPlayer.ask(port, request)
        End Function

        Public Sub PlayPause() Implements iTunesApp.PlayPause
            state("PLAYPAUSE")
        End Sub

        Public Sub NextTrack() Implements iTunesApp.NextTrack
            state("NEXT")
        End Sub

        Public Sub PreviousTrack() Implements iTunesApp.PreviousTrack
            state("PREV")
        End Sub

        Public ReadOnly Property PlayerState As ITPlayerState Implements iTunesApp.PlayerState
            Get
                Return If(state()(0) = "1", ITPlayerState.ITPlayerStatePlaying, ITPlayerState.ITPlayerStateStopped)
            End Get
        End Property

        Public ReadOnly Property PlayerPosition As Integer Implements iTunesApp.PlayerPosition
            Get
                Return CInt(state()(1))
            End Get
        End Property

        Public ReadOnly Property CurrentTrack As IITTrack Implements iTunesApp.CurrentTrack
            Get
                Return New Track(state())
            End Get
        End Property

    End Class

    ''' <summary>The current track as the player answered it.</summary>
    Friend Class Track
        Implements IITTrack

        Private ReadOnly fields As String()

        Public Sub New(ByVal stateFields As String())
            fields = stateFields
        End Sub

        Public ReadOnly Property Name As String Implements IITTrack.Name
            Get
                Return fields(2)
            End Get
        End Property

        Public ReadOnly Property Artist As String Implements IITTrack.Artist
            Get
                Return fields(3)
            End Get
        End Property

        Public ReadOnly Property Album As String Implements IITTrack.Album
            Get
                Return fields(4)
            End Get
        End Property

        Public ReadOnly Property TrackNumber As Integer Implements IITTrack.TrackNumber
            Get
                Return CInt(fields(5))
            End Get
        End Property

        Public ReadOnly Property Duration As Integer Implements IITTrack.Duration
            Get
                Return CInt(fields(6))
            End Get
        End Property

        Public ReadOnly Property Artwork As IITArtworkCollection Implements IITTrack.Artwork
            Get
                Return New ArtworkCollection(fields(7))
            End Get
        End Property

    End Class

    ''' <summary>The track's album art: one PNG file, or none when the file is missing.</summary>
    Friend Class ArtworkCollection
        Implements IITArtworkCollection, IITArtwork

        Private ReadOnly artFile As String

        Public Sub New(ByVal file As String)
            artFile = file
        End Sub

        Public ReadOnly Property Count As Integer Implements IITArtworkCollection.Count
            Get
                Return If(File.Exists(artFile), 1, 0)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As IITArtwork Implements IITArtworkCollection.Item
            Get
                If index <> 1 OrElse Count = 0 Then Return Nothing
                Return Me
            End Get
        End Property

        Public Sub SaveArtworkToFile(ByVal filePath As String) Implements IITArtwork.SaveArtworkToFile
            File.Copy(artFile, filePath, True)
        End Sub

        Public ReadOnly Property Format As ITArtworkFormat Implements IITArtwork.Format
            Get
                Return ITArtworkFormat.ITArtworkFormatPNG
            End Get
        End Property

    End Class

    Friend Module Program
        Sub Main(ByVal args As String())
            NamedProcess.runAs("iTunes", args)
            MediaPlayer.run("iTunes", LineServer.portFor("AIRMOUSE_ITUNES_PORT", 48111))
        End Sub
    End Module

End Namespace
