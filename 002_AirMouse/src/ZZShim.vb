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
' ===== BLOCK connection (issue 3) =====
Public Class ClientObject
    Public client As System.Net.Sockets.TcpClient
End Class
Public Class StateObject
End Class
Public Class Server
    Public Event serverGotMessage(data As String)
    Public Event connectionStatusChanged(isConnected As Boolean, message As String, clientObj As ClientObject)
    Public Sub startServer(port As Integer)
    End Sub
    Public Function hasConnection() As Boolean
        Return False
    End Function
    Public Sub sendStringToAllClients(s As String)
    End Sub
    Public Sub sendDataToAllClients(b As Byte())
    End Sub
    Public Sub disconnectClients()
    End Sub
End Class
Public Class clsWebsocketServer
    Public Event webSocketServerGotMessage(data As String)
    Public Event webSocketConnectionStatusChanged(isConnected As Boolean, message As String)
    Public Sub startServer(port As Integer)
    End Sub
    Public Function hasConnection() As Boolean
        Return False
    End Function
    Public Sub sendStringToAllClients(s As String)
    End Sub
    Public Sub sendDataToAllClients(b As Byte())
    End Sub
    Public Sub disconnectClients()
    End Sub
End Class
Partial Public Class frmMain
    Private Sub myProcessCommand(command As String)
    End Sub
    Private Function getLocalIP() As System.Net.IPAddress
        Return System.Net.IPAddress.Loopback
    End Function
    Private Sub startPublish()
    End Sub
End Class
' ===== BLOCK input (issue 4) =====
Public Module WinAPIMod
    Public Enum ErrorModes As UInteger
        SEM_FAILCRITICALERRORS = 1
    End Enum
    Public Function SetErrorMode(m As ErrorModes) As ErrorModes
        Return m
    End Function
    Public Function ShowCursor(b As Boolean) As Integer
        Return 0
    End Function
    Public Sub EnsureCursorHidden(n As Integer)
    End Sub
    Public Function getCursorType() As Cursor
        Return Cursors.Default
    End Function
    Public Function GetSystemParametersInfo(a As Integer, b As Integer, ByRef c As Integer, d As Integer) As Boolean
        Return False
    End Function
    Public Function SendMessage(h As IntPtr, m As IntPtr, w As IntPtr, l As IntPtr) As IntPtr
        Return IntPtr.Zero
    End Function
    Public Function FindWindow(a As String, b As String) As IntPtr
        Return IntPtr.Zero
    End Function
    Public Function GetTopWindow(h As IntPtr) As IntPtr
        Return IntPtr.Zero
    End Function
    Public Function OpenIcon(h As IntPtr) As Boolean
        Return False
    End Function
    Public Function GetWindowTextLength(h As IntPtr) As Integer
        Return 0
    End Function
End Module
Public Class KeyboardController
    Public Shared Function sendSpecialKey(k As String, f As String) As Boolean
        Return False
    End Function
    Public Shared Sub sendFromattedKeys(k As String)
    End Sub
End Class
Public Class MediaController
    Public Shared Function isAppSupported(a As Object) As Boolean
        Return False
    End Function
    Public Shared Function isMediaPlaying(a As Object) As Boolean
        Return False
    End Function
    Public Shared Sub pauseMedia(a As Object)
    End Sub
    Public Shared Sub playMedia(a As Object)
    End Sub
End Class
Partial Public Class frmMain
    Private fakePointerHideDepth As Integer
    Private realCursorHiddenForFakePointer As Boolean
    Private Sub sendKey(code As Integer, key As String, modifiers As String)
    End Sub
    Private Sub postMouseEvent(e As Integer, flags As String)
    End Sub
    Private Sub postMouseEvent(e As Integer, x As Integer, y As Integer, data As Single, flags As String)
    End Sub
    Private Sub myProcessMove(x As Single, y As Single, z As Single, absolute As Boolean)
    End Sub
    Private Sub tabletCleanup()
    End Sub
    Private frmCursor As frmPointer = New frmPointer()
End Class
' ===== BLOCK app (issue 5) =====
Partial Public Class frmMain
    Private Sub sendCurrentAppIconToClient(appName As String, appPath As String, hwnd As IntPtr)
    End Sub
    Private Sub showApplicationNotification(title As String, key As String, img As Image)
    End Sub
    Private Sub hideApplicationNotification()
    End Sub
End Class
Partial Public Module Utils
    Public Const SCRIPT_TAG As String = "$$SCRIPT$$"
    Public Const SCRIPT_DISPLAY_TAG As String = "<Script>"
    Public Function stringIsCode(s As String, ByRef code As String) As Boolean
        Return False
    End Function
    Public Function runScript(code As String, showErrors As Boolean) As Boolean
        Return False
    End Function
End Module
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
Partial Public Class frmMain
    Private isLoaded As Boolean
    Private globalX As Integer
    Private globalY As Integer
    Private updatingStartWithWindowsCheckbox As Boolean
    Private Function PrevInstance() As Boolean
        Return False
    End Function
    Private Sub reloadDefaultSettings(b As Boolean)
    End Sub
    Private Sub restoreWindow()
    End Sub
    Private Sub shutdown()
    End Sub
    Private Sub updateStatus(s As String, c As Color)
    End Sub
    Private Sub updateMouseMovementStatus()
    End Sub
    Private Sub checkForUpdateAuto()
    End Sub
    Private Sub checkForUpdate()
    End Sub
    Private Sub revokeReusableLinkClick()
    End Sub
End Class
Public Class StringStringDictionary
    Inherits Dictionary(Of String, String)
    Public Function containsKey(k As String) As Boolean
        Return MyBase.ContainsKey(k)
    End Function
End Class
Public Class SerializationHelper
    Public Shared Function deserializeJSONString(s As String, b As Boolean) As StringStringDictionary
        Return Nothing
    End Function
End Class
Public Class frmEmail
    Inherits Form
End Class
Partial Public Class frmCapture
    Inherits Form
    Public lblFill As New Label
End Class
Public Class ServiceConnection
    Public Shared Sub initServiceServer()
    End Sub
    Public Shared Sub exitService()
    End Sub
End Class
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
Partial Public Class frmCapture
    Public StPosX, StPosY, EnPosX, EnPosY As Integer
End Class
Partial Public Class DirectoryItem
    Public isDir As Boolean
End Class
