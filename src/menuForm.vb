Public Class menuForm

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        wielkosc1.Show()
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        My.Forms.wielkosc2.Show()
        Me.Hide()
    End Sub
End Class
