Public Class Form1

    Private Sub btnGreet_Click(sender As Object, e As EventArgs) Handles btnGreet.Click
        MessageBox.Show(Messages.Greeting(txtName.Text), "Greeting")
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class
