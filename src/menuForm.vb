''' <summary>
''' Runs every game mode from one menu. Button1 and Button2 show the size forms for the other two
''' games. Button3 and Button4 open a TCP socket for a network game, as host or as joining side. The
''' host receives the peer's nickname before sending its own, and the joiner sends first, so both
''' sides never wait on each other at once. otworzGre then passes the socket, both nicknames, the
''' peer address, the port and the move time to a new GraSieciowa. A SocketException closes the
''' socket and leaves the menu open.
''' </summary>
Public Class menuForm

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        wielkosc1.Show()
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        My.Forms.wielkosc2.Show()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Zakłada grę sieciową: nasłuchuje na porcie na wszystkich adresach i czeka na drugiego gracza;
    ''' jego adresem jest adres, z którego się połączył.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If TextBox1.Text = "" Then
            MessageBox.Show("Podaj swoją ksywkę.")
            Return
        End If
        Dim gniazdo As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            gniazdo.Bind(New IPEndPoint(IPAddress.Any, NumericUpDown1.Value))
            gniazdo.Listen(1000)
            ' Accept blocks the UI thread until a peer connects. The accepted connection is
            ' disposed when this block ends, after the game form is shown, while the listening
            ' socket goes to the game.
            Using drugi As Socket = gniazdo.Accept()
                Dim ksywka As String = odbierzKsywke(drugi)
                drugi.Send(Encoding.Default.GetBytes(TextBox1.Text))
                otworzGre(True, gniazdo, ksywka, CType(drugi.RemoteEndPoint, IPEndPoint).Address.ToString)
            End Using
        Catch ex As SocketException
            gniazdo.Close()
            MessageBox.Show("Nastąpił problem z połączeniem.....")
        End Try
    End Sub

    ''' <summary>Dołącza do gry założonej pod podanym adresem i portem.</summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim adres As IPAddress = Nothing
        If TextBox1.Text = "" Then
            MessageBox.Show("Podaj swoją ksywkę.")
            Return
        End If
        If Not IPAddress.TryParse(TextBox2.Text, adres) Then
            MessageBox.Show("Podaj poprawny adres IP.")
            Return
        End If
        Dim gniazdo As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            gniazdo.Connect(New IPEndPoint(adres, NumericUpDown1.Value))
            gniazdo.Send(Encoding.Default.GetBytes(TextBox1.Text))
            otworzGre(False, gniazdo, odbierzKsywke(gniazdo), adres.ToString)
        Catch ex As SocketException
            gniazdo.Close()
            MessageBox.Show("Nastąpił problem z połączeniem.....")
        End Try
    End Sub

    Private Function odbierzKsywke(gniazdo As Socket) As String
        Dim bufor(1023) As Byte
        ' A peer that sends nothing within 500 ms makes Receive throw a SocketException, which the
        ' calling button handler catches. A single Receive returns whatever has arrived, up to
        ' 1024 bytes.
        gniazdo.ReceiveTimeout = 500
        Return Encoding.Default.GetString(bufor, 0, gniazdo.Receive(bufor))
    End Function

    Private Sub otworzGre(serwer As Boolean, gniazdo As Socket, ksywka As String, adres As String)
        Dim gra As New GraSieciowa
        gra.serwerczynie = serwer
        gra.gListeningSocket = gniazdo
        gra.mojaksywa = TextBox1.Text
        gra.ksywkaPrzeciwnika = ksywka
        gra.adresIpKlienta = adres
        gra.gport = NumericUpDown1.Value
        gra.czasNaRuch = NumericUpDown2.Value
        ' The fields are assigned before Show, so they are already set when the form's Load runs.
        gra.Show()
        Me.Hide()
    End Sub
End Class
