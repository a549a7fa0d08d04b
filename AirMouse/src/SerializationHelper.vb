Imports Newtonsoft.Json

''' <summary>
''' A JSON object of string fields, as the maker's server answers: {"Success":"1","Link":"..."}.
''' </summary>
Public Class StringStringDictionary
    Inherits Dictionary(Of String, String)
End Class

Public Class SerializationHelper

    ''' <summary>
    ''' Empty input gives Nothing. A parse failure gives Nothing, or throws when throwErrors is set.
    ''' Numbers and booleans come back as their text.
    ''' </summary>
    Public Shared Function deserializeJSONString(jsonString As String, throwErrors As Boolean) As StringStringDictionary
        If jsonString = "" Then Return Nothing
        Try
            Return JsonConvert.DeserializeObject(Of StringStringDictionary)(jsonString)
        Catch ex As Exception
            If throwErrors Then Throw
            Return Nothing
        End Try
    End Function

End Class
