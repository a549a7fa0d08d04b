''' <summary>
''' Dialog for defining one hotkey as either a keyboard combination or a script. A caller can
''' preload a stored string with setHotkeyData, show the dialog modally, and then read getDataString
''' for storage and getDisplayText for listing. Keyboard data is kept as "+"-joined text, with
''' modifiers in the order Control, Win, Alt, Shift and the key last. Script data starts with
''' SCRIPT_TAG. OK closes the dialog only after validation and sets canceled to False; Cancel sets
''' it to True. The two radio handlers swap the visible frame and move the button frame below it.
''' </summary>
Public Class frmNewHotkey

    Public canceled As Boolean
    Dim hotkeyIndex As Integer
    Dim datasource As HashMap

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Rebuilds the controls from a stored string and only ever sets checkboxes, never clears them.
    ''' Modifiers are found by substring anywhere in the text. For example, "Control+Shift+F5"
    ''' checks Ctrl and Shift, and the key becomes "F5", the last "+"-separated piece.
    ''' </summary>
    Public Sub setHotkeyData(ByVal data As String)
        If data Is Nothing Then Return

        Dim scriptCode As String = ""

        If Utils.stringIsCode(data, scriptCode) Then
            radioScript.Checked = True
            txtCode.Text = scriptCode
        Else
            radioKeyboard.Checked = True
            If data.IndexOf("Control") >= 0 Then chkCtrl.Checked = True
            If data.IndexOf("Win") >= 0 Then chkWin.Checked = True
            If data.IndexOf("Alt") >= 0 Then chkAlt.Checked = True
            If data.IndexOf("Shift") >= 0 Then chkShift.Checked = True
            ' With no "+" present, the whole string becomes the key, so "Enter" alone works.
            Dim s As String() = data.Split("+"c)
            If UBound(s) >= 0 Then
                cmbKeys.Text = s(s.Length - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the key names offered in the dropdown when the form loads.
    ''' </summary>
    Private Sub frmNewHotkey_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbKeys.Items.Add("Enter")
        cmbKeys.Items.Add("Delete")
        cmbKeys.Items.Add("Backspace")
        cmbKeys.Items.Add("Escape")
        cmbKeys.Items.Add("Tab")
        cmbKeys.Items.Add("Space")
        cmbKeys.Items.Add("Left")
        cmbKeys.Items.Add("Right")
        cmbKeys.Items.Add("Up")
        cmbKeys.Items.Add("Down")
        cmbKeys.Items.Add("Home")
        cmbKeys.Items.Add("End")
        cmbKeys.Items.Add("PgUp")
        cmbKeys.Items.Add("PgDn")
        cmbKeys.Items.Add("End")
        cmbKeys.Items.Add("F1")
        cmbKeys.Items.Add("F2")
        cmbKeys.Items.Add("F3")
        cmbKeys.Items.Add("F4")
        cmbKeys.Items.Add("F5")
        cmbKeys.Items.Add("F6")
        cmbKeys.Items.Add("F7")
        cmbKeys.Items.Add("F8")
        cmbKeys.Items.Add("F9")
        cmbKeys.Items.Add("F10")
        cmbKeys.Items.Add("F11")
        cmbKeys.Items.Add("F12")
        cmbKeys.Items.Add("Click")
        cmbKeys.Items.Add("Minimize")
        cmbKeys.Items.Add("Maximize")
    End Sub

    ''' <summary>
    ''' Only the active mode's input is checked for being non-empty. Setting DialogResult closes the
    ''' modal dialog, so on empty input the form stays open after the message.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ok As Boolean = False
        If radioKeyboard.Checked Then
            If cmbKeys.Text <> "" Then
                ok = True
                cmbKeys.Focus()
            Else
                MsgBox("Please enter a key")
            End If
        ElseIf radioScript.Checked Then
            If txtCode.Text <> "" Then
                ok = True
                txtCode.Focus()
            Else
                MsgBox("Please enter a script")
            End If
        End If

        If ok Then
            canceled = False
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Sets canceled alongside DialogResult so the caller can use either one.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        canceled = True
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub saveHotKey()
    End Sub

    Public Sub setHotkeyIndex(ByVal index As Integer)
        hotkeyIndex = index
    End Sub

    ''' <summary>
    ''' Joins the checked modifiers with "+" in a fixed order. Ctrl and Shift give "Control+Shift",
    ''' and none gives "". These are the same words setHotkeyData searches for, so a round trip
    ''' restores the checkboxes.
    ''' </summary>
    Private Function getModifierString() As String
        Dim modifiers As String = ""

        If chkCtrl.Checked Then
            If modifiers <> "" Then modifiers += "+"
            modifiers += "Control"
        End If
        If chkWin.Checked Then
            If modifiers <> "" Then modifiers += "+"
            modifiers += "Win"
        End If
        If chkAlt.Checked Then
            If modifiers <> "" Then modifiers += "+"
            modifiers += "Alt"
        End If
        If chkShift.Checked Then
            If modifiers <> "" Then modifiers += "+"
            modifiers += "Shift"
        End If

        Return modifiers
    End Function

    ''' <summary>
    ''' Keyboard mode yields modifiers, then "+", then the key, such as "Alt+F4", or just "F4" with
    ''' no modifiers. Script mode shows a fixed tag instead of the code. With neither radio checked,
    ''' the result is "".
    ''' </summary>
    Public Function getDisplayText() As String
        Dim data As String = ""

        If radioKeyboard.Checked Then
            data = getModifierString()
            If data <> "" Then data += "+"
            data += cmbKeys.Text

        ElseIf radioScript.Checked Then
            data = SCRIPT_DISPLAY_TAG
        End If


        Return data
    End Function

    ''' <summary>
    ''' Keyboard data is identical to the display text. Script data puts SCRIPT_TAG before the code,
    ''' giving the string that setHotkeyData passes to Utils.stringIsCode.
    ''' </summary>
    Public Function getDataString() As String
        Dim data As String = ""

        If radioKeyboard.Checked Then
            data = getDisplayText()

        ElseIf radioScript.Checked Then
            data = SCRIPT_TAG & txtCode.Text
        End If

        Return data
    End Function


    ''' <summary>
    ''' Puts the keyboard frame at a fixed top, aligned with the radio, and places the buttons 10
    ''' pixels below it.
    ''' </summary>
    Private Sub radioKeyboard_CheckedChanged(sender As Object, e As EventArgs) Handles radioKeyboard.CheckedChanged
        fraKeyboard.Top = 35
        fraKeyboard.Left = radioKeyboard.Left
        fraKeyboard.Visible = True
        fraCode.Visible = False
        fraButtons.Top = fraKeyboard.Top + fraKeyboard.Height + 10
    End Sub

    ''' <summary>
    ''' Mirrors the keyboard layout so the code frame occupies the same spot.
    ''' </summary>
    Private Sub radioScript_CheckedChanged(sender As Object, e As EventArgs) Handles radioScript.CheckedChanged
        fraCode.Top = 35
        fraCode.Left = radioKeyboard.Left
        fraCode.Visible = True
        fraKeyboard.Visible = False
        fraButtons.Top = fraCode.Top + fraCode.Height + 10
    End Sub

    ''' <summary>
    ''' Only a True result from Utils.runScript shows the confirmation.
    ''' </summary>
    Private Sub cmdTestcode_Click(sender As Object, e As EventArgs) Handles cmdTestcode.Click
        If Utils.runScript(txtCode.Text, True) Then
            MsgBox("Script ran without errors")
        End If

    End Sub
End Class
