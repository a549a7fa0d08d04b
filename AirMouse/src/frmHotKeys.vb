''' <summary>
''' Edits the "FunctionKeys" settings table, which binds four numbered hotkeys, nine touch gestures,
''' two SB slots and a "B1" scroll-tap button to a key sequence or a program path. On load, each
''' slot's stored entry is copied into a pair of fields (its data string and, where present, an
''' isProgram flag) and shown in its text box. The button handlers change only those fields, through
''' the shared setHotKeys and addProgram helpers or the clear buttons. Only Done writes the fields
''' back into the table, persists it and saves the middle-mouse option; Cancel closes without
''' touching the stored table.
''' </summary>
Public Class frmHotKeys


    ' BOOLEANS
    Dim key1isProgram As Boolean
    ''' <summary>
    ''' Each flag records whether its slot's data string is a program path (True) or a key string
    ''' (False); storeSettingsForTag writes it out as "isProgram" and setHotKeys reads it to decide
    ''' whether to prefill the key dialog.
    ''' </summary>
    Dim key2isProgram As Boolean
    Dim key3isProgram As Boolean
    Dim key4isProgram As Boolean
    Dim buttonkey1isProgram As Boolean
    Dim g1isProgram As Boolean
    Dim g2isProgram As Boolean
    Dim g3isProgram As Boolean
    Dim g4isProgram As Boolean
    Dim g5isProgram As Boolean
    Dim g6isProgram As Boolean
    Dim g7isProgram As Boolean
    Dim g8isProgram As Boolean
    Dim g9isProgram As Boolean
    ''' <summary>
    ''' Table of slot entries keyed by lowercase tag, fetched on load and edited in place by
    ''' storeSettingsForTag before it is written back.
    ''' </summary>
    Dim mySettings As Hashtable

    ' THESE VARIABLES ARE JUST  TEMPORARY DATA STORE FOR INPUT THAT GETS SAVED ON EXIT OR DELETED
    Dim HK1Data As String
    ''' <summary>
    ''' A Nothing or empty value here means the slot is unset, and storeSettingsForTag then drops
    ''' the slot's entry instead of saving it.
    ''' </summary>
    Dim HK2Data As String
    Dim HK3Data As String
    Dim HK4Data As String
    Dim STData As String
    Dim G1Data As String
    Dim G2Data As String
    Dim G3Data As String
    Dim G4Data As String
    Dim G5Data As String
    Dim G6Data As String
    Dim G7Data As String
    Dim G8Data As String
    Dim G9Data As String
    Dim SB1Data As String
    Dim SB2Data As String

    '' HELPERS

    Private Sub frmHotKeys_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Every time the form loads, fields and text boxes are rebuilt from stored settings, so
        ' edits abandoned by Cancel do not carry over.
        loadSettings()

    End Sub
    Private Sub loadSettings()
        ' mySettings must be filled before any loadSetting call, since loadSetting reads from it.
        mySettings = SettingsMod.getSettingsForKey("FunctionKeys")

        ' The returned flag becomes the slot's isProgram state; a slot with no stored entry gets
        ' False.
        key1isProgram = loadSetting(HK1Data, "HK1", txtHotkey1, txtHotkeyName1)
        key2isProgram = loadSetting(HK2Data, "HK2", txtHotkey2, txtHotkeyName2)
        key3isProgram = loadSetting(HK3Data, "HK3", txtHotkey3, txtHotkeyName3)
        key4isProgram = loadSetting(HK4Data, "HK4", txtHotkey4, txtHotkeyName4)

        ' Gestures have no name text box, so Nothing is passed and only the key or program box is
        ' filled.
        g1isProgram = loadSetting(G1Data, "FOURFINGERSWIPELEFT", txtGestureHotkey1, Nothing)
        g2isProgram = loadSetting(G2Data, "FOURFINGERSWIPERIGHT", txtGestureHotkey2, Nothing)
        g3isProgram = loadSetting(G3Data, "FOURFINGERSWIPEUP", txtGestureHotkey3, Nothing)
        g4isProgram = loadSetting(G4Data, "FOURFINGERSWIPEDOWN", txtGestureHotkey4, Nothing)
        g5isProgram = loadSetting(G5Data, "FOURFINGERPINCH", txtGestureHotkey5, Nothing)
        g6isProgram = loadSetting(G6Data, "FOURFINGERSPREAD", txtGestureHotkey6, Nothing)
        g7isProgram = loadSetting(G7Data, "THREEFINGERSINGLETAP", txtGestureHotkey7, Nothing)
        g8isProgram = loadSetting(G8Data, "TWOFINGERDOUBLETAP", txtGestureHotkey8, Nothing)
        g9isProgram = loadSetting(G9Data, "THREEFINGERDOUBLETAP", txtGestureHotkey9, Nothing)

        ' The SB slots keep no isProgram flag: the result is discarded and saveSettings always
        ' stores them as key strings.
        loadSetting(SB1Data, "SB1", txtSBHotkey1, Nothing)
        loadSetting(SB2Data, "SB2", txtSBHotkey2, Nothing)


        ' The scroll-tap button is stored under tag "B1" while its data lives in STData.
        buttonkey1isProgram = loadSetting(STData, "B1", txtButtonKey1, Nothing)

        ' The scroll-tap panel is usable only while the middle-mouse option is off;
        ' chkMiddleMouse_Click keeps this in step afterwards.
        chkMiddleMouse.Checked = My.Settings.EnableMiddleMouseButton
        panelScrollTap.Enabled = Not chkMiddleMouse.Checked
    End Sub

    ''' <summary>
    ''' Fills keyVar and the text boxes from the entry for tag and returns whether it is a program.
    ''' When the tag is absent, keyVar is left unchanged and the boxes stay cleared.
    ''' </summary>
    Private Function loadSetting(ByRef keyVar As String, tag As String, txtBox As TextBox, Optional txtBoxName As TextBox = Nothing) As Boolean
        ' Boxes are cleared first so a slot with no stored entry shows empty.
        If txtBoxName IsNot Nothing Then txtBoxName.Text = ""
        txtBox.Text = ""

        ' Tags are lowercased on both load and store, so "HK1" and "hk1" address the same entry.
        If mySettings.ContainsKey(tag.ToLower) Then
            Dim myHash As HashMap = mySettings(tag.ToLower)

            If txtBoxName IsNot Nothing Then txtBoxName.Text = myHash("Name")
            ' For a program entry, the path is both the data and the display text.
            If myHash("isProgram") Then
                keyVar = myHash("ProgramString")
                txtBox.Text = myHash("ProgramString")
                Return True
            Else
                ' For a key entry, keyVar always holds the raw KeyString, even when the box shows
                ' only a placeholder.
                keyVar = myHash("KeyString")
                Dim keyString As String = myHash("KeyString")
                Dim scriptCode As String = ""
                ' Script content is not displayed raw: when stringIsCode recognises the key string
                ' as code, the box shows SCRIPT_DISPLAY_TAG instead.
                If stringIsCode(keyString, scriptCode) Then txtBox.Text = SCRIPT_DISPLAY_TAG Else txtBox.Text = myHash("KeyString")
                Return False
            End If
        End If
        ' Nothing converts to False for a Boolean, so a missing entry reads as "not a program".
        Return Nothing
    End Function


    ''' <summary>
    ''' Writes every slot back into mySettings, then persists the table and the middle-mouse option;
    ''' called only from Done.
    ''' </summary>
    Private Sub saveSettings()

        ' Numbered hotkeys take their name from the name box, so an empty name removes the slot
        ' even if a key is set.
        storeSettingsForTag("HK1", HK1Data, txtHotkeyName1.Text, key1isProgram)
        storeSettingsForTag("HK2", HK2Data, txtHotkeyName2.Text, key2isProgram)
        storeSettingsForTag("HK3", HK3Data, txtHotkeyName3.Text, key3isProgram)
        storeSettingsForTag("HK4", HK4Data, txtHotkeyName4.Text, key4isProgram)

        'Gesture 1
        storeSettingsForTag("FOURFINGERSWIPELEFT", G1Data, "Guesture 1", g1isProgram)
        'Gesture 2
        storeSettingsForTag("FOURFINGERSWIPERIGHT", G2Data, "Guesture 2", g2isProgram)
        'Gesture 3
        storeSettingsForTag("FOURFINGERSWIPEUP", G3Data, "Guesture 3", g3isProgram)
        'Gesture 4
        storeSettingsForTag("FOURFINGERSWIPEDOWN", G4Data, "Guesture 4", g4isProgram)
        'Gesture 5
        storeSettingsForTag("FOURFINGERPINCH", G5Data, "Guesture 5", g5isProgram)
        'Gesture 6
        storeSettingsForTag("FOURFINGERSPREAD", G6Data, "Guesture 6", g6isProgram)
        'Gesture 7
        storeSettingsForTag("THREEFINGERSINGLETAP", G7Data, "Guesture 7", g7isProgram)
        'Gesture 8
        storeSettingsForTag("TWOFINGERDOUBLETAP", G8Data, "Guesture 8", g8isProgram)
        'Gesture 9
        storeSettingsForTag("THREEFINGERDOUBLETAP", G9Data, "Guesture 9", g9isProgram)

        ' SB slots use their display text as the stored name and are always saved as key strings.
        storeSettingsForTag("SB1", SB1Data, txtSBHotkey1.Text, False)
        storeSettingsForTag("SB2", SB2Data, txtSBHotkey2.Text, False)

        ' Scroll tap and the gestures use fixed names, so only an empty or Nothing data string
        ' removes them.
        storeSettingsForTag("B1", STData, "Scroll Tap", buttonkey1isProgram)

        ' The table is persisted only after all slots have been stored, so one call saves every
        ' change.
        SettingsMod.saveSettingsForKey("FunctionKeys", mySettings)
        My.Settings.EnableMiddleMouseButton = chkMiddleMouse.Checked
        My.Settings.Save()
    End Sub


    ''' <summary>
    ''' Replaces the entry for tag with one built from the arguments, or removes it when there is
    ''' nothing to save. Example: after cmdClear1, HK1Data is "", so the "hk1" entry is removed and
    ''' not re-added.
    ''' </summary>
    Private Sub storeSettingsForTag(tag As String, keystring As String, name As String, isProgram As Boolean)
        Dim tempHM As New HashMap

        ' If it's already there, update
        If mySettings.ContainsKey(tag.ToLower) Then mySettings.Remove(tag.ToLower)
        ' A Nothing data string, a slot never set or loaded, also leaves the entry removed.
        If keystring IsNot Nothing Then
            ' Both the data and the name must be non-empty for the entry to be re-added.
            If keystring.Length > 0 And name.Length > 0 Then
                tempHM.setValue("Name", name, True)
                tempHM.setValue("isProgram", isProgram, True)
                ' Exactly one of ProgramString and KeyString holds the data; the other is stored
                ' as "", matching what loadSetting reads back.
                If isProgram Then
                    tempHM.setValue("ProgramString", keystring, True)
                    tempHM.setValue("KeyString", "", True)
                Else
                    tempHM.setValue("ProgramString", "", True)
                    tempHM.setValue("KeyString", keystring, True)
                End If
                mySettings.Add(tag.ToLower, tempHM)
            End If
        End If

    End Sub

#Region " Cmd Button Click Events"
    ''' <summary>
    ''' Closing without saveSettings discards every field change; mySettings is only altered inside
    ''' saveSettings.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdDone_Click(sender As Object, e As EventArgs) Handles cmdDone.Click
        saveSettings()
        Me.Close()

    End Sub

    ' THIS IF A METHOD SINCE YOU CAN'T PASS BY REFERENCE TO AN EVENT
    Private Sub cmdKeys1_Click(sender As Object, e As EventArgs) Handles cmdKeys1.Click
        setHotKeys(HK1Data, txtHotkey1, key1isProgram)
    End Sub

    Private Sub cmdKeys2_Click(sender As Object, e As EventArgs) Handles cmdKeys2.Click
        setHotKeys(HK2Data, txtHotkey2, key2isProgram)
    End Sub

    Private Sub cmdKeys3_Click(sender As Object, e As EventArgs) Handles cmdKeys3.Click
        setHotKeys(HK3Data, txtHotkey3, key3isProgram)
    End Sub

    Private Sub cmdKeys4_Click(sender As Object, e As EventArgs) Handles cmdKeys4.Click
        setHotKeys(HK4Data, txtHotkey4, key4isProgram)
    End Sub

    Private Sub cmdButtonKeys1_Click(sender As Object, e As EventArgs) Handles cmdButtonKeys1.Click
        setHotKeys(STData, txtButtonKey1, buttonkey1isProgram)
    End Sub

    ''' <summary>
    ''' Opens frmNewHotkey to record a key sequence for one slot and writes the result back through
    ''' the ByRef arguments. Returns whether a new value was accepted; the shown callers ignore it.
    ''' </summary>
    Private Function setHotKeys(ByRef dataVar As String, textField As TextBox, ByRef isProgField As Boolean) As String
        ' Option to completely create a new keyhandler when the user clicks select new KeyStates


        Dim didSet As Boolean = False
        ' Only a key-string slot is prefilled, since a program path is not key data for the
        ' dialog.
        If Not isProgField Then frmNewHotkey.setHotkeyData(dataVar)
        frmNewHotkey.ShowDialog()
        ' On cancel the slot's data, text and flag are left untouched.
        If Not frmNewHotkey.canceled Then
            textField.Text = frmNewHotkey.getDisplayText
            dataVar = frmNewHotkey.getDataString
            ' Accepting a key sequence turns a program slot back into a key slot.
            isProgField = False
            didSet = True
        End If
        ' Closed after reading its results, so getDisplayText and getDataString are read while the
        ' dialog still holds them.
        frmNewHotkey.Close()
        Return didSet
    End Function


    Private Sub cmdProg1_Click(sender As Object, e As EventArgs) Handles cmdProg1.Click
        addProgram(HK1Data, txtHotkey1, key1isProgram)
    End Sub

    Private Sub cmdProg2_Click(sender As Object, e As EventArgs) Handles cmdProg2.Click
        addProgram(HK2Data, txtHotkey2, key2isProgram)
    End Sub

    Private Sub cmdProg3_Click(sender As Object, e As EventArgs) Handles cmdProg3.Click
        addProgram(HK3Data, txtHotkey3, key3isProgram)
    End Sub

    Private Sub cmdProg4_Click(sender As Object, e As EventArgs) Handles cmdProg4.Click
        addProgram(HK4Data, txtHotkey4, key4isProgram)
    End Sub

    Private Sub cmdButtonProgram1_Click(sender As Object, e As EventArgs) Handles cmdButtonProgram1.Click
        addProgram(STData, txtButtonKey1, buttonkey1isProgram)
    End Sub

    ''' <summary>
    ''' Lets the user pick a .exe or .bat file and marks the slot as a program. Nothing changes when
    ''' no file is chosen.
    ''' </summary>
    Private Sub addProgram(ByRef dataVar As String, textField As TextBox, ByRef isProgBool As Boolean)
        ' Reset first so a cancelled dialog leaves FileName empty and is recognised as "no
        ' choice", not as the previous path.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Executables|*.exe;*.bat"
        OpenFileDialog1.ShowDialog()
        ' An empty FileName is treated as cancel.
        If OpenFileDialog1.FileName <> "" Then
            textField.Text = OpenFileDialog1.FileName
            dataVar = OpenFileDialog1.FileName
            isProgBool = True
        End If
    End Sub


    Private Sub cmdClear1_Click(sender As Object, e As EventArgs) Handles cmdClear1.Click
        ' Clearing empties the data so saveSettings removes the slot; the isProgram flag is left
        ' as it was, which only affects whether the next key dialog prefills.
        txtHotkey1.Text = ""
        HK1Data = ""
    End Sub


    Private Sub cmdClear2_Click(sender As Object, e As EventArgs) Handles cmdClear2.Click
        txtHotkey2.Text = ""
        HK2Data = ""
    End Sub

    Private Sub cmdClear3_Click(sender As Object, e As EventArgs) Handles cmdClear3.Click
        txtHotkey3.Text = ""
        HK3Data = ""

    End Sub

    Private Sub cmdClear4_Click(sender As Object, e As EventArgs) Handles cmdClear4.Click
        txtHotkey4.Text = ""
        HK4Data = ""
    End Sub

    Private Sub cmdButtonClear1_Click(sender As Object, e As EventArgs) Handles cmdButtonClear1.Click
        ' The scroll-tap slot is removed on save the same way as the hotkeys.
        txtButtonKey1.Text = ""
        STData = ""
    End Sub

    Private Sub chkMiddleMouse_CheckedChanged(sender As Object, e As EventArgs) Handles chkMiddleMouse.CheckedChanged


    End Sub


    Private Sub chkMiddleMouse_Click(sender As Object, e As EventArgs) Handles chkMiddleMouse.Click
        ' Reads Checked after the click has changed it, so the panel is disabled exactly when
        ' middle mouse is enabled.
        panelScrollTap.Enabled = Not chkMiddleMouse.Checked
    End Sub

    Private Sub cmdGestureProgram1_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram1.Click
        ' Gesture program buttons share addProgram with the hotkeys, each passing its own data
        ' field, box and flag.
        addProgram(G1Data, txtGestureHotkey1, g1isProgram)
    End Sub

    Private Sub cmdGestureProgram2_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram2.Click
        addProgram(G2Data, txtGestureHotkey2, g2isProgram)
    End Sub

    Private Sub cmdGestureProgram3_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram3.Click
        addProgram(G3Data, txtGestureHotkey3, g3isProgram)
    End Sub

    Private Sub cmdGestureProgram4_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram4.Click
        addProgram(G4Data, txtGestureHotkey4, g4isProgram)
    End Sub

    Private Sub cmdGestureProgram5_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram5.Click
        addProgram(G5Data, txtGestureHotkey5, g5isProgram)
    End Sub

    Private Sub cmdGestureProgram6_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram6.Click
        addProgram(G6Data, txtGestureHotkey6, g6isProgram)
    End Sub


    Private Sub cmdGestureProgram7_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram7.Click
        addProgram(G7Data, txtGestureHotkey7, g7isProgram)
    End Sub
    Private Sub cmdGestureProgram8_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram8.Click
        addProgram(G8Data, txtGestureHotkey8, g8isProgram)
    End Sub
    Private Sub cmdGestureProgram9_Click(sender As Object, e As EventArgs) Handles cmdGestureProgram9.Click
        addProgram(G9Data, txtGestureHotkey9, g9isProgram)
    End Sub



    Private Sub cmdGestureKeys1_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys1.Click
        ' Gesture key buttons share setHotKeys, so accepting a key sequence clears that gesture's
        ' program flag.
        setHotKeys(G1Data, txtGestureHotkey1, g1isProgram)
    End Sub

    Private Sub cmdGestureKeys2_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys2.Click
        setHotKeys(G2Data, txtGestureHotkey2, g2isProgram)
    End Sub

    Private Sub cmdGestureKeys3_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys3.Click
        setHotKeys(G3Data, txtGestureHotkey3, g3isProgram)
    End Sub

    Private Sub cmdGestureKeys4_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys4.Click
        setHotKeys(G4Data, txtGestureHotkey4, g4isProgram)
    End Sub

    Private Sub cmdGestureKeys5_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys5.Click
        setHotKeys(G5Data, txtGestureHotkey5, g5isProgram)
    End Sub

    Private Sub cmdGestureKeys6_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys6.Click
        setHotKeys(G6Data, txtGestureHotkey6, g6isProgram)
    End Sub


    Private Sub cmdGestureKeys7_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys7.Click
        setHotKeys(G7Data, txtGestureHotkey7, g7isProgram)
    End Sub

    Private Sub cmdGestureKeys8_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys8.Click
        setHotKeys(G8Data, txtGestureHotkey8, g8isProgram)
    End Sub

    Private Sub cmdGestureKeys9_Click(sender As Object, e As EventArgs) Handles cmdGestureKeys9.Click
        setHotKeys(G9Data, txtGestureHotkey9, g9isProgram)
    End Sub


    Private Sub cmdGestureClear1_Click(sender As Object, e As EventArgs) Handles cmdGestureClear1.Click
        txtGestureHotkey1.Text = ""
        ' An empty gesture data string drops that gesture's entry on save.
        G1Data = ""
    End Sub


    Private Sub cmdGestureClear2_Click(sender As Object, e As EventArgs) Handles cmdGestureClear2.Click
        txtGestureHotkey2.Text = ""
        G2Data = ""

    End Sub


    Private Sub cmdGestureClear3_Click(sender As Object, e As EventArgs) Handles cmdGestureClear3.Click
        txtGestureHotkey3.Text = ""
        G3Data = ""

    End Sub

    Private Sub cmdGestureClear4_Click(sender As Object, e As EventArgs) Handles cmdGestureClear4.Click
        txtGestureHotkey4.Text = ""
        G4Data = ""

    End Sub

    Private Sub cmdGestureClear5_Click(sender As Object, e As EventArgs) Handles cmdGestureClear5.Click
        txtGestureHotkey5.Text = ""
        G5Data = ""

    End Sub

    Private Sub cmdGestureClear6_Click(sender As Object, e As EventArgs) Handles cmdGestureClear6.Click
        txtGestureHotkey6.Text = ""
        G6Data = ""

    End Sub

    Private Sub cmdGestureClear7_Click(sender As Object, e As EventArgs) Handles cmdGestureClear7.Click
        txtGestureHotkey7.Text = ""
        G7Data = ""
    End Sub

    Private Sub cmdGestureClear8_Click(sender As Object, e As EventArgs) Handles cmdGestureClear8.Click
        txtGestureHotkey8.Text = ""
        G8Data = ""
    End Sub

    Private Sub cmdGestureClear9_Click(sender As Object, e As EventArgs) Handles cmdGestureClear9.Click
        txtGestureHotkey9.Text = ""
        G9Data = ""
    End Sub

    Private Sub cmdSb1Clear_Click(sender As Object, e As EventArgs) Handles cmdSb1Clear.Click
        txtSBHotkey1.Text = ""
        ' An empty SB data string drops the "sb1" entry on save.
        SB1Data = ""
    End Sub

    Private Sub cmdSB2Clear_Click(sender As Object, e As EventArgs) Handles cmdSB2Clear.Click
        txtSBHotkey2.Text = ""
        SB2Data = ""
    End Sub

    Private Sub cmdSB1_Click(sender As Object, e As EventArgs) Handles cmdSB1.Click
        ' The literal False is passed ByRef through a temporary, so the dialog is always prefilled
        ' and the flag setHotKeys writes back is discarded.
        setHotKeys(SB1Data, txtSBHotkey1, False)
    End Sub

    Private Sub cmdSB2_Click(sender As Object, e As EventArgs) Handles cmdSB2.Click
        setHotKeys(SB2Data, txtSBHotkey2, False)
    End Sub
#End Region

End Class
