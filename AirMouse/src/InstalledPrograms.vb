''' <summary>
''' Looks up the current user's Start Menu folder path, writes it to the console and returns True.
''' </summary>
Module InstalledPrograms

    Public Function sendFilesForDirectory(dir As String)

    End Function

    Public Function GetInstalledApps()

        Dim startMenuPath As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
        Console.WriteLine(startMenuPath)

        Return True

    End Function

End Module
