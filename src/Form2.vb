''' <summary>
''' Runs a dots game on a grid of small clickable panels in which the human (colour kolorgracza1)
''' plays against a computer player (kolorgracza2). On load, a BackgroundWorker builds the board
''' into listaLokalizacji while a progress overlay fills. Each click places a dot and calls
''' testOkrazenia. testOkrazenia groups the opponent's dots and grows each group through cells the
''' mover does not own. A group is dropped if it reaches a free ray from the board edge, and any
''' group left is captured, outlined with lines and added to the mover's score. A turn without a
''' capture passes play to the other side, and kONIECGRY ends the game when no enabled cell is left.
''' </summary>
Public Class Form2
    ''' <summary>
    ''' The Load handler and the worker read these sizes, so changing them after the form has loaded
    ''' does not resize the board. They count only playable cells: two disabled rings are added on
    ''' every side.
    ''' </summary>
    Public wysokosc As Integer = 15
    Public szerokosc As Integer = 20
    ''' <summary>
    ''' Indexed as listaLokalizacji(x)(y) with x = i + 2 and y = j + 2, where i and j are the loop
    ''' values from the worker. With the defaults this gives 24 columns of 19 panels.
    ''' </summary>
    Dim listaLokalizacji As New List(Of List(Of DoubleBufferPanel))
    ''' <summary>
    ''' True on the human's turn and False while the computer moves. testOkrazenia uses it to pick
    ''' who captures whom, and rysujLinie uses it to pick the line colour.
    ''' </summary>
    Dim gracz As Boolean = True
    ''' <summary>
    ''' Dots each side owns. testOkrazenia moves captured opponent dots into the capturer's list.
    ''' </summary>
    Dim listaKropekGracz1 As New List(Of DoubleBufferPanel)
    Dim listaKropekGracz2 As New List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Reused for every dot bitmap drawn by pan_Click and wybierz. Each new dot replaces the
    ''' previous bitmap and Graphics.
    ''' </summary>
    Dim bit As Bitmap
    Dim g As Graphics
    Public kolorgracza1 As Color = Color.Green
    Public kolorgracza2 As Color = Color.Red
    Dim blokada As Boolean = False
    ''' <summary>
    ''' Every cell each side has enclosed, empty cells as well as taken-over dots. kONIECGRY decides
    ''' the winner by comparing the sizes of these two lists.
    ''' </summary>
    Dim listazlapaneGracz1 As New List(Of DoubleBufferPanel)
    Dim listazlapaneGracz2 As New List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Each entry holds the two panels a capture line joins and the line's colour.
    ''' Panel_glowny_Paint replays all of them.
    ''' </summary>
    Dim listaLiniwszystkich As New List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color))
    ''' <summary>
    ''' These delegates let Control.Invoke call addProgress and dodajPole again on the UI thread.
    ''' </summary>
    Private Delegate Sub addProgressInvoker(ByVal val As Integer, ByVal progressba As ProgressBar)
    Private Delegate Sub dodajPoleInvoker(ByVal pole As DoubleBufferPanel, ByVal plansza As DoubleBufferPanel)
    ''' <summary>
    ''' Calls itself through Invoke when run off the UI thread, so the increment always happens on
    ''' the thread that owns the bar.
    ''' </summary>
    Private Sub addProgress(ByVal val As Integer, ByVal progressba As ProgressBar)
        If progressba.InvokeRequired Then
            progressba.Invoke(New addProgressInvoker(AddressOf addProgress), val, progressba)
        Else
            progressba.Value += val
        End If
    End Sub
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Panel1.Location = New Point((Me.Width - Panel1.Width) / 2, (Me.Height - Panel1.Height) / 2)
        ' The board has (wysokosc + 4) * (szerokosc + 4) cells, and the worker adds 1 per cell.
        ' With the defaults that is 19 * 24 = 456 increments against a maximum of 457, so Value
        ' never goes past Maximum.
        ProgressBar1.Maximum = (wysokosc + 4) * (szerokosc + 4) + 1

        Panel1.BackColor = Color.LightGray
        Dim PB As New Bitmap(Panel_glowny.Width, Panel_glowny.Height)
        Dim Gr As Graphics = Graphics.FromImage(PB)
        Dim Pen1 As New Pen(Color.FromArgb(191, 218, 229), 1)
        ' The background grid has lines every 40 pixels, the same spacing the worker uses for cell
        ' positions. Each cell's centre therefore sits on a crossing.
        For i = 40 To Panel_glowny.Height Step 40
            Gr.DrawLine(Pen1, 0, i, Panel_glowny.Width, i) 'DRAWS THE HORIZONTAL LINE
        Next
        For i = 40 To Panel_glowny.Width Step 40
            Gr.DrawLine(Pen1, i, 0, i, Panel_glowny.Height) 'DRAWS THE VERTICAL LINE
        Next
        ' The board is built off the UI thread. RunWorkerCompleted enables Panel_glowny and hides
        ' the Panel1 overlay only after every cell has been added.
        BackgroundWorker1.RunWorkerAsync()
        Panel_glowny.BackgroundImage = PB
        Me.BackColor = kolorgracza1
        Panel1.BackColor = Color.LightGray
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. Every control access goes through addProgress and dodajPole,
    ''' which marshal to the UI thread.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        'Tworzenie planszy 
        For i = -2 To szerokosc + 1
            Dim listapanele As New List(Of DoubleBufferPanel)
            For j = -2 To wysokosc + 1
                ' Each cell gets its own 20x20 bitmap with a cross through its centre (10,10),
                ' continuing the background grid through the cell.
                Dim pan As New DoubleBufferPanel
                Dim PB As New Bitmap(20, 20)
                Dim Gr As Graphics = Graphics.FromImage(PB)
                Dim Pen1 As New Pen(Color.FromArgb(191, 218, 229), 1)
                Gr.DrawLine(Pen1, 10, 0, 10, 20) 'DRAWS THE VERTICAL LINE
                Gr.DrawLine(Pen1, 0, 10, 20, 10) 'DRAWS THE HORIZONTAL LINE
                With pan
                    ' Cell i = 0, j = 0 lands at (30,30), so its centre (40,40) lies on the first
                    ' grid crossing. Cells at i = -2 land at x = -50, outside the panel.
                    .Location = New Point(i * 40 + 30, j * 40 + 30)
                    .Size = New System.Drawing.Size(20, 20)
                    .BackColor = Color.White
                    .BackgroundImageLayout = ImageLayout.Center
                    .BackgroundImage = PB
                    ' The "^"-separated name is how other methods find a panel's (x,y) position
                    ' again. They compare names across the whole grid.
                    .Name = "panL_" & i.ToString & "^" & j.ToString & "^"
                    .Cursor = Cursors.Hand
                    AddHandler .Click, AddressOf Me.pan_Click
                    ' The two outer rings on each side are disabled. With szerokosc = 20, i runs
                    ' from -2 to 21, and only 0 to 19 stay clickable. Because dots never sit in
                    ' these rings, the neighbour lookups at x ± 1 and y ± 1 elsewhere stay inside
                    ' the lists.
                    If i = -2 Or i = -1 Or j = -1 Or j = -2 Or i = szerokosc Or j = wysokosc Or i = szerokosc + 1 Or j = wysokosc + 1 Then
                        .Enabled = False
                    End If

                End With
                Gr.Dispose()

                ' Both calls go through Invoke, so the bar and the control collection change only
                ' on the UI thread.
                addProgress(1, ProgressBar1)
                dodajPole(pan, Panel_glowny)
                listapanele.Add(pan)

            Next
            ' A column is added only after all its rows are built, so listaLokalizacji(x) always
            ' holds a full column.
            listaLokalizacji.Add(listapanele)
        Next


    End Sub
    ''' <summary>
    ''' Uses the same Invoke pattern as addProgress, so that Controls.Add runs on the thread that
    ''' owns the board.
    ''' </summary>
    Private Sub dodajPole(ByVal pole As DoubleBufferPanel, ByVal plansza As DoubleBufferPanel)
        If plansza.InvokeRequired Then
            plansza.Invoke(New dodajPoleInvoker(AddressOf dodajPole), pole, plansza)
        Else
            plansza.Controls.Add(pole)
        End If
    End Sub
    ''' <summary>
    ''' Runs on the UI thread once DoWork returns.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Panel_glowny.Enabled = True
        Panel1.Visible = False
    End Sub
    'Gracz
    Sub pan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' blokada is True while the computer moves; a click then places nothing.
        If Not blokada Then


            Dim sb As New SolidBrush(kolorgracza1)
            bit = New Bitmap(20, 20)

            g = Graphics.FromImage(bit)
            ' The dot must be in the list before testOkrazenia runs, because brzegi and Edycjagrup
            ' treat it as the human's.
            listaKropekGracz1.Add(DirectCast(sender, Panel))
            Dim Pen1 As New Pen(Color.FromArgb(191, 218, 229), 1)
            g.DrawLine(Pen1, 10, 0, 10, 20)
            g.DrawLine(Pen1, 0, 10, 20, 10)
            ' The filled circle at (5,5) with size 10 is centred on the cross. rysujLinie redraws
            ' the same circle when a capture hides the panel.
            g.FillEllipse(sb, New Rectangle(5, 5, 10, 10))
            g.Dispose()
            Pen1.Dispose()
            sb.Dispose()
            DirectCast(sender, Panel).BackgroundImage = bit
            ' Disabling the cell keeps it from being clicked again and takes it out of kONIECGRY's
            ' count of free points.
            DirectCast(sender, Panel).Enabled = False

            'wstawianie kropki

            testOkrazenia()

        End If
    End Sub
    ''' <summary>
    ''' Counts enabled panels in the grid, which means free points, because border, played and
    ''' captured cells are all disabled.
    ''' </summary>
    Sub kONIECGRY()
        Dim punkty As Integer = 0
        For i = 0 To listaLokalizacji.Count - 1
            For j = 0 To listaLokalizacji(i).Count - 1
                If listaLokalizacji(i)(j).Enabled Then
                    punkty = punkty + 1
                End If
            Next
        Next
        ' The count is written to the form caption. testOkrazenia reads it back from Me.Text to
        ' decide whether the computer may move.
        Me.Text = punkty.ToString
        If punkty = 0 Then
            ' The winner is whoever has enclosed more cells, empty or not. Equal counts show a
            ' draw.
            If listazlapaneGracz1.Count > listazlapaneGracz2.Count Then
                Panel2.Location = New Point((Me.Width - Panel2.Width) / 2, (Me.Height - Panel2.Height) / 2)
                Panel2.Visible = True
                Label2.Text = "Zwyciężyłes!"
                Panel2.BackColor = kolorgracza1
                Panel2.BringToFront()
            ElseIf listazlapaneGracz1.Count < listazlapaneGracz2.Count Then
                Panel2.Location = New Point((Me.Width - Panel2.Width) / 2, (Me.Height - Panel2.Height) / 2)
                Panel2.Visible = True
                Label2.Text = "Zwyciężył komputer!"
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
    ''' Settles the move just made, for the side given by gracz. Either captures follow and the
    ''' mover plays again, or the turn passes. Because this method and wybierz call each other, one
    ''' click can run several computer moves in a row.
    ''' </summary>
    Private Sub testOkrazenia()
        Dim SasiadujaceGracz1 As New List(Of DoubleBufferPanel)
        'tworzenie listy sąsiadujących punktów
        If listaKropekGracz1.Count <> 0 Then
            ' Empty cells next to any dot of either side. Cells touching both sides' dots appear
            ' twice, which only affects lookups with Contains.
            SasiadujaceGracz1.AddRange(brzegi(listaKropekGracz1))
        End If
        If listaKropekGracz2.Count <> 0 Then
            SasiadujaceGracz1.AddRange(brzegi(listaKropekGracz2))
        End If

        ' Rays of cells reachable straight in from each board edge. Edycjagrup treats a group that
        ' touches them as open.
        Dim pointy_wolnosci As List(Of List(Of DoubleBufferPanel)) = freedomPoints(SasiadujaceGracz1)

        Dim grupy As List(Of List(Of DoubleBufferPanel))
        'grupy

        If gracz Then
            ' On the human's turn, the computer's dots are the candidate prisoners. They are
            ' grouped into orthogonally connected clusters first.
            grupy = grupuj(listaKropekGracz2)
            ' Only groups sealed off from every edge ray come back. An empty result means this
            ' move captured nothing.
            grupy = Edycjagrup(listaKropekGracz1, grupy, SasiadujaceGracz1, pointy_wolnosci)
            For m = 0 To grupy.Count - 1
                ' The lines must be drawn before the transfer below. Otherwise the captured dots
                ' would already be in listaKropekGracz1 and would be taken as line endpoints.
                rysujLinie(grupy(m), listaKropekGracz1, listazlapaneGracz1)

                For i = 0 To grupy(m).Count - 1
                    ' Cells already captured are skipped, so overlapping groups score each cell
                    ' once.
                    If Not listazlapaneGracz1.Contains(grupy(m)(i)) Then
                        listazlapaneGracz1.Add(grupy(m)(i))
                        grupy(m)(i).Enabled = False
                        ' A captured computer dot changes owner: it leaves listaKropekGracz2 and
                        ' joins listaKropekGracz1.
                        If listaKropekGracz2.IndexOf(grupy(m)(i)) <> -1 Then
                            listaKropekGracz2.RemoveAt(listaKropekGracz2.IndexOf(grupy(m)(i)))
                            listaKropekGracz1.Add(grupy(m)(i))
                        End If


                    End If
                Next

            Next


            ' With no capture, the turn passes to the computer and clicks are blocked. After a
            ' capture, gracz and blokada stay as they are and the human moves again.
            If grupy.Count <= 0 Then
                'Wybieramy punkt dostępny    
                gracz = False
                Me.BackColor = kolorgracza2
                blokada = True
                ' The computer moves only while a point is free; kONIECGRY counts them into Me.Text.
                kONIECGRY()
                If Me.Text <> 0 Then wybierz()

            End If
            kONIECGRY()
        Else


            ' On the computer's turn, the same steps run the other way round: the human's dots are
            ' grouped and the computer is the capturer.
            grupy = grupuj(listaKropekGracz1)
            grupy = Edycjagrup(listaKropekGracz2, grupy, SasiadujaceGracz1, pointy_wolnosci)
            For m = 0 To grupy.Count - 1
                rysujLinie(grupy(m), listaKropekGracz2, listazlapaneGracz2)
                For i = 0 To grupy(m).Count - 1
                    If Not listazlapaneGracz2.Contains(grupy(m)(i)) Then
                        listazlapaneGracz2.Add(grupy(m)(i))
                        grupy(m)(i).Enabled = False
                        If listaKropekGracz1.IndexOf(grupy(m)(i)) <> -1 Then
                            listaKropekGracz1.RemoveAt(listaKropekGracz1.IndexOf(grupy(m)(i)))
                            listaKropekGracz2.Add(grupy(m)(i))
                        End If
                    End If
                Next
            Next
            ' With no capture, control returns to the human and clicks are accepted again.
            If grupy.Count <= 0 Then
                'Wybieramy punkt dostępny    

                gracz = True
                blokada = False
                Me.BackColor = kolorgracza1
            Else
                ' kONIECGRY counts the free points into Me.Text; at "0" the computer does not move
                ' again.
                kONIECGRY()
                If Me.Text = 0 Then
                    'Żeby mi nie wyskakiwal maly bug
                Else
                    wybierz()
                End If

            End If
            kONIECGRY()
        End If


    End Sub

    ''' <summary>
    ''' Makes the computer's move. mojeAI receives the live board and both dot lists, not copies of
    ''' them, and returns the panel to play.
    ''' </summary>
    Private Sub wybierz()
        Dim AI As New mojeAI
        AI.ListaWszystkichLokalizacji = listaLokalizacji
        AI.listaKropekGracz2 = listaKropekGracz2
        AI.listaKropekGracz1 = listaKropekGracz1
        Dim pan As DoubleBufferPanel = AI.WybierzPanel()


        'Zbudowanie bitmapy

        Dim sb As New SolidBrush(kolorgracza2)
        bit = New Bitmap(20, 20)

        g = Graphics.FromImage(bit)
        ' The dot is added to the computer's list before testOkrazenia, for the same reason as in
        ' pan_Click.
        listaKropekGracz2.Add(pan)
        Dim Pen1 As New Pen(Color.FromArgb(191, 218, 229), 1)
        g.DrawLine(Pen1, 10, 0, 10, 20)
        g.DrawLine(Pen1, 0, 10, 20, 10)
        g.FillEllipse(sb, New Rectangle(5, 5, 10, 10))
        g.Dispose()
        Pen1.Dispose()
        sb.Dispose()
        pan.BackgroundImage = bit
        ' Disabling the cell takes it out of the free-point count, so kONIECGRY can reach zero.
        pan.Enabled = False

        ' gracz is False here, so testOkrazenia checks for captures by the computer.
        testOkrazenia()

    End Sub
    ''' <summary>
    ''' Draws the outline of one captured group. It finds the capturer's dots bordering the group,
    ''' then joins each pair of those dots that touch, diagonals included.
    ''' </summary>
    Private Sub rysujLinie(ByRef pane As List(Of DoubleBufferPanel), ByRef listagracza As List(Of DoubleBufferPanel), ByRef listazlapanych As List(Of DoubleBufferPanel))
        '2 linia pola 3 kolor
        Dim tupleList As New List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color))
        Dim kol As Color

        ' The colour follows whose turn it is. Lines are always drawn in the current mover's
        ' colour.
        If gracz = True Then
            kol = kolorgracza1
        Else
            kol = kolorgracza2
        End If

        ' Drawing through CreateGraphics is not kept, so the pairs also go to listaLiniwszystkich,
        ' from which Panel_glowny_Paint redraws them on every repaint.
        Dim Gr As Graphics = Panel_glowny.CreateGraphics()
        ' prostowanie listy
        Dim pane2 As New List(Of DoubleBufferPanel)

        ' Groups built by grupuj can hold the same panel twice after merging, so duplicates are
        ' removed first.
        For i = 0 To pane.Count - 1
            If Not pane2.Contains(pane(i)) Then
                pane2.Add(pane(i))
            End If

        Next
        Dim listapanele As New List(Of DoubleBufferPanel)
        For i = 0 To pane2.Count - 1
            Dim x As Integer = 0
            Dim y As Integer = 0
            ' Finds the panel's grid position by scanning every name. If no name matches, x and y
            ' stay 0.
            For j = 0 To listaLokalizacji.Count - 1
                For k = 0 To listaLokalizacji(j).Count - 1
                    If listaLokalizacji(j)(k).Name = pane2(i).Name Then
                        x = j
                        y = k
                    End If

                Next
            Next
            ' Only the capturer's dots orthogonally next to an enclosed cell become candidate
            ' endpoints. A dot bordering two enclosed cells is listed twice.
            If listagracza.Contains(listaLokalizacji(x - 1)(y)) Then
                listapanele.Add(listaLokalizacji(x - 1)(y))

            End If
            If listagracza.Contains(listaLokalizacji(x + 1)(y)) Then
                listapanele.Add(listaLokalizacji(x + 1)(y))

            End If
            If listagracza.Contains(listaLokalizacji(x)(y + 1)) Then
                listapanele.Add(listaLokalizacji(x)(y + 1))
            End If
            If listagracza.Contains(listaLokalizacji(x)(y - 1)) Then
                listapanele.Add(listaLokalizacji(x)(y - 1))
            End If
        Next
        For i = 0 To listapanele.Count - 1
            ' Dots that the capturer itself took over earlier are in listazlapanych. They are
            ' skipped, so a line never starts on a captured dot.
            If Not listazlapanych.Contains(listapanele(i)) Then
                Dim x As Integer = 0
                Dim y As Integer = 0
                For j = 0 To listaLokalizacji.Count - 1
                    For k = 0 To listaLokalizacji(j).Count - 1
                        If listaLokalizacji(j)(k).Name = listapanele(i).Name Then
                            x = j
                            y = k
                        End If

                    Next
                Next
                ' All eight neighbours are checked, so diagonal steps join as well. Each pair is
                ' found from both ends, so (A,B) and (B,A) both go into tupleList.
                If listapanele.Contains(listaLokalizacji(x - 1)(y)) And listazlapanych.Contains(listaLokalizacji(x - 1)(y)) = False Then
                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x - 1)(y), kol))
                End If
                If listapanele.Contains(listaLokalizacji(x + 1)(y)) And listazlapanych.Contains(listaLokalizacji(x + 1)(y)) = False Then

                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x + 1)(y), kol))
                End If
                '
                If listapanele.Contains(listaLokalizacji(x)(y + 1)) And listazlapanych.Contains(listaLokalizacji(x)(y + 1)) = False Then

                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x)(y + 1), kol))
                End If
                If listapanele.Contains(listaLokalizacji(x)(y - 1)) And listazlapanych.Contains(listaLokalizacji(x)(y - 1)) = False Then

                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x)(y - 1), kol))
                End If


                If listapanele.Contains(listaLokalizacji(x - 1)(y - 1)) And listazlapanych.Contains(listaLokalizacji(x - 1)(y - 1)) = False Then

                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x - 1)(y - 1), kol))
                End If
                If listapanele.Contains(listaLokalizacji(x + 1)(y + 1)) And listazlapanych.Contains(listaLokalizacji(x + 1)(y + 1)) = False Then

                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x + 1)(y + 1), kol))
                End If
                If listapanele.Contains(listaLokalizacji(x - 1)(y + 1)) And listazlapanych.Contains(listaLokalizacji(x - 1)(y + 1)) = False Then

                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x - 1)(y + 1), kol))
                End If
                '
                If listapanele.Contains(listaLokalizacji(x + 1)(y - 1)) And listazlapanych.Contains(listaLokalizacji(x + 1)(y - 1)) = False Then

                    tupleList.Add(Tuple.Create(Of DoubleBufferPanel, DoubleBufferPanel, Color)(listapanele(i), listaLokalizacji(x + 1)(y - 1), kol))
                End If
            End If
        Next



        ' Both panels are hidden so their white squares do not cover the line ends on
        ' Panel_glowny.
        For i = 0 To tupleList.Count - 1
            tupleList(i).Item1.Visible = False
            tupleList(i).Item2.Visible = False
            ' Repaints the hidden panels' area before drawing, without running queued clicks.
            ' Otherwise that repaint could paint over the new line.
            Panel_glowny.Update()
            Dim Pen As New Pen(kol, 2)
            ' Adding 10 to Location gives the panel centre, since cells are 20x20.
            Gr.DrawLine(Pen, tupleList(i).Item1.Location.X + 10, tupleList(i).Item1.Location.Y + 10, tupleList(i).Item2.Location.X + 10, tupleList(i).Item2.Location.Y + 10)
            Dim sb As New SolidBrush(kol)
            ' The circles are redrawn at the same offset as the dot bitmaps, because the panels
            ' showing those bitmaps are now hidden.
            Gr.FillEllipse(sb, New Rectangle(tupleList(i).Item1.Location.X + 5, tupleList(i).Item1.Location.Y + 5, 10, 10))
            Gr.FillEllipse(sb, New Rectangle(tupleList(i).Item2.Location.X + 5, tupleList(i).Item2.Location.Y + 5, 10, 10))
            Pen.Dispose()
            sb.Dispose()
        Next
        Gr.Dispose()
        ' The pairs are kept so that Panel_glowny_Paint can redraw them.
        listaLiniwszystkich.AddRange(tupleList)
    End Sub
    ''' <summary>
    ''' Reduces grupy to the groups that are enclosed. A group that touches an edge ray in
    ''' Listastrefowa is dropped. Any other group keeps growing into neighbours that are not
    ''' listaprzeciwnika dots (the capturer's own dots) until it reaches a ray or stops growing.
    ''' </summary>
    Private Function Edycjagrup(ByRef listaprzeciwnika As List(Of DoubleBufferPanel), ByRef grupy As List(Of List(Of DoubleBufferPanel)), ByRef listaBrzegowa As List(Of DoubleBufferPanel), ByRef Listastrefowa As List(Of List(Of DoubleBufferPanel))) As List(Of List(Of DoubleBufferPanel))

        ' Repeats until a full pass adds nothing or no group is left.
        Do While True

            Dim edycjazrobiona As Boolean = False
            ' The loop runs backwards, so removing grupy(i) does not shift the groups still to be
            ' visited.
            For i = grupy.Count - 1 To 0 Step -1
                ' The upper bound is read once, so cells added during this pass are checked only
                ' in the next pass of the Do loop.
                For k = 0 To grupy(i).Count - 1
                    Dim x As Integer = 0
                    Dim y As Integer = 0
                    For j = 0 To listaLokalizacji.Count - 1
                        For l = 0 To listaLokalizacji(j).Count - 1
                            If listaLokalizacji(j)(l).Name = grupy(i)(k).Name Then
                                x = j
                                y = l
                            End If

                        Next
                    Next
                    Dim tp As Boolean = True
                    For p = 0 To Listastrefowa.Count - 1
                        ' The outermost ring can never border a dot, so it always lies in the
                        ' rays. A growing group is therefore dropped when it reaches the second
                        ' ring, before any lookup would step outside the grid.
                        If Listastrefowa(p).Contains(listaLokalizacji(x - 1)(y)) Or Listastrefowa(p).Contains(listaLokalizacji(x + 1)(y)) Or Listastrefowa(p).Contains(listaLokalizacji(x)(y - 1)) Or Listastrefowa(p).Contains(listaLokalizacji(x)(y + 1)) Then
                            tp = False
                            grupy.RemoveAt(i)
                            Exit For


                        End If
                    Next
                    If tp Then

                        ' A neighbour is added if it is an empty cell next to a dot or any cell
                        ' the capturer does not own, and only if the group does not already hold
                        ' it.
                        If listaBrzegowa.Contains(listaLokalizacji(x - 1)(y)) And grupy(i).Contains(listaLokalizacji(x - 1)(y)) = False Then
                            grupy(i).Add(listaLokalizacji(x - 1)(y))
                            edycjazrobiona = True
                        Else
                            If listaprzeciwnika.Contains(listaLokalizacji(x - 1)(y)) = False And grupy(i).Contains(listaLokalizacji(x - 1)(y)) = False Then
                                grupy(i).Add(listaLokalizacji(x - 1)(y))
                                edycjazrobiona = True
                            End If

                        End If

                        If listaBrzegowa.Contains(listaLokalizacji(x + 1)(y)) And grupy(i).Contains(listaLokalizacji(x + 1)(y)) = False Then
                            grupy(i).Add(listaLokalizacji(x + 1)(y))
                            edycjazrobiona = True
                        Else
                            If listaprzeciwnika.Contains(listaLokalizacji(x + 1)(y)) = False And grupy(i).Contains(listaLokalizacji(x + 1)(y)) = False Then
                                grupy(i).Add(listaLokalizacji(x + 1)(y))
                                edycjazrobiona = True
                            End If

                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(x)(y + 1)) And grupy(i).Contains(listaLokalizacji(x)(y + 1)) = False Then
                            grupy(i).Add(listaLokalizacji(x)(y + 1))
                            edycjazrobiona = True
                        Else
                            If listaprzeciwnika.Contains(listaLokalizacji(x)(y + 1)) = False And grupy(i).Contains(listaLokalizacji(x)(y + 1)) = False Then
                                grupy(i).Add(listaLokalizacji(x)(y + 1))
                                edycjazrobiona = True
                            End If
                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(x)(y - 1)) And grupy(i).Contains(listaLokalizacji(x)(y - 1)) = False Then
                            grupy(i).Add(listaLokalizacji(x)(y - 1))
                            edycjazrobiona = True

                        Else
                            If listaprzeciwnika.Contains(listaLokalizacji(x)(y - 1)) = False And grupy(i).Contains(listaLokalizacji(x)(y - 1)) = False Then
                                grupy(i).Add(listaLokalizacji(x)(y - 1))
                                edycjazrobiona = True
                            End If
                        End If

                    Else

                        ' Once grupy(i) is removed, that index refers to another group, so the
                        ' scan of this group stops.
                        Exit For
                    End If

                Next

            Next
            If grupy.Count = 0 Then
                Exit Do
            End If
            ' No group grew during the pass, so every group left is closed and is returned.
            If Not edycjazrobiona Then

                Exit Do

            End If

        Loop
        Return grupy

    End Function

    ''' <summary>
    ''' Splits a player's dots into orthogonally connected groups. First each unassigned dot forms a
    ''' group with its direct neighbours, then groups that share a panel are merged.
    ''' </summary>
    Private Function grupuj(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of List(Of DoubleBufferPanel))
        Dim ListGrupy As New List(Of List(Of DoubleBufferPanel))

        ' A dot already in a group does not start a new one. Its neighbours may still join other
        ' groups, and the merge step below brings those together.
        For i = 0 To listagracza.Count - 1
            Dim temp As Boolean = True
            For k = 0 To ListGrupy.Count - 1
                If ListGrupy(k).Contains(listagracza(i)) Then
                    temp = False
                    Exit For
                End If
            Next
            If temp Then
                Dim listagrupy As New List(Of DoubleBufferPanel)
                listagrupy.Add(listagracza(i))
                Dim x As Integer = 0
                Dim y As Integer = 0
                For j = 0 To listaLokalizacji.Count - 1
                    For k = 0 To listaLokalizacji(j).Count - 1
                        If listaLokalizacji(j)(k).Name = listagracza(i).Name Then
                            x = j
                            y = k
                        End If

                    Next
                Next
                ' Only the four orthogonal neighbours count here, so dots touching only diagonally
                ' stay in separate groups.
                If listagrupy.Contains(listaLokalizacji(x - 1)(y)) = False And listagracza.Contains(listaLokalizacji(x - 1)(y)) = True Then
                    listagrupy.Add(listaLokalizacji(x - 1)(y))
                End If
                If listagrupy.Contains(listaLokalizacji(x + 1)(y)) = False And listagracza.Contains(listaLokalizacji(x + 1)(y)) = True Then
                    listagrupy.Add(listaLokalizacji(x + 1)(y))
                End If
                '
                If listagrupy.Contains(listaLokalizacji(x)(y + 1)) = False And listagracza.Contains(listaLokalizacji(x)(y + 1)) = True Then
                    listagrupy.Add(listaLokalizacji(x)(y + 1))
                End If

                If listagrupy.Contains(listaLokalizacji(x)(y - 1)) = False And listagracza.Contains(listaLokalizacji(x)(y - 1)) = True Then
                    listagrupy.Add(listaLokalizacji(x)(y - 1))
                End If

                ListGrupy.Add(listagrupy)
            End If

        Next
        'Grupy utworzone nowe
        'Łączenie tych samych w grupy

        For i = 0 To ListGrupy.Count - 1
            ' The bound on j is read once, so members added by a merge are not scanned again
            ' during this i.
            For j = 0 To ListGrupy(i).Count - 1
                Dim pane As DoubleBufferPanel = ListGrupy(i)(j)
                For k = 0 To ListGrupy.Count - 1
                    If k <> i And ListGrupy(k).Contains(pane) Then
                        ListGrupy(i).AddRange(ListGrupy(k))
                        ' Group k is emptied rather than removed, so the indices stay valid while
                        ' the loops run. Empty groups are pruned afterwards.
                        ListGrupy(k).Clear()
                    End If
                Next

            Next
        Next

        ' Empty groups are pruned back to front, so RemoveAt does not skip an entry.
        For i = ListGrupy.Count - 1 To 0 Step -1
            If ListGrupy(i).Count = 0 Then
                ListGrupy.RemoveAt(i)
            End If
        Next

        Return ListGrupy
    End Function

    ''' <summary>
    ''' Returns 2 * liczbaKolumn + 2 * liczbaWierszy rays, one from each end of every column and
    ''' row. With the defaults that is 2 * 24 + 2 * 19 = 86 lists, some possibly empty.
    ''' </summary>
    Private Function freedomPoints(ByRef Sasiadujace As List(Of DoubleBufferPanel)) As List(Of List(Of DoubleBufferPanel))
        Dim freedPoi As New List(Of List(Of DoubleBufferPanel))
        'lewa krawedz
        Dim liczbaWierszy As Integer = listaLokalizacji(0).Count
        Dim liczbaKolumn As Integer = listaLokalizacji.Count


        ' Each ray starts at an edge cell and stops before the first cell in Sasiadujace. The
        ' first group walks every column from its highest row index down.
        For x = liczbaKolumn - 1 To 0 Step -1
            Dim listWolnoscAktualnego As New List(Of DoubleBufferPanel)
            ' lewa krawedz do gory
            For y = liczbaWierszy - 1 To 0 Step -1
                ' With the defaults, column x = 0 can never border a dot, so its whole ray of 19
                ' cells is free.
                If Not Sasiadujace.Contains(listaLokalizacji(x)(y)) Then
                    listWolnoscAktualnego.Add(listaLokalizacji(x)(y))

                Else
                    Exit For
                End If
            Next
            freedPoi.Add(listWolnoscAktualnego)
        Next
        'prawa krawedz
        For x = 0 To liczbaKolumn - 1
            ' This group walks every column from row index 0 upward.
            Dim listWolnoscAktualnego As New List(Of DoubleBufferPanel)
            ' prawa krawedz do gory
            For y = 0 To liczbaWierszy - 1
                If Not Sasiadujace.Contains(listaLokalizacji(x)(y)) Then
                    listWolnoscAktualnego.Add(listaLokalizacji(x)(y))
                Else
                    Exit For
                End If
            Next
            freedPoi.Add(listWolnoscAktualnego)
        Next

        'Gora 
        'prawa krawedz
        For y = liczbaWierszy - 1 To 0 Step -1
            ' This group walks every row from the highest column index down.
            Dim listWolnoscAktualnego As New List(Of DoubleBufferPanel)

            'prawa krawedz do gory
            For x = liczbaKolumn - 1 To 0 Step -1
                If Not Sasiadujace.Contains(listaLokalizacji(x)(y)) Then
                    listWolnoscAktualnego.Add(listaLokalizacji(x)(y))
                Else
                    Exit For
                End If
            Next
            freedPoi.Add(listWolnoscAktualnego)
            If y = liczbaKolumn Then
                Exit For
            End If
        Next

        'do dolu     
        For y = 0 To liczbaWierszy - 1
            ' This group walks every row from column index 0 upward.
            Dim listWolnoscAktualnego As New List(Of DoubleBufferPanel)
            ' prawa krawedz do gory
            For x = 0 To liczbaKolumn - 1
                If Not Sasiadujace.Contains(listaLokalizacji(x)(y)) Then
                    listWolnoscAktualnego.Add(listaLokalizacji(x)(y))
                Else
                    Exit For
                End If
            Next
            freedPoi.Add(listWolnoscAktualnego)
            If y = liczbaKolumn Then
                Exit For
            End If
        Next
        Return freedPoi

    End Function
    ''' <summary>
    ''' Collects the distinct empty cells orthogonally next to the given dots. A cell counts as
    ''' empty when neither player's list holds it, so an enclosed cell with no dot can still appear
    ''' here.
    ''' </summary>
    Private Function brzegi(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel)
        Dim Listabrzegi As New List(Of DoubleBufferPanel)
        For i = 0 To listagracza.Count - 1
            Dim x As Integer = 0
            Dim y As Integer = 0
            For j = 0 To listaLokalizacji.Count - 1
                For k = 0 To listaLokalizacji(j).Count - 1
                    If listaLokalizacji(j)(k).Name = listagracza(i).Name Then
                        x = j
                        y = k
                    End If

                Next
            Next
            'Kratke
            If Listabrzegi.Contains(listaLokalizacji(x - 1)(y)) = False And listaKropekGracz1.Contains(listaLokalizacji(x - 1)(y)) = False And listaKropekGracz2.Contains(listaLokalizacji(x - 1)(y)) = False Then
                ' The Contains check on Listabrzegi keeps each cell to one entry within a call.
                Listabrzegi.Add(listaLokalizacji(x - 1)(y))
            End If

            If Listabrzegi.Contains(listaLokalizacji(x + 1)(y)) = False And listaKropekGracz1.Contains(listaLokalizacji(x + 1)(y)) = False And listaKropekGracz2.Contains(listaLokalizacji(x + 1)(y)) = False Then
                Listabrzegi.Add(listaLokalizacji(x + 1)(y))
            End If
            'od dolu i oraz gory

            If Listabrzegi.Contains(listaLokalizacji(x)(y + 1)) = False And listaKropekGracz1.Contains(listaLokalizacji(x)(y + 1)) = False And listaKropekGracz2.Contains(listaLokalizacji(x)(y + 1)) = False Then
                Listabrzegi.Add(listaLokalizacji(x)(y + 1))
            End If
            If Listabrzegi.Contains(listaLokalizacji(x)(y - 1)) = False And listaKropekGracz1.Contains(listaLokalizacji(x)(y - 1)) = False And listaKropekGracz2.Contains(listaLokalizacji(x)(y - 1)) = False Then
                Listabrzegi.Add(listaLokalizacji(x)(y - 1))
            End If
        Next
        Return Listabrzegi
    End Function
    ''' <summary>
    ''' Replays every stored capture line on each repaint, because lines drawn through
    ''' CreateGraphics are lost when the panel is redrawn.
    ''' </summary>
    Private Sub Panel_glowny_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel_glowny.Paint

        Dim Gr As Graphics = e.Graphics
        For i = 0 To listaLiniwszystkich.Count - 1
            ' The panels are hidden again on each repaint, so their squares never cover the
            ' replayed lines.
            listaLiniwszystkich(i).Item1.Visible = False
            listaLiniwszystkich(i).Item2.Visible = False
            Panel_glowny.Update()
            Dim Pen As New Pen(listaLiniwszystkich(i).Item3, 2)
            Gr.DrawLine(Pen, listaLiniwszystkich(i).Item1.Location.X + 10, listaLiniwszystkich(i).Item1.Location.Y + 10, listaLiniwszystkich(i).Item2.Location.X + 10, listaLiniwszystkich(i).Item2.Location.Y + 10)
            Dim sb As New SolidBrush(listaLiniwszystkich(i).Item3)
            Gr.FillEllipse(sb, New Rectangle(listaLiniwszystkich(i).Item1.Location.X + 5, listaLiniwszystkich(i).Item1.Location.Y + 5, 10, 10))
            Gr.FillEllipse(sb, New Rectangle(listaLiniwszystkich(i).Item2.Location.X + 5, listaLiniwszystkich(i).Item2.Location.Y + 5, 10, 10))
            Pen.Dispose()
            sb.Dispose()
        Next
    End Sub
    ''' <summary>
    ''' Closing the form also runs FormClosing below.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Shows wielkosc2 on every close, whether it comes from Button1 or from the window itself.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        My.Forms.wielkosc2.Show()
    End Sub
End Class
