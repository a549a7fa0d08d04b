Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports CoreAudioApi
Imports Makaretu.Dns
Imports System.Drawing.Imaging

Public Class clsProcessMonitor

    Private parent As Form

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Private Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Public Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As IntPtr) As IntPtr

    Private Declare Function ShowWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal nCmdShow As IntPtr) As IntPtr
    Private Const WM_CLOSE = &H10
    Private Const WM_COMMAND = &H111
    Private Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Const WM_GETICON = &H7F
    Private Const ICON_SMALL As Integer = 0
    Private Const ICON_BIG As Integer = 1
    Private Const ICON_SMALL2 As Integer = 2

    Private Const GCL_HICON As Integer = (-14)
    Private Const GCL_HICONSM As Integer = (-34)

    Public Const WS_EX_TOOLWINDOW As Integer = 128
    Public Const WS_EX_APPWINDOW As Integer = &H40000
    Public Const GW_OWNER As Integer = 4
    Public Const GWL_EXSTYLE As Integer = (-20)


    Private Declare Auto Function SendMessage Lib "user32" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    Private Declare Auto Function GetClassLong Lib "user32" Alias "GetClassLong" (ByVal hWnd As IntPtr, ByVal nIndex As Int32) As IntPtr
    Private Declare Auto Function GetClassLongPtr Lib "user32" Alias "GetClassLongPtr" (ByVal hWnd As IntPtr, ByVal nIndex As Int32) As IntPtr

    Private windowList As New ArrayList
    Private ReadOnly windowListLock As New Object
    Private errMessage As String

    Private Declare Function IsIconic Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Declare Function GetWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal wCmd As IntPtr) As IntPtr
    Private Const GW_HWNDFIRST = 0
    Private Const GW_HWNDNEXT = 2
    Private Const WS_VISIBLE = &H10000000
    Private Const WS_BORDER = &H800000
    Private Const GWL_STYLE = (-16)
    Private Const SW_MINIMIZE As Integer = 6
    Private Const SW_HIDE As Integer = 0
    Private Const SW_RESTORE As Integer = 9
    Private Const WM_SYSCOMMAND As Long = &H112&
    Private Const SC_CLOSE As Long = &HF060&
    Private Const SC_MINIMIZE As Long = &HF020&
    Private Const SC_MAXIMIZE As Long = &HF030&
    Private Const SC_RESTORE As Long = &HF120&
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hWnd As IntPtr, ByVal lpString As String, ByVal cch As IntPtr) As IntPtr
    Public Declare Function GetActiveWindow Lib "user32" () As IntPtr
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr
    Private Declare Function GetWindowLong Lib "user32.dll" Alias "GetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As IntPtr) As IntPtr

    Private Declare Function IsWindowVisible Lib "user32" (ByVal HWND As IntPtr) As IntPtr

    Public Function IsWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    Delegate Function EnumWindowsCallback(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
    Private structure ProcessInfo
        Public ID As String
        Public fileName As String
        Public fileDescription As String
        Public processTitle As String
        Public moduleName As String
        Public mainWindowHandle As IntPtr
    End Structure

    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
        Public szTypeName As String
    End Structure

    Public Enum programActionTypes As Integer
        PROGRAM_RUN_TYPE = 0
        PROGRAM_SWITCH_TYPE = 1
        PROGRAM_HIDE_TYPE = 2
        PROGRAM_QUIT_TYPE = 3
        PROGRAM_CLOSE_TYPE = 4
        PROGRAM_MAX_TYPE = 5
    End Enum

    Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsCallback, ByVal lParam As Int32) As Integer
    Private Declare Auto Function GetClassName Lib "user32" Alias _
    "GetClassName" (ByVal hWnd As IntPtr, ByVal lpClassName As _
    System.Text.StringBuilder, _
    ByVal nMaxCount As Integer) As Integer
    Private Declare Auto Function GetWindowText Lib "user32" Alias _
      "GetWindowText" (ByVal hWnd As IntPtr, ByVal lpString As _
        System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    Public Delegate Function EnumWindowProcess(ByVal Handle As IntPtr, ByVal Parameter As IntPtr) As Boolean
    Private Declare Function GetParent Lib "user32.dll" Alias "GetParent" (ByVal hwnd As Integer) As Integer
    Private Declare Function EnumChildWindows Lib "user32" (ByVal WindowHandle As IntPtr, ByVal Callback As EnumWindowProcess, ByVal lParam As IntPtr) As Boolean

    Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" Alias _
    "SHGetFileInfo" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, _
     ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, _
     ByVal uFlags As Integer) As IntPtr

    Public maxIconSize As Integer = SHGFI_ICON
    Public appLauncherEnabled As Boolean
    Private processList() As ProcessInfo
    Private processRunningList As HashMap
    Private prevFullProcessCnt As Long
    Private lastProcRefreshDate As System.TimeSpan
    Private pollAppList As Boolean
    Private applicationFrameHostPID As Integer
    Private applicationFrameChildWindow As IntPtr
    Const SHGFI_ICON = &H100
    Const SHGFI_SMALLICON = &H1
    Const SHGFI_LARGEICON = &H0


    Dim nIndex = 0
    Private prevAppCnt As Integer
    Private prevDockCnt As Integer
    Private prevProcessCnt As Integer
    Private prevProcessList As String

    Public currentAppPID As Integer
    Public currentAppName As String
    Private currentAppHandle As IntPtr
    Private lastAppChange As String
    Private lastAppTitle As String
    Private lastAppDescription As String

    Public appList As List(Of HashMap)
    Public appIconList As New HashMap
    Public runningAppIDHash As New HashMap
    Private runningAppIDString As String
    Private pendingForceRefresh As Boolean
    Private isBuildingApplicationList As Boolean
    Private pollingThread As System.Threading.Thread
    Private pollingThread2 As System.Threading.Thread
    Private isAppPolling As Boolean
    Private didSendInitAppList As Boolean

    Public useApplicationDir As String
    Public Event SendImage(ByVal theImage As Image, ByVal filename As String)
    Public Event SendData(ByVal command As String)
    Public Event sendFileToClient(ByVal byteData As Byte(), ByVal filename As String)
    Public Event gotAppChange(pID As Integer, appName As String, appDescription As String, appPath As String, hwnd As IntPtr)
    Public Event SendAppIcons(appList As List(Of HashMap))

    Private Delegate Sub PassThroughSendDataDelegate(ByVal command As String)
    Private Delegate Sub PassThroughgotAppChangeDelegate(ByVal pID As Integer, ByVal appName As String, ByVal appDescription As String, ByVal appPath As String)

    Dim clipboardString As String
    Dim clipboardImage As Image
    Dim clipboardImageSize As Size
    Dim suppressClipboardPoll As Boolean
    Dim firstClipPoll As Boolean

    Private thumbCreator As New ThumbnailCreator

    Public Sub New(theParent As Form)
        Me.New()
        parent = theParent
        processRunningList = New HashMap
    End Sub

    Public Sub New()
    End Sub

    Public Function isServiceInstalled(Optional ServiceName As String = "") As Boolean
        Dim bServiceInstalled As Boolean
        Dim srvcList() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices
        bServiceInstalled = False
        Dim service As String
        For Each serviceDetail As System.ServiceProcess.ServiceController In srvcList
            service = serviceDetail.DisplayName
            If service.ToUpper = ServiceName.ToUpper Then bServiceInstalled = True : Exit For
        Next
        Return bServiceInstalled
    End Function

    Public Function isServiceRunning(Optional ServiceName As String = "") As Boolean
        Try
            Dim objServiceController As New System.ServiceProcess.ServiceController
            objServiceController.MachineName = "localhost"
            objServiceController.ServiceName = ServiceName
            isServiceRunning = (objServiceController.Status = ServiceProcess.ServiceControllerStatus.Running)
            objServiceController = Nothing
        Catch ex As Exception
            isServiceRunning = True
        End Try
    End Function


    Public Function PrevInstance() As Boolean
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub pause(ms As Long)
        Dim t As Date
        t = Now
        While (Now - t).TotalMilliseconds <= ms
            My.Application.DoEvents()
        End While
    End Sub

    Public Function IsTask(ByVal hwndTask As Long) As Boolean
        Dim lngStyle As Long
        Dim bTask As Boolean
        Try
            lngStyle = GetWindowLong(hwndTask, GWL_STYLE)
            If (lngStyle And WS_VISIBLE) = WS_VISIBLE Then
                bTask = True
            End If
        Catch ex As Exception

        End Try
        Return bTask
    End Function
    Public Function getApplicationList() As Collection
    End Function

    Public Sub sendInitAppList()
        runningAppIDString = ""
        prevProcessCnt = 0
        prevDockCnt = 0
        prevFullProcessCnt = 0
        runningAppIDHash = New HashMap
        appIconList = New HashMap
        buildAppList(True)
        pollFrontApp(True)

    End Sub

    Public Function buildAppList(sendToClient As Boolean) As Boolean
        isBuildingApplicationList = True
        Dim appCnt As Integer = 0
        Dim appName As String
        Dim ptr As Integer
        Dim p As ProcessInfo
        Dim processInfoListToSend As New List(Of HashMap)
        Dim processInfoHash As HashMap
        Dim processID As String
        Dim fExists As Boolean
        Dim appKey As String
        Dim refreshProcessAppList As Boolean

        refreshProcessAppList = refreshActiveProcessList(False)

        Dim shortcutPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Microsoft\Internet Explorer\Quick Launch\User Pinned\TaskBar"
        If System.IO.Directory.Exists(shortcutPath) = False Then
            shortcutPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\Microsoft\Internet Explorer\Quick Launch"
        End If
        If useApplicationDir <> "" Then
            shortcutPath = useApplicationDir
        End If
        Dim shortcutTarget As String = ""

        Dim c = 0
        Dim lnknames() As System.IO.FileInfo
        Dim dir As New System.IO.DirectoryInfo(shortcutPath)
        Dim dockCnt As Integer
        Try
            lnknames = dir.GetFiles("*.lnk", System.IO.SearchOption.AllDirectories)
            dockCnt = lnknames.Length
        Catch ex As Exception
            lnknames = Nothing
            dockCnt = 0
        End Try
        Dim rebuildDock As Boolean
        If refreshProcessAppList = True Or prevDockCnt <> dockCnt Then
            rebuildDock = True
        Else
            GoTo skip
        End If
        appList = New List(Of HashMap)
        runningAppIDHash = New HashMap
        runningAppIDString = ""
        prevProcessCnt = processList.Length
        Dim appNameHash As New HashMap
        If rebuildDock Then
            writeDebugLog("Start Dock Rebuild")
            appKey = "C:\Windows\Explorer.exe"
            appName = "Windows Explorer"

            processInfoHash = New HashMap
            processInfoHash.setValue("IsRunning", "1")
            processInfoHash.setValue("AppKey", appKey)
            processInfoHash.setValue("Name", appName)
            processInfoHash.setValue("Path", appKey)
            processInfoHash.setValue("Title", appName)
            processInfoHash.setValue("PID", "0")
            If appIconList.ContainsKey(appKey) = False Then
                appIconList.setValue(appKey, True)
                processInfoListToSend.Add(processInfoHash)
            End If
            appList.Add(processInfoHash)
            appNameHash.setValue(appKey.ToLower, appList.Count - 1)

            If Not lnknames Is Nothing Then
                For Each sPath In lnknames
                    If sPath.Name = "Microsoft Edge.lnk" Then
                        Console.WriteLine(sPath.Name)
                    End If
                    If sPath.Extension.ToLower = ".lnk" Then
                        Try
                            fExists = True
                            shortcutTarget = getShortcutTarget(sPath.FullName)
                            appKey = shortcutTarget.ToLower
                            If shortcutTarget.Length > 0 Then

                                appName = GetFileNameFromPath(sPath.Name, True)
                                Console.WriteLine("###" + appName)
                                If appName.ToLower.Contains("team") Then
                                    Console.WriteLine("### team: " + appKey)
                                End If
                                If appName.ToLower <> "windows explorer" Then
                                    processInfoHash = New HashMap
                                    processInfoHash.setValue("IsRunning", "0")
                                    processInfoHash.setValue("AppKey", appKey)
                                    processInfoHash.setValue("Name", appName)
                                    processInfoHash.setValue("Path", shortcutTarget)
                                    processInfoHash.setValue("Title", appName)
                                    processInfoHash.setValue("PID", "0")
                                    appList.Add(processInfoHash)
                                    appNameHash.setValue(appKey.ToLower, appList.Count - 1)
                                    If appIconList(appKey) Is Nothing Then
                                        appIconList.setValue(appKey, True)
                                        processInfoListToSend.Add(processInfoHash)
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End If

            Dim titleList As List(Of String)
            Dim itemIndex As Integer
            For ptr = 0 To processList.Length - 1
                Try
                    p = processList(ptr)
                    processID = p.ID.ToString
                    If (p.fileName Is Nothing) Then
                    Else
                        appKey = p.fileName.ToLower
                    End If

                    If p.fileDescription.ToLower.Contains("team") Then
                        Console.WriteLine("### team: " + appKey)
                    End If
                    titleList = Nothing
                    itemIndex = -1
                    processInfoHash = New HashMap
                    Dim isNewEntry As Boolean = True
                    If appNameHash(appKey) Is Nothing = True Then
                        itemIndex = -1
                        processInfoHash = New HashMap
                        isNewEntry = True
                    Else
                        itemIndex = CInt(appNameHash(appKey))
                        processInfoHash = CType(appList.Item(itemIndex), HashMap)
                        titleList = CType(processInfoHash("AppTitleList"), List(Of String))
                        isNewEntry = False
                    End If
                    If titleList Is Nothing = True Then
                        titleList = New List(Of String)()
                    End If
                    appName = p.fileDescription
                    If appName = "Microsoft Edge" Or appName = "msedge" Then
                        Console.WriteLine()
                    End If
                    processInfoHash.setValue("IsRunning", "1")
                    processInfoHash.setValue("AppKey", appKey)
                    processInfoHash.setValue("Name", appName)
                    processInfoHash.setValue("Path", p.fileName)
                    processInfoHash.setValue("PID", processID)
                    runningAppIDHash.setValue(processID, processID)
                    If runningAppIDString.Length > 0 Then
                        runningAppIDString = runningAppIDString + "|"
                    End If
                    runningAppIDString = runningAppIDString + processID

                    If itemIndex = -1 Then
                        appList.Add(processInfoHash)
                    Else
                        appList.Item(itemIndex) = processInfoHash
                        appNameHash.Remove(appKey)
                    End If
                    appCnt = appCnt + 1
                    If appIconList(appKey) Is Nothing Then
                        appIconList.setValue(appKey, True)
                        processInfoListToSend.Add(processInfoHash)
                    End If
                Catch ex As System.ComponentModel.Win32Exception
                Catch ex As Exception
                End Try
            Next
        End If

        prevDockCnt = dockCnt
        prevAppCnt = appCnt
        If processInfoListToSend.Count > 0 Then
            RaiseEvent SendAppIcons(processInfoListToSend)
        End If
        sendAppList()
        If rebuildDock And sendToClient = True Then
        End If
