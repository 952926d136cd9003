''' <summary>
''' Gra sieciowa otwierana z menu, z testem jako drugim graczem na pętli zwrotnej. Obie strony gry
''' słuchają na tym samym porcie na wszystkich adresach, więc na jednej maszynie drugi gracz nie
''' może słuchać na porcie gry: gdy menu otworzy grę, test kieruje jej gport na port przeciwnika,
''' a gra słucha dalej na porcie z menu.
''' </summary>
<Collection("Formy")>
Public Class SiecTests

    ''' <summary>Drugi gracz: odbiera wiadomości gry na własnym porcie i odsyła je, jak robi to gra.</summary>
    Private NotInheritable Class Przeciwnik
        Implements IDisposable
        ''' <summary>
        ''' Listens on loopback, on a port the system picks, so it never collides with the port the
        ''' game listens on.
        ''' </summary>
        Private ReadOnly gniazdo As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        ''' <summary>
        ''' Written by the listening thread and read by the test thread, so every access goes
        ''' through SyncLock.
        ''' </summary>
        Private ReadOnly odebrane As New List(Of String)

        Public Sub New()
            gniazdo.Bind(New IPEndPoint(IPAddress.Loopback, 0))
            gniazdo.Listen(10)
            ' A background thread does not keep the test process alive if Dispose is never
            ' reached.
            Dim watek As New Thread(AddressOf Sluchaj) With {.IsBackground = True}
            watek.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(gniazdo.LocalEndPoint, IPEndPoint).Port
            End Get
        End Property

        ''' <summary>
        ''' Returns a copy taken under the lock, so the caller can enumerate it while new messages
        ''' arrive.
        ''' </summary>
        Public Function Wiadomosci() As String()
            SyncLock odebrane
                Return odebrane.ToArray()
            End SyncLock
        End Function

        ''' <summary>
        ''' Handles exactly one message per connection: accept, one Receive of up to 1024 bytes with
        ''' a one-second timeout, record the text, and echo the same bytes back. An empty read
        ''' records nothing. A socket error on one connection is swallowed so the loop continues,
        ''' and Accept failing after Dispose ends the thread.
        ''' </summary>
        Private Sub Sluchaj()
            Do
                Dim polaczenie As Socket
                Try
                    polaczenie = gniazdo.Accept()
                Catch ex As Exception
                    Return
                End Try
                Using polaczenie
                    Try
                        Dim bufor(1023) As Byte
                        polaczenie.ReceiveTimeout = 1000
                        Dim ile = polaczenie.Receive(bufor)
                        If ile > 0 Then
                            SyncLock odebrane
                                odebrane.Add(Encoding.Default.GetString(bufor, 0, ile))
                            End SyncLock
                            polaczenie.Send(bufor, ile, SocketFlags.None)
                        End If
                    Catch ex As SocketException
                    End Try
                End Using
            Loop
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Closing the listening socket makes the pending Accept throw, which ends Sluchaj.
            gniazdo.Close()
        End Sub
    End Class

    Private Shared Function WolnyPort() As Integer
        ' Binding to port 0 makes the system pick a free port. The socket is released on return,
        ' so the port is free at that moment but is not reserved.
        Using s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            s.Bind(New IPEndPoint(IPAddress.Loopback, 0))
            Return CType(s.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    Private Shared Sub Wyslij(gra As GraSieciowa, tekst As String)
        Using s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            ' Connects to the port the game listens on, taken from gListeningSocket, and sends one
            ' message without reading any reply.
            s.Connect(IPAddress.Loopback, CType(gra.gListeningSocket.LocalEndPoint, IPEndPoint).Port)
            s.Send(Encoding.Default.GetBytes(tekst))
        End Using
    End Sub

    ''' <summary>Wykonuje akcję, odpowiadając na każde okno komunikatu; zwraca teksty komunikatów.</summary>
    Private Shared Function Komunikaty(odpowiedz As DialogResult, akcja As Action) As List(Of String)
        Dim teksty As New List(Of String)
        ' The WinForms timer ticks on the UI thread while the message box runs its own modal loop
        ' inside akcja. This lets the handler reach the open dialog and close it.
        Using zegar As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler zegar.Tick,
                Sub()
                    ' Only modal forms whose DialogResult is still None are taken, so each dialog
                    ' is recorded once. Setting DialogResult then closes it with the given answer.
                    For Each okno In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.DialogResult = DialogResult.None).ToList()
                        ' Reads the non-public field msgbox_text by reflection. This works only
                        ' where the message box is a Form that has that field.
                        teksty.Add(CStr(okno.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(okno)))
                        okno.DialogResult = odpowiedz
                    Next
                End Sub
            zegar.Start()
            akcja()
        End Using
        Return teksty
    End Function

    Private Shared Function Menu(ksywka As String, port As Integer, czas As Integer) As Form
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim m = GryTests.Menu()
        m.Show()
        ' Controls(name) searches only the form's direct children, not nested ones as Find does.
        m.Controls("TextBox1").Text = ksywka
        m.Controls("TextBox2").Text = "127.0.0.1"
        CType(m.Controls("NumericUpDown1"), NumericUpDown).Value = port
        CType(m.Controls("NumericUpDown2"), NumericUpDown).Value = czas
        Return m
    End Function

    ''' <summary>Kieruje grę na przeciwnika, zanim okno ruszy jej wiadomości, i czeka na planszę.</summary>
    Private Shared Function Gotowa(p As Przeciwnik) As GraSieciowa
        Dim gra = Application.OpenForms.OfType(Of GraSieciowa)().Last()
        ' The port is redirected before any message pumping, so the game's outgoing messages reach
        ' the opponent's listener and not the game's own port.
        gra.gport = p.Port
        GryTests.Czekaj(Function() gra.Controls.Find("Panel_glowny", True)(0).Enabled)
        Return gra
    End Function

    ''' <summary>Ala zakłada grę z menu, test dołącza jako Bolek; ksywka to odpowiedź menu.</summary>
    Private Shared Function Zaloz(p As Przeciwnik, czas As Integer, ByRef ksywka As String) As GraSieciowa
        Dim port = WolnyPort()
        Dim m = Menu("Ala", port, czas)
        ' The host's Accept blocks the UI thread inside PerformClick, so the guest runs on a pool
        ' thread. It retries every 50 ms until the menu's socket is listening, then sends Bolek
        ' and reads the host's nickname, matching the host's receive-then-send order.
        Dim gosc = Task.Run(
            Function()
                Do
                    Using s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                        Try
                            s.Connect(IPAddress.Loopback, port)
                        Catch ex As SocketException
                            Thread.Sleep(50)
                            Continue Do
                        End Try
                        s.Send(Encoding.Default.GetBytes("Bolek"))
                        Dim bufor(1023) As Byte
                        Return Encoding.Default.GetString(bufor, 0, s.Receive(bufor))
                    End Using
                Loop
            End Function)
        CType(m.Controls("Button3"), Button).PerformClick()
        ' The task is finished by now, because the host has sent its nickname before PerformClick
        ' returns.
        ksywka = gosc.Result
        Return Gotowa(p)
    End Function

    ''' <summary>Test zakłada grę jako Bolek, Ala dołącza do niej z menu; ksywka to wysłana przez menu.</summary>
    Private Shared Function Dolacz(p As Przeciwnik, ByRef ksywka As String) As GraSieciowa
        Dim port = WolnyPort()
        Dim m = Menu("Ala", port, 0)
        Dim gospodarz As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        ' The listener is bound before the click, so the menu's Connect finds it at once.
        gospodarz.Bind(New IPEndPoint(IPAddress.Loopback, port))
        gospodarz.Listen(1)
        Dim przyjecie = Task.Run(
            Function()
                Using s = gospodarz.Accept()
                    ' The listener closes right after the first connection, so the test accepts
                    ' only one peer.
                    gospodarz.Close()
                    Dim bufor(1023) As Byte
                    ' The test receives first and then sends Bolek, matching the joining menu,
                    ' which sends its nickname first.
                    Dim odebrana = Encoding.Default.GetString(bufor, 0, s.Receive(bufor))
                    s.Send(Encoding.Default.GetBytes("Bolek"))
                    Return odebrana
                End Using
            End Function)
        CType(m.Controls("Button4"), Button).PerformClick()
        ksywka = przyjecie.Result
        Return Gotowa(p)
    End Function

    ''' <summary>
    ''' Zamyka grę. StopListening budzi wątek nasłuchu połączeniem na gport, który wskazuje tu
    ''' przeciwnika, więc najpierw wątek dostaje "%1" i nie czeka w Accept, gdy gniazdo się zamyka.
    ''' </summary>
    Private Shared Sub Zamknij(gra As GraSieciowa)
        Wyslij(gra, "%1")
        ' Gives the game's listening thread time to handle the message before the form closes.
        Thread.Sleep(200)
        gra.Close()
        ' Lets the messages posted while closing run, for example so later checks can see the menu
        ' again.
        Application.DoEvents()
    End Sub

    Private Shared Function Pole(gra As Form, x As Integer, y As Integer) As Control
        ' Network game fields carry a "^" right after the prefix, unlike the local game's
        ' panL_x^y^.
        Return gra.Controls.Find("panL_^" & x & "^" & y & "^", True)(0)
    End Function

    Private Shared Function Kolor(gra As Form, x As Integer, y As Integer) As Integer
        ' Requires the field's BackgroundImage to be a Bitmap; the pixel (10, 10) gives the colour
        ' of the dot drawn on it.
        Return CType(Pole(gra, x, y).BackgroundImage, Bitmap).GetPixel(10, 10).ToArgb()
    End Function

    Private Shared Sub Ruch(gra As GraSieciowa, wiadomosc As String, x As Integer, y As Integer)
        ' The opponent's move is the given prefix, "#" and the field name, and the helper waits
        ' until the game disables that field.
        Wyslij(gra, wiadomosc & "#panL_^" & x & "^" & y & "^")
        GryTests.Czekaj(Function() Not Pole(gra, x, y).Enabled)
    End Sub

    Private Shared Function Zegar(gra As GraSieciowa, nazwa As String) As System.Windows.Forms.Timer
        ' Reads a non-public instance property of GraSieciowa by reflection and returns it as a
        ' WinForms timer.
        Return CType(GetType(GraSieciowa).GetProperty(nazwa, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(gra), System.Windows.Forms.Timer)
    End Function

    <Fact>
    Public Sub Zalozenie_gry_wymienia_ksywki_a_gospodarz_rusza_pierwszy()
        Using p As New Przeciwnik
            Dim ksywka As String = Nothing
            Dim gra = Zaloz(p, 0, ksywka)
            Assert.Equal("Ala", ksywka)
            Assert.Equal("Bolek", gra.ksywkaPrzeciwnika)
            Assert.Equal("127.0.0.1", gra.adresIpKlienta)
            Assert.False(GryTests.Menu().Visible)
            Assert.True(gra.Controls.Find("Panel5", True)(0).Visible)
            Assert.True(Zegar(gra, "Timer1").Enabled)
            ' The host's click is sent to the opponent as 7565# plus the field name, and the turn
            ' colour switches to red.
            GryTests.Postaw(gra, 0, 0, "panL_^")
            GryTests.Czekaj(Function() p.Wiadomosci().Contains("7565#panL_^0^0^"))
            Assert.Equal(Color.Red, gra.BackColor)
            ' A move received with 7564 is drawn in red, and the turn comes back to green.
            Ruch(gra, "7564", 1, 1)
            Assert.Equal(Color.Red.ToArgb(), Kolor(gra, 1, 1))
            Assert.Equal(Color.Green, gra.BackColor)
            Zamknij(gra)
        End Using
    End Sub

    ''' <summary>
    ''' Dołączający czeka na ruch gospodarza; gospodarz, który okrąży kropkę, rusza się dalej, a obrys
    ''' zostaje po kolejnym ruchu.
    ''' </summary>
    <Fact>
    Public Sub Dolaczenie_do_gry_wymienia_ksywki_a_ruchy_gospodarza_przychodza()
        Using p As New Przeciwnik
            Dim ksywka As String = Nothing
            Dim gra = Dolacz(p, ksywka)
            Assert.Equal("Ala", ksywka)
            Assert.Equal("Bolek", gra.ksywkaPrzeciwnika)
            Assert.False(gra.serwerczynie)
            ' The joining game sends 9991# to the opponent when it opens.
            Assert.Contains("9991#", p.Wiadomosci())
            GryTests.Postaw(gra, 0, 0, "panL_^")
            ' Before the host has moved, a click by the joining side leaves the field free.
            Assert.True(Pole(gra, 0, 0).Enabled)
            Ruch(gra, "7565", 0, 0)
            Assert.Equal(Color.Green.ToArgb(), Kolor(gra, 0, 0))
            Assert.Equal(Color.Red, gra.BackColor)
            GryTests.Postaw(gra, 1, 1, "panL_^")
            GryTests.Czekaj(Function() p.Wiadomosci().Contains("7564#panL_^1^1^"))
            ' Each pair is a host move and then the joiner's reply. The characters at indexes 0
            ' and 1 are the host's x and y, and 3 and 4 are the reply's, so "10 55" means host (1,
            ' 0), then joiner (5, 5). Host dots at (0, 0), (1, 0), (0, 1) and (2, 1) now surround
            ' three sides of (1, 1).
            For Each r In {"10 55", "01 66", "21 77"}
                Ruch(gra, "7565", Val(r(0)), Val(r(1)))
                GryTests.Postaw(gra, Val(r(3)), Val(r(4)), "panL_^")
            Next
            Assert.Equal(Color.Green, gra.BackColor)
            ' Host move (1, 2) closes the fourth side of (1, 1), so the turn stays with the host.
            Ruch(gra, "7565", 1, 2)
            Assert.Equal(Color.Green, gra.BackColor)
            Ruch(gra, "7565", 3, 3)
            Assert.Equal(Color.Green.ToArgb(), GryTests.Piksel(gra, 60, 60))
            Zamknij(gra)
        End Using
    End Sub

    <Fact>
    Public Sub Czat_pokazuje_linie_obu_graczy()
        Using p As New Przeciwnik
            Dim gra = Zaloz(p, 0, Nothing)
            Dim czat = gra.Controls.Find("TextBox2", True)(0)
            Dim linia = gra.Controls.Find("TextBox3", True)(0)
            ' Any text from the opponent that matches no move or control message is shown in the
            ' chat box as it arrives.
            Wyslij(gra, "Bolek: czesc")
            GryTests.Czekaj(Function() czat.Text.Contains("Bolek: czesc"))
            linia.Text = "hej"
            GryTests.Kliknij(gra, "Button2")
            linia.Text = "co tam"
            ' Enter in the input line sends the same way as Button2, with the line prefixed by the
            ' player's own nickname.
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(linia, New Object() {New KeyEventArgs(Keys.Enter)})
            GryTests.Czekaj(Function() p.Wiadomosci().Contains("Ala: hej") AndAlso p.Wiadomosci().Contains("Ala: co tam"))
            Assert.Contains("Ala: hej" & vbNewLine & "Ala: co tam", czat.Text)
            Assert.Equal("", linia.Text)
            Zamknij(gra)
        End Using
    End Sub

    <Fact>
    Public Sub Poddanie_konczy_gre_po_obu_stronach()
        Using p As New Przeciwnik
            Dim gra = Zaloz(p, 0, Nothing)
            Dim wynik = gra.Controls.Find("Label2", True)(0)
            ' Answering No to the confirmation sends nothing and keeps the result panel hidden.
            Assert.Equal({"Czy na pewno chcesz poddać grę ??"}, Komunikaty(DialogResult.No, Sub() GryTests.Kliknij(gra, "Button3")))
            Assert.False(gra.Controls.Find("Panel3", True)(0).Visible)
            Komunikaty(DialogResult.Yes, Sub() GryTests.Kliknij(gra, "Button3"))
            GryTests.Czekaj(Function() p.Wiadomosci().Contains("@$%#$%9899#"))
            Assert.True(gra.Controls.Find("Panel3", True)(0).Visible)
            Assert.Equal("Gracz Bolek zwyciężył!", wynik.Text)
            ' After giving up, the board ignores clicks.
            GryTests.Postaw(gra, 0, 0, "panL_^")
            Assert.True(Pole(gra, 0, 0).Enabled)
            Wyslij(gra, "@$%#$%9899#")
            ' The same message received from the opponent replaces the result text with one that
            ' names the opponent.
            GryTests.Czekaj(Function() wynik.Text = "Gracz Bolek poddał grę. Zwyciężyłeś!")
            Zamknij(gra)
        End Using
    End Sub

    ''' <summary>Gdy czas mija, losowe pole zajmuje tylko strona, która ma ruch.</summary>
    <Fact>
    Public Sub Po_czasie_ruch_wybiera_sie_sam()
        Using p As New Przeciwnik
            ' With a move time of 1, the host's countdown runs out at once and a field is taken
            ' for the host.
            Dim gra = Zaloz(p, 1, Nothing)
            Dim czas = gra.Controls.Find("Label4", True)(0)
            GryTests.Czekaj(Function() p.Wiadomosci().Any(Function(w) w.StartsWith("7565#")))
            ' Substring(5) cuts the 7565# prefix, leaving the name of the field that was taken.
            Dim pole = p.Wiadomosci().Single(Function(w) w.StartsWith("7565#")).Substring(5)
            Assert.False(gra.Controls.Find(pole, True)(0).Enabled)
            Assert.Equal(Color.Red, gra.BackColor)
            Assert.Equal("1", czas.Text)
            GryTests.Czekaj(Function() czas.Text = "0")
            Application.DoEvents()
            ' When the countdown reaches 0 during the opponent's turn, no move of either kind is
            ' sent, and the turn stays red.
            Assert.Single(p.Wiadomosci().Where(Function(w) w.StartsWith("756")))
            Assert.Equal(Color.Red, gra.BackColor)
            Zamknij(gra)
        End Using
    End Sub

    <Fact>
    Public Sub Wyjscie_gracza_konczy_gre_po_obu_stronach()
        Using p As New Przeciwnik
            Dim gra = Zaloz(p, 0, Nothing)
            Zamknij(gra)
            ' Closing the game sends @!!!!# to the opponent and shows the menu again.
            GryTests.Czekaj(Function() p.Wiadomosci().Contains("@!!!!#"))
            Assert.True(GryTests.Menu().Visible)
            ' The same opponent can serve a second game, because its listener accepts new
            ' connections until Dispose.
            gra = Zaloz(p, 0, Nothing)
            Dim przycisk = gra.Controls.Find("Button2", True)(0)
            Assert.Equal({"Gracz Bolek opuścił grę."}, Komunikaty(DialogResult.OK, Sub()
                                                                                   Wyslij(gra, "@!!!!#")
                                                                                   GryTests.Czekaj(Function() Not przycisk.Enabled)
                                                                               End Sub))
            ' After the opponent leaves, the move timer, the send button and the input line are
            ' all disabled.
            Assert.False(Zegar(gra, "Timer1").Enabled)
            Assert.False(gra.Controls.Find("TextBox3", True)(0).Enabled)
            gra.Close()
            Assert.True(GryTests.Menu().Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Menu_bez_ksywki_albo_z_blednym_adresem_nie_otwiera_gry()
        Dim m = Menu("", WolnyPort(), 0)
        ' An empty nickname is refused before any socket is created, on both the host and join
        ' buttons.
        Assert.Equal({"Podaj swoją ksywkę."}, Komunikaty(DialogResult.OK, Sub() GryTests.Kliknij(m, "Button3")))
        Assert.Equal({"Podaj swoją ksywkę."}, Komunikaty(DialogResult.OK, Sub() GryTests.Kliknij(m, "Button4")))
        m.Controls("TextBox1").Text = "Ala"
        m.Controls("TextBox2").Text = "adres"
        Assert.Equal({"Podaj poprawny adres IP."}, Komunikaty(DialogResult.OK, Sub() GryTests.Kliknij(m, "Button4")))
        m.Controls("TextBox2").Text = "127.0.0.1"
        ' Nothing listens on the port from WolnyPort, so Connect throws a SocketException and the
        ' menu shows its connection message.
        Assert.Equal({"Nastąpił problem z połączeniem....."}, Komunikaty(DialogResult.OK, Sub() GryTests.Kliknij(m, "Button4")))
        Assert.True(m.Visible)
        Assert.Empty(Application.OpenForms.OfType(Of GraSieciowa)())
    End Sub
End Class
