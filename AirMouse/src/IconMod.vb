''' <summary>
''' Icons of files for the application list, file details and notifications.
''' </summary>
Public Module IconMod

    ''' <summary>
    ''' The icon associated with the file at path, drawn size by size; Nothing when the path has
    ''' none (a missing file, a folder).
    ''' </summary>
    Public Function getIconBitmapForPath(path As String, size As Integer) As Bitmap
        Try
            Using ico As Icon = Icon.ExtractAssociatedIcon(path)
                Using source As Bitmap = ico.ToBitmap()
                    Dim bmp As New Bitmap(size, size)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        g.DrawImage(source, 0, 0, size, size)
                    End Using
                    Return bmp
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
