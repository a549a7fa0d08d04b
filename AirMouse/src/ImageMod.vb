' Encodes a Bitmap as JPEG at quality 85 in memory and returns the encoded bytes through the
' caller's ByRef array.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Module ImageMod

    Public Sub setJPEGDataFromImage(theImage As Bitmap, ByRef data As Byte())


        ' Finds the JPEG encoder's ImageCodecInfo for Bitmap.Save, then defines its
        ' EncoderParameters.
        Dim jpegEncoder As ImageCodecInfo = Nothing
        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
        For Each codec In codecs
            If codec.MimeType = "image/jpeg" Then jpegEncoder = codec
        Next
        Dim encParams As New EncoderParameters(1)
        encParams.Param(0) = New EncoderParameter(Encoder.Quality, 85L)
        Dim memStream As MemoryStream
        memStream = New MemoryStream()
        theImage.Save(memStream, jpegEncoder, encParams)
        ' VB array bounds are inclusive, so a 5000-byte stream yields indices 0 to 4999, exactly
        ' Length elements.
        data = New Byte(memStream.Length - 1) {}
        ' Save leaves the stream at its end, so rewinding lets Read copy from the first byte.
        memStream.Position = 0
        memStream.Read(data, 0, memStream.Length)
    End Sub

End Module
