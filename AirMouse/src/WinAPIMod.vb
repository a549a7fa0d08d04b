Imports System.Runtime.InteropServices

''' <summary>
''' Windows API calls that frmMain, clsProcessMonitor and KeyboardController use unqualified or
''' through WinAPIMod. On Mono they reach the desktop stand-in (stubs/desktop) by app.config's
''' dllmap entries. Names with ANSI and Unicode forms are bound to their "A" entry point.
''' </summary>
Public Module WinAPIMod

    <Flags>
    Public Enum ErrorModes As UInteger
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    Public Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    ''' <summary>
    ''' Raises (True) or lowers (False) the display counter and returns it; the cursor shows while
    ''' it is zero or more.
    ''' </summary>
    Public Declare Function ShowCursor Lib "user32" (ByVal bShow As Boolean) As Integer
    Public Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByRef lpvParam As Integer, ByVal fuWinIni As Integer) As Boolean
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal Msg As IntPtr, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
    ' LPStr: a ByVal String in a Declare is otherwise passed as VBByRefStr, which Mono cannot pass as Nothing.
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr
    Public Declare Function GetTopWindow Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
    Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Public Declare Function OpenIcon Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hWnd As IntPtr) As Integer

    ''' <summary>
    ''' Mouse buttons and wheel (dwFlags MOUSEEVENTF_*, e.g. 2 and 4 left down and up, &amp;H800
    ''' wheel with dwData the amount); several button flags in one call act in bit order.
    ''' </summary>
    Public Declare Sub mouse_event Lib "user32" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal dwData As Integer, ByVal dwExtraInfo As IntPtr)

    <StructLayout(LayoutKind.Sequential)>
    Private Structure CURSORINFO
        Public cbSize As Integer
        Public flags As Integer
        Public hCursor As IntPtr
        Public x As Integer
        Public y As Integer
    End Structure
    Private Declare Function GetCursorInfo Lib "user32" (ByRef pci As CURSORINFO) As Boolean
    Private Declare Function LoadCursor Lib "user32" Alias "LoadCursorA" (ByVal hInstance As IntPtr, ByVal lpCursorName As IntPtr) As IntPtr
    Private Const IDC_HAND As Integer = 32649

    ''' <summary>
    ''' Lowers the display counter until the cursor is hidden, at most maxTries times.
    ''' </summary>
    Public Sub EnsureCursorHidden(maxTries As Integer)
        For i As Integer = 1 To maxTries
            If ShowCursor(False) < 0 Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Cursors.Hand while the system pointer is the hand (over a link), else Cursors.Default.
    ''' </summary>
    Public Function getCursorType() As Cursor
        Dim info As New CURSORINFO
        info.cbSize = Marshal.SizeOf(info)
        If GetCursorInfo(info) AndAlso info.hCursor <> IntPtr.Zero AndAlso info.hCursor = LoadCursor(IntPtr.Zero, New IntPtr(IDC_HAND)) Then
            Return Cursors.Hand
        End If
        Return Cursors.Default
    End Function

End Module
