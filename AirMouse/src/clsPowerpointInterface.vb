Imports System.IO

''' <summary>
''' Drives PowerPoint's slide show for the phone's presentation keys through PowerPoint's
''' automation object, and reports the slide on show to the phone: a picture of the slide through
''' sendFileToClient, then PRESENTATIONSLIDE with slide number and count through SendData. When
''' the automation object cannot be reached, the keys go to the front program as keystrokes
''' through SendKey instead.
''' </summary>
Public Class clsPowerpointInterface

    Public Event SendData(ByVal command As String)
    Public Event SendKey(ByVal code As Integer, ByVal key As String, ByVal modifiers As String)
    Public Event sendFileToClient(ByVal byteData() As Byte, ByVal filename As String)

    ''' <summary>
    ''' Created on first use and kept, as finding it is slow; cleared after a failed call so the
    ''' next use creates it again.
    ''' </summary>
    Private powerPointObject As Object

    Public Function isPresentationApp(ByVal appName As String) As Boolean
        Return appName.ToLower = "powerpnt"
    End Function

    ''' <summary>
    ''' True for the presentation keys PRESENTATIONNEXT, PRESENTATIONPREV, PRESENTATIONSTART and
    ''' PRESENTATIONEND, which it carries out; False for any other key.
    ''' </summary>
    Public Function processCommand(ByVal command As String) As Boolean

        Select Case command

            Case "PRESENTATIONNEXT", "PRESENTATIONPREV", "PRESENTATIONSTART", "PRESENTATIONEND"

                If Not sendCommandToPowerpoint(command) Then sendKeyForCommand(command)
                Return True

        End Select

        Return False

    End Function

    ''' <summary>
    ''' Sends PRESENTATIONSLIDE when the slide on show differs from lastSlideNumber, and then
    ''' stores it there. The slide is 0 while no slide show runs; a caller's -1 forces a send.
    ''' </summary>
    Public Sub pollSlideShow(ByRef lastSlideNumber As Integer)

        Dim slideNumber As Integer = 0
        Dim slideCount As Integer = 0
        Dim app As Object = Nothing

        Try

            app = powerPointApp()
            If app Is Nothing Then Exit Sub

            slideCount = app.ActivePresentation.Slides.Count
            If app.SlideShowWindows.Count > 0 Then slideNumber = app.SlideShowWindows(1).View.CurrentShowPosition

        Catch ex As Exception
            powerPointObject = Nothing
            Exit Sub
        End Try

        If slideNumber = lastSlideNumber Then Exit Sub
        lastSlideNumber = slideNumber

        If slideNumber > 0 Then sendSlidePicture(app, slideNumber)

        RaiseEvent SendData("PRESENTATIONSLIDE" & Globals.EORChar & slideNumber & Globals.EORChar & slideCount)

    End Sub

    Private Function powerPointApp() As Object

        If powerPointObject Is Nothing Then

            Try
                powerPointObject = CreateObject("PowerPoint.Application")
            Catch ex As Exception
                powerPointObject = Nothing
            End Try

        End If

        Return powerPointObject

    End Function

    ''' <summary>
    ''' Start runs the slide show and End leaves it; Next and Previous move it while it runs.
    ''' False when PowerPoint cannot be reached.
    ''' </summary>
    Private Function sendCommandToPowerpoint(ByVal command As String) As Boolean

        Try

            Dim app As Object = powerPointApp()
            If app Is Nothing Then Return False

            Dim isShowRunning As Boolean = app.SlideShowWindows.Count > 0

            Select Case command

                Case "PRESENTATIONSTART"
                    If Not isShowRunning Then app.ActivePresentation.SlideShowSettings.Run()

                Case "PRESENTATIONEND"
                    If isShowRunning Then app.SlideShowWindows(1).View.Exit()

                Case "PRESENTATIONNEXT"
                    If isShowRunning Then app.SlideShowWindows(1).View.Next()

                Case "PRESENTATIONPREV"
                    If isShowRunning Then app.SlideShowWindows(1).View.Previous()

            End Select

            Return True

        Catch ex As Exception
            powerPointObject = Nothing
            Return False
        End Try

    End Function

    ''' <summary>The slide show's own keys: F5 starts it, Escape ends it.</summary>
    Private Sub sendKeyForCommand(ByVal command As String)

        Select Case command
            Case "PRESENTATIONNEXT"
                RaiseEvent SendKey(-1, "RIGHT", "")
            Case "PRESENTATIONPREV"
                RaiseEvent SendKey(-1, "LEFT", "")
            Case "PRESENTATIONSTART"
                RaiseEvent SendKey(-1, "F5", "")
            Case "PRESENTATIONEND"
                RaiseEvent SendKey(-1, "ESCAPE", "")
        End Select

    End Sub

    Private Sub sendSlidePicture(ByVal app As Object, ByVal slideNumber As Integer)

        Dim pictureFile As String = Path.GetTempFileName()

        Try
            app.ActivePresentation.Slides(slideNumber).Export(pictureFile, "JPG")
            RaiseEvent sendFileToClient(File.ReadAllBytes(pictureFile), "PresentationSlide.jpg")
            File.Delete(pictureFile)
        Catch ex As Exception
        End Try

    End Sub

End Class