skip:
        appList = Nothing
        runningAppIDHash = Nothing
        appNameHash = Nothing
        isBuildingApplicationList = False
        Return True
    End Function

    Public Function getWindowList_OLD() As IntPtr()
        Dim windowHandles As New List(Of IntPtr)()
        Dim ThisTask As IntPtr = FindWindow(Nothing, Nothing)
        ThisTask = GetWindow(ThisTask, GW_HWNDFIRST)

        Do While (ThisTask <> 0)
            Try
                If IsTask(ThisTask) Then
                    windowHandles.Add(ThisTask)
                End If
            Catch ex As Exception

            End Try
            ThisTask = GetWindow(ThisTask, GW_HWNDNEXT)
        Loop

        Return windowHandles.ToArray()
    End Function

    Private Function refreshActiveProcessList(Optional forceRefresh As Object = False) As Boolean
        Static edgeApplicationPath As String
        Dim appCnt As Long
        Dim processInfoList As New List(Of ProcessInfo)
        Dim windowInfoList As New ArrayList
        Dim processString As New StringBuilder

        If getWindowList(windowInfoList) = False Then GoTo refreshDone

        forceRefresh = False
        If pendingForceRefresh Then forceRefresh = True
        pendingForceRefresh = False
        refreshActiveProcessList = False
        prevFullProcessCnt = windowInfoList.Count()

        Dim ptr As Integer
        Dim procNm As String = ""
        For ptr = 0 To windowInfoList.Count() - 1
            procNm = ""
            Dim processInfoAsStringDictionary As Dictionary(Of String, String) = TryCast(windowInfoList(ptr), Dictionary(Of String, String))

            If processInfoAsStringDictionary Is Nothing OrElse Not processInfoAsStringDictionary.ContainsKey("HWND") OrElse Not processInfoAsStringDictionary.ContainsKey("Title") Then
                Continue For ' Skip if the structure is not expected
            End If

            Dim windowHandleStr As String = processInfoAsStringDictionary("HWND")
            Dim processTitle As String = processInfoAsStringDictionary("Title")
            ' Parse the window handle (hwnd)
            Dim mainWindowHandle As Integer
            If Not Int32.TryParse(windowHandleStr, mainWindowHandle) Then
                Continue For ' Skip if hwnd is not a valid integer
            End If

            Dim procId As Integer = 0
            Dim currentProcess As Process
            Try
                GetWindowThreadProcessId(mainWindowHandle, procId)
                currentProcess = Process.GetProcessById(procId)
                If currentProcess.MainModule Is Nothing Then
                    'doesn't launch so skip
                    Continue For
                End If
            Catch ex As System.ComponentModel.Win32Exception
                Continue For
            Catch ex As Exception
                Continue For
            End Try

            If processRunningList Is Nothing Then GoTo refreshDone

            procNm = currentProcess.ProcessName
            Dim pInstance = processRunningList(procNm)
            If procNm = "VB6" Then
                Continue For
            End If
            If pInstance Is Nothing Or pInstance Then
                procNm = currentProcess.ProcessName
                If procNm = "svchost" Or procNm = "mmc" Or procNm = "ApplicationFrameHost" Or procNm.ToLower.Contains("servicehub") Then
                    Continue For
                End If
                If pInstance Is Nothing = True Then
                    'is new instance
                    If currentProcess Is Nothing Then
                        processRunningList.setValue(procNm, False)
                        Continue For
                    End If

                    Try
                        If currentProcess.MainWindowHandle = IntPtr.Zero Then
                        End If
                        If currentProcess.MainWindowTitle = "" Then
                            processRunningList.setValue(procNm, False)
                            Continue For
                        End If
                        If currentProcess.MainModule Is Nothing Then
                            processRunningList.setValue(procNm, False)
                            Continue For
                        End If
                        If currentProcess.MainModule.FileVersionInfo.FileDescription Is Nothing Then
                            processRunningList.setValue(procNm, False)
                            Continue For
                        End If
                    Catch ex As System.ComponentModel.Win32Exception
                        Continue For
                    Catch ex As Exception
                        Continue For
                    End Try
                    If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "microsoft edge" Then
                        edgeApplicationPath = currentProcess.MainModule.FileName
                    End If
                    If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "microsoft edge content process" Or
                        currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "microsoft edge - SKIP" Or
                    currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "scriptedsandbox64.exe" Then
                        Continue For
                    End If
                    If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows explorer" Or
                    currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows sidebar" Or
                    currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows desktop gadgets" Then
                        processRunningList.setValue(procNm, False)
                        Continue For
                    End If

                End If
                If currentProcess.MainWindowHandle = IntPtr.Zero Then
                End If

                processRunningList.setValue(procNm, True)

                Dim processInfo As ProcessInfo
                processInfo.ID = currentProcess.Id.ToString
                processInfo.processTitle = currentProcess.MainWindowTitle
                processInfo.mainWindowHandle = currentProcess.MainWindowHandle
                If currentProcess.MainModule.ModuleName.IndexOf(".") > 1 Then
                    processInfo.moduleName = currentProcess.MainModule.ModuleName.Substring(0, currentProcess.MainModule.ModuleName.Length - 4)
                Else
                    processInfo.moduleName = currentProcess.MainModule.ModuleName
                End If
                If processInfo.moduleName.ToLower = "chrome" Then
                End If
                If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "application frame host" Then
                    Console.WriteLine(procNm)
                    processInfo.fileDescription = "Microsoft Edge"
                    processInfo.fileName = edgeApplicationPath
                    processInfo.moduleName = "Edge"
                Else
                    processInfo.fileDescription = currentProcess.MainModule.FileVersionInfo.FileDescription
                    processInfo.fileName = currentProcess.MainModule.FileName
                End If

                processInfoList.Add(processInfo)
                If processString.Length > 0 Then
                    processString.Append("|")
                End If
                processString.Append(currentProcess.Id.ToString)

                Try
                Catch ex As Exception

                End Try

                appCnt = appCnt + 1
            Else
            End If
        Next

        If runningAppIDString <> processString.ToString Then
            refreshActiveProcessList = True
            runningAppIDString = processString.ToString
        Else
            refreshActiveProcessList = False
        End If

