Imports System.IO
Imports QRCoder

''' <summary>
''' Shows a Web Remote session's QR code: the code of webUrl with an icon in its middle, the
''' caption above or below it, and optionally a title. As an overlay it is a borderless, always-on-top
''' card that the caller places in a screen corner; otherwise a small window the user can close.
''' </summary>
Public Class frmCloudQRCode

    Private Const EdgeMargin As Integer = 12
    Private Const CornerMargin As Integer = 20

    Public Property SessionId As String
    Public Property ClientConnected As Boolean

    Public Sub New(webUrl As String, label As String, labelAbove As Boolean, size As Integer, overlay As Boolean, showTitle As Boolean, iconPath As String)
        InitializeComponent()

        picQR.Image = RenderQr(If(webUrl, ""), size, iconPath)
        lblCaption.Text = If(label, "")
        Dim hasCaption = lblCaption.Text <> ""
        lblTitle.Visible = showTitle
        lblCaption.Visible = hasCaption

        ' Stacks title, caption (above) and code (then caption below) in one column as wide as the
        ' code.
        Dim y = EdgeMargin
        If showTitle Then
            lblTitle.SetBounds(EdgeMargin, y, size, lblTitle.Height)
            y += lblTitle.Height + 4
        End If
        If hasCaption AndAlso labelAbove Then
            lblCaption.SetBounds(EdgeMargin, y, size, lblCaption.Height)
            y += lblCaption.Height + 4
        End If
        picQR.SetBounds(EdgeMargin, y, size, size)
        y += size + 4
        If hasCaption AndAlso Not labelAbove Then
            lblCaption.SetBounds(EdgeMargin, y, size, lblCaption.Height)
            y += lblCaption.Height + 4
        End If
        Me.ClientSize = New Size(size + 2 * EdgeMargin, y + EdgeMargin - 4)

        If overlay Then
            Me.FormBorderStyle = FormBorderStyle.None
            Me.StartPosition = FormStartPosition.Manual
        End If
    End Sub

    ''' <summary>
    ''' corner is "top_left", "top_right", "bottom_right" or otherwise bottom left, on the working
    ''' area of the screen the form is on.
    ''' </summary>
    Public Sub PositionInCorner(corner As String)
        Dim area = Screen.FromControl(Me).WorkingArea
        Dim name = If(corner, "")
        Dim x = If(name.EndsWith("right"), area.Right - Me.Width - CornerMargin, area.Left + CornerMargin)
        Dim y = If(name.StartsWith("top"), area.Top + CornerMargin, area.Bottom - Me.Height - CornerMargin)
        Me.Location = New Point(x, y)
    End Sub

    ''' <summary>
    ''' High error correction leaves the code readable under the icon. The code is drawn at whole
    ''' pixels per module, as large as fits in size.
    ''' </summary>
    Private Shared Function RenderQr(webUrl As String, size As Integer, iconPath As String) As Bitmap
        Using generator As New QRCodeGenerator()
            Using data = generator.CreateQrCode(webUrl, QRCodeGenerator.ECCLevel.H)
                Using code As New QRCode(data)
                    Dim pixelsPerModule = Math.Max(1, size \ data.ModuleMatrix.Count)
                    Dim icon = LoadIcon(iconPath)
                    Try
                        Return code.GetGraphic(pixelsPerModule, Color.Black, Color.White, icon, 20, 4, True)
                    Finally
                        If icon IsNot Nothing Then icon.Dispose()
                    End Try
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The chosen icon file, else the program's own icon, else none.
    ''' </summary>
    Private Shared Function LoadIcon(iconPath As String) As Bitmap
        Try
            If iconPath <> "" AndAlso File.Exists(iconPath) Then
                Using image As Image = Image.FromFile(iconPath)
                    Return New Bitmap(image)
                End Using
            End If
            Using appIcon As Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
                If appIcon IsNot Nothing Then Return appIcon.ToBitmap()
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Class
