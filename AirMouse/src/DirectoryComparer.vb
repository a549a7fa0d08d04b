''' <summary>
''' Orders a FILELIST's DirectoryItems: folders before files, then by name (case ignored) or by
''' modification date, in sortOrder (Descending reverses; anything else is ascending).
''' </summary>
Public Class DirectoryComparer
    Implements IComparer

    Public Enum propertySortIndex
        NAME_SORT_ID
        DATE_SORT_ID
    End Enum

    Public propertyToSort As propertySortIndex
    Public sortOrder As SortOrder

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim a As DirectoryItem = CType(x, DirectoryItem)
        Dim b As DirectoryItem = CType(y, DirectoryItem)
        If a.isDir <> b.isDir Then
            Return If(a.isDir, -1, 1)
        End If
        Dim result As Integer
        If propertyToSort = propertySortIndex.DATE_SORT_ID Then
            result = Date.Compare(a.ModificationDate, b.ModificationDate)
        Else
            result = String.Compare(a.Name, b.Name, StringComparison.CurrentCultureIgnoreCase)
        End If
        If sortOrder = SortOrder.Descending Then result = -result
        Return result
    End Function

End Class
