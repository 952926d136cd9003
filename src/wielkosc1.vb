Public Class wielkosc1

    ''' <summary>
    ''' Otwiera nową grę dwóch graczy o wybranej wielkości; kolory graczy trzeba ustawić przed Load.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim gra As New Form1
        gra.szerokosc = NumericUpDown1.Value
        gra.wysokosc = NumericUpDown2.Value
        gra.kolorgracza1 = Color.Green
        gra.kolorgracza2 = Color.Red
        gra.Show()
        Me.Hide()
    End Sub

    Private Sub wielkosc1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        My.Forms.menuForm.Show()
    End Sub
End Class
