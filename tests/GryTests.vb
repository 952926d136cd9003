''' <summary>
''' Gry przy jednym ekranie, uruchamiane tak, jak łączy je program: od formy głównej My.Application.
''' </summary>
<Collection("Formy")>
Public Class GryTests

    ''' <summary>
    ''' Creates the application object through its non-public constructor and runs OnCreateMainForm,
    ''' so the test gets the same main form that application startup would create.
    ''' </summary>
    Friend Shared Function Menu() As Form
        Dim typ = GetType(menuForm).Assembly.GetType("Trojkaty_gra.My.MyApplication")
        Dim app = Activator.CreateInstance(typ, True)
        typ.GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Return CType(typ.GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app), Form)
    End Function

    ''' <summary>
    ''' Pumps messages for up to 30 seconds until the condition holds. The closing Assert checks the
    ''' condition once more, so a timeout fails the test instead of passing silently.
    ''' </summary>
    Friend Shared Sub Czekaj(warunek As Func(Of Boolean))
        Dim koniec = DateTime.Now.AddSeconds(30)
        Do Until warunek() OrElse DateTime.Now > koniec
            Application.DoEvents()
        Loop
        Assert.True(warunek())
    End Sub

    Friend Shared Sub Kliknij(forma As Form, nazwa As String)
        ' Find searches child controls recursively and takes the first match. A missing name
        ' throws before the click, and DoEvents then runs whatever the click queued.
        CType(forma.Controls.Find(nazwa, True)(0), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Z menu przez formę wielkości do nowej gry o wybranych wymiarach, gotowej do gry.</summary>
    Private Shared Function NowaGra(Of T As Form)(przycisk As String, szer As Integer, wys As Integer) As T
        ' Code on this thread that captures SynchronizationContext.Current then posts its work
        ' back here, where the DoEvents loops of these helpers run it.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim m = Menu()
        m.Show()
        Kliknij(m, przycisk)
        ' The size form just opened by the menu button is the only visible form whose Name starts
        ' with wielkosc.
        Dim w = Application.OpenForms.Cast(Of Form)().First(Function(f) f.Visible AndAlso f.Name.StartsWith("wielkosc"))
        CType(w.Controls.Find("NumericUpDown1", True)(0), NumericUpDown).Value = szer
        CType(w.Controls.Find("NumericUpDown2", True)(0), NumericUpDown).Value = wys
        Kliknij(w, "Button1")
        Assert.False(w.Visible)
        ' Last takes the most recently opened form of type T.
        Dim gra = Application.OpenForms.OfType(Of T)().Last()
        ' The test treats an enabled Panel_glowny as the sign that the board is ready for clicks.
        Czekaj(Function() gra.Controls.Find("Panel_glowny", True)(0).Enabled)
        Return gra
    End Function

    Friend Shared Sub Postaw(gra As Form, szer As Integer, wys As Integer, Optional przedrostek As String = "panL_")
        ' The field name is the prefix, x, "^", y and "^", so (2, 3) gives panL_2^3^, or
        ' panL_^2^3^ with the prefix the network game uses.
        Dim pole = gra.Controls.Find(przedrostek & szer & "^" & wys & "^", True)(0)
        Assert.True(pole.Enabled)
        ' Panels have no PerformClick, so the protected OnClick is called by reflection. The
        ' Assert before it makes a click on a taken field fail the test instead of being silently
        ' ignored.
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pole, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Maluje Panel_glowny, co wywołuje jego Paint, i zwraca kolor punktu (x, y).</summary>
    Friend Shared Function Piksel(gra As Form, x As Integer, y As Integer) As Integer
        Dim panel = gra.Controls.Find("Panel_glowny", True)(0)
        Using b As New Bitmap(panel.Width, panel.Height)
            panel.DrawToBitmap(b, New Rectangle(0, 0, panel.Width, panel.Height))
            Return b.GetPixel(x, y).ToArgb()
        End Using
    End Function

    Private Shared Function Wynik(gra As Form) As String
        Dim panel = gra.Controls.Find("Panel2", True)(0)
        ' Returns Nothing while Panel2 is hidden, so a test can tell "no result yet" apart from
        ' any result text.
        Return If(panel.Visible, gra.Controls.Find("Label2", True)(0).Text, Nothing)
    End Function

    <Fact>
    Public Sub Start_pokazuje_menu_a_menu_otwiera_formy_wielkosci()
        Dim m = Menu()
        Assert.IsType(Of menuForm)(m)
        m.Show()
        Kliknij(m, "Button1")
        Assert.False(m.Visible)
        Dim w = Application.OpenForms.OfType(Of wielkosc1)().Single()
        Assert.True(w.Visible)
        ' Closing a size form shows the menu again through that form's FormClosing handler.
        w.Close()
        Assert.True(m.Visible)
        Kliknij(m, "Button2")
        Assert.False(m.Visible)
        Application.OpenForms.OfType(Of wielkosc2)().Single().Close()
        Assert.True(m.Visible)
    End Sub

    <Fact>
    Public Sub Gra_dwoch_graczy_ma_wybrane_wymiary_i_kolory()
        Dim gra = NowaGra(Of Form1)("Button1", 4, 3)
        Assert.Equal(4, gra.szerokosc)
        Assert.Equal(3, gra.wysokosc)
        ' The form's BackColor shows whose turn it is: green before the first move, red after it.
        Assert.Equal(Color.Green, gra.BackColor)
        Postaw(gra, 0, 0)
        Assert.Equal(Color.Red, gra.BackColor)
        Assert.Equal("11", gra.Text)
        gra.Close()
        ' Closing the game shows the same size form again, and its button opens a fresh game with
        ' the same sizes.
        Dim w = Application.OpenForms.OfType(Of wielkosc1)().Single()
        Assert.True(w.Visible)
        Kliknij(w, "Button1")
        Dim druga = Application.OpenForms.OfType(Of Form1)().Last()
        Assert.NotSame(gra, druga)
        Czekaj(Function() druga.Controls.Find("Panel_glowny", True)(0).Enabled)
        Assert.True(druga.Controls.Find("panL_0^0^", True)(0).Enabled)
        druga.Close()
        w.Close()
    End Sub

    Private Shared Sub Zagraj(gra As Form, ruchy As String)
        ' Moves are two-digit x and y pairs separated by single spaces. For example, "21" places a
        ' dot at (2, 1).
        For Each r In ruchy.Split(" "c)
            Postaw(gra, Val(r(0)), Val(r(1)))
        Next
    End Sub

    ''' <summary>
    ''' Czerwona kropka (2, 2) w korytarzu zielonych otwartym na dół planszy nie jest zdobyta i ruch
    ''' przechodzi; gdy zielony zamknie korytarz na (2, 4), zdobywa kropkę z pustym polem (2, 3) i
    ''' rusza się dalej. Klik w (2, 3), czekający w kolejce, gdy obrys się rysuje, dochodzi dopiero
    ''' po zdobyciu, do wyłączonego pola. Obrys zostaje na planszy po kolejnym ruchu.
    ''' </summary>
    <Fact>
    Public Sub Okrazenie_zdobywa_tylko_zamkniety_obszar_i_zatrzymuje_ruch()
        Dim gra = NowaGra(Of Form1)("Button1", 5, 5)
        ' Green moves first, so green takes 21 12 32 13 33 and red takes 22 00 40 04. After nine
        ' moves it is red's turn, and red then plays 44.
        Zagraj(gra, "21 22 12 00 32 40 13 04 33")
        Assert.Equal(Color.Red, gra.BackColor)
        Zagraj(gra, "44")
        Dim srodek = gra.Controls.Find("panL_2^3^", True)(0)
        ' The queued click runs inside the DoEvents of the next move. The Enabled guard makes it
        ' do nothing if the field was already disabled by then.
        gra.BeginInvoke(Sub() If srodek.Enabled Then Postaw(gra, 2, 3))
        Zagraj(gra, "24")
        Assert.Equal(Color.Green, gra.BackColor)
        Assert.Equal("13", gra.Text)
        Assert.False(srodek.Enabled)
        ' The empty field inside the captured area is disabled but is not painted green.
        Assert.NotEqual(Color.Green.ToArgb(), CType(srodek.BackgroundImage, Bitmap).GetPixel(10, 10).ToArgb())
        Zagraj(gra, "10")
        Assert.Equal(Color.Green.ToArgb(), Piksel(gra, 80, 140))
        gra.Close()
        Application.OpenForms.OfType(Of wielkosc1)().Single().Close()
    End Sub

    <Theory>
    <InlineData(3, 3, "01 11 21 00 10 22 12 20 02", "Zwyciężył gracz pierwszy!")>
    <InlineData(3, 3, "00 01 11 21 22 10 02 12 20", "Zwyciężył gracz drugi!")>
    <InlineData(1, 1, "00", "Remis!")>
    Public Sub Pelna_plansza_pokazuje_wynik(szer As Integer, wys As Integer, ruchy As String, tekst As String)
        Dim gra = NowaGra(Of Form1)("Button1", szer, wys)
        Zagraj(gra, ruchy)
        Assert.Equal(tekst, Wynik(gra))
        ' Button1 on the game form leads back to the visible size form.
        Kliknij(gra, "Button1")
        Dim w = Application.OpenForms.OfType(Of wielkosc1)().Single()
        Assert.True(w.Visible)
        w.Close()
    End Sub

    <Fact>
    Public Sub Komputer_odpowiada_na_wolnym_polu()
        Dim gra = NowaGra(Of Form2)("Button2", 5, 5)
        Postaw(gra, 2, 2)
        ' Right after the player's move, the form's Text and the green BackColor show that the
        ' computer has already answered.
        Assert.Equal("23", gra.Text)
        Assert.Equal(Color.Green, gra.BackColor)
        gra.Close()
        Application.OpenForms.OfType(Of wielkosc2)().Single().Close()
    End Sub

    ''' <summary>
    ''' mojeAI na planszy 6×5 zbudowanej jak w Form2. Grupa gracza, której jedyny wolny bok styka
    ''' się z dwiema jej kropkami, zostaje zamknięta na tym boku. Łańcuch gracza postawiony od końców
    ''' ma dwa wolne boki, (1, 0) i (2, 4), więc komputer zamyka pole przy własnej kropce.
    ''' </summary>
    <Theory>
    <InlineData("00 01 10 44", "02 20 54", "11")>
    <InlineData("00 02 14 01 03 04 22", "11 12 13", "23")>
    Public Sub Komputer_zamyka_tylko_grupe_z_jednym_wolnym_bokiem(gracz As String, komputer As String, pole As String)
        Dim plansza As New List(Of List(Of DoubleBufferPanel))
        ' Rows -2 to 7 and columns -2 to 6 give a 10 by 9 grid, where plansza(i + 2)(j + 2) is
        ' field (i, j). Only the 6 by 5 inner part is enabled, inside a disabled border two fields
        ' wide.
        For i = -2 To 7
            plansza.Add(New List(Of DoubleBufferPanel))
            For j = -2 To 6
                plansza.Last().Add(New DoubleBufferPanel With {.Name = "panL_" & i & "^" & j & "^", .Enabled = i >= 0 And i < 6 And j >= 0 And j < 5})
            Next
        Next
        ' Turns a move string into the panels it names, adding the border offset of 2 to each
        ' coordinate.
        Dim kropki = Function(ruchy As String) ruchy.Split(" "c).Select(Function(r) plansza(Val(r(0)) + 2)(Val(r(1)) + 2)).ToList()
        Dim AI As New mojeAI With {.ListaWszystkichLokalizacji = plansza, .listaKropekGracz1 = kropki(gracz), .listaKropekGracz2 = kropki(komputer)}
        ' Occupied fields are disabled here in the same way a real game disables them.
        For Each kropka In AI.listaKropekGracz1.Concat(AI.listaKropekGracz2)
            kropka.Enabled = False
        Next
        Assert.Equal("panL_" & pole(0) & "^" & pole(1) & "^", AI.WybierzPanel().Name)
    End Sub

    ''' <summary>Ostatnie wolne pole zajęte przez gracza kończy grę; komputer nie ma już ruchu.</summary>
    <Fact>
    Public Sub Gra_z_komputerem_konczy_sie_wynikiem()
        Dim gra = NowaGra(Of Form2)("Button2", 1, 1)
        Postaw(gra, 0, 0)
        Assert.Equal("Remis!", Wynik(gra))
        Kliknij(gra, "Button1")
        Application.OpenForms.OfType(Of wielkosc2)().Single().Close()
    End Sub
End Class
