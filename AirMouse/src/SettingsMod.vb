' Keeps per-program key-mapping tables as XML strings in the application settings and converts
' them to and from nested maps. The outer map is keyed by each program's KEY text and holds one
' inner map of element name to text per program. deserializeToHashtable reads the shape that
' serializeHashtable writes (a ProgramKeys root with one Program element per entry), and
' getSettingsForKey and saveSettingsForKey wrap that pair around a named setting. The
' setSettingFor builders make the inner maps, and checkForNewRemotes fetches entries from the
' server and merges them into the stored "ProgramKeysManaged" table.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.ServiceProcess
Imports System.Security.Cryptography

Module SettingsMod

    ''' <summary>
    ''' Any failure while reading or parsing the stored value is swallowed, so callers always get a
    ''' map, which is empty when the key is absent or unreadable.
    ''' </summary>
    Public Function getSettingsForKey(key As String) As HashMap
        Dim settings As New HashMap
        Try
            If My.Settings.Item(key) IsNot Nothing Then
                settings = deserializeToHashtable(CType(My.Settings.Item(key), String))
            End If
        Catch ex As Exception

        End Try
        Return settings
    End Function
    ''' <summary>
    ''' Overwrites the whole stored table for the key and saves immediately; the result is True on
    ''' every path that returns.
    ''' </summary>
    Public Function saveSettingsForKey(key As String, settings As HashMap) As Boolean

        My.Settings.Item(key) = serializeHashtable(settings)
        My.Settings.Save()
        Return True

    End Function
    ''' <summary>
    ''' Reads the KeyShortcuts setting through the same XML parser; text that cannot be parsed comes
    ''' back as an empty map.
    ''' </summary>
    Private Function getMasterSettings() As HashMap
        Dim allSettings As HashMap
        allSettings = deserializeToHashtable(My.Settings.KeyShortcuts)
        If allSettings Is Nothing Then
            allSettings = New HashMap
        End If
        Return allSettings
        
    End Function
    ''' <summary>
    ''' Empty or malformed XML gives an empty map rather than an error.
    ''' </summary>
    Public Function deserializeToHashtable(ByVal xml As String) As HashMap
        If xml.Length = 0 Then
            Return New HashMap
        End If
        Dim xDoc As New XmlDocument
        Try
            xDoc.LoadXml(xml)
        Catch ex As Exception
            Return New HashMap
        End Try



        Dim settings As New HashMap   'This will store all program settings, each program will take a Hashtable

        ' The document's top-level children include the XML declaration, which has no child nodes
        ' and is skipped, and the root element, whose children are the program nodes.
        For Each xNode As XmlNode In xDoc.ChildNodes
            If xNode.HasChildNodes = True Then
                For Each xProgramNode As XmlNode In xNode.ChildNodes 'Each program node
                    If xProgramNode.HasChildNodes = True Then
                        Dim programHash As New HashMap
                        Dim currentNode As XmlNode
                        ' A program node without a KEY child is stored under the empty-string key.
                        Dim keyName As String = ""
                        Try
                            For Each currentNode In xProgramNode.ChildNodes


                                ' The KEY element is also copied into the program's own map like
                                ' any other child, so each inner map holds its own key.
                                If currentNode.Name.ToUpper = "KEY" Then
                                    keyName = currentNode.InnerText
                                End If
                                ' Elements with empty text are dropped, so a value saved as "" is
                                ' missing after reload rather than empty.
                                If currentNode.InnerText <> "" Then

                                    programHash.setValue(currentNode.Name, currentNode.InnerText, True)

                                End If


                            Next

                            ' Keys are lowercased on load but written as-is on save, so an entry
                            ' saved under "VLC" is read back under "vlc".
                            settings.setValue(keyName.ToLower, programHash, True)
                        Catch ex As Exception

                        End Try

                    End If
                Next
            End If

        Next
        printFunctionCalls(settings)
        
        Return settings
    End Function
    Public Function serializeHashtable(ByVal hash As Hashtable)
        Dim stringWriter As System.IO.StringWriter = New System.IO.StringWriter()
        Dim xmlWriter As XmlTextWriter = New XmlTextWriter(stringWriter)
        xmlWriter.WriteStartDocument()
        xmlWriter.WriteStartElement("ProgramKeys")
        ' Each outer entry becomes one Program element, and its key is written first as a KEY
        ' element.
        Dim eHash As IEnumerator = hash.Keys.GetEnumerator()
        While eHash.MoveNext()
            xmlWriter.WriteStartElement("Program")
            Dim programHash As HashMap = CType(hash(eHash.Current), HashMap)
            Dim eProgramsHash As IEnumerator = programHash.Keys.GetEnumerator()
            xmlWriter.WriteElementString("KEY", eHash.Current)
            While eProgramsHash.MoveNext()
                ' The element name comes from the inner map's key, so those keys must be valid XML
                ' element names for the write to succeed.
                xmlWriter.WriteElementString(eProgramsHash.Current, programHash(eProgramsHash.Current))

            End While
            xmlWriter.WriteEndElement()
        End While

        xmlWriter.WriteEndElement()

        xmlWriter.Close()
        Return stringWriter.ToString()
    End Function
    ''' <summary>
    ''' Walks every program entry and compares its TYPE value with MEDIA and WEB.
    ''' </summary>
    Private Sub printFunctionCalls(settings As HashMap)

        Dim allPrograms As IEnumerator = settings.Keys.GetEnumerator
        While allPrograms.MoveNext
            Dim run As HashMap = settings.Item(allPrograms.Current)
            If run.Item("TYPE") = "MEDIA" Then
            End If
            If run.Item("TYPE") = "WEB" Then

            End If
        End While
    End Sub
    ''' <summary>
    ''' The name only decides whether anything is filled in; it is not stored, and an empty name
    ''' gives an empty map.
    ''' </summary>
    Public Function setSettingForMediaApp(name As String, playKey As String, forwardKey As String, previousKey As String, menuKey As String, plusKey As String, minusKey As String, fastForwardKey As String, rewindKey As String, scrollMapping As Boolean, path As String, description As String) As HashMap
        Dim currentSetting As New HashMap

        If name.Length > 0 Then
            currentSetting.setValue("PLAYPAUSE", playKey, True)
            currentSetting.setValue("TRACKNEXT", forwardKey, True)
            currentSetting.setValue("TRACKPREV", previousKey, True)
            currentSetting.setValue("MEDIAPLUS", plusKey, True)
            currentSetting.setValue("MEDIAMINUS", minusKey, True)
            currentSetting.setValue("MEDIAMENU", menuKey, True)
            currentSetting.setValue("TRACKFORWARD", fastForwardKey, True)
            currentSetting.setValue("TRACKREWIND", rewindKey, True)
            currentSetting.setValue("TYPE", "MEDIA", True)
            currentSetting.setValue("SCROLLMAPPING", scrollMapping, True)
            currentSetting.setValue("PATH", path, True)
            currentSetting.setValue("DESCRIPTION", description, True)
        End If
        Return currentSetting
    End Function
    Public Function setSettingForWebApp(name As String, homeKey As String, searchKey As String, previousKey As String, forwardKey As String, reloadKey As String, stopKey As String, plusKey As String, minusKey As String, bookmarksKey As String, browserLocation As String, path As String, description As String) As HashMap
        Dim currentSetting As New HashMap

        If name.Length > 0 Then
            currentSetting.setValue("BROWSERHOME", homeKey, True)
            currentSetting.setValue("BROWSERSEARCH", searchKey, True)
            currentSetting.setValue("BROWSERBACK", previousKey, True)
            currentSetting.setValue("BROWSERNEXT", forwardKey, True)
            currentSetting.setValue("BROWSERRELOAD", reloadKey, True)
            currentSetting.setValue("BROWSERSTOP", stopKey, True)
            currentSetting.setValue("BROWSERPLUS", plusKey, True)
            currentSetting.setValue("BROWSERMINUS", minusKey, True)
            currentSetting.setValue("BROWSERBOOKMARKS", bookmarksKey, True)
            currentSetting.setValue("BROWSERLOCATION", browserLocation, True)
            currentSetting.setValue("TYPE", "WEB", True)
            currentSetting.setValue("PATH", path, True)
            currentSetting.setValue("DESCRIPTION", description, True)


        End If
        Return currentSetting
    End Function
    ''' <summary>
    ''' The keystring goes into exactly one of ProgramString or KeyString depending on isProgram,
    ''' and the other is set to "", which deserializeToHashtable drops on reload.
    ''' </summary>
    Public Function setSettingForHotkey(tag As String, keystring As String, name As String, isProgram As Boolean) As HashMap
        Dim currentSetting As New HashMap

        If keystring.Length > 0 Then
            currentSetting.setValue("Name", name, True)
            currentSetting.setValue("isProgram", isProgram, True)
            If isProgram = True Then
                currentSetting.setValue("ProgramString", keystring, True)
                currentSetting.setValue("KeyString", "", True)
            Else
                currentSetting.setValue("ProgramString", "", True)
                currentSetting.setValue("KeyString", keystring, True)
            End If
        End If
        Return currentSetting
    End Function
    Public Function publishRemote(currentKeySetting As HashMap) As String


    End Function
    ''' <summary>
    ''' With a PID the server is asked about that one remote, and otherwise about everything changed
    ''' since the last stored sync date, for example
    ''' "MOD=CHECK_REMOTE_UPDATES&amp;OSTypeID=1&amp;PID=42".
    ''' </summary>
    Public Sub checkForNewRemotes(Optional ByVal PID As String = "")
        Dim URL As String = Globals.SERVER_APP_URL
        Dim PostData As String = "MOD=CHECK_REMOTE_UPDATES&OSTypeID=1"
        If PID <> "" Then
            PostData &= "&PID=" & PID
        Else
            If My.Settings.Item("LastRemoteUpdateDate") <> "" Then
                PostData &= "&LastSyncDate=" & URLEncode(My.Settings.Item("LastRemoteUpdateDate"))
            End If
        End If
        ' The reply is parsed as the same program-keys XML; HTTPSend returns "" on failure, which
        ' yields an empty map, so nothing is merged or saved.
        Dim response As String = HTTPSend(URL, PostData)
        Dim remoteHash As HashMap = deserializeToHashtable(response)
        If remoteHash.Count > 0 Then

            Dim currentRemotes As HashMap = getSettingsForKey("ProgramKeysManaged")
            Dim allRemotes As IEnumerator = remoteHash.Keys.GetEnumerator
            ' Starts from an early date so the first parseable ModifiedDate always wins the
            ' comparison.
            Dim lastUpdateDate As String = "1/1/1900"
            While allRemotes.MoveNext
                Dim current As HashMap = CType(currentRemotes.Item(allRemotes.Current), HashMap)
                Dim remote As HashMap = CType(remoteHash.Item(allRemotes.Current), HashMap)
                ' A remote seen for the first time starts active, while a known one keeps its
                ' existing Active value and takes every other field from the server.
                If current Is Nothing Then
                    remote.setValue("Active", "True", True)
                Else
                    remote.setValue("Active", current.Item("Active"), True)
                End If

                currentRemotes.setValue(allRemotes.Current, remote, True)
                On Error GoTo errCode
                ' Tracks the latest ModifiedDate across all remotes; a date that fails to parse
                ' jumps to errCode and leaves the running value unchanged.
                If Date.Parse(remote.Item("ModifiedDate")) >= Date.Parse(lastUpdateDate) Then
                    lastUpdateDate = remote.Item("ModifiedDate")
                End If
errCode:
                ' Ends the handling of any error above, so the next remote's bad date is caught too.
                On Error GoTo -1
            End While
            ' The stored sync date is the remote's raw ModifiedDate text, which is URL-encoded
            ' into the next request.
            My.Settings.Item("LastRemoteUpdateDate") = lastUpdateDate
            My.Settings.Save()
            saveSettingsForKey("ProgramKeysManaged", currentRemotes)
        End If
    End Sub
    Public Sub loadSavedCustomRemotes()

        ' Looks for user remote files under Documents\AirMouse\Custom Remotes.
        Dim setsPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "AirMouse", "Custom Remotes")
        ' Dir returns an empty string when nothing matches the path, which the next check treats
        ' as the folder being absent.
        Dim workableDirectory = Dir(setsPath, FileAttribute.Directory)
        'Check If data directory exists
        If workableDirectory <> "" Then

            Dim myDirectory As New IO.DirectoryInfo(setsPath)

            Dim myFiles() As IO.FileInfo = myDirectory.GetFiles
            Dim finfo As IO.FileInfo

            For Each finfo In myFiles

            Next

        End If

    End Sub

End Module
