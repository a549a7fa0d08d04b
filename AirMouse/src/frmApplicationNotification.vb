' Shows a black notification window with rounded corners holding an application's icon, title and
' optional message, and closes it seven seconds after loading. Callers fill it through one of the
' setApplication overloads; the path overload looks the icon up at 128 pixels and clears the
' message.
Imports System.Drawing.Drawing2D

Public Class frmApplicationNotification

    Private Sub frmApplicationNotification_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.BackColor = Color.Black
        ' The interval is in milliseconds, so the first tick, which closes the form, comes seven
        ' seconds after load.
        Timer1.Interval = 7000
        Timer1.Enabled = True
    End Sub

    Public Sub setApplication(title As String, path As String)
        iconPictureBox.Image = IconMod.getIconBitmapForPath(path, 128)
        lblTitle.Text = title
        lblMessage.Text = ""
    End Sub

    Public Sub setApplication(title As String, message As String, icon As Image)
        iconPictureBox.Image = icon
        lblTitle.Text = title
        lblMessage.Text = message
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Me.Close()
    End Sub

    Private Sub frmApplicationNotification_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Dim FormShape As New GraphicsPath()
        Dim newRegion As Region
        ' Each corner arc is drawn in a 40-by-40 box, so each corner curves with a 20-pixel
        ' radius.
        Dim radius As Integer = 40
        FormShape.StartFigure()
        FormShape.AddArc(New Rectangle(0, 0, radius, radius), 180, 90)
        FormShape.AddLine(radius, 0, Me.Width - radius, 0)
        FormShape.AddArc(New Rectangle(Me.Width - radius, 0, radius, radius), -90, 90)
        FormShape.AddLine(Me.Width, radius, Me.Width, Me.Height - radius)
        FormShape.AddArc(New Rectangle(Me.Width - radius, Me.Height - radius, radius, radius), 0, 90)
        FormShape.AddLine(Me.Width - radius, Me.Height, radius, Me.Height)
        FormShape.AddArc(New Rectangle(0, Me.Height - radius, radius, radius), 90, 90)

        FormShape.CloseFigure()

        newRegion = New Region(FormShape)
        FormShape.Dispose()
        ' The old region is swapped out before it is disposed, so the form never points at a
        ' disposed region; every repaint rebuilds the shape from the current Width and Height.
        Dim oldRegion As Region = Me.Region
        Me.Region = newRegion
        If oldRegion IsNot Nothing Then oldRegion.Dispose()
    End Sub
End Class
