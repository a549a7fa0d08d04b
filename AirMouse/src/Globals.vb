''' <summary>
''' Values shared by the server, the phone protocol and the cloud parts. The separators and file
''' markers are set by frmMain_Load; the two server URLs come from settings.
''' </summary>
Public Module Globals

    Public Enum ConnectionTypeID
        SOCKET_CONNECTION_TYPE_ID = 1
        WEBSOCKET_CONNECTION_TYPE_ID = 2
        GATEWAY_CONNECTION_TYPE_ID = 3
    End Enum

    Public EOFChar As String
    Public EORChar As String
    Public EOUChar As String
    Public EOGChar As String
    Public FileStartChar As String
    Public FileEndChar As String
    Public FileInfoChar As String

    ' Without a scheme: frmMain_Load prepends it.
    Public SERVER_APP_URL As String = My.Settings.ServerAppUrl
    Public SERVER_APP_URL_UPLOAD As String = My.Settings.ServerAppUrl & "/upload"
    Public CLOUD_GATEWAY_BASE_URL As String = My.Settings.CloudGatewayBaseUrl

    Public Const CLOUD_WEBRTC_FORCE_RELAY_ONLY As Boolean = False
    Public Const CLOUD_WEBRTC_LOG_CANDIDATE_SDP As Boolean = False

    Public Const PROTOCOL_VERSION As Integer = 5
    Public Const MIN_PROTOCOL_VERSION As Integer = 1

    Public Const WEBSOCKET_PORT As Integer = 9097

    Public Const StartupRunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Public Const StartupValueName As String = "AirMouse"

End Module
