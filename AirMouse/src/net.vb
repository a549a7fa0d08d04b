' Sends HTTP requests to the server and turns the replies into strings or maps. HTTPSend posts
' form data with WebClient and returns the body, or "" on any failure. HTTPSend2 builds an
' HttpWebRequest that can use either method from HTTPMethod. HTTPSendWithResponse and
' HTTPSendWithJSONResponse both call HTTPSend and then parse the reply as key=value lines or as
' JSON.
Imports System.Web
Imports System.Security.Cryptography
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Runtime.Serialization.Json

Module net

    Public Enum HTTPMethod As Short
        HTTP_GET
        HTTP_POST
    End Enum
    Public Function HTTPSend(URL As String, Optional ByVal PostData As String = "")
        Dim ReturnString As String = ""

        Try

            ' These ServicePointManager settings apply to the whole process, so every later
            ' request, including those from HTTPSend2, uses TLS 1.2.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim MyWebClient As New WebClient
            MyWebClient.Headers.Add("Content-Type", "application/x-www-form-urlencoded")


            ' The data is sent as UTF-8, and the reply is decoded as UTF-8.
            Dim BA_PostData As Byte() = System.Text.Encoding.UTF8.GetBytes(PostData)
            ' Send the data and get back the bytes of the response
            Dim BA_ReturnData As Byte() = MyWebClient.UploadData(URL, "POST", BA_PostData)
            ReturnString = System.Text.Encoding.UTF8.GetString(BA_ReturnData)

        Catch ex As Exception
        End Try

        Return ReturnString
    End Function
    Public Function HTTPSend2(URL As String, Optional ByVal PostData As String = "", Optional ByVal Method As HTTPMethod = HTTPMethod.HTTP_POST, Optional ByVal ContentType As String = "") As String

        Dim WebReq As HttpWebRequest = HttpWebRequest.Create(URL)


        ' The HTTP verb is cut from the enum member's name: "HTTP_GET".Substring(5) gives "GET"
        ' and "HTTP_POST" gives "POST", so new members must keep the five-character "HTTP_"
        ' prefix.
        WebReq.Method = Method.ToString().Substring(5)

        Dim WebResp As HttpWebResponse
        Dim Writer As StreamWriter
        Dim Reader As StreamReader
        Dim ReturnString As String = ""

        ' The form content type is applied by default only to a POST that carries data; an
        ' explicit ContentType is left as given.
        If Method = HTTPMethod.HTTP_POST AndAlso PostData <> "" AndAlso ContentType = "" Then
            ContentType = "application/x-www-form-urlencoded"
        End If

        If ContentType <> "" Then
            WebReq.ContentType = ContentType
            ' The length is counted in UTF-8 bytes, which matches the default encoding that
            ' StreamWriter uses for the body below.
            WebReq.ContentLength = Encoding.UTF8.GetByteCount(PostData)
            ' The 800 ms timeout is set only when a content type is present, so other requests
            ' keep the default timeout.
            WebReq.Timeout = 800
        End If

        If Method = HTTPMethod.HTTP_POST Then

            Try
                'Writes the Post data to the Uri.
                Writer = New StreamWriter(WebReq.GetRequestStream())
                Writer.Write(PostData)
                Writer.Close()
            Catch ex As Exception
                ' If the body cannot be written, no response is read and "" is returned.
                Return ReturnString
            Finally

            End Try

        End If

        Try

            WebResp = WebReq.GetResponse()
            Reader = New StreamReader(WebResp.GetResponseStream())
            ReturnString = Reader.ReadToEnd()
            Reader.Close()

        Catch WebEx As WebException
            ' A failed request closes any error response and returns ""; exceptions other than
            ' WebException are not caught here and reach the caller.
            If WebEx.Response IsNot Nothing Then WebEx.Response.Close()
        Finally

        End Try

        Return ReturnString
    End Function
    Public Function HTTPSendWithResponse(URL As String, Optional ByVal PostData As String = "", Optional ByVal Method As HTTPMethod = HTTPMethod.HTTP_POST, Optional ByVal ContentType As String = "") As HashMap

        ' Only URL and PostData are passed on, so these requests always go out as form POSTs
        ' through HTTPSend whatever Method or ContentType is given.
        Dim response As String = HTTPSend(URL, PostData)

        Return parseResponse(response)
    End Function
    Public Function HTTPSendWithJSONResponse(URL As String, Optional ByVal PostData As String = "", Optional ByVal Method As HTTPMethod = HTTPMethod.HTTP_POST, Optional ByVal ContentType As String = "") As StringStringDictionary

        Dim response As String = HTTPSend(URL, PostData)

        Return SerializationHelper.deserializeJSONString(response, False)
    End Function
    Private Function parseResponse(Response As String) As HashMap
        debugPrint(Response)

        ' CR characters are removed before splitting on LF, so both CRLF and LF line endings work.
        Dim lines() As String = Split(Replace(Response, vbCr, ""), vbLf)

        Dim result As New HashMap
        Dim i As Integer

        For i = 0 To UBound(lines)
            If Trim(lines(i)) <> "" Then
                ' A limit of -1 keeps every piece, so only lines with exactly one "=" are kept:
                ' "STATUS=OK" stores STATUS as OK, while "A=B=C" and lines with no "=" are
                ' skipped.
                Dim pair() As String = Split(lines(i), "=", -1)
                If UBound(pair) = 1 Then
                    result.setValue(pair(0), pair(1), True)
                End If
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns Nothing for empty input or for any error while reading the JSON.
    ''' </summary>
    Public Function deserializeJSONString_PREV(jsonString As String) As StringStringDictionary
        If jsonString = "" Then
            Return Nothing
        End If
        Dim jsonData As New StringStringDictionary
        Try

            Dim objJSON As DataContractJsonSerializer = New DataContractJsonSerializer(jsonData.GetType())
            Dim msString As MemoryStream = New MemoryStream(System.Text.Encoding.Unicode.GetBytes(jsonString))
            jsonData = CType(objJSON.ReadObject(msString),  _
            StringStringDictionary)
        Catch ex As Exception
            jsonData = Nothing
        End Try
        Return jsonData

    End Function

End Module
