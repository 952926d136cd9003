Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Runs a two-player networked dots game on a WinForms form: a grid of small panels is built on a
''' background worker, each click places a dot, and after every move a chain of searches decides
''' which of the opponent's dots are enclosed and captured. The searches find the empty cells next
''' to dots, the strips reachable from the board edges, the groups of touching dots, and whether
''' each group can grow out to open board. Both peers run the same capture logic on the same moves,
''' so the shared turn flag gracz stays in step without being sent. Networking uses one short TCP
''' connection per message: a background listener accepts it, reads once, applies the message on the
''' UI thread, then echoes the bytes back as the reply.
''' </summary>
Public Class GraSieciowa
    Public mojadresIp As String
    ''' <summary>
    ''' Address of the other peer; every outgoing message, heartbeat and move goes to this address
    ''' on gport, the same port this instance listens on.
    ''' </summary>
    Public adresIpKlienta As String
    Public gport As Integer
    ''' <summary>
    ''' True on the peer that plays player 1 (kolorGracz1); that peer may act only while gracz is
    ''' True, and the other peer only while gracz is False.
    ''' </summary>
    Public serwerczynie As Boolean
    Public mojaksywa As String
    Public ksywkaPrzeciwnika As String
    ''' <summary>
    ''' Seconds allowed per move; any value above zero turns the countdown on in the load handler,
    ''' and zero leaves moves untimed.
    ''' </summary>
    Public czasNaRuch As Integer = 0
    ''' <summary>
    ''' Set when either side surrenders; pan_Click then ignores further clicks.
    ''' </summary>
    Private koniecgryPoddalsie As Boolean = False
    ''' <summary>
    ''' Must be set before the form loads: startserver calls Listen on it directly unless it reports
    ''' Connected, in which case a fresh socket bound to gport replaces it.
    ''' </summary>
    Public gListeningSocket As Socket = Nothing
    ''' <summary>
    ''' gListening marks that the listener thread is running; gStopListening is polled by that
    ''' thread only between accepted connections.
    ''' </summary>
    Private gListening As Boolean = False
    Private gStopListening As Boolean = False
    Private gConnectionIndex As Integer = -1
    Public kolorGracz1 As Color = Color.Green
    Public kolorGracz2 As Color = Color.Red
    ''' <summary>
    ''' Holds the connection most recently accepted by ListenBackground, which serves it fully
    ''' before accepting again.
    ''' </summary>
    Private publicznyjedensocked As Socket
    Private Delegate Sub ReportDoneReceiving_Delegate(ByVal pArg As Object)
    Private gSocket As Socket = Nothing
    ''' <summary>
    ''' Both directions use the system default code page, so names and chat text only survive the
    ''' trip if the peer uses the same encoding.
    ''' </summary>
    Private kodowanieOdbioru As Encoding = Encoding.Default
    Private kodowanieWysylania As Encoding = Encoding.Default
    ''' <summary>
    ''' Playable rows and columns; DoWork adds two disabled cells on each side, so the default 20 by
    ''' 15 board becomes 24 columns by 19 rows of panels.
    ''' </summary>
    Public wysokosc As Integer = 15
    Public szerokosc As Integer = 20
    ''' <summary>
    ''' Grid of all panels, indexed as listaLokalizacji(a + 2)(b + 2) for column a and row b as
    ''' built in DoWork; the two-cell margin keeps neighbour lookups at index plus or minus one from
    ''' a playable cell in range.
    ''' </summary>
    Private listaLokalizacji As List(Of List(Of DoubleBufferPanel)) = New List(Of List(Of DoubleBufferPanel))
    ''' <summary>
    ''' True when moves are timed.
    ''' </summary>
    Private granaczas As Boolean = False
    Private blokada As Boolean = False
    ''' <summary>
    ''' Turn flag: True while player 1 moves, False for player 2; it flips only when a move captures
    ''' nothing, so a capturing player moves again.
    ''' </summary>
    Private gracz As Boolean = True
    ''' <summary>
    ''' Dots owned by each player; captured opponent dots are moved into the capturer's list by
    ''' testOkrazenia.
    ''' </summary>
    Private listaKropekGracz1 As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
    Private listaKropekGracz2 As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Shared bitmap and graphics used when drawing a dot; each move replaces bit with a new bitmap
    ''' that then stays as that panel's image.
    ''' </summary>
    Dim bit As Bitmap
    Dim g As Graphics
    ''' <summary>
    ''' Every cell each player has enclosed, empty or not; the end-of-game check compares their
    ''' counts.
    ''' </summary>
    Private listazlapaneGracz1 As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
    Private listazlapaneGracz2 As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Every outline segment drawn so far, with its colour; the Paint handler redraws them, since
    ''' drawing done through CreateGraphics is lost when the board repaints.
    ''' </summary>
    Private listaLiniwszystkich As List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color)) = New List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color))
    ''' <summary>
    ''' Consecutive failed heartbeats; Timer1 shows orange on the first failure and red on later
    ''' ones.
    ''' </summary>
    Private nieudanePolaczenia As Integer = 0
    Dim ran As New Random()
    Public czerwony As New SolidBrush(kolorGracz2), zielony As New SolidBrush(kolorGracz1)
    ''' <summary>
    ''' Toggles the listener: when already listening it stops; otherwise it puts gListeningSocket
    ''' into the listening state and starts a background thread that accepts connections.
    ''' </summary>
    Private Sub startserver()

        If gListening Then
            'stop server
            StopListening()
        Else

            If gListeningSocket.Connected = True Then
                'zrestartowanie - po policzeniu
                Dim onlyOneIPEndPoint As New IPEndPoint(IPAddress.Any, gport)
                ' When the socket reports Connected, a new socket bound to every local IPv4
                ' address on gport takes its place.
                gListeningSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

                ' Bind socket                
                gListeningSocket.Bind(onlyOneIPEndPoint)
                ' Backlog of pending connections; peers connect once per message, so several may
                ' queue while one is being handled.
                Dim backlog As Integer = 1000

                ' Listen for incomming connection                
                gListeningSocket.Listen(backlog)
            Else
                ' Listen is called without Bind here, so gListeningSocket must already be bound to
                ' gport.
                Dim backlog As Integer = 1000
                ' Listen for incomming connection                
                gListeningSocket.Listen(backlog)
            End If
            gListening = True
            gStopListening = False
            TextBox2.AppendText("Trwa nasłuchiwanie...." & vbNewLine)
            Dim listenthr As Threading.Thread
            ' A background thread lets the process exit without waiting for the blocking Accept to
            ' return.
            listenthr = New Threading.Thread(AddressOf ListenBackground)
            With listenthr
                .IsBackground = True

                .Name = "Nasłuchiwanie na porcie: " & gport 'For purpose of debugging, very optional.
            End With
            listenthr.Start()

        End If
    End Sub

    ''' <summary>
    ''' Accepts one connection at a time and serves it synchronously before accepting the next,
    ''' which fits the peers' pattern of one TCP connection per message. Setting gStopListening
    ''' alone does not end the loop while Accept blocks; StopListening makes one loopback connection
    ''' to unblock it.
    ''' </summary>
    Private Sub ListenBackground()

        Do While gStopListening = False
            'blocks until client requests connection            
            publicznyjedensocked = gListeningSocket.Accept()

            If publicznyjedensocked.Connected Then
                ReceiveBackground(publicznyjedensocked)
            End If

        Loop
        ' Closing here releases the port once the loop has ended.
        gListeningSocket.Close()
        gListening = False
    End Sub

    ''' <summary>
    ''' Reads one message with a single Receive of at most 1024 bytes and a 500 ms timeout, hands
    ''' the exact bytes to the UI thread, then sends the same bytes back. That echo is the reply
    ''' ConnectSendReceive waits for, so a sender only gets an answer after the message has been
    ''' applied here. A timeout, error or zero-byte read closes the socket and nothing is reported.
    ''' </summary>
    Private Sub ReceiveBackground(ByVal receiveSocket As Socket)
        Dim st_ReceiveTimeout_Milliseconds As Integer = 500
        receiveSocket.ReceiveTimeout = st_ReceiveTimeout_Milliseconds
        Dim receiveBuffer_bufferSize As Integer = 1024
        Dim receiveBuffer As Byte() = New Byte(receiveBuffer_bufferSize - 1) {}
        Dim nBytesReceived As Integer = 0

        Try
            nBytesReceived = receiveSocket.Receive(receiveBuffer, 0, receiveBuffer_bufferSize, SocketFlags.None)

        Catch ex As Exception
            ' An exception is thrown if the time taken to receive is more than ReceiveTimeOut.
            ' This includes timeout for cases where no data was ever available to be received.                
            If receiveSocket.Connected Then
                'only do this when we're connected
                receiveSocket.Close()
            End If
            Return
        End Try

        ' Receive returns 0 when the remote side has closed the connection without sending.
        If nBytesReceived < 1 OrElse receiveSocket.Connected = False Then
            'the other end closed the socket if Receive returns 0.                
            If receiveSocket.Connected Then
                receiveSocket.Close()
            End If
            Return
        End If

        ' Copy only the bytes received, for example 12 out of the 1024-byte buffer, so the decoder
        ' does not see trailing zero bytes.
        Dim entireBufferExactSize As Byte() = New Byte(nBytesReceived - 1) {}
        Array.Copy(receiveBuffer, entireBufferExactSize, nBytesReceived)

        Dim aFinishedData As SentOrReceivedData = Nothing
        aFinishedData.ActualBytes = entireBufferExactSize
        ' Invoke blocks this thread until the UI thread has processed the message, so the echo
        ' below follows the state change.
        ReportDoneReceiving_CrossThread(aFinishedData)

        Try
            ' The echo is the reply ConnectSendReceive receives; wyslijwiadomosc does not read it.
            receiveSocket.Send(entireBufferExactSize)
        Catch ex As Exception
            ' An exception is thrown if the time taken to send is more than SendTimeOut.
            If receiveSocket.Connected Then
                'only do this when we're connected
                receiveSocket.Close()
            End If
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Sets the stop flag, then opens and drops a loopback connection to gport so the Accept
    ''' blocked in ListenBackground returns and the loop sees the flag. Any exception is swallowed,
    ''' for example when the listening socket is already closed.
    ''' </summary>
    Private Sub StopListening()
        gStopListening = True
        'Make a remote end so that the listening thread unblocks.        
        Try
            Dim anyString As String = "127.0.0.1"
            Dim anyIPaddress As IPAddress = IPAddress.Parse(anyString)
            Dim onlyOneIPEndPoint As New IPEndPoint(anyIPaddress, gport)

            Using aRemoteSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                aRemoteSocket.Connect(onlyOneIPEndPoint)
            End Using
            gListeningSocket.Close()
        Catch ex As Exception
            'connect may throw if listening thread is already closed.        
        End Try
    End Sub
    ''' <summary>
    ''' Marshals a received message to the UI thread, since ReportDoneReceiving touches controls;
    ''' when already on the UI thread it calls it directly.
    ''' </summary>
    Private Sub ReportDoneReceiving_CrossThread(ByVal pArg As Object)
        If Me.InvokeRequired Then
            Me.Invoke(New ReportDoneReceiving_Delegate(AddressOf ReportDoneReceiving), New Object() {pArg})
            Return
        End If
        Me.ReportDoneReceiving(pArg)
    End Sub
    ''' <summary>
    ''' Decodes the bytes and dispatches on their content: an exact "%1" is a heartbeat and is
    ''' ignored; "7564#" and "7565#" carry the name of a panel chosen by the other side;
    ''' "@$%#$%9899#" ends the game by surrender; "@!!!!#" means the other side left; anything else
    ''' is chat text. Matching uses Contains, so any text holding a marker takes that marker's
    ''' branch, and the order of the tests decides between markers.
    ''' </summary>
    Private Sub ReportDoneReceiving(ByVal pArg As Object)
        Dim recData As SentOrReceivedData

        If pArg Is Nothing Then
            recData = New SentOrReceivedData
        Else
            recData = DirectCast(pArg, SentOrReceivedData)
        End If

        Dim receivedBytes As Byte() = recData.ActualBytes
        ' The char array is sized from the decoder's own count, so multi-byte input decodes in
        ' full.
        Dim receivedChars(kodowanieOdbioru.GetCharCount(receivedBytes, 0, receivedBytes.Length) - 1) As Char
        kodowanieOdbioru.GetChars(receivedBytes, 0, receivedBytes.Length, receivedChars, 0)
        Dim receivedString As New String(receivedChars)
        If receivedString = "%1" Then
            ' Nic nie rob i nie wypisuj
        ElseIf receivedString.Contains("7564#") Then
            'wybieranie przycisku przez drugiego gracza
            Dim podzielWiadomosc As String() = receivedString.Split("#"c)
            ' This marker is sent by the peer with serwerczynie False, so the dot is added for
            ' player 2.
            wybierz(podzielWiadomosc(1))
        ElseIf receivedString.Contains("7565#") Then
            Dim podzielWiadomosc As String() = receivedString.Split("#"c)
            ' Sent by the player-1 peer; the dot is added to player 1's list.
            wybierz2(podzielWiadomosc(1))
        ElseIf receivedString.Contains("@$%#$%9899#") Then
            ' The receiving side has won: the countdown stops and the overlay is centred over the
            ' board in the winner's colour, kolorGracz1 on the player-1 peer and kolorGracz2 on
            ' the other.
            Timer2.Stop()
            koniecgryPoddalsie = True
            Panel3.Location = New Point((Panel_glowny.Width - Panel3.Width) / 2, ((Panel_glowny.Height - Panel3.Height) / 2))
            Panel3.Visible = True
            Panel_glowny.Controls.Add(Panel3)
            If serwerczynie = False Then
                Label2.Text = "Gracz " & ksywkaPrzeciwnika & " poddał grę. Zwyciężyłeś!"
                Panel3.BackColor = kolorGracz2
                Me.BackColor = kolorGracz2
            Else
                Label2.Text = "Gracz " & ksywkaPrzeciwnika & " poddał grę. Zwyciężyłeś!"
                Panel3.BackColor = kolorGracz1
                Me.BackColor = kolorGracz1
            End If
            Panel3.BringToFront()
        ElseIf receivedString.Contains("@!!!!#") Then
            ' Stops the heartbeat and the listener and disables chat. The red LED image set below
            ' is what the close handler compares against when deciding whether to send its own
            ' leave message.
            Timer1.Stop()
            gStopListening = True
            StopListening()
            Button2.Enabled = False
            TextBox3.Enabled = False
            MessageBox.Show("Gracz " & ksywkaPrzeciwnika & " opuścił grę.")
            Panel5.BackgroundImage = My.Resources.ledCornerRed
        Else
            TextBox2.AppendText(receivedString & vbNewLine)
        End If
    End Sub
    ''' <summary>
    ''' Applies a player-2 move received from the network: finds the panel whose name matches, draws
    ''' a dot on it in kolorGracz2, disables it and runs the capture check. A name that matches no
    ''' panel, or one already disabled, is ignored, so a repeated or stale move has no effect.
    ''' </summary>
    Private Sub wybierz(ByVal teren As String)
        Dim dana As DoubleBufferPanel
        For i = 0 To listaLokalizacji.Count - 1
            For j = 0 To listaLokalizacji(i).Count - 1
                ' Names are unique, so at most one panel matches; the scan still covers the whole
                ' grid without stopping early.
                If listaLokalizacji(i)(j).Name = teren Then
                    dana = listaLokalizacji(i)(j)
                End If
            Next
        Next
        If dana Is Nothing OrElse dana.Enabled = False Then
            Return
        End If
        ' A 20 by 20 image with the grid cross and a 10-pixel disc centred at (10, 10), the same
        ' drawing used for every dot.
        bit = New Bitmap(20, 20)
        g = Graphics.FromImage(bit)
        listaKropekGracz2.Add(dana)
        Dim drawLines As New Pen(Color.FromArgb(191, 218, 229), 1)

        'Draw vertical and horizontal lines
        g.DrawLine(drawLines, 10, 0, 10, 20)
        g.DrawLine(drawLines, 0, 10, 20, 10)

        Dim MyBrush As New SolidBrush(kolorGracz2)

        'Draw the ellipse onto the graphics area
        g.FillEllipse(MyBrush, New Rectangle(5, 5, 10, 10))
        g.Dispose()
        drawLines.Dispose()
        MyBrush.Dispose()

        dana.BackgroundImage = bit
        dana.Enabled = False


        ' Runs with the shared gracz value, which both peers hold identically, so capture results
        ' and turn changes agree on both sides.
        testOkrazenia()
    End Sub
    ''' <summary>
    ''' Same as wybierz for a player-1 move received by the player-2 peer: the panel is added to
    ''' listaKropekGracz1 and drawn in kolorGracz1.
    ''' </summary>
    Private Sub wybierz2(ByVal teren As String)
        Dim dana As DoubleBufferPanel
        For i = 0 To listaLokalizacji.Count - 1
            For j = 0 To listaLokalizacji(i).Count - 1
                If listaLokalizacji(i)(j).Name = teren Then
                    dana = listaLokalizacji(i)(j)
                End If
            Next
        Next
        If dana Is Nothing OrElse dana.Enabled = False Then
            Return
        End If
        bit = New Bitmap(20, 20)
        g = Graphics.FromImage(bit)
        listaKropekGracz1.Add(dana)
        Dim drawLines As New Pen(Color.FromArgb(191, 218, 229), 1)

        'Draw vertical and horizontal lines
        g.DrawLine(drawLines, 10, 0, 10, 20)
        g.DrawLine(drawLines, 0, 10, 20, 10)

        Dim MyBrush As New SolidBrush(kolorGracz1)

        'Draw the ellipse onto the graphics area
        g.FillEllipse(MyBrush, New Rectangle(5, 5, 10, 10))
        g.Dispose()
        drawLines.Dispose()
        MyBrush.Dispose()

        dana.BackgroundImage = bit
        dana.Enabled = False


        testOkrazenia()
    End Sub
    Private Delegate Sub addProgressInvoker(ByVal val As Integer, ByVal progressba As ProgressBar)

    ''' <summary>
    ''' Sends a heartbeat first and only posts the chat line when the peer answered; the line is
    ''' also appended locally because wyslijwiadomosc does not read the peer's echo.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim odpowiedz As Byte() = ConnectSendReceive(Encoding.UTF8.GetBytes("%1"), adresIpKlienta, gport)
        ' Nothing means no reply within the timeouts, so the peer is treated as unreachable.
        If odpowiedz Is Nothing Then
            MessageBox.Show("Nastąpił problem z połączeniem.....")
        Else
            wyslijwiadomosc(mojaksywa & ": " & TextBox3.Text)
            TextBox2.AppendText(mojaksywa & ": " & TextBox3.Text & vbNewLine)
            TextBox3.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Sends over a fresh TCP connection to the peer without waiting for an answer: a failed
    ''' connection returns silently and the echoed reply is never read. IPAddress.Parse throws on a
    ''' malformed address, unlike the TryParse check in ConnectSendReceive.
    ''' </summary>
    Private Sub wyslijwiadomosc(msg As String)
        Dim target As System.Net.IPAddress = System.Net.IPAddress.Parse(adresIpKlienta)
        Dim targetNode As New System.Net.IPEndPoint(target, gport)
        Dim sendTimeout_Milliseconds As Integer = 500

        Using aSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Try
                aSocket.Connect(targetNode)
            Catch ex As Exception
                'makes no sense to continue after this exception as we're
                'not yet connected.                
                Return
            End Try
            If aSocket.Connected = False Then
                Return
            End If

            'Einai syndedemeno, mporei na stelnei.
            aSocket.SendTimeout = sendTimeout_Milliseconds
            aSocket.Send(kodowanieWysylania.GetBytes(msg))
            aSocket.ReceiveTimeout = sendTimeout_Milliseconds
        End Using
    End Sub

    ''' <summary>
    ''' Advances the bar by val, re-invoking itself on the bar's thread when called from the
    ''' background worker.
    ''' </summary>
    Private Sub addProgress(ByVal val As Integer, ByVal progressba As ProgressBar)
        If progressba.InvokeRequired Then
            progressba.Invoke(New addProgressInvoker(AddressOf addProgress), val, progressba)
        Else
            With progressba
                .Value += val
            End With
        End If
    End Sub
    ''' <summary>
    ''' Starts the listener before anything else so the peer can reach this side, draws the grid
    ''' lines into the board background, then builds the panels on BackgroundWorker1; play starts in
    ''' RunWorkerCompleted.
    ''' </summary>
    Private Sub GraSieciowa_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        startserver()
        Panel1.Location = New Point((Me.Width - Panel1.Width) / 2, ((Me.Height - Panel1.Height) / 2))
        ' One step per panel plus one: with 15 rows and 20 columns this is 19 * 24 + 1 = 457,
        ' while DoWork adds 456 steps.
        ProgressBar1.Maximum = (wysokosc + 4) * (szerokosc + 4) + 1
        Panel1.BackColor = Color.LightGray
        Dim myBitmap As New Bitmap(Panel_glowny.Width, Panel_glowny.Height)
        Dim g As Graphics = Graphics.FromImage(myBitmap)

        Dim myColor As Color = Color.FromArgb(191, 218, 229)

        Dim myPen As Pen = New Pen(myColor, 1.0F)
        ' Lines every 40 pixels pass through the panel centres, since a panel at column a sits at
        ' a * 40 + 30, is 20 wide, and so has its centre at a * 40 + 40.
        For a = 40 To Panel_glowny.Height Step 40
            g.DrawLine(myPen, 0, a, Panel_glowny.Width, a)
        Next
        For a = 40 To Panel_glowny.Width Step 40
            g.DrawLine(myPen, a, 0, a, Panel_glowny.Height)
        Next
        ' A positive time limit turns on the per-move countdown shown in Label4.
        If czasNaRuch > 0 Then
            granaczas = True
        End If
        Label4.Text = czasNaRuch
        BackgroundWorker1.RunWorkerAsync()
        Panel_glowny.BackgroundImage = myBitmap
        Me.BackColor = kolorGracz1
        Panel1.BackColor = Color.LightGray
    End Sub
    ''' <summary>
    ''' Builds szerokosc + 4 columns of wysokosc + 4 panels, from index -2 to one past the last
    ''' playable index, so every playable cell has two cells of margin on every side. Margin panels
    ''' are created disabled, so they never count as free cells or take clicks. Each panel is added
    ''' to the board through dodajPole on the UI thread and stored in listaLokalizacji by column.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        For a = -2 To szerokosc + 1
            Dim kolumna As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
            For b = -2 To wysokosc + 1
                Dim pan As New DoubleBufferPanel
                Dim bit As New Bitmap(20, 20)
                Dim g As Graphics
                g = Graphics.FromImage(bit)

                Dim drawLines As New Pen(Color.FromArgb(191, 218, 229), 1)

                'Draw vertical and horizontal lines
                g.DrawLine(drawLines, 10, 0, 10, 20)
                g.DrawLine(drawLines, 0, 10, 20, 10)
                With pan

                    ' Example: a = 3, b = 2 gives (150, 110) with centre (160, 120), on the
                    ' background grid lines; a = -2 gives x = -50, outside the visible board.
                    .Location = New Point(a * 40 + 30, b * 40 + 30)
                    .Size = New Size(20, 20)
                    .BackColor = Color.White
                    .BackgroundImageLayout = ImageLayout.Center
                    .BackgroundImage = bit
                    ' The name encodes column and row; it is the identifier sent to the peer and
                    ' the key every lookup in this class searches for.
                    .Name = "panL_^" & a.ToString & "^" & b.ToString & "^"
                    .Cursor = Cursors.Hand
                    AddHandler pan.Click, AddressOf pan_Click
                    ' Disables columns -2, -1, szerokosc and szerokosc + 1, and the same rows;
                    ' with the defaults the playable indexes are columns 0 to 19 and rows 0 to 14.
                    If a = -2 Or a = -1 Or b = -1 Or b = -2 Or a = szerokosc Or b = wysokosc Or a = szerokosc + 1 Or b = wysokosc + 1 Then
                        .Enabled = False
                    End If
                End With
                g.Dispose()
                addProgress(1, ProgressBar1)
                dodajPole(pan, Panel_glowny)
                kolumna.Add(pan)
            Next
            listaLokalizacji.Add(kolumna)
        Next
    End Sub

    Private Delegate Sub dodajPoleInvoker(ByVal pole As DoubleBufferPanel, ByVal plansza As DoubleBufferPanel)

    ''' <summary>
    ''' Adds a panel to the board on the board's own thread, re-invoking itself when called from the
    ''' background worker.
    ''' </summary>
    Private Sub dodajPole(ByVal pole As DoubleBufferPanel, ByVal plansza As DoubleBufferPanel)
        If plansza.InvokeRequired Then
            plansza.Invoke(New dodajPoleInvoker(AddressOf dodajPole), pole, plansza)
        Else
            plansza.Controls.Add(pole)
        End If
    End Sub
    ''' <summary>
    ''' Runs on the UI thread once the board exists. The player-2 peer keeps sending "9991#" until
    ''' the player-1 peer echoes it, so play starts only after both sides are listening; the loop
    ''' has no limit and holds the UI thread while it waits. On the receiving side this message
    ''' matches no marker and falls to the chat branch.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        Panel_glowny.Enabled = True
        Panel4.Visible = False
        If serwerczynie = False Then
            Dim odpowiedz As Byte()
            odpowiedz = ConnectSendReceive(kodowanieWysylania.GetBytes("9991#"), adresIpKlienta, gport)

            ' A zero-length reply also counts as failure, so the loop continues until real bytes
            ' come back.
            Do While odpowiedz Is Nothing OrElse odpowiedz.Length <= 0
                odpowiedz = ConnectSendReceive(kodowanieWysylania.GetBytes("9991#"), adresIpKlienta, gport)
            Loop
        End If
        If granaczas = True Then
            Timer2.Start()
        End If
        Panel5.Visible = True
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Opens a TCP connection, sends the bytes, and waits up to 500 ms for one reply of at most
    ''' 1024 bytes. Returns Nothing for an empty or unparsable address, a failed connect or a
    ''' receive timeout, and otherwise the exact bytes read. Callers use a result other than Nothing
    ''' as proof that the peer is reachable.
    ''' </summary>
    Private Function ConnectSendReceive(ByVal pSendData As Byte(), ByVal pIp As String, ByVal pPort As Integer) As Byte()
        If String.IsNullOrEmpty(pIp) Then
            Return Nothing
        End If

        Dim targetIp As IPAddress = Nothing
        If Not IPAddress.TryParse(pIp, targetIp) Then
            Return Nothing
        End If

        Dim targetNode As New System.Net.IPEndPoint(targetIp, pPort)
        Dim sendTimeout_Milliseconds As Integer = 500

        Dim receiveBuffer_bufferSize As Integer = 1024

        Dim receiveData As Byte() = Nothing

        Using aSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Try
                aSocket.Connect(targetNode)
            Catch ex As Exception
                'makes no sense to continue after this exception as we're
                'not yet connected.                
                Return Nothing
            End Try
            If aSocket.Connected = False Then
                Return Nothing
            End If

            'We're connected and we can now send and receive.

            aSocket.SendTimeout = sendTimeout_Milliseconds
            aSocket.Send(pSendData)

            aSocket.ReceiveTimeout = sendTimeout_Milliseconds
            Dim receiveBuffer As Byte() = New Byte(receiveBuffer_bufferSize - 1) {}
            Dim nBytesReceived As Integer = 0
            Try

                nBytesReceived = aSocket.Receive(receiveBuffer, 0, receiveBuffer_bufferSize, SocketFlags.None)

            Catch ex As Exception
                ' An exception is thrown if the time taken to receive is more than ReceiveTimeOut.
                ' This includes timeout for cases where no data was ever available to be received.                
                Return Nothing
            End Try

            ' With 0 bytes received this yields New Byte(-1), an empty array rather than Nothing.
            receiveData = New Byte(nBytesReceived - 1) {}
            Array.Copy(receiveBuffer, receiveData, nBytesReceived)
        End Using

        Return receiveData
    End Function

    ''' <summary>
    ''' Handles a click on a board cell: checks the peer with a heartbeat, then places a dot only if
    ''' the game was not surrendered and it is this peer's turn. That means player 1 when gracz and
    ''' serwerczynie are both True, and player 2 when both are False. The move is sent to the peer
    ''' before the capture check, and the peer applies it with wybierz or wybierz2.
    ''' </summary>
    Public Sub pan_Click(sender As Object, e As EventArgs)

        ' With no answer the move is not made, so neither side's board changes.
        Dim odpowiedz As Byte() = ConnectSendReceive(Encoding.UTF8.GetBytes("%1"), adresIpKlienta, gport)
        If odpowiedz Is Nothing Then
            MessageBox.Show("Nastąpił problem z połączeniem.....")
        Else

            If koniecgryPoddalsie = False Then

                If gracz = True Then
                    If serwerczynie = True Then
                        bit = New Bitmap(20, 20)
                        g = Graphics.FromImage(bit)
                        listaKropekGracz1.Add(CType(sender, Panel))
                        Dim drawLines As New Pen(Color.FromArgb(191, 218, 229), 1)

                        'Draw vertical and horizontal lines
                        g.DrawLine(drawLines, 10, 0, 10, 20)
                        g.DrawLine(drawLines, 0, 10, 20, 10)

                        Dim MyBrush As New SolidBrush(kolorGracz1)

                        'Draw the ellipse onto the graphics area
                        g.FillEllipse(MyBrush, New Rectangle(5, 5, 10, 10))
                        g.Dispose()
                        drawLines.Dispose()
                        MyBrush.Dispose()

                        CType(sender, Panel).BackgroundImage = bit
                        ' Disabling the panel blocks a second click and removes it from the count
                        ' of free cells.
                        CType(sender, Panel).Enabled = False

                        ' The receiving player-2 peer routes this marker to wybierz2.
                        wyslijwiadomosc("7565#" & CType(sender, Panel).Name)

                        testOkrazenia()
                    End If

                Else
                    If serwerczynie = False Then
                        bit = New Bitmap(20, 20)
                        g = Graphics.FromImage(bit)

                        listaKropekGracz2.Add(CType(sender, Panel))

                        Dim drawLines As New Pen(Color.FromArgb(191, 218, 229), 1)

                        'Draw vertical and horizontal lines
                        g.DrawLine(drawLines, 10, 0, 10, 20)
                        g.DrawLine(drawLines, 0, 10, 20, 10)

                        Dim MyBrush As New SolidBrush(kolorGracz2)

                        'Draw the ellipse onto the graphics area
                        g.FillEllipse(MyBrush, New Rectangle(5, 5, 10, 10))
                        g.Dispose()
                        drawLines.Dispose()
                        MyBrush.Dispose()

                        CType(sender, Panel).BackgroundImage = bit
                        CType(sender, Panel).Enabled = False
                        ' The player-1 peer routes this marker to wybierz.
                        wyslijwiadomosc("7564#" & CType(sender, Panel).Name)
                        testOkrazenia()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts enabled panels and shows the count in the title bar; when none are left, it decides
    ''' the result by comparing how many cells each player has enclosed. The winner's nickname
    ''' depends on serwerczynie: player 1 is mojaksywa on the player-1 peer and ksywkaPrzeciwnika on
    ''' the other.
    ''' </summary>
    Private Sub kONIECGRY()
        Dim sumaAktywnych As Integer = 0
        For a = 0 To listaLokalizacji.Count - 1
            For b = 0 To listaLokalizacji(a).Count - 1
                If listaLokalizacji(a)(b).Enabled = True Then
                    sumaAktywnych = sumaAktywnych + 1
                End If
            Next
        Next
        Me.Text = "Dostępne pola: " & sumaAktywnych.ToString
        ' Example: 0 free cells, with 12 cells enclosed by player 1 and 9 by player 2, means
        ' player 1 wins; equal counts give a draw.
        If sumaAktywnych = 0 Then 'test na wygrana
            If listazlapaneGracz1.Count > listazlapaneGracz2.Count Then
                Panel3.Location = New Point((Panel_glowny.Width - Panel3.Width) / 2, ((Panel_glowny.Height - Panel3.Height) / 2))
                Panel3.Visible = True
                Panel_glowny.Controls.Add(Panel3)
                If serwerczynie = True Then
                    Label2.Text = "Zwyciężył gracz " & mojaksywa & "!"
                Else
                    Label2.Text = "Zwyciężył gracz " & ksywkaPrzeciwnika & " !"
                End If

                Panel2.BackColor = kolorGracz1
                Panel3.BackColor = kolorGracz1
                Panel3.BringToFront()

            ElseIf listazlapaneGracz1.Count < listazlapaneGracz2.Count Then
                Panel3.Location = New Point((Panel_glowny.Width - Panel3.Width) / 2, ((Panel_glowny.Height - Panel3.Height) / 2))
                Panel3.Visible = True
                Panel_glowny.Controls.Add(Panel3)
                If serwerczynie = False Then
                    Label2.Text = "Zwyciężył gracz " & mojaksywa & "!"
                Else
                    Label2.Text = "Zwyciężył gracz " & ksywkaPrzeciwnika & " !"
                End If

                Panel2.BackColor = kolorGracz2
                Panel3.BackColor = kolorGracz2
                Panel3.BringToFront()
            Else
                Panel3.Location = New Point((Panel_glowny.Width - Panel3.Width) / 2, ((Panel_glowny.Height - Panel3.Height) / 2))
                Panel3.Visible = True
                Panel_glowny.Controls.Add(Panel3)
                Label2.Text = "Remis!"
                Panel2.BackColor = Color.LightGray
                Panel3.BackColor = Color.LightGray
                Panel3.BringToFront()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Capture check after each move by the player that gracz marks. It collects the empty cells
    ''' next to any dot (brzegi), then the strips of cells reachable in straight lines from each
    ''' board edge before hitting such a cell (freedomPoints). It groups the opponent's dots by
    ''' orthogonal contact and keeps only the groups Edycjagrup finds enclosed. Each kept cell
    ''' becomes captured by the mover and is disabled, and opponent dots in it become the mover's.
    ''' If nothing was captured the turn passes; either way the end check runs and the countdown
    ''' restarts.
    ''' </summary>
    Private Sub testOkrazenia()
        Dim listaBrzegowa As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
        If (listaKropekGracz1.Count <> 0) Then
            listaBrzegowa.AddRange(brzegi(listaKropekGracz1))
        End If
        If (listaKropekGracz2.Count <> 0) Then
            listaBrzegowa.AddRange(brzegi(listaKropekGracz2))
        End If
        Dim Listastrefowa As List(Of List(Of DoubleBufferPanel)) = freedomPoints(listaBrzegowa)
        Dim grupy As List(Of List(Of DoubleBufferPanel))
        If gracz = True Then
            ' When player 1 moves, player 2's dots are the candidates for capture, and player 1's
            ' dots are the walls Edycjagrup cannot grow through.
            grupy = grupuj(listaKropekGracz2)
            grupy = Edycjagrup(listaKropekGracz1, grupy, listaBrzegowa, Listastrefowa)
            For a = 0 To grupy.Count - 1
                ' Lines are drawn before the group's dots move to the mover's list, so rysujLinie
                ' still sees only the walls as the mover's dots.
                rysujLinie(grupy(a), listaKropekGracz1, listazlapaneGracz1)
                For b = 0 To grupy(a).Count - 1

                    ' A cell enclosed again by a later capture is counted once.
                    If listazlapaneGracz1.Contains(grupy(a)(b)) = False Then
                        listazlapaneGracz1.Add(grupy(a)(b))
                        grupy(a)(b).Enabled = False
                        ' Moving the dot to the capturer's list lets it act as a wall for later
                        ' enclosures and takes it out of player 2's candidates.
                        If listaKropekGracz2.IndexOf(grupy(a)(b)) <> -1 Then
                            listaKropekGracz2.RemoveAt(listaKropekGracz2.IndexOf(grupy(a)(b)))
                            listaKropekGracz1.Add(grupy(a)(b))
                        End If


                    End If
                Next
            Next
            ' No enclosure, so the turn passes to player 2 and the form background switches to
            ' that colour; after a capture gracz stays True and player 1 moves again.
            If grupy.Count <= 0 Then
                gracz = False
                Me.BackColor = kolorGracz2

            End If

            kONIECGRY()
            ' Each move restarts the countdown from the full limit.
            If granaczas = True Then
                Label4.Text = czasNaRuch
                Timer2.Start()
            End If
        Else

            ' Mirror of the branch above for a player-2 move: player 1's dots are the candidates
            ' and player 2's dots are the walls.
            grupy = grupuj(listaKropekGracz1)
            grupy = Edycjagrup(listaKropekGracz2, grupy, listaBrzegowa, Listastrefowa)
            For a = 0 To grupy.Count - 1
                rysujLinie(grupy(a), listaKropekGracz2, listazlapaneGracz2)
                For b = 0 To grupy(a).Count - 1
                    If listazlapaneGracz2.Contains(grupy(a)(b)) = False Then
                        grupy(a)(b).Enabled = False
                        listazlapaneGracz2.Add(grupy(a)(b))
                        If listaKropekGracz1.IndexOf(grupy(a)(b)) <> -1 Then
                            listaKropekGracz1.RemoveAt(listaKropekGracz1.IndexOf(grupy(a)(b)))
                            listaKropekGracz2.Add(grupy(a)(b))
                        End If
                    End If
                Next
            Next
            ' No capture, so the turn goes back to player 1.
            If grupy.Count <= 0 Then
                gracz = True
                Me.BackColor = kolorGracz1

            End If

            kONIECGRY()
            If granaczas = True Then
                Label4.Text = czasNaRuch
                Timer2.Start()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Outlines one captured group in the mover's colour. For each cell in the group it collects
    ''' the mover's dots orthogonally next to it; for each of those not already inside an earlier
    ''' capture, it links to every other such dot among its eight neighbours. Each link is drawn as
    ''' a 2-pixel line between panel centres (location plus 10) with discs at both ends, the two
    ''' panels are hidden so the drawing underneath shows, and the links are appended to the class
    ''' list so Paint can redraw them.
    ''' </summary>
    Private Sub rysujLinie(ByRef pane As List(Of DoubleBufferPanel), ByRef listagracza As List(Of DoubleBufferPanel), ByRef listazlapanych As List(Of DoubleBufferPanel))
        ' This local list hides the field of the same name; only this call's new links go into it,
        ' and they are appended to the field at the end.
        Dim listaLiniwszystkich As List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color)) = New List(Of Tuple(Of DoubleBufferPanel, DoubleBufferPanel, Color))
        Dim kolor As Color
        If gracz = True Then
            kolor = kolorGracz1
        Else
            kolor = kolorGracz2
        End If
        ' Drawing goes straight onto the board surface and lasts only until the next repaint; the
        ' Paint handler restores it.
        Dim g As Graphics = Panel_glowny.CreateGraphics()
        ' Removes duplicate cells so each is looked up only once.
        Dim panelegrupy As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
        For a = 0 To pane.Count - 1
            If Not panelegrupy.Contains(pane(a)) Then
                panelegrupy.Add(pane(a))
            End If
        Next

        Dim panelesasiadujace As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
        Dim a1 As Integer
        Dim a2 As Integer
        For i = 0 To panelegrupy.Count - 1
            a1 = 0
            a2 = 0
            For j = 0 To listaLokalizacji.Count - 1
                For k = 0 To listaLokalizacji(j).Count - 1
                    If listaLokalizacji(j)(k).Name = panelegrupy(i).Name Then
                        a1 = j
                        a2 = k
                    End If
                Next
            Next
            ' Only the four orthogonal neighbours are checked here; a dot next to two group cells
            ' appears twice in the list.
            If (listagracza.Contains(listaLokalizacji(a1 - 1)(a2))) Then
                panelesasiadujace.Add(listaLokalizacji(a1 - 1)(a2))
            End If
            If (listagracza.Contains(listaLokalizacji(a1 + 1)(a2))) Then
                panelesasiadujace.Add(listaLokalizacji(a1 + 1)(a2))
            End If
            If (listagracza.Contains(listaLokalizacji(a1)(a2 + 1))) Then
                panelesasiadujace.Add(listaLokalizacji(a1)(a2 + 1))
            End If
            If (listagracza.Contains(listaLokalizacji(a1)(a2 - 1))) Then
                panelesasiadujace.Add(listaLokalizacji(a1)(a2 - 1))

            End If
        Next


        For i = 0 To panelesasiadujace.Count - 1
            ' Dots already inside an earlier capture by the mover are skipped, so they are not
            ' linked again.
            If listazlapanych.Contains(panelesasiadujace(i)) = False Then
                a1 = 0
                a2 = 0

                For j = 0 To listaLokalizacji.Count - 1
                    For k = 0 To listaLokalizacji(j).Count - 1
                        If listaLokalizacji(j)(k).Name = panelesasiadujace(i).Name Then
                            a1 = j
                            a2 = k
                        End If
                    Next
                Next
                ' Diagonal neighbours are checked too, so walls that touch only at corners are
                ' still joined, by a diagonal line.
                If panelesasiadujace.Contains(listaLokalizacji(a1 - 1)(a2)) And listazlapanych.Contains(listaLokalizacji(a1 - 1)(a2)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1 - 1)(a2), kolor))

                End If
                If panelesasiadujace.Contains(listaLokalizacji(a1 + 1)(a2)) And listazlapanych.Contains(listaLokalizacji(a1 + 1)(a2)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1 + 1)(a2), kolor))

                End If
                If panelesasiadujace.Contains(listaLokalizacji(a1)(a2 + 1)) And listazlapanych.Contains(listaLokalizacji(a1)(a2 + 1)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1)(a2 + 1), kolor))

                End If
                If panelesasiadujace.Contains(listaLokalizacji(a1)(a2 - 1)) And listazlapanych.Contains(listaLokalizacji(a1)(a2 - 1)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1)(a2 - 1), kolor))

                End If
                If panelesasiadujace.Contains(listaLokalizacji(a1 - 1)(a2 - 1)) And listazlapanych.Contains(listaLokalizacji(a1 - 1)(a2 - 1)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1 - 1)(a2 - 1), kolor))

                End If
                If panelesasiadujace.Contains(listaLokalizacji(a1 + 1)(a2 + 1)) And listazlapanych.Contains(listaLokalizacji(a1 + 1)(a2 + 1)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1 + 1)(a2 + 1), kolor))

                End If
                If panelesasiadujace.Contains(listaLokalizacji(a1 - 1)(a2 + 1)) And listazlapanych.Contains(listaLokalizacji(a1 - 1)(a2 + 1)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1 - 1)(a2 + 1), kolor))

                End If

                If panelesasiadujace.Contains(listaLokalizacji(a1 + 1)(a2 - 1)) And listazlapanych.Contains(listaLokalizacji(a1 + 1)(a2 - 1)) = False Then
                    listaLiniwszystkich.Add(Tuple.Create(panelesasiadujace(i), listaLokalizacji(a1 + 1)(a2 - 1), kolor))

                End If

            End If
        Next

        ' Hiding the two panels and calling Update repaints the board under them before the line
        ' is drawn on top.
        For i = 0 To listaLiniwszystkich.Count - 1
            listaLiniwszystkich(i).Item1.Visible = False
            listaLiniwszystkich(i).Item2.Visible = False
            Panel_glowny.Update()
            Dim myPen As Pen = New Pen(kolor, 2.0F)
            g.DrawLine(myPen, listaLiniwszystkich(i).Item1.Location.X + 10, listaLiniwszystkich(i).Item1.Location.Y + 10, listaLiniwszystkich(i).Item2.Location.X + 10, listaLiniwszystkich(i).Item2.Location.Y + 10)
            Dim MyBrush As New SolidBrush(kolor)
            g.FillEllipse(MyBrush, New Rectangle(listaLiniwszystkich(i).Item1.Location.X + 5, listaLiniwszystkich(i).Item1.Location.Y + 5, 10, 10))
            g.FillEllipse(MyBrush, New Rectangle(listaLiniwszystkich(i).Item2.Location.X + 5, listaLiniwszystkich(i).Item2.Location.Y + 5, 10, 10))
            myPen.Dispose()
            MyBrush.Dispose()

        Next
        g.Dispose()
        ' Me. is needed to reach the field, because the local of the same name hides it.
        Me.listaLiniwszystkich.AddRange(listaLiniwszystkich)

    End Sub

    ''' <summary>
    ''' Grows each candidate group outward until it either touches an outside strip, in which case
    ''' it is dropped, or can grow no further, in which case it stays as an enclosed region. The
    ''' first argument holds the dots that act as walls: growth adds every orthogonal neighbour not
    ''' in it. The outer loop repeats passes until a pass adds nothing or no groups remain; groups
    ''' are scanned from the end so RemoveAt does not shift the ones still to visit.
    ''' </summary>
    Private Function Edycjagrup(ByRef listaprzeciwnika As List(Of DoubleBufferPanel), ByRef grupy As List(Of List(Of DoubleBufferPanel)), ByRef listaBrzegowa As List(Of DoubleBufferPanel), ByRef Listastrefowa As List(Of List(Of DoubleBufferPanel))) As List(Of List(Of DoubleBufferPanel))
        Dim zmianyPodczasPetli As Boolean = False
        While True
            zmianyPodczasPetli = False
            For gr = grupy.Count - 1 To 0 Step -1
                For p = 0 To grupy(gr).Count - 1
                    Dim wspolrzednax As Integer = 0
                    Dim wspolrzednay As Integer = 0
                    For i = 0 To listaLokalizacji.Count - 1
                        For j = 0 To listaLokalizacji(i).Count - 1
                            If listaLokalizacji(i)(j).Name = grupy(gr)(p).Name Then
                                wspolrzednax = i
                                wspolrzednay = j
                            End If
                        Next
                    Next
                    Dim dostepne As Boolean = True
                    For stref = 0 To Listastrefowa.Count - 1
                        ' A group cell with an orthogonal neighbour in any outside strip means the
                        ' group reaches open board, so it is not enclosed.
                        If Listastrefowa(stref).Contains(listaLokalizacji(wspolrzednax - 1)(wspolrzednay)) Or Listastrefowa(stref).Contains(listaLokalizacji(wspolrzednax + 1)(wspolrzednay)) Or Listastrefowa(stref).Contains(listaLokalizacji(wspolrzednax)(wspolrzednay - 1)) Or Listastrefowa(stref).Contains(listaLokalizacji(wspolrzednax)(wspolrzednay + 1)) Then
                            dostepne = False
                            grupy.RemoveAt(gr)
                            Exit For
                        End If
                    Next

                    If dostepne = True Then
                        If listaBrzegowa.Contains(listaLokalizacji(wspolrzednax - 1)(wspolrzednay)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax - 1)(wspolrzednay)) Then
                            grupy(gr).Add(listaLokalizacji(wspolrzednax - 1)(wspolrzednay))
                            zmianyPodczasPetli = True
                        Else
                            If Not listaprzeciwnika.Contains(listaLokalizacji(wspolrzednax - 1)(wspolrzednay)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax - 1)(wspolrzednay)) Then
                                grupy(gr).Add(listaLokalizacji(wspolrzednax - 1)(wspolrzednay))
                                zmianyPodczasPetli = True
                            End If
                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(wspolrzednax + 1)(wspolrzednay)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax + 1)(wspolrzednay)) Then
                            grupy(gr).Add(listaLokalizacji(wspolrzednax + 1)(wspolrzednay))
                            zmianyPodczasPetli = True
                        Else
                            If Not listaprzeciwnika.Contains(listaLokalizacji(wspolrzednax + 1)(wspolrzednay)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax + 1)(wspolrzednay)) Then
                                grupy(gr).Add(listaLokalizacji(wspolrzednax + 1)(wspolrzednay))
                                zmianyPodczasPetli = True
                            End If
                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(wspolrzednax)(wspolrzednay + 1)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax)(wspolrzednay + 1)) Then
                            grupy(gr).Add(listaLokalizacji(wspolrzednax)(wspolrzednay + 1))
                            zmianyPodczasPetli = True
                        Else
                            If Not listaprzeciwnika.Contains(listaLokalizacji(wspolrzednax)(wspolrzednay + 1)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax)(wspolrzednay + 1)) Then
                                grupy(gr).Add(listaLokalizacji(wspolrzednax)(wspolrzednay + 1))
                                zmianyPodczasPetli = True
                            End If
                        End If
                        If listaBrzegowa.Contains(listaLokalizacji(wspolrzednax)(wspolrzednay - 1)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax)(wspolrzednay - 1)) Then
                            grupy(gr).Add(listaLokalizacji(wspolrzednax)(wspolrzednay - 1))
                            zmianyPodczasPetli = True
                        Else
                            If Not listaprzeciwnika.Contains(listaLokalizacji(wspolrzednax)(wspolrzednay - 1)) And Not grupy(gr).Contains(listaLokalizacji(wspolrzednax)(wspolrzednay - 1)) Then
                                grupy(gr).Add(listaLokalizacji(wspolrzednax)(wspolrzednay - 1))
                                zmianyPodczasPetli = True
                            End If
                        End If

                    Else
                        Exit For
                    End If
                Next
            Next
            If grupy.Count = 0 Then
                Exit While
            End If
            ' A full pass with no growth means every remaining group is closed off by walls.
            ' Example: a lone opponent dot at column 5, row 5 with the mover's dots on all four
            ' sides adds no neighbour, and the strips stop at the empty cells around those walls,
            ' so the group survives and is captured.
            If zmianyPodczasPetli = False Then
                Exit While
            End If
        End While
        Return grupy
    End Function

    ''' <summary>
    ''' Splits a player's dots into groups that touch orthogonally. Each dot not yet in a group
    ''' starts a group with its four direct neighbours that are also that player's dots; a merge
    ''' pass then joins any two groups sharing a dot and removes the emptied ones. Example: dots at
    ''' columns 3, 4 and 5 of one row give groups {3, 4} and {5, 4}; the merge finds 4 in both and
    ''' leaves one group of three.
    ''' </summary>
    Private Function grupuj(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of List(Of DoubleBufferPanel))
        Dim grupa As List(Of List(Of DoubleBufferPanel)) = New List(Of List(Of DoubleBufferPanel))
        For i = 0 To listagracza.Count - 1
            Dim DoUsuniecia As Boolean = True
            For gr = 0 To grupa.Count - 1
                If grupa(gr).Contains(listagracza(i)) Then
                    DoUsuniecia = False
                    Exit For
                End If
            Next
            If DoUsuniecia = True Then

                Dim listawTestach1 As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
                listawTestach1.Add(listagracza(i))
                Dim a1 As Integer = 0
                Dim a2 As Integer = 0
                For j = 0 To listaLokalizacji.Count - 1
                    For k = 0 To listaLokalizacji(j).Count - 1
                        If listaLokalizacji(j)(k).Name = listagracza(i).Name Then
                            a1 = j
                            a2 = k
                        End If
                    Next
                Next

                If listawTestach1.Contains(listaLokalizacji(a1 - 1)(a2)) = False And listagracza.Contains(listaLokalizacji(a1 - 1)(a2)) = True Then
                    listawTestach1.Add(listaLokalizacji(a1 - 1)(a2))
                End If

                If listawTestach1.Contains(listaLokalizacji(a1 + 1)(a2)) = False And listagracza.Contains(listaLokalizacji(a1 + 1)(a2)) = True Then
                    listawTestach1.Add(listaLokalizacji(a1 + 1)(a2))
                End If

                If listawTestach1.Contains(listaLokalizacji(a1)(a2 + 1)) = False And listagracza.Contains(listaLokalizacji(a1)(a2 + 1)) = True Then
                    listawTestach1.Add(listaLokalizacji(a1)(a2 + 1))
                End If

                If listawTestach1.Contains(listaLokalizacji(a1)(a2 - 1)) = False And listagracza.Contains(listaLokalizacji(a1)(a2 - 1)) = True Then
                    listawTestach1.Add(listaLokalizacji(a1)(a2 - 1))

                End If
                grupa.Add(listawTestach1)
            End If

        Next

        ' Merged-away groups are cleared rather than removed, so the indexes of this loop stay
        ' valid.
        For gr1 = 0 To grupa.Count - 1
            For pan = 0 To grupa(gr1).Count - 1

                Dim paneltest1 As DoubleBufferPanel = grupa(gr1)(pan)
                For gr2 = 0 To grupa.Count - 1

                    If gr2 <> gr1 And grupa(gr2).Contains(paneltest1) Then
                        grupa(gr1).AddRange(grupa(gr2))
                        grupa(gr2).Clear()
                    End If
                Next
            Next
        Next

        ' Runs backwards so RemoveAt leaves the indexes still to visit unchanged.
        For i = grupa.Count - 1 To 0 Step -1
            If grupa(i).Count = 0 Then
                grupa.RemoveAt(i)
            End If
        Next

        Return grupa
    End Function
    ''' <summary>
    ''' Builds the outside strips: for every column, scanning from the bottom and again from the
    ''' top, and for every row, scanning from the right and again from the left, it collects cells
    ''' until the first cell in the given frontier list and stops there. A column or row with no
    ''' frontier cell is collected whole, for example all 19 cells of a column with the default
    ''' sizes. Edycjagrup treats any cell in these strips as open board.
    ''' </summary>
    Private Function freedomPoints(ByRef Sasiadujace As List(Of DoubleBufferPanel)) As List(Of List(Of DoubleBufferPanel))
        Dim grupy As List(Of List(Of DoubleBufferPanel)) = New List(Of List(Of DoubleBufferPanel))
        ' The outer index is the column and the inner index the row, matching the order in which
        ' DoWork filled the grid.
        Dim liczbaWierszy As Integer = listaLokalizacji(0).Count
        Dim liczbaKolumn As Integer = listaLokalizacji.Count
        For a = liczbaKolumn - 1 To 0 Step -1
            Dim kolumna As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
            For b = liczbaWierszy - 1 To 0 Step -1

                If Sasiadujace.Contains(listaLokalizacji(a)(b)) = False Then
                    kolumna.Add(listaLokalizacji(a)(b))
                Else
                    Exit For
                End If
            Next
            grupy.Add(kolumna)
        Next
        For a = 0 To liczbaKolumn - 1
            Dim kolumna As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
            For b = 0 To liczbaWierszy - 1
                If Sasiadujace.Contains(listaLokalizacji(a)(b)) = False Then
                    kolumna.Add(listaLokalizacji(a)(b))
                Else
                    Exit For
                End If
            Next
            grupy.Add(kolumna)
        Next
        For a = liczbaWierszy - 1 To 0 Step -1
            Dim kolumna As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
            For b = liczbaKolumn - 1 To 0 Step -1

                If Sasiadujace.Contains(listaLokalizacji(b)(a)) = False Then
                    kolumna.Add(listaLokalizacji(b)(a))
                Else
                    Exit For
                End If
            Next
            grupy.Add(kolumna)
            If a = liczbaKolumn Then
                Exit For
            End If
        Next

        For a = 0 To liczbaWierszy - 1
            Dim kolumna As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
            For b = 0 To liczbaKolumn - 1
                If Sasiadujace.Contains(listaLokalizacji(b)(a)) = False Then
                    kolumna.Add(listaLokalizacji(b)(a))
                Else
                    Exit For
                End If
            Next
            grupy.Add(kolumna)
            If a = liczbaKolumn Then
                Exit For
            End If
        Next
        Return grupy
    End Function
    ''' <summary>
    ''' Returns the empty cells next to the given dots: for each dot, each of its four orthogonal
    ''' neighbours that is not a dot of either player is added once. Margin cells are included too,
    ''' since they can never hold a dot.
    ''' </summary>
    Private Function brzegi(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel)
        Dim listaBrzegowa As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
        For c = 0 To listagracza.Count - 1
            Dim a1 As Integer = 0
            Dim a2 As Integer = 0
            For j = 0 To listaLokalizacji.Count - 1
                For k = 0 To listaLokalizacji(j).Count - 1
                    If listaLokalizacji(j)(k).Name = listagracza(c).Name Then
                        a1 = j
                        a2 = k
                    End If
                Next
            Next
            If listaBrzegowa.Contains(listaLokalizacji(a1 - 1)(a2)) = False And listaKropekGracz1.Contains(listaLokalizacji(a1 - 1)(a2)) = False And listaKropekGracz2.Contains(listaLokalizacji(a1 - 1)(a2)) = False Then
                listaBrzegowa.Add(listaLokalizacji(a1 - 1)(a2))
            End If
            If listaBrzegowa.Contains(listaLokalizacji(a1 + 1)(a2)) = False And listaKropekGracz1.Contains(listaLokalizacji(a1 + 1)(a2)) = False And listaKropekGracz2.Contains(listaLokalizacji(a1 + 1)(a2)) = False Then
                listaBrzegowa.Add(listaLokalizacji(a1 + 1)(a2))
            End If
            If listaBrzegowa.Contains(listaLokalizacji(a1)(a2 + 1)) = False And listaKropekGracz1.Contains(listaLokalizacji(a1)(a2 + 1)) = False And listaKropekGracz2.Contains(listaLokalizacji(a1)(a2 + 1)) = False Then
                listaBrzegowa.Add(listaLokalizacji(a1)(a2 + 1))
            End If
            If listaBrzegowa.Contains(listaLokalizacji(a1)(a2 - 1)) = False And listaKropekGracz1.Contains(listaLokalizacji(a1)(a2 - 1)) = False And listaKropekGracz2.Contains(listaLokalizacji(a1)(a2 - 1)) = False Then
                listaBrzegowa.Add(listaLokalizacji(a1)(a2 - 1))
            End If
        Next
        Return listaBrzegowa
    End Function

    ''' <summary>
    ''' Redraws every stored outline link in its own colour whenever the board repaints, so lines
    ''' drawn earlier through CreateGraphics come back after the board is covered or resized.
    ''' </summary>
    Private Sub Panel_glowny_Paint(sender As Object, e As PaintEventArgs) Handles Panel_glowny.Paint
        Dim g As Graphics = e.Graphics
        For i = 0 To listaLiniwszystkich.Count - 1
            listaLiniwszystkich(i).Item1.Visible = False
            listaLiniwszystkich(i).Item2.Visible = False
            Panel_glowny.Update()
            Dim myPen As Pen = New Pen(listaLiniwszystkich(i).Item3, 2.0F)
            g.DrawLine(myPen, listaLiniwszystkich(i).Item1.Location.X + 10, listaLiniwszystkich(i).Item1.Location.Y + 10, listaLiniwszystkich(i).Item2.Location.X + 10, listaLiniwszystkich(i).Item2.Location.Y + 10)
            Dim MyBrush As New SolidBrush(listaLiniwszystkich(i).Item3)
            g.FillEllipse(MyBrush, New Rectangle(listaLiniwszystkich(i).Item1.Location.X + 5, listaLiniwszystkich(i).Item1.Location.Y + 5, 10, 10))
            g.FillEllipse(MyBrush, New Rectangle(listaLiniwszystkich(i).Item2.Location.X + 5, listaLiniwszystkich(i).Item2.Location.Y + 5, 10, 10))
            myPen.Dispose()
            MyBrush.Dispose()

        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Stops the heartbeat, tells the peer this side is leaving unless the LED already shows the
    ''' peer gone, shuts the listener down so its port is released, and shows the menu form again.
    ''' </summary>
    Private Sub GraSieciowa_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Stop()
        ' If the peer already announced leaving, no leave message is sent back.
        If Panel5.BackgroundImage IsNot My.Resources.ledCornerRed Then
            wyslijwiadomosc("@!!!!#")
        End If

        gStopListening = True
        StopListening()
        My.Forms.menuForm.Show()
    End Sub

    ''' <summary>
    ''' Heartbeat: sends "%1", which the peer echoes and otherwise ignores. One missed reply shows
    ''' the orange LED and increments the counter; any further miss shows red; a reply resets the
    ''' counter and shows green.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Dim odpowiedz As Byte() = ConnectSendReceive(Encoding.UTF8.GetBytes("%1"), adresIpKlienta, gport)
        If odpowiedz Is Nothing Then
            If nieudanePolaczenia = 0 Then

                Panel5.BackgroundImage = My.Resources.ledCornerOrange
                nieudanePolaczenia += 1
            Else

                Panel5.BackgroundImage = My.Resources.ledCornerRed
            End If
        Else
            nieudanePolaczenia = 0
            Panel5.BackgroundImage = My.Resources.ledCornerGreen
        End If
    End Sub

    ''' <summary>
    ''' Surrender: after a heartbeat and a confirmation, sends the surrender marker and shows the
    ''' overlay in the opponent's colour (kolorGracz2 on the player-1 peer), while the peer shows
    ''' the same result as its own win.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim odpowiedz As Byte() = ConnectSendReceive(Encoding.UTF8.GetBytes("%1"), adresIpKlienta, gport)
        If odpowiedz Is Nothing Then
            MessageBox.Show("Nastąpił problem z połączeniem.....")
        Else
            If MessageBox.Show("Czy na pewno chcesz poddać grę ??", "Poddanie", MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                Return
            End If
            wyslijwiadomosc("@$%#$%9899#")
            Timer2.Stop()
            koniecgryPoddalsie = True
            Panel3.Location = New Point((Panel_glowny.Width - Panel3.Width) / 2, ((Panel_glowny.Height - Panel3.Height) / 2))
            Panel3.Visible = True
            Panel_glowny.Controls.Add(Panel3)
            If serwerczynie = True Then
                Label2.Text = "Gracz " & ksywkaPrzeciwnika & " zwyciężył!"
                Panel3.BackColor = kolorGracz2
                Me.BackColor = kolorGracz2
            Else
                Label2.Text = "Gracz " & ksywkaPrzeciwnika & " zwyciężył!"
                Panel3.BackColor = kolorGracz1
                Me.BackColor = kolorGracz1
            End If
            Panel3.BringToFront()
        End If

    End Sub
    ''' <summary>
    ''' Counts Label4 down by one per tick, using its text as a number. At zero it stops, runs the
    ''' end check, and if free cells remain it plays a random free cell exactly as a click would,
    ''' including sending the move. It only plays when it is this peer's turn; otherwise nothing is
    ''' placed here.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Label4.Text = Label4.Text - 1
        ' The comparison converts the text back to a number.
        If Label4.Text <= 0 Then
            Timer2.Stop()
            kONIECGRY()
            Dim wybierzRandomowa As List(Of DoubleBufferPanel) = New List(Of DoubleBufferPanel)
            For i = 0 To listaLokalizacji.Count - 1
                For j = 0 To listaLokalizacji(i).Count - 1
                    If listaLokalizacji(i)(j).Enabled = True Then
                        wybierzRandomowa.Add(listaLokalizacji(i)(j))
                    End If
                Next
            Next

            ' No free cell is left, so there is nothing to play; the end check above has already
            ' run.
            If wybierzRandomowa.Count = 0 Then
                Return
            End If

            ' The upper bound of Random.Next is exclusive, so any index from 0 to Count - 1 can be
            ' chosen.
            Dim KtoraWybrac As DoubleBufferPanel = wybierzRandomowa(ran.Next(0, wybierzRandomowa.Count))

            If gracz = True Then
                If serwerczynie = True Then
                    bit = New Bitmap(20, 20)
                    g = Graphics.FromImage(bit)
                    listaKropekGracz1.Add(KtoraWybrac)
                    Dim drawLines As New Pen(Color.FromArgb(191, 218, 229), 1)

                    'Draw vertical and horizontal lines
                    g.DrawLine(drawLines, 10, 0, 10, 20)
                    g.DrawLine(drawLines, 0, 10, 20, 10)

                    Dim MyBrush As New SolidBrush(kolorGracz1)

                    'Draw the ellipse onto the graphics area
                    g.FillEllipse(MyBrush, New Rectangle(5, 5, 10, 10))
                    g.Dispose()
                    drawLines.Dispose()
                    MyBrush.Dispose()

                    KtoraWybrac.BackgroundImage = bit
                    KtoraWybrac.Enabled = False

                    wyslijwiadomosc("7565#" & KtoraWybrac.Name)

                    testOkrazenia()
                End If

            Else
                If serwerczynie = False Then
                    bit = New Bitmap(20, 20)
                    g = Graphics.FromImage(bit)

                    listaKropekGracz2.Add(KtoraWybrac)

                    Dim drawLines As New Pen(Color.FromArgb(191, 218, 229), 1)

                    'Draw vertical and horizontal lines
                    g.DrawLine(drawLines, 10, 0, 10, 20)
                    g.DrawLine(drawLines, 0, 10, 20, 10)

                    Dim MyBrush As New SolidBrush(kolorGracz2)

                    'Draw the ellipse onto the graphics area
                    g.FillEllipse(MyBrush, New Rectangle(5, 5, 10, 10))
                    g.Dispose()
                    drawLines.Dispose()
                    MyBrush.Dispose()

                    KtoraWybrac.BackgroundImage = bit
                    KtoraWybrac.Enabled = False
                    wyslijwiadomosc("7564#" & KtoraWybrac.Name)
                    testOkrazenia()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter sends the chat line without the heartbeat check that Button2 does; SuppressKeyPress
    ''' keeps the key from reaching the text box.
    ''' </summary>
    Private Sub TextBox3_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox3.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            wyslijwiadomosc(mojaksywa & ": " & TextBox3.Text)
            TextBox2.AppendText(mojaksywa & ": " & TextBox3.Text & vbNewLine)
            TextBox3.Text = ""
        End If
    End Sub
End Class
