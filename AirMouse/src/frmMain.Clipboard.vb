' Moves text and images between this form and a connected device through the clipboard, simulated
' keystrokes and HTTP calls to the app server. Hovering the tray icon records the foreground
' window, and the selected-text menu later switches back to it, copies with Ctrl+C and pushes the
' result. Screenshots are cropped through frmCapture and uploaded with pushImageToDevice. Incoming
' text and images are pasted with Ctrl+V; the clipboard manager is told to ignore each value
' first, and the earlier clipboard content is put back afterwards.
Imports System.Threading
Imports Newtonsoft.Json
Imports Fleck
Imports System.Data.SqlClient
Imports SIPSorcery.Net
Imports QRCoder
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports SpotifyAPI.Web
Imports System.Timers
Imports AirMouse.Utils
Imports System.ServiceProcess
Imports System.IO
Imports Makaretu.Dns
Imports System.CodeDom
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.IO.Compression
Imports System.Drawing

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Written only by NotifyIcon1_MouseMove; of these, only prevAppHandle is read here, as the
    ''' window mnuSelectedText_Click returns to.
    ''' </summary>
    Private prevAppPID As Integer
    Private prevAppName As String
    Private prevAppDesc As String
    Private prevAppHandle As Integer

    ''' <summary>
    ''' Released in Dispose when disposing is True.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Passes _value ByRef to SystemParametersInfo and reports True for any nonzero result; if the
    ''' call throws, the exception is swallowed and the result stays False.
    ''' </summary>
    Public Function GetScreenSaverActive() As Boolean
        Dim bolScreenSaverActive As Boolean = False
        Try
            Dim _value As Integer
            WinAPIMod.SystemParametersInfo(114, 0, _value, 0)
            bolScreenSaverActive = Not (_value = 0)
        Catch ex As Exception
        End Try
        GetScreenSaverActive = bolScreenSaverActive
    End Function

    ''' <summary>
    ''' Busy-waits without blocking window messages: the loop keeps calling DoEvents until the
    ''' stopwatch passes interval milliseconds, so the form stays responsive while it waits.
    ''' </summary>
    Private Sub wait(interval As Integer)
        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub

    Private Sub mnuSelectedText_Click(sender As Object, e As EventArgs) Handles mnuSelectedText.Click
        ' Needs a handle recorded by a tray-icon hover; the copy only runs on the window saved
        ' there.
        If prevAppHandle > -1 Then
            applicationManager.switchToProgramByHWND(prevAppHandle)
            Dim success As Boolean = False
            ' Polls the foreground window up to six times, 500 ms apart, so the switch gets about
            ' three seconds to take effect before the copy is abandoned.
            For i As Integer = 0 To 5
                Dim processAppDescription As String = ""
                Dim processAppPath As String = ""
                Dim processAppHandle As Integer

                applicationManager.GetForegroundProcessName(processAppDescription, processAppPath, processAppHandle)
                If processAppHandle = prevAppHandle Then
                    success = True
                    Exit For
                Else
                    Thread.Sleep(500)
                End If
            Next
            If success Then
                Dim foundNewText = False

                ' The earlier text is kept twice over: to tell whether Ctrl+C changed anything,
                ' and to restore the clipboard once the copy has been pushed.
                Dim previousClipboardText = My.Computer.Clipboard.GetText

                Dim retryString As String = ""


                ' Up to five Ctrl+C attempts, 250 ms apart; the loop stops at the first attempt
                ' whose clipboard text differs from the earlier text.
                For i As Integer = 0 To 4

                    Application.DoEvents()

                    sendKey(0, "c", "CTRL")

                    retryString = My.Computer.Clipboard.GetText

                    If retryString <> previousClipboardText Then Exit For


                    Thread.Sleep(250)
                Next

                If retryString <> "" Then
                    pushMessageToDevice(retryString)
                End If

                ' Restores the clipboard so the copy leaves it as before, or clears it if it held
                ' no text.
                If previousClipboardText <> "" Then
                    My.Computer.Clipboard.SetText(previousClipboardText)
                Else
                    My.Computer.Clipboard.Clear()
                End If
            End If

        End If

    End Sub


    Private Sub mnuScreenshot_Click(sender As Object, e As EventArgs) Handles mnuScreenshot.Click
        Dim screenHeight = My.Computer.Screen.WorkingArea.Height
        Dim screenWidth = My.Computer.Screen.WorkingArea.Width
        ' Captures only the primary screen's working area, starting at the top-left corner.
        Dim gBit = New Bitmap(screenWidth, screenHeight, Imaging.PixelFormat.Format64bppArgb)
        Dim BitG = Graphics.FromImage(gBit)
        BitG.CopyFromScreen(0, 0, 0, 0, New Size(screenWidth, screenHeight))

        With frmCapture
            .lblFill.BackColor = Color.FromArgb(150, Color.Silver)
            .lblFill.Visible = False
            .Location = New Point(0, 0)
            .Size = New Size(screenWidth, screenHeight)
            .TopMost = True
            .ShowDialog()
            ' Both width and height must be nonzero, so a click without a drag uploads nothing.
            If (.StPosX <> .EnPosX) And (.StPosY <> .EnPosY) Then
                Dim gBitCopy = New Bitmap(Math.Abs(.StPosX - .EnPosX), Math.Abs(.StPosY - .EnPosY))
                BitG.Dispose()
                BitG = Graphics.FromImage(gBitCopy)
                ' Drawing at the negated top-left corner crops the capture; e.g. start (300,200),
                ' end (100,50) gives a 200x150 bitmap drawn at (-100,-50).
                BitG.DrawImage(gBit, -IIf(.StPosX > .EnPosX, .EnPosX, .StPosX), -IIf(.StPosY > .EnPosY, .EnPosY, .StPosY))

                pushImageToDevice(gBitCopy)
                gBitCopy.Dispose()
            End If
        End With
        gBit.Dispose()
        BitG.Dispose()
        ' The capture form is disposed after each use.
        frmCapture.Dispose()

    End Sub

    Private Function CurrentSelection(target As System.Windows.Automation.AutomationElement) As System.Windows.Automation.Text.TextPatternRange
        ' Bind to the first descendant that supports the TextPattern control pattern.

        Dim documentControl As System.Windows.Automation.PropertyCondition = New System.Windows.Automation.PropertyCondition(System.Windows.Automation.AutomationElement.ControlTypeProperty, System.Windows.Automation.ControlType.Document)

        ' Only the first descendant of Document control type is checked; without one the result is
        ' Nothing.
        Dim textControl As System.Windows.Automation.AutomationElement = target.FindFirst(System.Windows.Automation.TreeScope.Descendants, documentControl)
        If textControl Is Nothing Then Return Nothing

        Dim textPattern As System.Windows.Automation.TextPattern = CType(textControl.GetCurrentPattern(System.Windows.Automation.TextPattern.Pattern), System.Windows.Automation.TextPattern)

        If textPattern Is Nothing Then
            Console.WriteLine("Root element does not contain a descendant that supports TextPattern.")
            Return Nothing
        End If

        ' Get the text selection.
        Dim selectionRanges As System.Windows.Automation.Text.TextPatternRange() = textPattern.GetSelection()

        ' Only the first selection range is returned.
        Return selectionRanges(0)
    End Function

    Private Sub pushMessageToDevice(message As String)
        pushMessageToDeviceRaw(message, "SEND_PUSH_MESSAGE", Nothing)
    End Sub

    Private Sub pushImageToDevice(pushImage As Image)
        Dim imageData As Byte() = getImageJpgData(pushImage)
        Dim uploadedFileName As String = Guid.NewGuid.ToString()
        ' The GUID doubles as the server-side file name, and it is passed again to
        ' pushMessageToDeviceRaw so the device can find the upload.
        Dim uploadURL As String = SERVER_APP_URL_UPLOAD & "?MOD=UPLOAD_PUSH_IMAGE&filename=" & uploadedFileName
        Dim localFile = Path.GetTempPath() & uploadedFileName


        File.WriteAllBytes(localFile, imageData)

        Try

            ' An upload failure is shown in a message box and no push is sent.
            My.Computer.Network.UploadFile(localFile, uploadURL)

            pushMessageToDeviceRaw("Image Sent", "SEND_PUSH_IMAGE", uploadedFileName)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' Runs whether or not the upload succeeded, so the temporary JPEG never stays in the temp
        ' folder.
        File.Delete(localFile)

    End Sub

    Private Sub pushImageToDeviceThroughUploadLink(pushImage As Image)

        Dim uploadFileName = Guid.NewGuid.ToString()

        ' Asks the server for an upload link for this file name; the image is sent only if the
        ' reply has Success equal to "1" and a Link entry.
        Dim resultDic As StringStringDictionary = HTTPSendWithJSONResponse(SERVER_APP_URL, "MOD=GET_PUSH_IMAGE_UPLOAD_LINK&FILENAME=" + uploadFileName, HTTPMethod.HTTP_POST, "")
        If resultDic.containsKey("Success") Then
            If resultDic.item("Success") = "1" Then
                If resultDic.containsKey("Link") Then
                    Dim imageUploadLink = resultDic.item("Link")

                    Dim imageData As Byte() = getImageJpgData(pushImage)

                    Dim uploadRequest As HttpWebRequest =
                        DirectCast(WebRequest.Create(imageUploadLink), HttpWebRequest)
                    uploadRequest.Method = "POST"
                    uploadRequest.ContentLength = imageData.Length
                    uploadRequest.ContentType = "application/x-www-form-urlencoded"
                    ' The raw JPEG bytes form the whole POST body; the status and response text
                    ' are only written to the console.
                    Dim sendStream As Stream = uploadRequest.GetRequestStream()
                    sendStream.Write(imageData, 0, imageData.Length)
                    sendStream.Close()
                    Dim resp As WebResponse = uploadRequest.GetResponse()
                    Console.WriteLine(DirectCast(resp, HttpWebResponse).StatusDescription)
                    sendStream = resp.GetResponseStream()
                    Dim sr As New StreamReader(sendStream)
                    Dim result As String = sr.ReadToEnd()
                    Console.WriteLine(result)
                    sr.Close()
                    sendStream.Close()
                    resp.Close()

                End If
            End If
        End If

    End Sub

    Private Sub placeText(message As String)

        If message = "" Then
            Return
        End If

        Dim previousClipboardText = Clipboard.GetText

        ' Registered before SetText so the clipboard monitor does not treat the pasted message as
        ' a new copy.
        applicationManager.ignoreClipboardText(message)

        Clipboard.SetText(message)
        ' The pauses give the clipboard time to settle before Ctrl+V, and give the target app time
        ' to read it before the old text is restored.
        Thread.Sleep(100)
        sendKey(-1, "v", "CTRL")
        Thread.Sleep(100)

        ' Text the clipboard held before is put back, unseen by the clipboard poll; else it ends
        ' empty.
        If previousClipboardText <> "" Then
            applicationManager.ignoreClipboardText(previousClipboardText)
            Clipboard.SetText(previousClipboardText)
        Else
            Clipboard.Clear()
        End If
    End Sub

    Private Sub placeImageBase64String(imageString As String)
        Console.WriteLine("###### PLACED IMAGE #######")
        Dim previousClipboardImage = Clipboard.GetImage
        Dim newImage As Image
        ' Decoded outside the Try, so malformed Base64 throws to the caller instead of being
        ' skipped.
        Dim bytes As Byte() = System.Convert.FromBase64String(imageString)



        Try


            ' An upper bound above 0 needs at least two bytes; shorter data or any image-decoding
            ' failure leaves newImage as Nothing and nothing happens.
            If bytes.GetUpperBound(0) > 0 Then
                Dim ms As New MemoryStream(bytes)
                newImage = Image.FromStream(ms)
            Else
                newImage = Nothing
            End If
        Catch ex As Exception
            newImage = Nothing
        End Try

        If newImage IsNot Nothing Then

            ' When the foreground app is Windows Explorer, the image is saved as a file; in any
            ' other app it is pasted.
            If applicationManager.currentAppName = "Windows Explorer" Then
                ' The name has minute precision, so images received in the same minute collide and
                ' need the suffix loop below.
                Dim baseFileName = "Mobile Mouse Capture " & Date.Now.ToString("yyyy_MM_dd h_mm tt")
                Dim downloadsFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Downloads\"
                Dim imageFileSavePath = downloadsFolder & baseFileName & ".jpg"


                ' Tries "name.jpg", then "name(1).jpg", "name(2).jpg" and so on up to "(501)"; if
                ' every candidate exists, File.Create overwrites the last one.
                For i As Integer = 0 To 500
                    If File.Exists(imageFileSavePath) Then
                        imageFileSavePath = downloadsFolder & baseFileName & "(" & i + 1 & ").jpg"
                    Else
                        Exit For
                    End If
                Next

                Using imageFile As FileStream = File.Create(imageFileSavePath)
                    newImage.Save(imageFile, Imaging.ImageFormat.Jpeg)
                End Using
                notifyDidReceiveFile(baseFileName, "Saved image to downloads folder")

                Process.Start(downloadsFolder)

            Else
                ' Ignored by the clipboard monitor so the pasted image is not echoed back.
                applicationManager.ignoreClipboardImage(newImage)
                Try
                    Clipboard.SetDataObject(newImage)
                Catch ex As Exception

                End Try
                Thread.Sleep(100)
                sendKey(-1, "v", "CTRL")
                Thread.Sleep(100)


                Try
                    ' Only an image is put back; if the clipboard held no image, it is cleared,
                    ' and any text it held is lost. Errors here are swallowed.
                    If previousClipboardImage IsNot Nothing Then
                        applicationManager.ignoreClipboardImage(previousClipboardImage)
                        Clipboard.SetImage(previousClipboardImage)
                    Else
                        Clipboard.Clear()
                    End If
                Catch ex As Exception
                End Try

                notifyDidReceiveFile("", "Placed image in " & applicationManager.currentAppName)
            End If

        End If

    End Sub

    Private Sub pushMessageToDeviceRaw(message As String, type As String, fileName As String)

        ' A device token saved from an earlier connection is required; without one the user gets a
        ' message box and nothing is sent.
        Dim lastDeviceToken As String = My.Settings.Item("LastConnectedDeviceToken")
        If lastDeviceToken <> "" Then

            ' Only the message is URL-encoded; the token and file name are appended as they are.
            Dim postString = "MOD=" & type & "&MESSAGE=" & Utils.URLEncode(message) & "&TOKEN=" & lastDeviceToken

            ' Len of Nothing is 0, so callers that pass Nothing send no FILENAME field.
            If Len(fileName) > 0 Then
                postString = postString & "&FILENAME=" & fileName
            End If

            Dim resultDic As StringStringDictionary = HTTPSendWithJSONResponse(SERVER_APP_URL, postString, HTTPMethod.HTTP_POST, "")
            If resultDic IsNot Nothing Then
                If resultDic.containsKey("Success") Then
                    If resultDic.item("Success") = "1" Then

                    Else

                    End If
                End If
            End If
        Else
            MsgBox("Cannot find a device to send message to. Please run Mobile Mouse and connect to this machine first.")
        End If

    End Sub


    ''' <summary>
    ''' Hovering the tray icon records the app that is in front at that moment, before the tray menu
    ''' is opened.
    ''' </summary>
    Private Sub NotifyIcon1_MouseMove(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseMove

        If applicationManager Is Nothing Then Exit Sub

        Dim appHandleDesc = ""
        Dim appHandlePath = ""
        Dim appHandle As Integer
        Dim processName = applicationManager.GetForegroundProcessName(appHandleDesc, appHandlePath, appHandle)
        Dim processId = applicationManager.GetForegroundProcessID()

        ' The two names compared in lowercase are never recorded, so the saved values stay those
        ' of the last other foreground app.
        If LCase(processName) <> "mobile mouse" And LCase(processName) <> "explorer" Then
            prevAppName = processName
            prevAppPID = processId
            prevAppDesc = appHandleDesc
            prevAppHandle = appHandle
        End If

    End Sub

    ''' <summary>
    ''' Releases the components container before base disposal; the Finally makes base disposal run
    ''' even if that step throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
