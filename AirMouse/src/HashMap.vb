''' <summary>
''' Hashtable whose setValue adds or replaces an entry, returning False for a Nothing key or an
''' existing key when overwrite is False, otherwise True.
''' </summary>
Public Class HashMap
    Inherits Hashtable

    Public Function setValue(key As Object, value As Object, Optional overwrite As Boolean = True) As Boolean
        If (key Is Nothing) Then Return False

        Dim contains As Boolean = Me.ContainsKey(key)
        If (contains And overwrite = False) Then
            Return False
        ElseIf (contains) Then
            Me.Remove(key)
        End If

        Me.Add(key, value)
        Return True
    End Function

End Class
