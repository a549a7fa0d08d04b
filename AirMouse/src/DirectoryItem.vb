''' <summary>
''' One folder or file of a FILELIST. A structure: getFilesForDirectory fills one variable and adds
''' a copy of it to its list for each entry.
''' </summary>
Public Structure DirectoryItem
    Public Name As String
    Public Path As String
    Public ModificationDate As Date
    Public isDir As Boolean
    Public type As String
End Structure
