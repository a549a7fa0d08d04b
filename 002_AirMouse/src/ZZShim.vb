' TEMPORARY compile shim: each block is replaced by the real code of its owner, then deleted.
' ===== BLOCK cloud (helper: SIPSorcery/cloud) =====
Public Class AppleDesktopSignInManager
    Public Sub New(c As Object)
    End Sub
    Public Function SignInAsync(a As String, b As String, c As String, t As System.Threading.CancellationToken) As Task(Of Object)
        Throw New NotImplementedException()
    End Function
End Class
Public Class CloudWebSocketClient
    Public Event Message(s As String)
    Public Event Failed(s As String)
    Public Event Closed()
    Public Sub New(a As Object, b As Object, c As Object)
    End Sub
End Class
Public Class frmCloudQRCode
    Inherits Form
    Public Sub New(a As Object, b As Object, c As Object, d As Object, e As Object, f As Object, g As Object)
    End Sub
    Public SessionId As String
End Class
Public Class frmCloudSignInPrompt
    Public Shared Function ShowPrompt(o As Object) As String
        Return ""
    End Function
End Class
' ===== BLOCK media (helper: media/COM) =====
Namespace iTunesLib
    Public Class iTunesApp
    End Class
End Namespace
Public Class SpotifyLocalAPIClass
End Class
Public Class SpotifyMusicHandler
End Class
Public Class SpotifyEventHandler
End Class
Public Class clsPowerpointInterface
End Class
' ===== BLOCK input (issue 4) =====
' ===== BLOCK app (issue 5) =====
' ===== BLOCK files (issue 6) =====
Partial Public Class frmMain
    Private Sub startClipboardMonitoring()
    End Sub
    Private Sub stopClipboardMonitoring()
    End Sub
    Private Function getImageJpgData(img As Image) As Byte()
        Return Nothing
    End Function
End Class
Partial Public Module Utils
    Public Function getShortcutTarget(p As String) As String
        Return p
    End Function
    Public Function isImageFile(p As String) As Boolean
        Return False
    End Function
    Public Function isMovieFile(p As String) As Boolean
        Return False
    End Function
    Public Function getMovieFileDuration(p As String) As String
        Return ""
    End Function
    Public Function getFullPath(p As String) As String
        Return p
    End Function
    Public Function getApplicationsDirectory() As String
        Return ""
    End Function
End Module
Public Module IconMod
    Public Function getIconBitmapForPath(p As String, size As Integer) As Bitmap
        Return Nothing
    End Function
End Module
Public Class ThumbnailCreator
    Public DesiredSize As Size
    Public Function GetThumbNail(p As String) As Image
        Return Nothing
    End Function
End Class
Partial Public Class DirectoryItem
    Public Name As String
    Public Path As String
    Public ModificationDate As Date
    Public type As String
End Class
Public Class DirectoryComparer
    Implements IComparer
    Public Enum propertySortIndex
        NAME_SORT_ID
        DATE_SORT_ID
    End Enum
    Public propertyToSort As propertySortIndex
    Public sortOrder As SortOrder
    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        Return 0
    End Function
End Class
' ===== BLOCK media frmMain (issue 7) =====
Partial Public Class frmMain
    Private Sub startMediaPolling()
    End Sub
    Private Sub stopMediaPolling()
    End Sub
    Private Function pollPresentationApp(a As String, b As String) As Boolean
        Return False
    End Function
    Private Function sendPresentationKeyForCommand(a As String, b As String, c As String) As Boolean
        Return False
    End Function
    Private Sub stopPresentationPolling()
    End Sub
End Class
' ===== BLOCK settings (issue 8) =====
' ===== BLOCK sipsorcery (helper: SIPSorcery/cloud) =====
Namespace Global.SIPSorcery.Net
    Public Class RTCPeerConnection
    End Class
    Public Class RTCConfiguration
    End Class
    Public Class RTCDataChannel
    End Class
    Public Enum DataChannelPayloadProtocols
        WebRTC_String
    End Enum
End Namespace
Partial Public Class DirectoryItem
    Public isDir As Boolean
End Class
