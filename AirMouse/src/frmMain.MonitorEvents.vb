Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub applicationManager_sendFileToClient(byteData As Byte(), filename As String) Handles applicationManager.sendFileToClient
        sendFileToClient(byteData, filename)
    End Sub

    Private Sub applicationManager_SendImage(theImage As Image, filename As String) Handles applicationManager.SendImage
        sendJpgImageToClient(theImage, filename)
    End Sub

    ''' <summary>
    ''' Each listed application's icon goes out as its own APPICON; an application whose path gives
    ''' no icon sends none.
    ''' </summary>
    Private Sub applicationManager_SendAppIcons(appList As List(Of HashMap)) Handles applicationManager.SendAppIcons
        For Each app As HashMap In appList
            If app("Path") Is Nothing Then Continue For
            Dim iconString As String = applicationManager.getIconString(CStr(app("Path")))
            If iconString <> "" Then
                applicationManager.sendIconForString(iconString, app("Name"), app("AppKey"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The clipboard is read by the application polling (pollClipboard, once a tick). What it
    ''' holds when monitoring starts counts as already seen: the next poll records it without
    ''' sending, and only later changes go out as CLIPBOARDUPDATE.
    ''' </summary>
    Private Sub startClipboardMonitoring()
        applicationManager.prePollClipboard()
    End Sub

    ''' <summary>
    ''' Nothing of the clipboard's own runs: its reads belong to the application polling, and
    ''' clsProcessMonitor offers no switch for them alone. A change polled with no client
    ''' connected reaches no one, and the next start takes the clipboard as seen.
    ''' </summary>
    Private Sub stopClipboardMonitoring()
    End Sub

    ''' <summary>The image as JPEG bytes, through ImageMod as the album art goes.</summary>
    Private Function getImageJpgData(img As Image) As Byte()
        Dim data As Byte() = Nothing
        ImageMod.setJPEGDataFromImage(img, data)
        Return data
    End Function

End Class
