Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Dim appNotification As frmApplicationNotification

    Private Delegate Sub PassThroughAppChangeDelegate(appName As String, appDescription As String, appPID As String, appPath As String, hwnd As IntPtr)
    Private Delegate Sub PassThroughSendDataDelegate(command As String)

    ''' <summary>
    ''' Raised on the polling thread; notifyAppChange runs on the form's thread. As in processCommand,
    ''' an error (the form already gone) is dropped.
    ''' </summary>
    Private Sub applicationManager_gotAppChange(pID As Integer, appName As String, appDescription As String, appPath As String, hwnd As IntPtr) Handles applicationManager.gotAppChange
        On Error Resume Next
        Me.Invoke(New PassThroughAppChangeDelegate(AddressOf notifyAppChange), appName, appDescription, CStr(pID), appPath, hwnd)
    End Sub

    ''' <summary>
    ''' Messages from the polling thread go out on the form's thread, one after another with the
    ''' form's own.
    ''' </summary>
    Private Sub applicationManager_SendData(command As String) Handles applicationManager.SendData
        On Error Resume Next
        Me.Invoke(New PassThroughSendDataDelegate(AddressOf sendDataToClient), command)
    End Sub

    ''' <summary>
    ''' Sent as an APPICON entry keyed like the app list's (the lower-cased path); nothing is sent
    ''' when no icon is found.
    ''' </summary>
    Private Sub sendCurrentAppIconToClient(appName As String, appPath As String, hwnd As IntPtr)
        Dim iconString As String = applicationManager.getIconString(appPath, hwnd)
        If iconString <> "" Then
            applicationManager.sendIconForString(iconString, appName, appPath.ToLower)
        End If
    End Sub

    Private Sub showApplicationNotification(title As String, message As String, img As Image)
        hideApplicationNotification()
        appNotification = New frmApplicationNotification
        appNotification.setApplication(title, message, img)
        appNotification.Show()
    End Sub

    Private Sub hideApplicationNotification()
        If appNotification IsNot Nothing Then
            If Not appNotification.IsDisposed Then appNotification.Close()
            appNotification = Nothing
        End If
    End Sub

    ''' <summary>
    ''' HOTKEY and the B1 binding: the tag's FunctionKeys entry (HK1-HK4, a gesture, SB1, SB2, B1)
    ''' runs its program, else its key string or script. A tag with no entry does nothing.
    ''' </summary>
    Private Sub processHotkey(tag As String)
        Dim details As HashMap = getSettingsForKey("FunctionKeys")(tag.ToLower)
        If details Is Nothing Then Exit Sub
        If details("isProgram") Then
            applicationManager.runProgram(details("ProgramString"))
        Else
            processKeyString(details("KeyString"))
        End If
    End Sub

End Class
