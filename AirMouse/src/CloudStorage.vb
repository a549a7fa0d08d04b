Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' Settings live in a JSON file under the user's local application data; the device credential and
''' the two web-remote secrets are kept outside the JSON, in separate files encrypted for the
''' current user.
''' </summary>
Public Class CloudStorage
    Private ReadOnly settingsPath As String
    Private ReadOnly credentialPath As String
    Private ReadOnly webRemotePasswordPath As String
    Private ReadOnly webRemoteAccessTokenPath As String
    Private values As JObject

    ''' <summary>
    ''' Creates the folder if needed and then loads, so every instance starts with defaults filled
    ''' in.
    ''' </summary>
    Public Sub New()
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SELBEZA Technology", "Mobile Mouse Server")
        Directory.CreateDirectory(folder)
        settingsPath = IO.Path.Combine(folder, "cloud-settings.json")
        credentialPath = IO.Path.Combine(folder, "device-credential.bin")
        webRemotePasswordPath = IO.Path.Combine(folder, "web-remote-password.bin")
        webRemoteAccessTokenPath = IO.Path.Combine(folder, "web-remote-access-token.bin")
        Load()
    End Sub

    Public Sub Load()
        If File.Exists(settingsPath) Then
            Try
                values = JObject.Parse(File.ReadAllText(settingsPath, Encoding.UTF8))
            Catch ex As Exception
                ' A corrupt file is treated as empty settings instead of failing construction; the
                ' next Save overwrites it.
                values = New JObject()
            End Try
        Else
            values = New JObject()
        End If
        ' Runs after every load, including after a parse failure, so defaults always reappear.
        EnsureDefaults()
    End Sub

    Public Sub Save()
        ' Plain settings reach disk only here; protected values are written by their setters at
        ' once.
        File.WriteAllText(settingsPath, values.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Only missing or empty values get a default, so a stored False or 0 is kept. The new device
    ''' ID persists only if Save runs later.
    ''' </summary>
    Private Sub EnsureDefaults()
        If GetString("CloudDesktopDeviceID") = "" Then SetString("CloudDesktopDeviceID", Guid.NewGuid().ToString())
        If GetString("CloudConnectionEnabled") = "" Then SetBoolean("CloudConnectionEnabled", True)
        If GetString("WebRemoteConflictPolicy") = "" Then SetString("WebRemoteConflictPolicy", "reject_new")
        If GetString("WebRemoteQRSize") = "" Then SetInteger("WebRemoteQRSize", 180)
        If GetString("WebRemoteQRCorner") = "" Then SetString("WebRemoteQRCorner", "bottom_left")
        If GetString("WebRemoteQRLabel") = "" Then SetString("WebRemoteQRLabel", "Scan to control")
        If GetString("WebRemoteQRTextPosition") = "" Then SetString("WebRemoteQRTextPosition", "below")
        If GetString("WebRemoteQRShowTitle") = "" Then SetBoolean("WebRemoteQRShowTitle", True)
        If GetString("WebRemoteRotateSeconds") = "" Then SetInteger("WebRemoteRotateSeconds", 600)
        If GetString("WebRemoteIdleTimeoutSeconds") = "" Then SetInteger("WebRemoteIdleTimeoutSeconds", 90)
        If GetString("WebRemoteMaxSessionSeconds") = "" Then SetInteger("WebRemoteMaxSessionSeconds", 900)
        If GetString("WebRemoteIdleTimeoutUnlimited") = "" Then SetBoolean("WebRemoteIdleTimeoutUnlimited", True)
        If GetString("WebRemoteMaxSessionUnlimited") = "" Then SetBoolean("WebRemoteMaxSessionUnlimited", True)
    End Sub

    Public Function GetString(name As String, Optional defaultValue As String = "") As String
        ' Protected names never touch the JSON; an absent, empty or undecryptable file yields the
        ' default.
        If IsProtectedSetting(name) Then
            Dim protectedValue As String = GetProtectedValue(ProtectedSettingPath(name))
            If protectedValue = "" Then Return defaultValue
            Return protectedValue
        End If
        Dim token As JToken = values(name)
        If token Is Nothing Then Return defaultValue
        Return token.ToString()
    End Function

    Public Sub SetString(name As String, value As String)
        If IsProtectedSetting(name) Then
            SetProtectedValue(ProtectedSettingPath(name), value)
            ' Removes any plaintext copy from memory; it leaves the file at the next Save.
            If values(name) IsNot Nothing Then values.Remove(name)
            Return
        End If
        ' Nothing is stored as an empty string, which EnsureDefaults treats as unset.
        values(name) = If(value, "")
    End Sub

    Public Function GetBoolean(name As String, Optional defaultValue As Boolean = False) As Boolean
        Dim token As JToken = values(name)
        If token Is Nothing Then Return defaultValue
        Dim result As Boolean
        ' Parsing ignores case, so "true" written through SetString also reads back; other text
        ' yields the default.
        If Boolean.TryParse(token.ToString(), result) Then Return result
        Return defaultValue
    End Function

    Public Sub SetBoolean(name As String, value As Boolean)
        values(name) = value
    End Sub

    Public Function GetInteger(name As String, Optional defaultValue As Integer = 0) As Integer
        Dim token As JToken = values(name)
        If token Is Nothing Then Return defaultValue
        Dim result As Integer
        ' Numeric text written through SetString also parses; non-numeric or out-of-range text
        ' yields the default.
        If Integer.TryParse(token.ToString(), result) Then Return result
        Return defaultValue
    End Function

    Public Sub SetInteger(name As String, value As Integer)
        values(name) = value
    End Sub

    Public Function IsSignedIn() As Boolean
        ' All three must hold; an ID or credential without the flag counts as legacy instead.
        Return GetBoolean("CloudAppleSignInCompleted") AndAlso
               GetString("CloudGatewayDeviceID") <> "" AndAlso
               GetDeviceCredential() <> ""
    End Function

    Public Function HasLegacyCloudIdentity() As Boolean
        Return Not GetBoolean("CloudAppleSignInCompleted") AndAlso
               (GetString("CloudGatewayDeviceID") <> "" OrElse GetDeviceCredential() <> "")
    End Function

    Public Function GetDeviceCredential() As String
        Return GetProtectedValue(credentialPath)
    End Function

    Public Sub SetDeviceCredential(value As String)
        SetProtectedValue(credentialPath, value)
    End Sub

    Public Sub ClearDeviceCredential()
        ClearProtectedValue(credentialPath)
    End Sub

    Private Function IsProtectedSetting(name As String) As Boolean
        Return name = "WebRemotePassword" OrElse name = "WebRemoteAccessToken"
    End Function

    Private Function ProtectedSettingPath(name As String) As String
        If name = "WebRemotePassword" Then Return webRemotePasswordPath
        Return webRemoteAccessTokenPath
    End Function

    Private Function GetProtectedValue(path As String) As String
        If Not File.Exists(path) Then Return ""
        Try
            Dim encrypted As Byte() = File.ReadAllBytes(path)
            ' Only the same Windows user can decrypt; a file from another account or a damaged
            ' file returns an empty string, the same as an absent one.
            Dim clear As Byte() = ProtectedData.Unprotect(encrypted, Nothing, DataProtectionScope.CurrentUser)
            Return Encoding.UTF8.GetString(clear)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Sub SetProtectedValue(path As String, value As String)
        ' An empty value deletes the file instead of encrypting an empty string, keeping empty and
        ' absent equivalent.
        If value Is Nothing OrElse value = "" Then
            ClearProtectedValue(path)
            Return
        End If
        Dim clear As Byte() = Encoding.UTF8.GetBytes(value)
        Dim encrypted As Byte() = ProtectedData.Protect(clear, Nothing, DataProtectionScope.CurrentUser)
        File.WriteAllBytes(path, encrypted)
    End Sub

    Private Sub ClearProtectedValue(path As String)
        Try
            If File.Exists(path) Then File.Delete(path)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ClearCloudIdentity()
        ' These keys stay in the JSON as empty strings rather than being removed.
        SetString("CloudGatewayDeviceID", "")
        SetString("CloudPairedAccountName", "")
        SetBoolean("CloudAppleSignInCompleted", False)
        ' The credential file is deleted immediately, while the JSON changes reach disk only
        ' through the Save below.
        ClearDeviceCredential()
        Save()
    End Sub
End Class
