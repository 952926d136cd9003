Public Class wielkosc2

    ''' <summary>
    ''' Otwiera nową grę z komputerem o wybranej wielkości.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim gra As New Form2
        gra.szerokosc = NumericUpDown1.Value
        gra.wysokosc = NumericUpDown2.Value
        gra.Show()
        Me.Hide()
    End Sub

    Private Sub wielkosc2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        My.Forms.menuForm.Show()
    End Sub
End Class
