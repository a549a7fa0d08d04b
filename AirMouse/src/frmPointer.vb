''' <summary>
''' Form that, when loaded, resizes itself to match the size of its picture box.
''' </summary>
Public Class frmPointer


    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub frmPointer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Size = PictureBox1.Size
    End Sub
End Class