refreshDone:
        lastProcRefreshDate = Now.TimeOfDay
        processList = Nothing
        processList = processInfoList.ToArray()
        Return refreshActiveProcessList

    End Function

    Private Function refreshActiveProcessList_PREV(Optional forceRefresh As Object = False) As Boolean
        Static edgeApplicationPath As String
        Dim appCnt As Long
        Dim processInfo As ProcessInfo
        Dim processInfoList As New List(Of ProcessInfo)
        Dim theProcessList() As Process
        Dim processString As New StringBuilder
        Dim currentProcess As Process
        Dim ptr As Integer
        Dim procNm As String
        Try
            theProcessList = Process.GetProcesses()
        Catch ex As Exception
            GoTo refreshDone
        End Try

        forceRefresh = False
        If pendingForceRefresh Then forceRefresh = True
        pendingForceRefresh = False
        refreshActiveProcessList_PREV = False
        Dim processIdList As String
        Dim idx, lastIdx As Integer
        If Not forceRefresh Then
            If prevFullProcessCnt = theProcessList.Length Then
                processIdList = ""
                lastIdx = theProcessList.Length - 1
                For idx = 0 To lastIdx
                    Try
                        currentProcess = theProcessList(idx)
                        If currentProcess IsNot Nothing Then
                            processIdList = processIdList + "|" + CStr(currentProcess.Id)
                        End If
                    Catch ex As Exception
                    End Try
                Next
                If processIdList = prevProcessList Then GoTo noChange
                Console.WriteLine("NEEDS REFRESH")
                prevProcessList = processIdList
            End If
        End If

        prevFullProcessCnt = theProcessList.Length
        procNm = ""
        For ptr = 0 To theProcessList.Length - 1
            Try
                procNm = ""
                currentProcess = theProcessList(ptr)
                procNm = currentProcess.ProcessName
                Dim pInstance As Object
                Try
                    Console.WriteLine("****** " + procNm + " ** " + currentProcess.MainWindowTitle + " ** " + currentProcess.Id.ToString)
                Catch ex As Exception
                    Console.WriteLine("Error: " + ex.Message)
                End Try
                pInstance = processRunningList(procNm)
                If procNm = "VB6" Then
                    Continue For
                End If
                If pInstance Is Nothing Or pInstance Then
                    procNm = currentProcess.ProcessName
                    If procNm = "Calculator" Or procNm.ToLower = "firefox" Then
                        Console.WriteLine("HERE: " + currentProcess.ToString)
                    End If
                    If procNm = "svchost" Or procNm = "mmc" Or procNm = "ApplicationFrameHost" Or procNm.ToLower.Contains("servicehub") Then
                        Continue For
                    End If
                    If pInstance Is Nothing Then
                        If currentProcess Is Nothing Then
                            processRunningList.setValue(procNm, False)
                            Continue For
                        End If
                        Try
                            If currentProcess.MainWindowHandle = 0 Then
                            End If
                            If currentProcess.MainWindowTitle = "" Then
                                processRunningList.setValue(procNm, False)
                                Continue For
                            End If
                            If currentProcess.MainModule Is Nothing Then
                                processRunningList.setValue(procNm, False)
                                Continue For
                            End If
                            If currentProcess.MainModule.FileVersionInfo.FileDescription Is Nothing Then
                                processRunningList.setValue(procNm, False)
                                Continue For
                            End If
                        Catch ex As System.ComponentModel.Win32Exception
                            Continue For
                        Catch ex As Exception
                            Continue For
                        End Try
                        If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "microsoft edge" Then
                            edgeApplicationPath = currentProcess.MainModule.FileName
                        End If
                        If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "microsoft edge content process" Or
                            currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "microsoft edge" Or
                            currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "scriptedsandbox64.exe" Then
                            Continue For
                        End If
                        If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows explorer" Or
                            currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows sidebar" Or
                            currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows desktop gadgets" Then
                            processRunningList.setValue(procNm, False)
                            Continue For
                        End If
                    End If
                    If currentProcess.MainWindowHandle = IntPtr.Zero Then
                    End If

                    processRunningList.setValue(procNm, True)

                    processInfo.ID = currentProcess.Id.ToString
                    processInfo.processTitle = currentProcess.MainWindowTitle
                    processInfo.mainWindowHandle = currentProcess.MainWindowHandle
                    If currentProcess.MainModule.ModuleName.IndexOf(".") > 1 Then
                        processInfo.moduleName = currentProcess.MainModule.ModuleName.Substring(0, currentProcess.MainModule.ModuleName.Length - 4)
                    Else
                        processInfo.moduleName = currentProcess.MainModule.ModuleName
                    End If
                    If processInfo.moduleName.ToLower = "chrome" Then
                        Console.WriteLine("****** " + currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower + " ** " + currentProcess.MainWindowTitle + " ** " + currentProcess.MainWindowHandle.ToString)
                    End If
                    If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "application frame host" Then
                        Console.WriteLine(procNm)
                        processInfo.fileDescription = "Microsoft Edge"
                        processInfo.fileName = edgeApplicationPath
                        processInfo.moduleName = "Edge"
                    Else
                        processInfo.fileDescription = currentProcess.MainModule.FileVersionInfo.FileDescription
                        processInfo.fileName = currentProcess.MainModule.FileName
                    End If

                    processInfoList.Add(processInfo)
                    If processString.Length > 0 Then
                        processString.Append("|")
                    End If
                    processString.Append(currentProcess.Id.ToString)
                    appCnt = appCnt + 1
                Else
                End If
            Catch ex As Exception
            End Try
        Next

        Console.WriteLine("PREV: " + runningAppIDString)
        Console.WriteLine("NOW: " + processString.ToString)
        If runningAppIDString <> processString.ToString Then
            refreshActiveProcessList_PREV = True
            runningAppIDString = processString.ToString
        Else
            refreshActiveProcessList_PREV = False
        End If

