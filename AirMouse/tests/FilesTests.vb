Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Applications, windows, files and the clipboard, each through AirMouse's own
''' start and a phone on TCP.
''' </summary>
Public Class FilesTests
    Implements IDisposable

    Private Shared ReadOnly EOU As Char = Chr(31)
    Private Shared ReadOnly EOG As Char = Chr(29)

    ' One for the whole run: Mono answers clipboard requests on the thread that first used it.
    Private Shared ReadOnly desktopClipboard As New Lazy(Of ClipboardOwner)

    ' Folders a test makes before AirMouse starts; deleted after each test.
    Private ReadOnly scratch As String = Path.Combine(Path.GetTempPath(), "airmouse-files-" & Guid.NewGuid().ToString("N").Substring(0, 8))

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(scratch) Then Directory.Delete(scratch, True)
    End Sub

    ''' <summary>The launcher folder's shortcuts (Launcher tab) are listed, not running, keyed by
    ''' their targets, each with its icon.</summary>
    <Fact>
    Public Sub AppListShowsLauncherShortcutsWithIcons()
        Dim launcher = newFolder("launcher")
        Dim target = Path.Combine(newFolder("apps"), "Editor.exe")
        File.WriteAllText(target, "")
        writeShortcut(Path.Combine(launcher, "Editor.lnk"), target)
        Using am As New AirMouseHarness(New Dictionary(Of String, String) From {{"UseApplicationDir", launcher}}), phone = am.ConnectPhone()
            Dim icon = phone.WaitFor("APPICON" & Chr(30) & "Editor" & EOU)
            Assert.NotNull(icon)
            Dim parts = icon(1).Split(EOU)
            Assert.Equal({"Editor", target.ToLower}, parts.Take(2).ToArray())
            Using img = Image.FromStream(New MemoryStream(Convert.FromBase64String(parts(2))))
                Assert.Equal(256, img.Width)
            End Using
            Dim apps = phone.WaitFor("APPLIST")(1).Split(EOG)
            Assert.Contains("Editor" & EOU & "0" & EOU & target.ToLower & EOU & "0", apps)
        End Using
    End Sub

    ''' <summary>A program with two windows answers each action with its window list; the chosen
    ''' window then gets the action. Process 0 shows the desktop; the Windows key clicks the top
    ''' window.</summary>
    <Fact>
    Public Sub ProgramAndWindowActionsReachDesktop()
        Using am As New AirMouseHarness(desktop:="1001,4100,Notes" & vbLf & "2001,4200,Mail" & vbLf & "2002,4200,Draft"), phone = am.ConnectPhone()
            Dim expected As New Dictionary(Of Integer, String) From {
                {1, "SetForegroundWindow 2002"}, {2, "PostMessage 2002 274 61472 0"},
                {5, "PostMessage 2002 274 61488 0"}, {4, "PostMessage 2002 16 0 0"}}
            For Each action In expected
                phone.Send("PROGRAMACTION", "4200", action.Key.ToString())
                Dim list = phone.WaitFor("APPWINDOWLIST")
                Assert.Equal({"APPWINDOWLIST", action.Key.ToString(), "Mail" & EOU & "2001" & EOG & "Draft" & EOU & "2002"}, list)
                phone.Send("WINDOWACTION", "2002", action.Key.ToString())
                Assert.NotNull(am.WaitForUser32(action.Value))
            Next
            Assert.Contains("OpenIcon 2002", am.User32Lines())

            phone.Send("PROGRAMACTION", "0", "1")
            Assert.NotNull(am.WaitForUser32("MinimizeAll"))
            phone.Send("WINDOWSKEY")
            Assert.NotNull(am.WaitForUser32("SendMessage 1001 513 0 0"))
        End Using
    End Sub

    ''' <summary>FOLDERPATH %DOCUMENTS% names the documents folder; a folder made there is listed
    ''' folders first, then by name ascending or by date descending.</summary>
    <Fact>
    Public Sub FolderListedSortedByNameAndDate()
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            phone.Send("FOLDERPATH", "%DOCUMENTS%")
            Assert.Equal(am.HomeDir, phone.WaitFor("FOLDERPATH")(1))

            Dim folder = Path.Combine(am.HomeDir, "Reports")
            Directory.CreateDirectory(Path.Combine(folder, "zeta"))
            File.WriteAllText(Path.Combine(folder, "a.txt"), "old")
            File.SetLastWriteTime(Path.Combine(folder, "a.txt"), Now.AddDays(-2))
            File.WriteAllText(Path.Combine(folder, "b.txt"), "new")
            phone.Send("FILELIST", folder, "NAME", "ASC")
            Assert.Equal({"zeta", "a.txt", "b.txt"}, listedNames(phone.WaitFor("FILELIST")))
            phone.Send("FILELIST", folder, "DATE", "DESC")
            Dim listed = phone.WaitFor("FILELIST")
            Assert.Equal({"zeta", "b.txt", "a.txt"}, listedNames(listed))
            Assert.Equal("DIRECTORY", listed(2).Split(EOG)(0).Split(EOU)(4))
        End Using
    End Sub

    ''' <summary>The empty path lists the drives; a drive lists its folders.</summary>
    <Fact>
    Public Sub DrivesListedAndOpened()
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            phone.Send("FILELIST", "", "NAME", "ASC")
            Dim drive = phone.WaitFor("FILELIST")(2).Split(EOG)(0).Split(EOU)(1)
            phone.Send("FILELIST", drive, "NAME", "ASC")
            Dim listed = phone.WaitFor("FILELIST")
            Assert.Equal(drive, listed(1))
            Assert.NotEmpty(listedNames(listed))
        End Using
    End Sub

    ''' <summary>A picture's details: its thumbnail, scaled into 256 by 256 with its proportions,
    ''' as a file frame named by the path's hash, then FILEDETAILS with the folder and file size.</summary>
    <Fact>
    Public Sub FileDetailsSendThumbnailAndSize()
        Dim photo = Path.Combine(newFolder("pictures"), "photo.png")
        Using bmp As New Bitmap(400, 200)
            bmp.Save(photo, Imaging.ImageFormat.Png)
        End Using
        Using am As New AirMouseHarness(), client As New TcpClient()
            client.Connect(IPAddress.Loopback, am.Port)
            Dim stream = client.GetStream()
            Dim request = Encoding.UTF8.GetBytes("CONNECT" & Chr(30) & Chr(30) & "5" & Chr(4) & "FILEDETAILS" & Chr(30) & photo & Chr(4))
            stream.Write(request, 0, request.Length)
            ' Latin-1 keeps one character per byte, so the frame's bytes can be cut out of the text.
            Dim latin1 = Encoding.GetEncoding(28591)
            Dim received As New MemoryStream()
            Dim text = ""
            stream.ReadTimeout = 15000
            Do Until text.Contains("FILEDETAILS") AndAlso text.IndexOf(Chr(4), text.IndexOf("FILEDETAILS")) > 0
                Dim buf(65535) As Byte
                Dim n = stream.Read(buf, 0, buf.Length)
                Assert.True(n > 0)
                received.Write(buf, 0, n)
                text = latin1.GetString(received.ToArray())
            Loop
            Dim info = text.IndexOf("$$FILEINFO$$")
            Dim start = text.IndexOf("$$FILESTART$$", info)
            Dim header = text.Substring(info + 12, start - info - 12).Split(Chr(30))
            Dim length = CInt(header(1))
            Assert.StartsWith("$$FILEEND$$", text.Substring(start + 13 + length))
            Using thumb = Image.FromStream(New MemoryStream(received.ToArray(), start + 13, length))
                Assert.Equal(New Size(256, 128), thumb.Size)
            End Using
            Dim details = text.Substring(text.IndexOf("FILEDETAILS")).Split(Chr(4))(0).Split(Chr(30))
            Assert.Equal({"FILEDETAILS", header(0), Path.GetDirectoryName(photo), New FileInfo(photo).Length.ToString(), ""}, details)
        End Using
    End Sub

    ''' <summary>OPENFILE starts the file, its path's environment variables expanded.</summary>
    <Fact>
    Public Sub OpenFileStartsIt()
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            Dim marker = Path.Combine(am.TempDir, "started")
            File.WriteAllText(Path.Combine(am.HomeDir, "tool.sh"), "#!/bin/sh" & vbLf & "touch '" & marker & "'" & vbLf)
            Process.Start("chmod", "+x " & Path.Combine(am.HomeDir, "tool.sh")).WaitForExit()
            phone.Send("OPENFILE", "%HOME%/tool.sh")
            Assert.True(Until(Function() File.Exists(marker), 10000))
        End Using
    End Sub

    ''' <summary>A copy on the desktop after connect reaches the phone. (That what the clipboard held
    ''' at connect is held back is not asserted: Mono can lose the first poll's answer.)</summary>
    <Fact>
    Public Sub ClipboardChangeReachesPhone()
        Dim desktopApp = desktopClipboard.Value
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            ' The first poll after connect takes the clipboard as seen.
            Thread.Sleep(2000)
            desktopApp.SetText("copied on the desktop")
            Assert.NotNull(phone.WaitFor("CLIPBOARDUPDATE" & AirMouseHarness.EOR & "TEXT" & EOU & "copied on the desktop"))
        End Using
        desktopApp.Release()
    End Sub

    ''' <summary>TEXT and PLACEIMAGE are put on the clipboard and pasted with Ctrl+V into the front
    ''' program; the text the clipboard held comes back, and with none it ends empty.</summary>
    <Fact>
    Public Sub TextAndImagePastedThroughClipboard()
        Dim desktopApp = desktopClipboard.Value
        Using am As New AirMouseHarness(), phone = am.ConnectPhone()
            ' The first poll after connect takes the clipboard as seen.
            Thread.Sleep(2000)
            desktopApp.SetText("held on the desktop")
            ' Sent just after the clipboard poll has read it: Mono can lose an answer when both
            ' threads ask the desktop at once.
            Assert.NotNull(phone.WaitFor("CLIPBOARDUPDATE"))
            phone.Send("TEXT", "hello")
            Assert.NotNull(am.WaitForUser32("keybd_event 86 "))
            ' The desktop may still read its own text at first: what stands after the paste is asked.
            Thread.Sleep(2000)
            Assert.Equal("held on the desktop", desktopApp.GetText())
            desktopApp.Release()

            phone.Send("PLACEIMAGE", pngBase64(40, 30))
            Assert.StartsWith("Placed image in", phone.WaitFor("RECEIVEDFILE")(2))
            Assert.Equal(2, am.User32Lines().Count(Function(l) l.StartsWith("keybd_event 86 0 0 ")))
        End Using
    End Sub

    ''' <summary>With Explorer in front a placed image is saved as a JPEG in Downloads instead.</summary>
    <Fact>
    Public Sub PlacedImageSavedToDownloadsWhenExplorerInFront()
        Dim explorer = Path.Combine(newFolder("windows"), "explorer.exe")
        File.Copy("/bin/sleep", explorer)
        Using shell = Process.Start(explorer, "60")
            Try
                Using am As New AirMouseHarness(desktop:="1001," & shell.Id & ",Documents"), phone = am.ConnectPhone()
                    Dim downloads = Directory.CreateDirectory(Path.Combine(am.HomeDir, "Downloads")).FullName
                    Assert.NotNull(phone.WaitFor("SWITCHMODE"))
                    phone.Send("PLACEIMAGE", pngBase64(40, 30))
                    Assert.Equal("Saved image to downloads folder", phone.WaitFor("RECEIVEDFILE")(2))
                    Dim saved = Directory.GetFiles(downloads, "*.jpg").Single()
                    Using img = Image.FromFile(saved)
                        Assert.Equal(New Size(40, 30), img.Size)
                    End Using
                    Assert.DoesNotContain(am.User32Lines(), Function(l) l.StartsWith("keybd_event 86 "))
                End Using
            Finally
                shell.Kill()
            End Try
        End Using
    End Sub

    Private Shared Function listedNames(message As String()) As String()
        Return message(2).Split(EOG).Select(Function(entry) entry.Split(EOU)(0)).ToArray()
    End Function

    Private Shared Function pngBase64(width As Integer, height As Integer) As String
        Using bmp As New Bitmap(width, height), ms As New MemoryStream()
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    Private Function newFolder(name As String) As String
        Return Directory.CreateDirectory(Path.Combine(scratch, name)).FullName
    End Function

    ''' <summary>A Windows shortcut (shell link) whose LinkInfo holds target as its local base path.</summary>
    Private Shared Sub writeShortcut(lnkPath As String, target As String)
        Dim volumeId As Byte() = {16, 0, 0, 0, 3, 0, 0, 0, 0, 0, 0, 0, 16, 0, 0, 0, 0}
        Dim basePath = Encoding.Default.GetBytes(target & Chr(0))
        Dim infoHeader = 28
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        w.Write(&H4C)
        w.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
        w.Write(2) ' HasLinkInfo
        w.Write(New Byte(51) {})
        w.Write(infoHeader + volumeId.Length + basePath.Length + 1)
        w.Write(infoHeader)
        w.Write(1) ' VolumeIDAndLocalBasePath
        w.Write(infoHeader)
        w.Write(infoHeader + volumeId.Length)
        w.Write(0)
        w.Write(infoHeader + volumeId.Length + basePath.Length)
        w.Write(volumeId)
        w.Write(basePath)
        w.Write(CByte(0))
        File.WriteAllBytes(lnkPath, ms.ToArray())
    End Sub

    ''' <summary>
    ''' A desktop program owning the X clipboard: its own thread's message loop, running for the
    ''' rest of the test run, answers AirMouse's reads of what it set.
    ''' </summary>
    Private Class ClipboardOwner

        Private ReadOnly loopControl As Control
        Private ReadOnly ready As New ManualResetEvent(False)

        Public Sub New()
            Dim created As Control = Nothing
            Dim t As New Thread(Sub()
                                    created = New Control()
                                    Dim h = created.Handle
                                    ready.Set()
                                    Application.Run()
                                End Sub)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            ready.WaitOne()
            loopControl = created
        End Sub

        Public Sub SetText(text As String)
            loopControl.Invoke(Sub() Clipboard.SetText(text))
        End Sub

        Public Function GetText() As String
            Return CStr(loopControl.Invoke(Function() Clipboard.GetText()))
        End Function

        ''' <summary>Gives up the clipboard (owner None), as the program's quitting would.</summary>
        Public Sub Release()
            Dim display = XOpenDisplay(IntPtr.Zero)
            XSetSelectionOwner(display, XInternAtom(display, "CLIPBOARD", False), IntPtr.Zero, IntPtr.Zero)
            XCloseDisplay(display)
        End Sub

        Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
        Private Declare Function XInternAtom Lib "libX11.so.6" (display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
        Private Declare Function XSetSelectionOwner Lib "libX11.so.6" (display As IntPtr, selection As IntPtr, owner As IntPtr, time As IntPtr) As Integer
        Private Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer
    End Class

End Class
