''' <summary>
''' The phone's pointer and keys on the desktop: moves through Cursor.Position, buttons, wheel and
''' keys through KeyboardController (user32's mouse_event and keybd_event).
''' </summary>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' How far the cursor is hidden for the emulated pointer; see hideRealCursorForFakePointer.
    Private fakePointerHideDepth As Integer
    Private realCursorHiddenForFakePointer As Boolean

    ' A speed track bar at this value (the default) moves the pointer one pixel per unit.
    Private Const POINTER_SPEED_UNIT As Single = 5
    ' At acceleration 1 a move this long (in the phone's units) is doubled; each step adds as much.
    Private Const POINTER_ACCELERATION_LENGTH As Single = 100

    ' The fractions of a pixel not moved yet; they carry to the next move.
    Private moveRemainderX As Single
    Private moveRemainderY As Single

    ' Button down flags (2 left, 8 right, &H20 middle) sent and not released yet.
    Private heldMouseButtons As Integer

    ''' <summary>
    ''' Moves the pointer by x, y: exactly (absolute, the web remote's pixels) or scaled by the
    ''' Motion tab. MOVE (the touch pad) passes z = 0 and takes the trackpad speed and acceleration;
    ''' AIRMOVE passes the phone's third axis as z and takes the air speeds (X and Y apart) and air
    ''' acceleration. The acceleration grows the gain with the length of the move.
    ''' </summary>
    Private Sub myProcessMove(x As Single, y As Single, z As Single, absolute As Boolean)
        lastMouseAction = System.DateTime.Now.TimeOfDay
        If Not absolute Then
            Dim length As Single = CSng(Math.Sqrt(x * x + y * y))
            If z = 0 Then
                Dim gain As Single = speedMult / POINTER_SPEED_UNIT * (1 + accelerationMult * length / POINTER_ACCELERATION_LENGTH)
                x *= gain
                y *= gain
            Else
                Dim gain As Single = (1 + accelerationAirMult * length / POINTER_ACCELERATION_LENGTH) / POINTER_SPEED_UNIT
                x *= speedAirMultX * gain
                y *= speedAirMultY * gain
            End If
        End If

        moveRemainderX += x
        moveRemainderY += y
        Dim stepX As Integer = CInt(Math.Truncate(moveRemainderX))
        Dim stepY As Integer = CInt(Math.Truncate(moveRemainderY))
        moveRemainderX -= stepX
        moveRemainderY -= stepY
        If stepX = 0 And stepY = 0 Then Return

        Dim position As Point = Cursor.Position
        position.Offset(stepX, stepY)
        Cursor.Position = position

        If emulateMousePointer Then
            hideRealCursorForFakePointer()
            frmPointer.Location = Cursor.Position
            If Not frmPointer.Visible Then frmPointer.Show()
        End If
    End Sub

    ''' <summary>
    ''' Sends a key with its modifiers ("CTRL", "ALT+CTRL"...). The volume keys, and VOLMUTE with
    ''' ALT or ALT+CTRL (a call starting or ending), go to KeyboardController.sendSpecialKey. code
    ''' (0 or -1 from every caller) names no key; key does.
    ''' </summary>
    Private Sub sendKey(code As Integer, key As String, modifiers As String)
        If KeyboardController.sendSpecialKey(key, modifiers) Then Return
        KeyboardController.sendKeys(key, modifiers)
    End Sub

    Private Sub postMouseEvent(mouseEvent As Integer, modifiers As String)
        postMouseEvent(mouseEvent, 0, 0, 0, modifiers)
    End Sub

    ''' <summary>
    ''' One mouse_event (MOUSEEVENTF_* flags; data is the wheel amount) with the modifiers held.
    ''' The buttons it leaves down are remembered for tabletCleanup.
    ''' </summary>
    Private Sub postMouseEvent(mouseEvent As Integer, x As Integer, y As Integer, data As Single, modifiers As String)
        KeyboardController.sendMouseEvent(mouseEvent, x, y, CInt(data), modifiers)
        ' Each up flag is its down flag times 2; a down and its up in one event leave it up.
        heldMouseButtons = (heldMouseButtons Or (mouseEvent And &H2A)) And Not ((mouseEvent And &H54) \ 2)
    End Sub

    ''' <summary>
    ''' Releases the buttons a CLICK "down" left held when the phone went away.
    ''' </summary>
    Private Sub tabletCleanup()
        If heldMouseButtons <> 0 Then postMouseEvent(heldMouseButtons * 2, "")
    End Sub

    ''' <summary>
    ''' No second TAP came within the double-click time: a single left click.
    ''' </summary>
    Private Sub clickDelayTimer_Tick(sender As Object, e As EventArgs) Handles clickDelayTimer.Tick
        clickDelayTimer.Enabled = False
        postMouseEvent(2, "")
        postMouseEvent(4, "")
    End Sub

    ''' <summary>
    ''' The media players' interface while a phone is connected (startMediaPolling), else Nothing.
    ''' </summary>
    Friend ReadOnly Property mediaInterface As clsMediaInterface
        Get
            Return clsMediaInterface
        End Get
    End Property

End Class
