''' <summary>
''' Thumbnails for FILEDETAILS. Pictures are scaled down to fit DesiredSize, keeping their
''' proportions; a file that cannot be decoded as a picture (a movie) gives Nothing, and the caller
''' falls back to the file's icon.
''' </summary>
Public Class ThumbnailCreator

    Public DesiredSize As Size

    Public Function GetThumbNail(path As String) As Image
        If Not isImageFile(path) Then Return Nothing
        Using source As Image = Image.FromFile(path)
            Dim scale As Double = Math.Min(1.0, Math.Min(DesiredSize.Width / source.Width, DesiredSize.Height / source.Height))
            Dim thumb As New Bitmap(Math.Max(1, CInt(source.Width * scale)), Math.Max(1, CInt(source.Height * scale)))
            Using g As Graphics = Graphics.FromImage(thumb)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(source, 0, 0, thumb.Width, thumb.Height)
            End Using
            Return thumb
        End Using
    End Function

End Class
