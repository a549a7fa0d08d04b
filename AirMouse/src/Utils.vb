Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Helpers shared by the forms, the process monitor and the servers.
''' </summary>
Partial Public Module Utils

    Public DEBUG_MODE As Boolean = True

    ' Replies go out in plain text unless a connection turns encryption on.
    Public connectionIsEncrypted As Boolean = False

    Public Function URLEncode(ByVal myURL As String) As String
        Dim returnURL As String = myURL
        Dim currentChar As Integer
        Dim currentASCII As Integer
        For currentChar = Len(returnURL) To 1 Step -1
            currentASCII = Asc(Mid(returnURL, currentChar, 1))
            Select Case currentASCII
                Case 48 To 57, 65 To 90, 97 To 122
                Case 32
                    Mid(returnURL, currentChar, 1) = "+"
                Case Else
                    returnURL = Left(returnURL, currentChar - 1) & "%" & Hex(currentASCII) & Mid(returnURL, currentChar + 1)
            End Select
        Next
        Return returnURL
    End Function

    Public Sub debugPrint(str As String)
        If DEBUG_MODE Then
            Console.WriteLine(str)
        End If
    End Sub

    Public Sub debugMsgBox(str As String)
        debugPrint(str)
    End Sub

    Public Sub writeDebugLog(str As String, Optional data As String = "")
        debugPrint(str & If(data = "", "", " " & data))
    End Sub

    Public Function strLeft(str As String, length As Integer) As String
        Return Strings.Left(str, length)
    End Function

    Public Function strRight(str As String, length As Integer) As String
        Return Strings.Right(str, length)
    End Function

    Public Function ArrayConcat(first As Byte(), second As Byte()) As Byte()
        Dim result(first.Length + second.Length - 1) As Byte
        Buffer.BlockCopy(first, 0, result, 0, first.Length)
        Buffer.BlockCopy(second, 0, result, first.Length, second.Length)
        Return result
    End Function

    Public Function generateHash(str As String) As String
        Using md5 As MD5 = MD5.Create()
            Dim hash As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(str))
            Return BitConverter.ToString(hash).Replace("-", "").ToLower()
        End Using
    End Function

    Public Function generateRandomString(length As Integer) As String
        Dim chars As String = "abcdefghijklmnopqrstuvwxyz0123456789"
        Dim rnd As New Random()
        Dim sb As New StringBuilder()
        For i As Integer = 1 To length
            sb.Append(chars(rnd.Next(chars.Length)))
        Next
        Return sb.ToString()
    End Function

    Public Function AES_Encrypt(input As String, pass As String) As String
        Using aes As New RijndaelManaged()
            Using md5 As MD5 = MD5.Create()
                aes.Key = md5.ComputeHash(Encoding.ASCII.GetBytes(pass))
            End Using
            aes.Mode = CipherMode.ECB
            Dim buffer As Byte() = Encoding.ASCII.GetBytes(input)
            Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(buffer, 0, buffer.Length))
        End Using
    End Function

    ' A hotkey's KeyString holding a script starts with SCRIPT_TAG; the hot key window shows
    ' SCRIPT_DISPLAY_TAG in its place.
    Public Const SCRIPT_TAG As String = "$$SCRIPT$$"
    Public Const SCRIPT_DISPLAY_TAG As String = "<Script>"

    Public Function stringIsCode(s As String, ByRef code As String) As Boolean
        If s IsNot Nothing AndAlso s.StartsWith(SCRIPT_TAG) Then
            code = s.Substring(SCRIPT_TAG.Length)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The script is the body of a Sub in Visual Basic, compiled in memory with the project's
    ''' options (Strict Off, Explicit and Infer On) and imports; it may call AirMouse's own members,
    ''' e.g. KeyboardController.sendFromattedKeys("Control+C"). A compile error does not run. Errors
    ''' go to the debug output and, with showErrors, to a message box. True when it ran without
    ''' error.
    ''' </summary>
    Public Function runScript(code As String, showErrors As Boolean) As Boolean
        Dim source As String = "Public Module HotkeyScript" & vbCrLf & "Public Sub Run()" & vbCrLf & code & vbCrLf & "End Sub" & vbCrLf & "End Module"
        Dim options As New Microsoft.CodeAnalysis.VisualBasic.VisualBasicCompilationOptions(
            Microsoft.CodeAnalysis.OutputKind.DynamicallyLinkedLibrary,
            globalImports:=Microsoft.CodeAnalysis.VisualBasic.GlobalImport.Parse("Microsoft.VisualBasic", "System", "System.Collections", "System.Collections.Generic",
                                                                                "System.Drawing", "System.Diagnostics", "System.Windows.Forms", "System.Linq", "System.Threading.Tasks", "AirMouse"),
            optionStrict:=Microsoft.CodeAnalysis.VisualBasic.OptionStrict.Off, optionExplicit:=True, optionInfer:=True)
        Dim references As New List(Of Microsoft.CodeAnalysis.MetadataReference)
        For Each t As Type In {GetType(Object), GetType(Uri), GetType(Enumerable), GetType(Constants), GetType(Form), GetType(Bitmap), GetType(Utils)}
            references.Add(Microsoft.CodeAnalysis.MetadataReference.CreateFromFile(t.Assembly.Location))
        Next
        Dim compilation = Microsoft.CodeAnalysis.VisualBasic.VisualBasicCompilation.Create("HotkeyScript" & Guid.NewGuid.ToString("N"),
            {Microsoft.CodeAnalysis.VisualBasic.VisualBasicSyntaxTree.ParseText(source)}, references, options)
        Dim errors As String = ""
        Using ms As New MemoryStream
            Dim result = compilation.Emit(ms)
            If result.Success Then
                Try
                    Reflection.Assembly.Load(ms.ToArray()).GetType("HotkeyScript").GetMethod("Run").Invoke(Nothing, Nothing)
                Catch ex As Reflection.TargetInvocationException
                    errors = "Script error: " & ex.InnerException.Message
                End Try
            Else
                For Each d In result.Diagnostics
                    If d.Severity = Microsoft.CodeAnalysis.DiagnosticSeverity.Error Then
                        ' The script starts on the third line of the source.
                        errors &= "Script line " & (d.Location.GetLineSpan().StartLinePosition.Line - 1) & ": " & d.GetMessage() & vbCrLf
                    End If
                Next
            End If
        End Using
        If errors <> "" Then
            debugPrint(errors)
            If showErrors Then MsgBox(errors)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The target of a Windows shortcut (.lnk), read from the shell link file: its LinkInfo's local
    ''' base path followed by its common path suffix. "" for any other file and for a shortcut with
    ''' no local target.
    ''' </summary>
    Public Function getShortcutTarget(path As String) As String
        Try
            If IO.Path.GetExtension(path).ToLower <> ".lnk" Then Return ""
            Dim data As Byte() = File.ReadAllBytes(path)
            ' The 76-byte header starts with its own size and holds the link flags at 20.
            If BitConverter.ToInt32(data, 0) <> &H4C Then Return ""
            Dim flags As Integer = BitConverter.ToInt32(data, 20)
            Dim linkInfo As Integer = 76
            ' HasLinkTargetIDList: the ID list, after its 2-byte size, comes before the LinkInfo.
            If (flags And 1) <> 0 Then linkInfo += 2 + BitConverter.ToUInt16(data, 76)
            ' HasLinkInfo, and in it VolumeIDAndLocalBasePath.
            If (flags And 2) = 0 OrElse (BitConverter.ToInt32(data, linkInfo + 8) And 1) = 0 Then Return ""
            Return readAnsiString(data, linkInfo + BitConverter.ToInt32(data, linkInfo + 16)) &
                   readAnsiString(data, linkInfo + BitConverter.ToInt32(data, linkInfo + 24))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function readAnsiString(data As Byte(), start As Integer) As String
        Return Encoding.Default.GetString(data, start, Array.IndexOf(data, CByte(0), start) - start)
    End Function

    Public Function isImageFile(path As String) As Boolean
        Return {".jpg", ".jpeg", ".png", ".gif", ".bmp", ".tif", ".tiff"}.Contains(IO.Path.GetExtension(path).ToLower)
    End Function

    Public Function isMovieFile(path As String) As Boolean
        Return {".mp4", ".m4v", ".mov", ".avi", ".wmv", ".mkv", ".mpg", ".mpeg"}.Contains(IO.Path.GetExtension(path).ToLower)
    End Function

    ''' <summary>
    ''' A movie's length as hh:mm:ss, from the movie header box (mvhd inside moov) of an MP4 or
    ''' QuickTime file; "" when the file has none.
    ''' </summary>
    Public Function getMovieFileDuration(path As String) As String
        Try
            Using reader As New BinaryReader(File.OpenRead(path))
                Dim stream As Stream = reader.BaseStream
                Dim limit As Long = stream.Length
                Do While stream.Position + 8 <= limit
                    Dim start As Long = stream.Position
                    Dim size As Long = readBigEndian(reader, 4)
                    Dim type As String = Encoding.ASCII.GetString(reader.ReadBytes(4))
                    If size = 1 Then size = readBigEndian(reader, 8)
                    If size = 0 Then size = limit - start
                    If size < 8 Then Exit Do
                    If type = "moov" Then
                        ' Read on inside it.
                        limit = start + size
                    ElseIf type = "mvhd" Then
                        Dim version As Integer = reader.ReadByte()
                        ' Flags, then the creation and modification times (8 bytes each in version 1).
                        reader.ReadBytes(If(version = 1, 19, 11))
                        Dim timeScale As Long = readBigEndian(reader, 4)
                        Dim duration As Long = readBigEndian(reader, If(version = 1, 8, 4))
                        Return TimeSpan.FromSeconds(duration / timeScale).ToString("hh\:mm\:ss")
                    Else
                        stream.Position = start + size
                    End If
                Loop
            End Using
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Private Function readBigEndian(reader As BinaryReader, count As Integer) As Long
        Dim value As Long = 0
        For Each b As Byte In reader.ReadBytes(count)
            value = (value << 8) Or b
        Next
        Return value
    End Function

    ''' <summary>
    ''' A program or file path made full: environment variables expanded, and a bare file name
    ''' found in the folders of PATH. Anything else comes back expanded.
    ''' </summary>
    Public Function getFullPath(path As String) As String
        Dim expanded As String = Environment.ExpandEnvironmentVariables(path)
        If IO.Path.GetFileName(expanded) = expanded Then
            For Each folder As String In Environment.GetEnvironmentVariable("PATH").Split(IO.Path.PathSeparator)
                If File.Exists(IO.Path.Combine(folder, expanded)) Then Return IO.Path.Combine(folder, expanded)
            Next
        End If
        Return expanded
    End Function

    ''' <summary>The folder the phone's %PROGRAMS% names: where programs are installed.</summary>
    Public Function getApplicationsDirectory() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
    End Function

End Module
