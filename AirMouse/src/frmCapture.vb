''' <summary>
''' The Send Screen Clip selection: laid over the screen, a drag draws lblFill over the chosen area
''' and records its start (StPosX, StPosY) and end (EnPosX, EnPosY); releasing the button closes
''' the form, and the caller copies that area. Escape closes it with start equal to end, which the
''' caller reads as nothing chosen.
''' </summary>
Public Class frmCapture

    Public StPosX, StPosY, EnPosX, EnPosY As Integer
    Private dragging As Boolean

    Private Sub frmCapture_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        StPosX = e.X : StPosY = e.Y
        EnPosX = e.X : EnPosY = e.Y
        dragging = True
    End Sub

    Private Sub frmCapture_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If Not dragging Then Return
        EnPosX = e.X : EnPosY = e.Y
        lblFill.SetBounds(Math.Min(StPosX, EnPosX), Math.Min(StPosY, EnPosY), Math.Abs(EnPosX - StPosX), Math.Abs(EnPosY - StPosY))
        lblFill.Visible = True
    End Sub

    Private Sub frmCapture_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        If Not dragging Then Return
        dragging = False
        EnPosX = e.X : EnPosY = e.Y
        Me.Close()
    End Sub

    Private Sub frmCapture_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            EnPosX = StPosX : EnPosY = StPosY
            Me.Close()
        End If
    End Sub

End Class