refreshDone:
        lastProcRefreshDate = Now.TimeOfDay
        processList = Nothing
        processList = processInfoList.ToArray()
noChange:
        Return refreshActiveProcessList_PREV
    End Function

    Public Function getWindows()
    End Function

    Public Function getActiveProcessList() As Process()
        Dim theProcessList() As Process = Process.GetProcesses()
        Dim theProcessInfoList = New List(Of Process)()

        Dim ptr As Integer
        Dim currentProcess As Process
        Dim procNm As String = ""
        For ptr = 0 To theProcessList.Length - 1
            Try
                procNm = ""
                currentProcess = theProcessList(ptr)
                procNm = currentProcess.ProcessName
                If currentProcess Is Nothing Then
                    Continue For
                End If
                If currentProcess.MainModule Is Nothing Then
                    Continue For
                End If
                If IsTask(currentProcess.MainWindowHandle) = False Then
                    Continue For
                End If
                If currentProcess.MainModule.FileVersionInfo.FileDescription Is Nothing Then
                    Continue For
                End If
                If currentProcess.MainWindowHandle = 0 Then
                    Continue For
                End If
                Console.WriteLine(currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower + " " + currentProcess.MainWindowTitle + " " + currentProcess.MainWindowHandle.ToString)
                If currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows explorer" Or
                    currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows sidebar" Or
                currentProcess.MainModule.FileVersionInfo.FileDescription.ToLower = "windows desktop gadgets" Then
                    Continue For
                End If
                theProcessInfoList.Add(currentProcess)
                Application.DoEvents()
            Catch ex As Exception

            End Try
        Next
        getActiveProcessList = theProcessInfoList.ToArray()
    End Function


    Public Function getApplicationProcessHash() As HashMap

        Dim processHash As New HashMap

        Dim theProcessList() As Process
        Dim ptr As Integer
        Try
            theProcessList = Process.GetProcesses()
        Catch ex As Exception
        End Try

        For ptr = 0 To theProcessList.GetUpperBound(0)
            If IsTask(theProcessList(ptr).MainWindowHandle) = True Then
                Try
                    If Not theProcessList(ptr).MainModule Is Nothing Then
                        If theProcessList(ptr).MainModule.FileVersionInfo.FileDescription.ToLower <> "windows explorer" Then
                            processHash.setValue(theProcessList(ptr).Id, 1)
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
        Return processHash
    End Function


    Public Sub sendAppList()
        If appList Is Nothing Then Return
        Dim cmdstring As StringBuilder
        Dim b As HashMap
        Dim i As Integer
        cmdstring = New StringBuilder
        For i = 0 To appList.Count - 1
            b = appList.Item(i)
            If cmdstring.Length > 0 Then
                cmdstring.Append(EOGChar)
            End If
            cmdstring.Append(b("Name") & EOUChar & b("IsRunning") & EOUChar & b("AppKey") & EOUChar & b("PID"))
        Next
        mySendDataToClient("APPLIST" + EORChar + cmdstring.ToString)
        cmdstring = Nothing
    End Sub

    Public Sub sendIconList()
        Console.WriteLine("SEND APP LIST")
        If appList Is Nothing Then Return
        Dim cmdstring As StringBuilder
        Dim b As HashMap
        Dim i As Integer
        cmdstring = New StringBuilder
        For i = 0 To appList.Count - 1
            b = appList.Item(i)
            If appIconList(b("AppKey")) IsNot Nothing Then
                If cmdstring.Length > 0 Then
                    cmdstring.Append(EOGChar)
                End If
                cmdstring.Append(b("Name") & EOUChar & b("AppKey") & EOUChar & appIconList(b("AppKey")))
            End If
        Next
        If cmdstring.Length > 0 Then
            mySendDataToClient("APPICON" + EORChar + cmdstring.ToString)
        Else

        End If
        cmdstring = Nothing
    End Sub

    Public Sub sendIconForString(iconString As String, applicationName As String, appKey As String)
        mySendDataToClient("APPICON" + EORChar + applicationName + EOUChar + appKey + EOUChar + iconString)
    End Sub

    Public Sub mySendDataToClient(command As String)
        RaiseEvent SendData(command)
    End Sub
    Public Sub sendFile(byteData As Byte(), filename As String)
        RaiseEvent sendFileToClient(byteData, filename)
    End Sub

    Public Function getIconString(filename As String)
        Return getIconString(filename, IntPtr.Zero)
    End Function

    Public Function getIconString(filename As String, windowHandle As IntPtr)
        If filename.IndexOf("TestIP") > 0 Then
            Console.WriteLine("TestIP")
        End If
        writeDebugLog("Get icon for file Start: " + filename)
        Dim bm As Bitmap = Nothing
        bm = getIconBitmapForWindow(windowHandle, maxIconSize)
        If bm Is Nothing Then
            bm = getIconBitmapForPath(filename, maxIconSize)
        End If
        Dim s As String = ""
        If (Not bm Is Nothing) Then
            s = bitmapToString(bm)
            bm.Dispose()
            writeDebugLog("Get icon for file End: " + filename)
        Else
        End If
        Return s
    End Function

    Private Function IsShellForegroundProcess(procApp As Process) As Boolean
        Dim processName As String = ""
        Try
            processName = procApp.ProcessName.ToLower
        Catch ex As Exception
            Return False
        End Try

        Return processName = "searchhost" Or
               processName = "startmenuexperiencehost" Or
               processName = "shellexperiencehost" Or
               processName = "textinputhost"
    End Function

    Private Function GetClassIconHandle(ByVal windowHandle As IntPtr, ByVal iconType As Integer) As IntPtr
        If windowHandle = IntPtr.Zero Then Return IntPtr.Zero
        If IntPtr.Size = 8 Then
            Return GetClassLongPtr(windowHandle, iconType)
        Else
            Return GetClassLong(windowHandle, iconType)
        End If
    End Function

    Private Function getIconBitmapForWindow(ByVal windowHandle As IntPtr, ByVal iconSize As Integer) As Bitmap
        If windowHandle = IntPtr.Zero OrElse iconSize = 0 Then Return Nothing
        Dim iconHandle As IntPtr = SendMessage(windowHandle, WM_GETICON, New IntPtr(ICON_BIG), IntPtr.Zero)
        If iconHandle = IntPtr.Zero Then
            iconHandle = SendMessage(windowHandle, WM_GETICON, New IntPtr(ICON_SMALL2), IntPtr.Zero)
        End If
        If iconHandle = IntPtr.Zero Then
            iconHandle = SendMessage(windowHandle, WM_GETICON, New IntPtr(ICON_SMALL), IntPtr.Zero)
        End If
        If iconHandle = IntPtr.Zero Then
            iconHandle = GetClassIconHandle(windowHandle, GCL_HICON)
        End If
        If iconHandle = IntPtr.Zero Then
            iconHandle = GetClassIconHandle(windowHandle, GCL_HICONSM)
        End If
        If iconHandle = IntPtr.Zero Then Return Nothing
        Try
            Dim icoTemp As Icon = Icon.FromHandle(iconHandle)
            Dim bmpTemp As Bitmap = icoTemp.ToBitmap()
            Dim bmpIcon As New Bitmap(iconSize, iconSize)
            Dim g As Graphics = Graphics.FromImage(bmpIcon)

            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmpTemp, 0, 0, bmpIcon.Width, bmpIcon.Height)
            g.Dispose()
            bmpTemp.Dispose()
            Return bmpIcon
        Catch
            Return Nothing
        End Try
    End Function

    Public Function bitmapToString(bmp As Bitmap) As String
        If bmp Is Nothing Then Return ""
        Dim ms As New IO.MemoryStream
        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        Dim byteImage(ms.Length - 1) As Byte
        ms.Position = 0
        ms.Read(byteImage, 0, ms.Length)
        bitmapToString = Convert.ToBase64String(byteImage)
        byteImage = Nothing
        ms = Nothing

    End Function

    Private Function bitmapToPlainString(bmp As Bitmap) As String
        If bmp Is Nothing Then Return ""
        Dim ms As New IO.MemoryStream
        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        Dim byteImage(ms.Length - 1) As Byte
        ms.Position = 0
        ms.Read(byteImage, 0, ms.Length)
        Return System.Text.Encoding.UTF8.GetString(byteImage)

    End Function

    Public Sub switchToProcessByName(processName As String)
        Dim procList() As Process = System.Diagnostics.Process.GetProcessesByName(Trim(processName))
        Dim idx As Integer
        If procList.Length > 0 Then
            For idx = 0 To procList.Length - 1
                If procList(idx).MainWindowHandle <> 0 Then
                    setWindowAction(procList(idx).MainWindowHandle, programActionTypes.PROGRAM_SWITCH_TYPE)
                End If
            Next
        End If
    End Sub

    Public Function runProgram(path As String, Optional onlyIfRunning As Boolean = False) As Boolean
        If path Is Nothing Then Return False
        Dim result As Boolean = False
        Dim strAppName As String
        Dim procList() As Process
        path = getFullPath(path)
        Dim pFound As Boolean = False
        strAppName = GetFileNameFromPath(path, True)
        Dim i As Integer
        procList = System.Diagnostics.Process.GetProcessesByName(Trim(strAppName))
        If procList.Length > 0 Then
            For i = 0 To procList.Length - 1
                If procList(i).MainWindowHandle <> 0 Then
                    setWindowAction(procList(i).MainWindowHandle, programActionTypes.PROGRAM_SWITCH_TYPE)
                    result = True
                    pFound = True
                    Exit For
                End If
            Next
        End If
        If pFound = False Then
            If onlyIfRunning = False Then
                Try
                    Process.Start(path)
                Catch ex As Exception
                End Try
            End If
        End If
        Return result
    End Function

    Public Sub switchToProgramByHWND(hWindow As IntPtr)
        Try
            PostMessage(CInt(hWindow), WM_SYSCOMMAND, SC_RESTORE, 0&)
            OpenIcon(hWindow)
            SetForegroundWindow(hWindow)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub setProgramActionForCurrentApplication(programAction As Integer)
        setProgramAction(GetForegroundProcessID, programAction)
    End Sub

    Public Sub setProgramAction(PID As Integer, programAction As Integer)
        If PID = 0 And programAction = programActionTypes.PROGRAM_SWITCH_TYPE Then
            showDesktop()
            Return
        End If
        If PID = 0 And programAction = programActionTypes.PROGRAM_CLOSE_TYPE Then
            Dim windowId As IntPtr
            Dim foregroundId As Integer
            Try
                windowId = GetForegroundWindow()
                GetWindowThreadProcessId(windowId, foregroundId)
                Dim p As Process = Process.GetProcessById(foregroundId)
                If p.MainModule IsNot Nothing Then
                    setWindowAction(p.MainWindowHandle, programAction)
                End If
            Catch ex As Exception
            End Try
            Return
        End If

        Dim pList As List(Of IntPtr) = New List(Of IntPtr)
        Dim hWindow As IntPtr
        Dim windowText As String
        Dim textSize As Long
        Dim procId As Integer
        Dim byPassMulti As Boolean
        Dim activeId As Integer
        Dim index As Integer

        Dim ThisTask As IntPtr = FindWindow(Nothing, Nothing)
        ThisTask = GetWindow(ThisTask, GW_HWNDFIRST)
        If programAction = programActionTypes.PROGRAM_HIDE_TYPE Or programAction = programActionTypes.PROGRAM_MAX_TYPE Or programAction = programActionTypes.PROGRAM_CLOSE_TYPE Then
            ' CHECK IF PID IS ACTIVE WINDOW
            ' BYPASS MULTI FIND CHECK IF THIS IS TRUE
            Try
                Dim windowId As IntPtr = GetForegroundWindow()
                GetWindowThreadProcessId(windowId, activeId)
                If activeId = PID Then
                    byPassMulti = True
                End If
            Catch ex As Exception
            End Try
        End If
        If byPassMulti = False Then

            Do While (ThisTask <> 0)
                Try
                    If IsTask(ThisTask) Then
                        Try
                            GetWindowThreadProcessId(ThisTask, procId)
                            If procId = PID Then
                                textSize = GetWindowTextLength(ThisTask)
                                If textSize > 0 Then
                                    pList.Add(ThisTask)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Catch ex As Exception

                End Try
                ThisTask = GetWindow(ThisTask, GW_HWNDNEXT)
            Loop
        End If
        Dim p1 As Process
        If pList.Count = 1 Or byPassMulti = True Then
            Try
                p1 = Process.GetProcessById(PID)
                If p1.MainModule IsNot Nothing Then
                    If PID = currentAppPID Then currentAppPID = -1
                    setWindowAction(p1.MainWindowHandle, programAction)
                End If
            Catch ex As Exception
            End Try
        Else
            Dim appListText As String = ""
            For index = 0 To pList.Count - 1
                hWindow = pList(index)
                textSize = GetWindowTextLength(hWindow)
                windowText = Space(textSize + 1)
                textSize = GetWindowText(hWindow, windowText, textSize + 1)
                windowText = Left(windowText, Len(windowText) - 1)
                If appListText.Length > 0 Then
                    appListText = appListText + EOGChar
                End If
                appListText = appListText + windowText + EOUChar + hWindow.ToString
            Next
            If appListText.Length > 0 Then
                mySendDataToClient("APPWINDOWLIST" + EORChar + programAction.ToString + EORChar + appListText)
                Console.WriteLine("APPWINDOWLIST" + EORChar + programAction.ToString + EORChar + appListText)
            End If
        End If
    End Sub

    Public Sub setWindowActionByName(ByVal appName As String, programAction As Integer)
        Dim windowId As IntPtr
        windowId = FindWindow(appName, Nothing)
        MsgBox(windowId)
    End Sub

    Public Sub setWindowAction(ByVal hWindow As IntPtr, programAction As Integer)
        Try
            If programAction = programActionTypes.PROGRAM_SWITCH_TYPE Then
                If hWindow = 0 Then
                    Return

                End If

                OpenIcon(hWindow)
                SetForegroundWindow(hWindow)
            ElseIf programAction = programActionTypes.PROGRAM_HIDE_TYPE Then
                PostMessage(CInt(hWindow), WM_SYSCOMMAND, SC_MINIMIZE, 0&)
            ElseIf programAction = programActionTypes.PROGRAM_MAX_TYPE Then
                PostMessage(CInt(hWindow), WM_SYSCOMMAND, SC_MAXIMIZE, 0&)
            ElseIf programAction = programActionTypes.PROGRAM_CLOSE_TYPE Then
                PostMessage(CInt(hWindow), WM_CLOSE, 0&, 0&)
            End If
        Catch ex As Exception
        End Try

    End Sub

    Public Sub showDesktop()
        Try
            Dim sh
            sh = CreateObject("Shell.Application")
            sh.MinimizeAll()
        Catch ex As Exception

        End Try
    End Sub

    Public Function GetFileNameFromPath(path As String, Optional ignoreExtension As Boolean = False) As String
        Try
            Dim fileName As String = path.Substring(path.LastIndexOf("\") + 1)
            If ignoreExtension Then
                Dim pos As Integer = fileName.LastIndexOf(".")
                If pos > 1 Then
                    fileName = fileName.Substring(0, pos)
                End If
            End If
            Return fileName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetForegroundProcessID() As Integer
        Dim windowId As IntPtr
        Dim activeId As Integer
        GetForegroundProcessID = 0
        Try
            windowId = GetForegroundWindow()
            GetWindowThreadProcessId(windowId, activeId)
            GetForegroundProcessID = activeId
        Catch ex As Exception
        End Try
    End Function

    Public Function GetForegroundProcessName(ByRef description As String, ByRef path As String, Optional ByRef windowHandle As Integer = -1) As String
        Dim processInfo As ProcessInfo = GetForegroundProcess()
        description = processInfo.fileDescription
        path = processInfo.fileName
        windowHandle = processInfo.mainWindowHandle
        If processInfo.ID = "" Then Return ""
        Try
            Return Process.GetProcessById(CInt(processInfo.ID)).ProcessName
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Private Function IsApplicationFrameHostProcess(procApp As Process) As Boolean
        Try
            Return procApp.ProcessName.ToLower = "applicationframehost" Or procApp.MainModule.FileVersionInfo.FileDescription.ToLower = "application frame host"
        Catch ex As Exception
            Return procApp.ProcessName.ToLower = "applicationframehost"
        End Try
    End Function

    Private Function FindApplicationFrameChildWindowCallback(ByVal childWindow As IntPtr, ByVal parameter As IntPtr) As Boolean
        Dim processId As IntPtr = IntPtr.Zero
        GetWindowThreadProcessId(childWindow, processId)
        If processId <> IntPtr.Zero AndAlso processId.ToInt32() <> applicationFrameHostPID Then
            Try
                Dim childProcess As Process = Process.GetProcessById(processId.ToInt32())
                If childProcess.ProcessName.ToLower <> "applicationframehost" Then
                    applicationFrameChildWindow = childWindow
                    Return False
                End If
            Catch
            End Try
        End If
        Return True
    End Function

    Private Function GetApplicationFrameChildProcess(frameWindow As IntPtr, framePID As Integer, ByRef childWindow As IntPtr) As Process
        applicationFrameHostPID = framePID
        applicationFrameChildWindow = IntPtr.Zero
        EnumChildWindows(frameWindow, AddressOf FindApplicationFrameChildWindowCallback, IntPtr.Zero)

        If applicationFrameChildWindow <> IntPtr.Zero Then
            Dim childProcessId As IntPtr = IntPtr.Zero
            GetWindowThreadProcessId(applicationFrameChildWindow, childProcessId)
            If childProcessId <> IntPtr.Zero Then
                childWindow = applicationFrameChildWindow
                Return Process.GetProcessById(childProcessId.ToInt32())
            End If
        End If
        Return Nothing
    End Function

    Private Function GetForegroundDisplayTitle(procApp As Process, fallbackTitle As String) As String
        Dim candidateTitle As String = ""
        Try
            candidateTitle = Trim(procApp.MainWindowTitle)
        Catch ex As Exception
        End Try
        If candidateTitle <> "" Then
            Dim normalizedTitle As String = candidateTitle.ToLower
            If normalizedTitle <> "application frame host" AndAlso normalizedTitle <> "applicationframehost" AndAlso
               normalizedTitle <> "search host" AndAlso normalizedTitle <> "searchhost" Then
                Return candidateTitle
            End If
        End If
        Return fallbackTitle
    End Function

    Private Function GetForegroundProcess() As ProcessInfo
        Dim processInfo As ProcessInfo
        processInfo.moduleName = ""
        Dim windowHandle As IntPtr = GetForegroundWindow()
        On Error GoTo L0
        Dim processId As Integer = 0
        GetWindowThreadProcessId(windowHandle, processId)
        If processId = 0 Then GoTo L0

        If Not (processList Is Nothing) Then
            For idx As Integer = 0 To processList.Length - 1
                If processList(idx).ID = processId Then
                    processInfo = processList(idx)
                    Exit For
                End If
            Next
        End If

        Dim targetProcess As Process = Process.GetProcessById(processId)
        If IsShellForegroundProcess(targetProcess) Then
            Return processInfo
        End If

        If IsApplicationFrameHostProcess(targetProcess) Then
            Dim childProcess As Process = GetApplicationFrameChildProcess(windowHandle, processId, windowHandle)
            If Not childProcess Is Nothing Then
                targetProcess = childProcess
                processId = targetProcess.Id
                processInfo = New ProcessInfo
            End If
        End If

        processInfo.ID = CStr(processId)
        processInfo.mainWindowHandle = windowHandle
        If targetProcess.MainModule.ModuleName.ToLower = "explorer.exe" Then
            processInfo.moduleName = targetProcess.MainModule.ModuleName
            processInfo.processTitle = "Windows Explorer"
            processInfo.fileDescription = "Windows Explorer"
            processInfo.fileName = targetProcess.MainModule.FileName
        Else
            If processInfo.moduleName = "" Then
                If targetProcess.MainModule.ModuleName.IndexOf(".") > 1 Then
                    processInfo.moduleName = targetProcess.MainModule.ModuleName.Substring(0, targetProcess.MainModule.ModuleName.Length - 4)
                Else
                    processInfo.moduleName = targetProcess.MainModule.ModuleName
                End If
                processInfo.fileDescription = targetProcess.MainModule.FileVersionInfo.FileDescription
                processInfo.fileName = targetProcess.MainModule.FileName
            End If
            processInfo.processTitle = targetProcess.MainWindowTitle
            processInfo.fileDescription = GetForegroundDisplayTitle(targetProcess, processInfo.fileDescription)
        End If
L0:
        Return processInfo
    End Function

    Public Function GetForegroundProcessName_2(ByRef description As String, ByRef path As String, Optional ByRef windowHandle As Integer = -1) As String
        On Error GoTo L1
        Dim processId As Integer = 0
        GetWindowThreadProcessId(GetForegroundWindow(), processId)
        If processId = 0 Then GoTo L1

        On Error GoTo L0

        Dim targetProcess As Process
        targetProcess = Process.GetProcessById(processId)
        If targetProcess.MainModule Is Nothing Then GoTo L0

        description = targetProcess.MainModule.FileVersionInfo.FileDescription
        path = targetProcess.MainModule.FileName
        windowHandle = targetProcess.MainWindowHandle
        If targetProcess.MainModule.ModuleName.IndexOf(".") > 1 Then
            Return targetProcess.MainModule.ModuleName.Substring(0, targetProcess.MainModule.ModuleName.Length - 4)
        Else
            Return targetProcess.MainModule.ModuleName
        End If
L0:
        On Error GoTo L1
        If (Not (targetProcess.MainWindowTitle Is Nothing)) Then
            description = targetProcess.MainWindowTitle
            windowHandle = targetProcess.MainWindowHandle
            Return targetProcess.ProcessName
        End If
L1:
        Return ""
    End Function

    Public Sub requestRefresh()
        currentAppPID = -1
    End Sub

    Public Sub pollFrontApp(Optional forceRefresh As Boolean = False)
        Dim pid As Integer = 0
        Dim appPath As String = ""
        pid = GetForegroundProcessID()
        Dim newApp As Boolean = False
        Dim processInfo As ProcessInfo
        Dim winHandle As IntPtr = GetForegroundWindow()
        If currentAppPID <> pid Or currentAppHandle <> winHandle Or forceRefresh = True Then
            newApp = True

            processInfo = GetForegroundProcess()
        Else
            processInfo = GetForegroundProcess()
            If processInfo.processTitle <> lastAppTitle Or processInfo.fileDescription <> lastAppDescription Then
                newApp = True
            End If
        End If

        If newApp Then
            appPath = processInfo.fileName
            lastAppChange = processInfo.moduleName
            lastAppTitle = processInfo.processTitle
            lastAppDescription = processInfo.fileDescription
            pendingForceRefresh = True
            If processInfo.moduleName <> "" Then
                currentAppPID = CInt(Val(processInfo.ID))
                currentAppHandle = processInfo.mainWindowHandle

                RaiseEvent gotAppChange(CInt(processInfo.ID), processInfo.moduleName, processInfo.fileDescription, appPath, processInfo.mainWindowHandle)
            Else
                currentAppPID = -1
                currentAppHandle = IntPtr.Zero
            End If

        End If
        currentAppName = lastAppTitle
    End Sub

    Public Sub doPoll(Optional excludeAppList As Boolean = False)
    End Sub

    Private Sub bgBuildAppList()
    End Sub

    Private Sub bgBuildAppListRunner()
        While isAppPolling
            buildAppList(True)
            Threading.Thread.Sleep(1500)
        End While
        pollingThread.Abort()
    End Sub

    Private Sub backgroundPollingRunner()
        currentAppPID = -1
        sendInitAppList()

        While isAppPolling
            buildAppList(True)
            Threading.Thread.Sleep(1500)
        End While
        pollingThread.Abort()
    End Sub

    Private Sub backgroundPollingRunner2()
        While isAppPolling
            pollFrontApp()
            Threading.Thread.Sleep(1000)
        End While
        pollingThread2.Abort()
    End Sub

    Private Sub backgroundPollingRunnerCombined()
        processRunningList = Nothing
        processRunningList = New HashMap()
        currentAppPID = -1
        sendInitAppList()
        While isAppPolling
            pollCombined()
            Threading.Thread.Sleep(1000)
        End While
        Try
            If pollingThread.IsAlive Then
                pollingThread.Abort()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub pollCombined()
        buildAppList(True)
        pollFrontApp()
        pollClipboard()

    End Sub

    Public Sub startApplicationPolling()
        If isAppPolling Then
            If pollingThread.IsAlive = True Then
                pollingThread.Abort()
            End If
        End If
        isAppPolling = True
        didSendInitAppList = False
        pollingThread = New Threading.Thread(AddressOf backgroundPollingRunnerCombined)
        pollingThread.IsBackground = True
        pollingThread.SetApartmentState(System.Threading.ApartmentState.STA)
        pollingThread.Start()
    End Sub

    Public Sub stopApplicationPolling(Optional withCleanup As Boolean = True)
        isAppPolling = False
        If withCleanup Then cleanUp()

    End Sub

    Private Sub cleanUp()
        processRunningList = Nothing
    End Sub

    Public Sub prePollClipboard()
        firstClipPoll = True
    End Sub

    Public Function pollClipboard(Optional forceRefresh As Boolean = False) As Boolean
        Dim s As String, img As Image
        If suppressClipboardPoll Then Return False
        s = "" : img = Nothing
        pollClipboard = False
        Dim adjustedString As String
        Try
            If Clipboard.ContainsText() Then
                adjustedString = Clipboard.GetText
                If adjustedString IsNot Nothing Then
                    If clipboardString <> adjustedString Then
                        clipboardString = adjustedString
                        pollClipboard = True
                        If clipboardString <> "" Then
                            s = "TEXT" + EOUChar + clipboardString
                        End If
                    End If
                Else
                    clipboardString = ""
                End If
            End If
            Dim imageName As String = ""
            If Clipboard.ContainsImage() Then
                img = Clipboard.GetImage()
                If img IsNot Nothing Then
                    Dim updateImage As Boolean = False
                    If clipboardImageSize.Width <> 0 And clipboardImageSize.Height <> 0 Then
                        If clipboardImageSize.Height <> img.Size.Height Or clipboardImageSize.Width <> img.Size.Width Then
                            updateImage = True
                        End If
                    Else
                        updateImage = True
                    End If
                    If updateImage = True Then
                        clipboardImageSize = img.Size
                        pollClipboard = True
                        If s <> "" Then
                            s = s + EOGChar
                        End If
                        imageName = generateRandomString(10) + ".jpg"
                        s = s + "IMAGE" + EOUChar + imageName

                    End If
                Else
                    clipboardImage = Nothing
                    clipboardImageSize.Width = 0
                    clipboardImageSize.Height = 0
                End If
            Else
                clipboardImage = Nothing
                clipboardImageSize.Width = 0
                clipboardImageSize.Height = 0
            End If
            If pollClipboard = True Then
                If img IsNot Nothing Then
                    If firstClipPoll = False Then
                        RaiseEvent SendImage(img, imageName)
                    End If
                End If
                If firstClipPoll = False Then
                    mySendDataToClient("CLIPBOARDUPDATE" + EORChar + s)
                End If
            End If
        Catch ex As Exception

        End Try
        img = Nothing
        firstClipPoll = False

    End Function

    Public Sub updateClipboard(clipData As String)
    End Sub
    Public Sub ignoreClipboardText(ByVal text As String)
        clipboardString = text
    End Sub

    Public Sub ignoreClipboardImage(theImage As Image)
        clipboardImageSize.Height = theImage.Height
        clipboardImageSize.Width = theImage.Width
    End Sub


    Public Function getDriveListing()
        Dim listItems As String = ""

        Dim drives() As String = System.IO.Directory.GetLogicalDrives
        Dim d As String

        For Each d In drives
            If listItems.Length > 0 Then
                listItems = listItems + EOGChar
            End If
            listItems = listItems + d + EOUChar + d
        Next
        Return listItems
    End Function

    Public Function getFolderPath(folderName As String) As String
        mySendDataToClient("FOLDERPATH" + EORChar + getFolderPathRaw(folderName))
    End Function

    Public Function getFolderPathRaw(folderName As String) As String
        Dim folderPath As String = folderName
        If folderName = "%DOCUMENTS%" Then
            folderPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ElseIf folderName = "%PROGRAMS%" Then
            folderPath = getApplicationsDirectory()
        ElseIf folderName = "%DESKTOP%" Then
            folderPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        ElseIf folderName = "" Then
            folderPath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
        End If

        Return folderPath
    End Function

    Public Function getFilesForDirectory(dirPath As String, sortField As String, sortFieldOrder As String) As Boolean
        Dim dirInfo As System.IO.DirectoryInfo
        Dim foundDirs() As System.IO.DirectoryInfo
        Dim fileItems As New ArrayList
        Dim fileItemsObject As DirectoryItem
        Dim filesString As New StringBuilder
        If dirPath = "" Then
            Dim drives() As String = System.IO.Directory.GetLogicalDrives
            Dim d As String
            For Each d In drives
                If d.Substring(d.Length - 1, 1) = "\" Then
                    d = d.Substring(0, d.Length - 1)
                End If
                Try
                    dirInfo = New IO.DirectoryInfo(d)
                    foundDirs = dirInfo.GetDirectories("*")
                    If filesString.Length > 0 Then
                        filesString.Append(EOGChar)
                    End If
                    filesString.Append(d + EOUChar + d + EOUChar + d + EOUChar + CStr(Now.Date) + EOUChar + "DIRECTORY" + EOUChar + "0" + EOUChar + CStr(foundDirs.Length))
                Catch ex As Exception

                End Try
            Next
            GoTo sfiles
        End If
        If dirPath.Length > 0 And Dir(dirPath, FileAttribute.Directory) = "" And (dirPath.Substring(0, 1) <> "%" And dirPath.Substring(dirPath.Length - 1, 1) <> "%") Then
            GoTo sfiles
        End If

        Dim myPath As String = dirPath
        If dirPath.Substring(dirPath.Length - 1, 1) = ":" Then
            myPath = myPath + "\"
        End If
        Try
            dirInfo = New IO.DirectoryInfo(myPath)
            foundDirs = dirInfo.GetDirectories("*")
        Catch ex As Exception

        End Try
        Dim dirName As String
        Dim pathName As String
        Dim ofs As IO.FileInfo
        If foundDirs Is Nothing = False Then
            For Each s As IO.DirectoryInfo In foundDirs
                If (s.Attributes And IO.FileAttributes.Hidden) = IO.FileAttributes.Hidden = False And
                    (s.Attributes And IO.FileAttributes.System) = IO.FileAttributes.System = False Then
                    pathName = s.FullName
                    If pathName.Length > 0 Then
                        dirName = s.Name
                        fileItemsObject.Name = dirName
                        fileItemsObject.Path = pathName
                        fileItemsObject.ModificationDate = s.LastWriteTime
                        fileItemsObject.isDir = True
                        fileItemsObject.type = "DIRECTORY"
                        fileItems.Add(fileItemsObject)
                    End If


                End If

            Next
            Dim foundFiles() As System.IO.FileInfo
            Try
                foundFiles = dirInfo.GetFiles("*", IO.SearchOption.TopDirectoryOnly)
            Catch ex As Exception
                foundFiles = Nothing
            End Try

            If foundFiles Is Nothing = False Then

                Dim skipFile As Boolean


                For Each ofs In foundFiles
                    skipFile = False
                    If ofs.Extension = ".dll" Or
                       ofs.Extension = ".tmp" Or
                       ofs.Extension = ".sys" Or
                       ofs.Extension = ".db" Then
                        skipFile = True
                    End If
                    If (ofs.Attributes And IO.FileAttributes.Hidden) <> 0 Or
                       (ofs.Attributes And IO.FileAttributes.System) <> 0 Then
                        skipFile = True
                    End If
                    If skipFile = False Then
                        pathName = ofs.FullName
                        If pathName.Length > 0 Then
                            Dim dName As String = ofs.Name
                            Dim fileOrApp As String = "FILE"
                            If ofs.Extension = ".exe" Or ofs.Extension = ".lnk" Then
                                fileOrApp = "APPLICATION"
                            End If
                            fileItemsObject.Name = dName
                            fileItemsObject.Path = pathName
                            fileItemsObject.ModificationDate = ofs.LastWriteTime
                            fileItemsObject.isDir = False
                            fileItemsObject.type = fileOrApp
                            fileItems.Add(fileItemsObject)
                        End If
                    End If
                Next
            End If
        End If

sfiles:
        Dim comparer As New DirectoryComparer()
        If sortFieldOrder = "DESC" Then
            comparer.sortOrder = SortOrder.Descending
        Else
            comparer.sortOrder = SortOrder.Ascending
        End If

        If sortField = "DATE" Then
            comparer.propertyToSort = DirectoryComparer.propertySortIndex.DATE_SORT_ID
        ElseIf sortField = "NAME" Then
            comparer.propertyToSort = DirectoryComparer.propertySortIndex.NAME_SORT_ID
        End If

        fileItems.Sort(comparer)
        comparer = Nothing

        For Each fileItemsObject In fileItems
            If filesString.Length > 0 Then
                filesString.Append(EOGChar)
            End If
            filesString.Append(fileItemsObject.Name + EOUChar + fileItemsObject.Path + EOUChar + generateHash(fileItemsObject.Path) + EOUChar + CStr(fileItemsObject.ModificationDate) + EOUChar + fileItemsObject.type)
        Next

        mySendDataToClient("FILELIST" + EORChar + dirPath + EORChar + filesString.ToString)
        filesString = Nothing
        foundDirs = Nothing
        dirInfo = Nothing
        Return True
    End Function

    Public Sub getIconFileForPath(iconPath As String, fileName As String)
        Dim sPath As String = iconPath
        Dim image As Image = Nothing
        Dim imgSize As Size
        imgSize.Width = maxIconSize
        imgSize.Height = maxIconSize
        If isImageFile(iconPath) Or isMovieFile(iconPath) Then
            thumbCreator.DesiredSize = imgSize
            Try
                image = thumbCreator.GetThumbNail(iconPath)
            Catch ex As Exception

            End Try
        End If

        If image Is Nothing Then
            Console.WriteLine("Path: " + iconPath)
            Dim targetPath As String = getShortcutTarget(iconPath)
            If targetPath.Length > 0 Then
                iconPath = targetPath
                Console.WriteLine("Is Shortcut Path: " + targetPath)
            End If
            image = getIconBitmapForPath(iconPath, maxIconSize)
        End If
        If image Is Nothing = True Then
            Return
        End If
        Dim byteArray As Byte() = Nothing
        Dim ms As New System.IO.MemoryStream()

        image.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        image.Dispose()
        byteArray = New Byte(ms.Length - 1) {}
        ms.Position = 0
        ms.Read(byteArray, 0, ms.Length)
        Dim hash As String = generateHash(sPath)
        If byteArray.Length > 0 Then
            sendFile(byteArray, hash)
            Dim movieDuration As String = ""
            Dim fileSize As String = ""
            If System.IO.Path.GetExtension(iconPath).ToLower <> ".exe" And
               System.IO.Path.GetExtension(iconPath).ToLower <> ".lnk" Then
                Try
                    Dim fInfo As New System.IO.FileInfo(iconPath)
                    fileSize = fInfo.Length.ToString
                    fInfo = Nothing
                    If isMovieFile(iconPath) Then
                        movieDuration = getMovieFileDuration(iconPath)
                    End If
                Catch ex As Exception

                End Try
            End If
            Dim sendDirName As String = System.IO.Path.GetDirectoryName(sPath)
            If Right(sendDirName, 1) = "\" Then
                sendDirName = Mid(sendDirName, 1, sendDirName.Length - 1)
            End If
            mySendDataToClient("FILEDETAILS" + EORChar + generateHash(sPath) + EORChar + sendDirName + EORChar + fileSize + EORChar + movieDuration)
        End If
    End Sub

    Public Function getWindowList(ByRef wList As ArrayList, Optional ByVal errorMessage As String = "") As Boolean
        SyncLock windowListLock
            windowList.Clear()
            Try
                Dim myCallBack As New EnumWindowsCallback(AddressOf EnumWindowProc)
                EnumWindows(myCallBack, 0)
                getWindowList = True
            Catch ex As Exception
                getWindowList = False
                errorMessage = errMessage
                Exit Function
            End Try
            wList.Clear()
            wList = New ArrayList(windowList)
        End SyncLock
    End Function

    Private Function EnumWindowProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
        Dim windowTitle As New System.Text.StringBuilder(255)
        Dim className As New System.Text.StringBuilder(255)
        Try
            GetClassName(hwnd, className, 255)
            GetWindowText(hwnd, windowTitle, 255)
            If windowTitle.Length >= 0 And className.ToString <> "CabinetWClass" Then

                If CInt(IsWindowVisible(hwnd)) <> 0 Then

                    If GetParent(hwnd) = False Then
                        Dim isUnowned As Boolean
                        isUnowned = GetWindow(hwnd, GW_OWNER) = 0
                        Dim exStyle As Long = CLng(GetWindowLong(hwnd, GWL_EXSTYLE))
                        If ((exStyle And WS_EX_TOOLWINDOW) = 0 And isUnowned) Or (exStyle And WS_EX_APPWINDOW And Not isUnowned) Then
                            Dim wPair As New Dictionary(Of String, String)
                            wPair.Add("Title", windowTitle.ToString)
                            wPair.Add("HWND", hwnd.ToString)
                            windowList.Add(wPair)

                        End If
                    Else

                    End If

                End If
            End If
        Catch exc As Exception
            errMessage = exc.Message
            Return False
        End Try

        Return True
    End Function


End Class
