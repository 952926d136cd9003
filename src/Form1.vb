''' <summary>
''' Runs a two-player dot-capture game on a grid of small cell panels laid over Panel_glowny.
''' Form1_Load draws the background grid and starts BackgroundWorker1, which builds listaLokalizacji
''' cell by cell and hands each panel to the UI thread; the board is enabled when the worker
''' completes. Each click in pan_Click drops a dot for the side given by gracz and calls
''' testOkrazenia. testOkrazenia chains brzegi, freedomPoints, grupuj and Edycjagrup to find
''' opponent groups sealed in by the mover's dots, and rysujLinie outlines each one before its cells
''' are scored. The turn passes only when a move captures nothing, and kONIECGRY ends the game once
''' no cell is left enabled. All the cell lists share the same panel objects, and a cell's grid
''' indices are found by matching panel Name values.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Number of playable rows. The grid adds two disabled cells beyond each side, so each column
    ''' of listaLokalizacji has wysokosc + 4 entries. Form1_Load and the worker read it, so it must
    ''' be set before the form loads.
    ''' </summary>
    Public wysokosc As Integer = 15
    ''' <summary>
    ''' Number of playable columns; listaLokalizacji holds szerokosc + 4 columns, which is 24 with
    ''' the default of 20.
    ''' </summary>
    Public szerokosc As Integer = 20
    ''' <summary>
    ''' Cell grid indexed as (column)(row), where each index is the grid coordinate + 2, so the
    ''' panel named panL_0^0^ sits at listaLokalizacji(2)(2). Playable cells occupy indices 2 to
    ''' size + 1, so their ±1 and diagonal neighbour lookups stay inside the lists.
    ''' </summary>
    Dim listaLokalizacji As New List(Of List(Of DoubleBufferPanel))
    ''' <summary>
    ''' True while it is the first player's turn; testOkrazenia flips it only after a move that
    ''' captures nothing.
    ''' </summary>
    Dim gracz As Boolean = True
    ''' <summary>
    ''' The colour starts as Color.Empty and must be assigned before the form loads.
    ''' </summary>
    Public kolorgracza1 As Color
    ''' <summary>
    ''' Second player's colour. It is used for that side's dots, capture lines, the form background
    ''' during its turn and the win panel.
    ''' </summary>
    Public kolorgracza2 As Color
    ''' <summary>
    ''' Dots held by the first player. testOkrazenia also moves opponent dots captured by this
    ''' player in here, so rysujLinie and Edycjagrup treat them as part of this player's wall.
    ''' </summary>
    Dim listaKropekGracz1 As New List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Dots held by the second player, maintained the same way as listaKropekGracz1.
    ''' </summary>
    Dim listaKropekGracz2 As New List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Reused by pan_Click for each new dot image; Form1_Load and the worker declare locals of the
    ''' same name instead.
    ''' </summary>
    Dim bit As Bitmap
    Dim g As Graphics
    ''' <summary>
    ''' Cells captured by the first player, covering both opponent dots and enclosed empty cells.
    ''' Its Count is that player's score in kONIECGRY, and the Contains check before each Add keeps
    ''' every cell in it once.
    ''' </summary>
    Dim listazlapaneGracz1 As New List(Of DoubleBufferPanel)
    Dim listazlapaneGracz2 As New List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Every capture segment drawn so far, stored as (end cell, end cell, colour) so that
    ''' Panel_glowny_Paint can redraw them.
    ''' </summary>
    Dim listaLiniwszystkich As New List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color))



    Private Delegate Sub addProgressInvoker(ByVal val As Integer, ByVal progressba As ProgressBar)
    ''' <summary>
    ''' Adds val to the bar's Value. When called from the worker thread, it re-enters itself through
    ''' Invoke so the change runs on the UI thread, and Invoke waits for that call to finish.
    ''' </summary>
    Private Sub addProgress(ByVal val As Integer, ByVal progressba As ProgressBar)
        If progressba.InvokeRequired Then
            progressba.Invoke(New addProgressInvoker(AddressOf addProgress), val, progressba)
        Else
            progressba.Value += val
        End If
    End Sub
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Centres the Panel1 overlay on the form. The / division yields a Double, which is
        ' narrowed to Integer for the Point.
        Panel1.Location = New Point((Me.Width - Panel1.Width) / 2, (Me.Height - Panel1.Height) / 2)
        ' Allows one step per grid cell plus one. With the defaults this is (15 + 4) * (20 + 4) +
        ' 1 = 457, while the worker adds 456, so Value never exceeds Maximum, which ProgressBar
        ' would reject.
        ProgressBar1.Maximum = (wysokosc + 4) * (szerokosc + 4) + 1
        Panel1.BackColor = Color.LightGray

        Dim bit As Bitmap = New Bitmap(Panel_glowny.Width, Panel_glowny.Height)
        Dim g As Graphics = Graphics.FromImage(bit)
        Dim p As New Pen(Color.FromArgb(191, 218, 229), 1)
        ' Grid lines every 40 pixels, the same spacing as the cell panels, whose centres land on
        ' these lines.
        For y As Integer = 40 To Panel_glowny.Height Step 40
            g.DrawLine(p, 0, y, Panel_glowny.Width, y)
        Next

        For x As Integer = 40 To Panel_glowny.Width Step 40
            g.DrawLine(p, x, 0, x, Panel_glowny.Height)
        Next
        ' Cells are built on the worker thread while the UI thread carries on; the worker reaches
        ' Panel_glowny only through dodajPole.
        BackgroundWorker1.RunWorkerAsync()

        Panel_glowny.BackgroundImage = bit
        ' The background colour shows whose turn it is; the first player moves first because gracz
        ' starts True.
        Me.BackColor = kolorgracza1
        Panel1.BackColor = Color.LightGray
    End Sub

    ''' <summary>
    ''' Creates one panel per grid position, with columns in the outer loop and rows in the inner
    ''' one, so each inner list becomes one column of listaLokalizacji. Coordinates run from -2 to
    ''' size + 1, giving a playable range of 0 to size - 1 with two disabled cells on every side.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        For szer As Integer = -2 To szerokosc + 1
            Dim listachwilowa As New List(Of DoubleBufferPanel)
            For wys As Integer = -2 To wysokosc + 1
                Dim nowyPanel_z_gora_lewo As New DoubleBufferPanel
                ' Each cell shows a cross centred at (10, 10), continuing the background grid
                ' lines through the cell.
                Dim bit As Bitmap = New Bitmap(20, 20)
                Dim g As Graphics = Graphics.FromImage(bit)
                Dim p As New Pen(Color.FromArgb(191, 218, 229), 1)
                g.DrawLine(p, 10, 0, 10, 20)
                g.DrawLine(p, 0, 10, 20, 10)
                With nowyPanel_z_gora_lewo
                    ' A cell's centre lands at coordinate * 40 + 40. For example, szer 0 puts the
                    ' 20-pixel panel at x = 30 with its centre on the grid line at 40, and szer -2
                    ' puts it at x = -50, outside the board.
                    .Location = New Point(szer * 40 + 30, wys * 40 + 30)
                    .Size = New Size(20, 20)
                    .BackColor = Color.White
                    .BackgroundImageLayout = ImageLayout.Center
                    .BackgroundImage = bit
                    ' The name encodes the grid coordinates and is unique per cell; the search
                    ' loops elsewhere find a cell's indices by comparing Name.
                    .Name = "panL_" & szer.ToString & "^" & wys.ToString & "^"
                    .Cursor = Cursors.Hand
                    AddHandler .Click, AddressOf pan_Click
                    ' Disables the two outer rings on each side; disabled cells ignore clicks and
                    ' are not counted as free by kONIECGRY.
                    If szer = -2 Or szer = -1 Or wys = -1 Or wys = -2 Or szer = szerokosc Or wys = wysokosc Or szer = szerokosc + 1 Or wys = wysokosc + 1 Then
                        .Enabled = False
                    End If
                End With
                g.Dispose()
                addProgress(1, ProgressBar1)
                ' The control must be added on the UI thread, hence the marshalled call; the panel
                ' is fully set up before it is added.
                dodajPole(nowyPanel_z_gora_lewo, Panel_glowny)
                listachwilowa.Add(nowyPanel_z_gora_lewo)
            Next
            listaLokalizacji.Add(listachwilowa)
        Next

    End Sub
    Private Delegate Sub dodajPoleInvoker(ByVal pole As DoubleBufferPanel, ByVal plansza As DoubleBufferPanel)
    ''' <summary>
    ''' Adds pole as a child of plansza, re-invoking itself on the UI thread when called from the
    ''' worker; Invoke blocks until the control is added.
    ''' </summary>
    Private Sub dodajPole(ByVal pole As DoubleBufferPanel, ByVal plansza As DoubleBufferPanel)

        If plansza.InvokeRequired Then
            plansza.Invoke(New dodajPoleInvoker(AddressOf dodajPole), pole, plansza)
        Else
            plansza.Controls.Add(pole)


        End If

    End Sub
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Enabling the board here, after DoWork has finished filling listaLokalizacji, means
        ' clicks handled from now on see the whole grid.
        Panel_glowny.Enabled = True
        Panel1.Visible = False
    End Sub
    ''' <summary>
    ''' Handles a click on any enabled cell. It records the cell as a dot of the side to move,
    ''' paints the dot over the cell's cross and disables the cell so it cannot be taken twice, then
    ''' lets testOkrazenia resolve captures and the turn.
    ''' </summary>
    Public Sub pan_Click(ByVal sender As Object, ByVal e As EventArgs)
        If gracz Then
            Dim sb As New SolidBrush(kolorgracza1)
            bit = New Bitmap(20, 20)
            g = Graphics.FromImage(bit)
            ' The dot is added before testOkrazenia runs, so the new dot already takes part in the
            ' enclosure test.
            listaKropekGracz1.Add(sender)
            Dim p As New Pen(Color.FromArgb(191, 218, 229), 1)

            g.DrawLine(p, 10, 0, 10, 20)
            g.DrawLine(p, 0, 10, 20, 10)


            ' The dot is a 10-pixel circle centred at (10, 10), where the cell's two lines cross.
            g.FillEllipse(sb, New Rectangle(5, 5, 10, 10))
            g.Dispose()
            p.Dispose()
            sb.Dispose()
            CType(sender, Panel).BackgroundImage = bit
            ' Disabled cells count as occupied in kONIECGRY, so each placed dot brings the game
            ' one cell closer to its end.
            CType(sender, Panel).Enabled = False
            testOkrazenia()
        Else
            ' Same steps for the second player, using its colour and dot list.
            Dim sb As New SolidBrush(kolorgracza2)
            bit = New Bitmap(20, 20)
            g = Graphics.FromImage(bit)
            listaKropekGracz2.Add(sender)
            Dim p As New Pen(Color.FromArgb(191, 218, 229), 1)

            g.DrawLine(p, 10, 0, 10, 20)
            g.DrawLine(p, 0, 10, 20, 10)

            g.FillEllipse(sb, New Rectangle(5, 5, 10, 10))
            g.Dispose()
            p.Dispose()
            sb.Dispose()
            CType(sender, Panel).BackgroundImage = bit
            CType(sender, Panel).Enabled = False
            testOkrazenia()
        End If

    End Sub
    ''' <summary>
    ''' Counts the cells still enabled across the whole grid. The count falls as dots are placed and
    ''' as captures disable enclosed cells, and border cells are disabled from the start.
    ''' </summary>
    Private Sub kONIECGRY()
        Dim ilewolnych As Integer = 0
        For j As Integer = 0 To listaLokalizacji.Count - 1
            For x As Integer = 0 To listaLokalizacji(j).Count - 1
                If listaLokalizacji(j)(x).Enabled = True Then
                    ilewolnych += 1
                End If
            Next
        Next
        ' The form title shows the number of free cells left.
        Text = ilewolnych.ToString
        ' Once no cell is free, the player with more captured cells wins, and equal counts give a
        ' draw.
        If ilewolnych = 0 Then
            Dim w1 As Integer = listazlapaneGracz1.Count
            Dim w2 As Integer = listazlapaneGracz2.Count
            If w1 > w2 Then

                Panel2.Location = New Point((Me.Width - Panel2.Width) / 2, (Me.Height - Panel2.Height) / 2)
                Panel2.Visible = True
                Label2.Text = "Zwyciężył gracz pierwszy!"
                Panel2.BackColor = kolorgracza1
                Panel2.BringToFront()
            ElseIf w1 < w2 Then

                Panel2.Location = New Point((Me.Width - Panel2.Width) / 2, (Me.Height - Panel2.Height) / 2)
                Panel2.Visible = True
                Label2.Text = "Zwyciężył gracz drugi!"
                Panel2.BackColor = kolorgracza2
                Panel2.BringToFront()
            Else
                Panel2.Visible = True
                Panel2.Location = New Point((Me.Width - Panel2.Width) / 2, (Me.Height - Panel2.Height) / 2)
                Label2.Text = "Remis!"
                Panel2.BackColor = Color.LightGray
                Panel2.BringToFront()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Resolves captures for the side that just moved. listabrzegowa gathers empty cells touching
    ''' any dot of either player, and freedomPoints turns it into straight runs of cells reachable
    ''' from the board edges. The opponent's dots are then grouped, and Edycjagrup keeps only the
    ''' groups sealed off from those runs by the mover's dots.
    ''' </summary>
    Private Sub testOkrazenia()
        Dim listabrzegowa As New List(Of DoubleBufferPanel)
        ' The two brzegi results are appended separately, so a cell next to dots of both players
        ' can appear twice; this list is only queried with Contains.
        If listaKropekGracz1.Count <> 0 Then
            listabrzegowa.AddRange(brzegi(listaKropekGracz1))

        End If
        If listaKropekGracz2.Count <> 0 Then
            listabrzegowa.AddRange(brzegi(listaKropekGracz2))

        End If

        Dim listaSTREFOWA As List(Of List(Of DoubleBufferPanel)) = freedomPoints(listabrzegowa)
        If gracz Then
            ' Opponent dots are grouped, and each group is grown through every cell that is not a
            ' dot of the mover. Groups whose growth touches an edge run are dropped, so the groups
            ' that remain are enclosed.
            Dim listagrupwrogowych As List(Of List(Of DoubleBufferPanel)) = grupuj(listaKropekGracz2)
            listagrupwrogowych = Edycjagrup(listaKropekGracz1, listagrupwrogowych, listabrzegowa, listaSTREFOWA)

            For ty = 0 To listagrupwrogowych.Count - 1
                ' Lines are drawn before the transfer below, so rysujLinie sees the mover's wall
                ' without the dots captured in this move.
                rysujLinie(listagrupwrogowych(ty), listaKropekGracz1, listazlapaneGracz1)

                For gr As Integer = 0 To listagrupwrogowych(ty).Count - 1

                    ' Each enclosed cell, whether an opponent dot or empty, is credited once to
                    ' the mover and disabled; opponent dots also change owner, becoming part of
                    ' the mover's dot list.
                    If listazlapaneGracz1.Contains(listagrupwrogowych(ty)(gr)) = False Then
                        listazlapaneGracz1.Add(listagrupwrogowych(ty)(gr))
                        listagrupwrogowych(ty)(gr).Enabled = False
                        If listaKropekGracz2.IndexOf(listagrupwrogowych(ty)(gr)) <> -1 Then
                            listaKropekGracz2.RemoveAt(listaKropekGracz2.IndexOf(listagrupwrogowych(ty)(gr)))
                            listaKropekGracz1.Add(listagrupwrogowych(ty)(gr))
                        End If
                    End If

                Next
            Next
            ' A capture keeps the turn with the mover; only a move with no enclosed group passes
            ' the turn and recolours the form for the other side.
            If listagrupwrogowych.Count <= 0 Then
                gracz = Not gracz
                Me.BackColor = kolorgracza2
            End If


            ' Runs after every move, whether or not it captured anything.
            kONIECGRY()
        Else
            ' Mirror of the branch above with the players swapped.
            Dim listagrupwrogowych As List(Of List(Of DoubleBufferPanel)) = grupuj(listaKropekGracz1)
            listagrupwrogowych = Edycjagrup(listaKropekGracz2, listagrupwrogowych, listabrzegowa, listaSTREFOWA)
            For ty = 0 To listagrupwrogowych.Count - 1
                rysujLinie(listagrupwrogowych(ty), listaKropekGracz2, listazlapaneGracz2)
                For gr As Integer = 0 To listagrupwrogowych(ty).Count - 1

                    If listazlapaneGracz2.Contains(listagrupwrogowych(ty)(gr)) = False Then
                        listazlapaneGracz2.Add(listagrupwrogowych(ty)(gr))
                        listagrupwrogowych(ty)(gr).Enabled = False
                        If listaKropekGracz1.IndexOf(listagrupwrogowych(ty)(gr)) <> -1 Then
                            listaKropekGracz1.RemoveAt(listaKropekGracz1.IndexOf(listagrupwrogowych(ty)(gr)))
                            listaKropekGracz2.Add(listagrupwrogowych(ty)(gr))
                        End If
                    End If

                Next
            Next
            If listagrupwrogowych.Count <= 0 Then
                gracz = Not gracz
                Me.BackColor = kolorgracza1
            End If


            kONIECGRY()
        End If

    End Sub

    ''' <summary>
    ''' Draws the capture outline for one enclosed group. It collects the mover's dots that are
    ''' orthogonal neighbours of group cells, then joins every pair of those dots that are adjacent,
    ''' diagonals included, with a line in the mover's colour. Dots the mover gained by an earlier
    ''' capture are skipped.
    ''' </summary>
    Private Sub rysujLinie(ByRef pane As List(Of DoubleBufferPanel), ByRef listagracza As List(Of DoubleBufferPanel), ByRef listazlapanych As List(Of DoubleBufferPanel))
        Dim nastawienielinivector As New List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color))
        Dim kolor As Color
        ' gracz has not been flipped yet, so this is the colour of the side that made the capture.
        If gracz Then
            kolor = kolorgracza1
        Else
            kolor = kolorgracza2

        End If
        ' Draws directly on the panel surface, where a drawing is lost on the next repaint; that
        ' is why the segments are also stored for Panel_glowny_Paint.
        Dim g As Graphics = Panel_glowny.CreateGraphics
        '-----------------------------
        Dim lista_do_analizy As New List(Of DoubleBufferPanel)
        ' Merged groups from grupuj can hold the same cell twice, so duplicates are removed first.
        For i As Integer = 0 To pane.Count - 1
            If lista_do_analizy.Contains(pane(i)) = False Then
                lista_do_analizy.Add(pane(i))
            End If
        Next

        Dim lista_punktow_od_ktorych_zaczyna_sie_rysowanie As New List(Of DoubleBufferPanel)
        For i As Integer = 0 To lista_do_analizy.Count - 1
            Dim zmienna_szerokosci As Integer = 0
            Dim zmienna_wysokosci As Integer = 0
            ' Linear search for the cell's indices by Name; since names are unique, exactly one
            ' cell matches.
            For szer As Integer = 0 To listaLokalizacji.Count - 1
                For wys As Integer = 0 To listaLokalizacji(szer).Count - 1
                    If listaLokalizacji(szer)(wys).Name = lista_do_analizy(i).Name Then
                        zmienna_szerokosci = szer
                        zmienna_wysokosci = wys
                    End If
                Next
            Next
            ' Each of the four orthogonal neighbours that is a mover's dot becomes a line end; a
            ' dot touching several group cells is added several times.
            If listagracza.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) Then
                lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Add(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci))
            End If
            If listagracza.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) Then
                lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Add(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci))
            End If

            If listagracza.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) Then
                lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1))
            End If

            If listagracza.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) Then
                lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1))
            End If

        Next
        For i As Integer = 0 To lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Count - 1
            ' Dots the mover captured earlier are also in listazlapanych, so they never become
            ' line ends.
            If listazlapanych.Contains(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i)) = False Then

                Dim zmienna_szerokosci As Integer = 0
                Dim zmienna_wysokosci As Integer = 0
                For szer As Integer = 0 To listaLokalizacji.Count - 1
                    For wys As Integer = 0 To listaLokalizacji(szer).Count - 1
                        If listaLokalizacji(szer)(wys).Name = lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i).Name Then
                            zmienna_szerokosci = szer
                            zmienna_wysokosci = wys
                        End If
                    Next
                Next

                ' Uses eight-way adjacency, recording a segment toward every neighbouring end
                ' point. Both directions of a pair are recorded: dots at (5,5) and (6,6) give (A,
                ' B) from A and (B, A) from B, so each segment is drawn twice.
                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci), kolor))
                End If

                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci), kolor))
                End If

                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1), kolor))
                End If

                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1), kolor))
                End If
                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci - 1)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci - 1)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci - 1), kolor))
                End If

                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci + 1)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci + 1)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci + 1), kolor))
                End If
                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci + 1)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci + 1)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci + 1), kolor))
                End If

                If lista_punktow_od_ktorych_zaczyna_sie_rysowanie.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci - 1)) And listazlapanych.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci - 1)) = False Then
                    nastawienielinivector.Add(Tuple.Create(lista_punktow_od_ktorych_zaczyna_sie_rysowanie(i), listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci - 1), kolor))
                End If
            End If
            '-----------------------------
        Next

        For i As Integer = 0 To nastawienielinivector.Count - 1

            ' The cell panels are child controls lying over Panel_glowny. Both end cells are
            ' hidden, and Update repaints that area, without running queued clicks, before the
            ' line is drawn where they were; the circles replace the dots the hidden panels showed.
            ' The pairs are kept in listaLiniwszystkich, from which Panel_glowny_Paint redraws them
            ' on every repaint.
            nastawienielinivector(i).Item1.Visible = False
            nastawienielinivector(i).Item2.Visible = False
            Panel_glowny.Update()
            Dim p As New Pen(kolor, 2)
            g.DrawLine(p, nastawienielinivector(i).Item1.Location.X + 10, nastawienielinivector(i).Item1.Location.Y + 10, nastawienielinivector(i).Item2.Location.X + 10, nastawienielinivector(i).Item2.Location.Y + 10)
            Dim sb As New SolidBrush(kolor)
            g.FillEllipse(sb, New Rectangle(nastawienielinivector(i).Item1.Location.X + 5, nastawienielinivector(i).Item1.Location.Y + 5, 10, 10))
            g.FillEllipse(sb, New Rectangle(nastawienielinivector(i).Item2.Location.X + 5, nastawienielinivector(i).Item2.Location.Y + 5, 10, 10))
            p.Dispose()
            sb.Dispose()
        Next
        g.Dispose()
        ' Stored after drawing so that later repaints restore the lines.
        listaLiniwszystkich.AddRange(nastawienielinivector)
    End Sub
    ''' <summary>
    ''' Filters grupy in place down to the groups enclosed by the dots in listaprzeciwnika, which
    ''' testOkrazenia fills with the mover's dots, and returns that same list. Each group grows pass
    ''' by pass, flood-fill style, until a pass adds nothing or no group remains.
    ''' </summary>
    Private Function Edycjagrup(ByRef listaprzeciwnika As List(Of DoubleBufferPanel), ByRef grupy As List(Of List(Of DoubleBufferPanel)), ByRef listaBrzegowa As List(Of DoubleBufferPanel), ByRef Listastrefowa As List(Of List(Of DoubleBufferPanel))) As List(Of List(Of DoubleBufferPanel))
        Do
            Dim flaga As Boolean = False
            ' Groups are walked from the end so that RemoveAt does not shift the ones still to be
            ' visited.
            For gr As Integer = grupy.Count - 1 To 0 Step -1
                ' The loop's upper bound is fixed when the loop starts, so cells added during a
                ' pass are examined in the next pass.
                For i = 0 To grupy(gr).Count - 1
                    Dim zmienna_szerokosci As Integer = 0
                    Dim zmienna_wysokosci As Integer = 0
                    For szer As Integer = 0 To listaLokalizacji.Count - 1
                        For wys As Integer = 0 To listaLokalizacji(szer).Count - 1
                            If listaLokalizacji(szer)(wys).Name = grupy(gr)(i).Name Then
                                zmienna_szerokosci = szer
                                zmienna_wysokosci = wys
                            End If
                        Next
                    Next

                    Dim osobnaflaga As Boolean = True
                    ' If any orthogonal neighbour lies in an edge run from freedomPoints, the
                    ' group can reach the outside and is removed at once.
                    For jj As Integer = 0 To Listastrefowa.Count - 1
                        If Listastrefowa(jj).Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = True Or Listastrefowa(jj).Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = True Or Listastrefowa(jj).Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = True Or Listastrefowa(jj).Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = True Then
                            osobnaflaga = False
                            grupy.RemoveAt(gr)
                            Exit For
                        End If
                    Next


                    ' Both tests admit only cells not yet in the group. Since listaBrzegowa holds
                    ' no dots, together they admit every neighbour except the mover's own dots, so
                    ' growth crosses empty cells and opponent dots and stops at the mover's wall.
                    If osobnaflaga = True Then


                        If listaBrzegowa.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci))
                            flaga = True
                        ElseIf listaprzeciwnika.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci))
                            flaga = True
                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci))
                            flaga = True
                        ElseIf listaprzeciwnika.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci))
                            flaga = True
                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1))
                            flaga = True
                        ElseIf listaprzeciwnika.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1))
                            flaga = True
                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1))
                            flaga = True
                        ElseIf listaprzeciwnika.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False And grupy(gr).Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False Then
                            grupy(gr).Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1))
                            flaga = True
                        End If
                    Else
                        ' The group is gone, so its remaining cells are skipped.
                        Exit For
                    End If

                Next
            Next
            ' Stops when every group has been removed, or when a full pass added no cell, which
            ' means each surviving group is bounded by the mover's dots. Every pass that continues
            ' adds at least one cell to a finite grid, so the loop ends.
            If grupy.Count = 0 Then
                Exit Do
            End If
            If flaga = False Then
                Exit Do
            End If

        Loop
        Return grupy
    End Function
    ''' <summary>
    ''' Splits the given dots into groups joined by orthogonal adjacency. Each ungrouped dot first
    ''' forms a group with its adjacent dots; groups that share a cell are then merged, and emptied
    ''' groups are dropped.
    ''' </summary>
    Private Function grupuj(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of List(Of DoubleBufferPanel))

        Dim grupy As New List(Of List(Of DoubleBufferPanel))
        For i As Integer = 0 To listagracza.Count - 1
            Dim noweflaga As Boolean = True
            For hh = 0 To grupy.Count - 1
                ' A dot already taken into some group as a neighbour does not start a new group.
                If grupy(hh).Contains(listagracza(i)) Then
                    noweflaga = False
                    Exit For
                End If
            Next
            If noweflaga Then
                Dim lista_pomocnicza As New List(Of DoubleBufferPanel)
                lista_pomocnicza.Add(listagracza(i))


                Dim zmienna_szerokosci As Integer = 0
                Dim zmienna_wysokosci As Integer = 0
                For szer As Integer = 0 To listaLokalizacji.Count - 1
                    For wys As Integer = 0 To listaLokalizacji(szer).Count - 1
                        If listaLokalizacji(szer)(wys).Name = listagracza(i).Name Then
                            zmienna_szerokosci = szer
                            zmienna_wysokosci = wys
                        End If
                    Next
                Next

                ' Neighbours are added even if another group already holds them; the merge pass
                ' below relies on that shared cell to join the groups.
                If lista_pomocnicza.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False And listagracza.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) Then
                    lista_pomocnicza.Add(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci))
                End If
                If lista_pomocnicza.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False And listagracza.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) Then
                    lista_pomocnicza.Add(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci))
                End If
                If lista_pomocnicza.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False And listagracza.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) Then
                    lista_pomocnicza.Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1))
                End If
                If lista_pomocnicza.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False And listagracza.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) Then
                    lista_pomocnicza.Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1))
                End If
                grupy.Add(lista_pomocnicza)
            End If
        Next
        ' When another group holds a member of group j, its cells are appended to j and that group
        ' is cleared. Shared cells are not removed, so a merged group can list a cell twice.
        For j As Integer = 0 To grupy.Count - 1
            For t As Integer = 0 To grupy(j).Count - 1
                Dim panelek As System.Windows.Forms.Panel = grupy(j)(t)
                For xx As Integer = 0 To grupy.Count - 1
                    If xx <> j And grupy(xx).Contains(panelek) Then
                        grupy(j).AddRange(grupy(xx))
                        grupy(xx).Clear()
                    End If

                Next
            Next
        Next

        ' Walks backwards so that RemoveAt leaves lower indices valid.
        For r = grupy.Count - 1 To 0 Step -1
            If grupy(r).Count = 0 Then
                grupy.RemoveAt(r)
            End If
        Next

        Return grupy
    End Function
    ''' <summary>
    ''' Builds runs of cells reachable in a straight line from outside: up and down each column and
    ''' both ways along each row, collecting cells until the first cell in Sasiadujace. For example,
    ''' if a column's only listed cell is at row 10 of 19, the bottom run holds rows 18 to 11 and
    ''' the top run holds rows 0 to 9. The cell before the first dot on a line is an empty neighbour
    ''' of that dot, so no run reaches a dot.
    ''' </summary>
    Private Function freedomPoints(ByRef Sasiadujace As List(Of DoubleBufferPanel)) As List(Of List(Of DoubleBufferPanel))
        Dim strefy As New List(Of List(Of DoubleBufferPanel))
        ' liczbaWierszy counts rows per column (wysokosc + 4) and liczbaKolumn counts columns
        ' (szerokosc + 4); with the defaults these are 19 and 24.
        Dim liczbaWierszy As Integer = listaLokalizacji(0).Count
        Dim liczbaKolumn As Integer = listaLokalizacji.Count
        For h = liczbaKolumn - 1 To 0 Step -1
            Dim lt As New List(Of DoubleBufferPanel)
            For gt = liczbaWierszy - 1 To 0 Step -1
                If Sasiadujace.Contains(listaLokalizacji(h)(gt)) = False Then
                    lt.Add(listaLokalizacji(h)(gt))
                Else
                    Exit For
                End If
            Next
            strefy.Add(lt)
        Next

        For h = 0 To liczbaKolumn - 1
            Dim lt As New List(Of DoubleBufferPanel)
            For gt = 0 To liczbaWierszy - 1
                If Sasiadujace.Contains(listaLokalizacji(h)(gt)) = False Then
                    lt.Add(listaLokalizacji(h)(gt))
                Else
                    Exit For
                End If
            Next
            strefy.Add(lt)
        Next

        For w = liczbaWierszy - 1 To 0 Step -1
            Dim lt As New List(Of DoubleBufferPanel)
            For gt = liczbaKolumn - 1 To 0 Step -1
                If Sasiadujace.Contains(listaLokalizacji(gt)(w)) = False Then
                    lt.Add(listaLokalizacji(gt)(w))
                Else
                    Exit For
                End If
            Next
            strefy.Add(lt)
            ' Ends the loop only when the row index reaches the column count, which needs more
            ' rows than columns; with the defaults of 19 rows and 24 columns it never fires.
            If w = liczbaKolumn Then
                Exit For
            End If
        Next
        For w = 0 To liczbaWierszy - 1
            Dim lt As New List(Of DoubleBufferPanel)
            For gt = 0 To liczbaKolumn - 1
                If Sasiadujace.Contains(listaLokalizacji(gt)(w)) = False Then
                    lt.Add(listaLokalizacji(gt)(w))
                Else
                    Exit For
                End If
            Next
            strefy.Add(lt)
            If w = liczbaKolumn Then
                Exit For
            End If
        Next
        Return strefy
    End Function

    ''' <summary>
    ''' Returns the cells orthogonally next to any dot in listagracza that are not a dot of either
    ''' player, listing each cell once.
    ''' </summary>
    Private Function brzegi(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel)
        Dim listabrzegowa As New List(Of DoubleBufferPanel)
        For i As Integer = 0 To listagracza.Count - 1
            Dim zmienna_szerokosci As Integer = 0
            Dim zmienna_wysokosci As Integer = 0
            For szer As Integer = 0 To listaLokalizacji.Count - 1
                For wys As Integer = 0 To listaLokalizacji(szer).Count - 1
                    If listaLokalizacji(szer)(wys).Name = listagracza(i).Name Then
                        zmienna_szerokosci = szer
                        zmienna_wysokosci = wys
                    End If
                Next
            Next


            If listabrzegowa.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False And listaKropekGracz1.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False And listaKropekGracz2.Contains(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci)) = False Then
                listabrzegowa.Add(listaLokalizacji(zmienna_szerokosci - 1)(zmienna_wysokosci))
            End If
            If listabrzegowa.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False And listaKropekGracz1.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False And listaKropekGracz2.Contains(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci)) = False Then
                listabrzegowa.Add(listaLokalizacji(zmienna_szerokosci + 1)(zmienna_wysokosci))
            End If
            If listabrzegowa.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False And listaKropekGracz1.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False And listaKropekGracz2.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1)) = False Then
                listabrzegowa.Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci + 1))
            End If
            If listabrzegowa.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False And listaKropekGracz1.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False And listaKropekGracz2.Contains(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1)) = False Then
                listabrzegowa.Add(listaLokalizacji(zmienna_szerokosci)(zmienna_wysokosci - 1))
            End If
        Next
        Return listabrzegowa
    End Function

    ''' <summary>
    ''' Redraws every stored segment on each repaint, since lines drawn by rysujLinie through
    ''' CreateGraphics do not persist. The colour comes from each tuple, so both players' lines keep
    ''' their own colours.
    ''' </summary>
    Private Sub Panel_glowny_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Panel_glowny.Paint
        Dim g As Graphics = e.Graphics
        '-----------------------------
        For i As Integer = 0 To listaLiniwszystkich.Count - 1

            listaLiniwszystkich(i).Item1.Visible = False
            listaLiniwszystkich(i).Item2.Visible = False
            Panel_glowny.Update()
            Dim p As New Pen(listaLiniwszystkich(i).Item3, 2)
            g.DrawLine(p, listaLiniwszystkich(i).Item1.Location.X + 10, listaLiniwszystkich(i).Item1.Location.Y + 10, listaLiniwszystkich(i).Item2.Location.X + 10, listaLiniwszystkich(i).Item2.Location.Y + 10)

            Dim sb As New SolidBrush(listaLiniwszystkich(i).Item3)
            g.FillEllipse(sb, New Rectangle(listaLiniwszystkich(i).Item1.Location.X + 5, listaLiniwszystkich(i).Item1.Location.Y + 5, 10, 10))
            g.FillEllipse(sb, New Rectangle(listaLiniwszystkich(i).Item2.Location.X + 5, listaLiniwszystkich(i).Item2.Location.Y + 5, 10, 10))
            p.Dispose()
            sb.Dispose()
        Next
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows wielkosc1 whenever this board closes, including when it is closed through Button1.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        wielkosc1.Show()
    End Sub
End Class
