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

End Module
