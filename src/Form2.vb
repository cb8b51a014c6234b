''' <summary>
''' Handles clicks on a picture box, a label and the UpdateText control, but every handler body is
''' empty, so clicking changes nothing.
''' </summary>
Public Class Form2
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub UpdateText_Click(sender As Object, e As EventArgs) Handles UpdateText.Click

    End Sub
End Class
