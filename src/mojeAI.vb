''' <summary>
''' Chooses one cell of the grid in ListaWszystkichLokalizacji and returns it from WybierzPanel, the
''' only public method besides the constructor. The caller must first assign the grid and both cell
''' lists, listaKropekGracz1 and listaKropekGracz2. With listaKropekGracz2 empty, it picks a free
''' neighbour of the first listaKropekGracz1 cell. Otherwise it splits the listaKropekGracz1 cells
''' into orthogonally connected groups and builds ranked candidate lists from the free cells around
''' those groups and around listaKropekGracz2. Helpers that take cells find their indexes by
''' scanning the grid for a matching Name, then read the cells at index ±1 with no bounds check, so
''' every listed cell must lie at least one step inside the grid edge. A cell counts as free while
''' Enabled is True, and each final choice is a uniform draw from the first non-empty list, so a
''' cell listed twice is twice as likely.
''' </summary>
Public Class mojeAI
    ''' <summary>
    ''' Grid of cells indexed as (x)(y), with neighbours read at x±1 and y±1. Helpers locate a cell
    ''' by comparing Name across the whole grid, so each Name must occur once; scans without Exit
    ''' For keep the last match.
    ''' </summary>
    Public ListaWszystkichLokalizacji As List(Of List(Of DoubleBufferPanel))
    ''' <summary>
    ''' Cells of the second list. When this list is empty, WybierzPanel takes its opening branch.
    ''' This class only reads the list and tests membership with Contains.
    ''' </summary>
    Public listaKropekGracz2 As List(Of DoubleBufferPanel)
    ''' <summary>
    ''' Cells of the first list: grupuj splits them into groups, and most filters count them around
    ''' a candidate. This class only reads it. It must hold at least one cell when listaKropekGracz2
    ''' is empty, because index 0 is read.
    ''' </summary>
    Public listaKropekGracz1 As List(Of DoubleBufferPanel)
    ''' <summary>
    ''' One generator shared by every draw. Next(0, n) returns 0 to n-1, so its result serves
    ''' directly as a list index.
    ''' </summary>
    Dim RAN As New Random
    ''' <summary>
    ''' Sets nothing, so the three lists stay Nothing until the caller assigns them, and
    ''' WybierzPanel dereferences them at once.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the chosen cell in tiers. With no listaKropekGracz2 cells, it draws from the free
    ''' neighbours of listaKropekGracz1(0). Otherwise, when some listaKropekGracz1 group has exactly
    ''' one free orthogonal neighbour, it draws from cells that are the sole free neighbour of a
    ''' group, then from OKRAZ, then from those potential cells. When no such group exists, it draws
    ''' from OKRAZ, then kandydaciHard, then kandydaciMeduim, then from every Enabled cell. Both
    ''' candidate lists are filled and pruned before this branch, so that work is done even when an
    ''' earlier tier wins.
    ''' </summary>
    Public Function WybierzPanel() As DoubleBufferPanel
        Dim panelWybrany As DoubleBufferPanel
        'znajdz liste 
        If listaKropekGracz2.Count = 0 Then
            Dim X1 = 0
            Dim Y1 = 0
            ' There is no Exit For here, so with duplicate Names the last match wins. With no
            ' match, X1 and Y1 stay 0 and the read at index -1 in ZWROCpANELENAOKOLO throws.
            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                    If ListaWszystkichLokalizacji(x)(y).Name = listaKropekGracz1(0).Name Then
                        X1 = x
                        Y1 = y
                    End If
                Next
            Next
            Dim ListaMozliwosci As New List(Of DoubleBufferPanel)

            ' Fills ListaMozliwosci with the Enabled cells among all eight neighbours of (X1, Y1):
            ' orthogonal and diagonal.
            ZWROCpANELENAOKOLO(X1, Y1, ListaMozliwosci)

            ' If no neighbour is Enabled, the list is empty and reading it throws.
            panelWybrany = ListaMozliwosci(RAN.Next(0, ListaMozliwosci.Count))
        Else

            ' kandydaciHard collects free orthogonal neighbours of listaKropekGracz1 groups that
            ' touch no listaKropekGracz2 cell orthogonally. kandydaciMeduim collects cells that
            ' also touch listaKropekGracz2, orthogonally or diagonally.
            Dim kandydaciHard As New List(Of DoubleBufferPanel)
            Dim kandydaciMeduim As New List(Of DoubleBufferPanel)
            ' Groups of orthogonally connected listaKropekGracz1 cells; after grupuj merges them,
            ' a group may list a cell more than once.
            Dim listagrup As List(Of List(Of DoubleBufferPanel)) = grupuj(listaKropekGracz1)

            ' Free orthogonal neighbours of every listaKropekGracz2 cell, with repeats. It is only
            ' used for membership tests, so the repeats have no effect.
            Dim ListaKoloZielonego As List(Of DoubleBufferPanel) = koloZielonegoListaPrawolewo(listaKropekGracz2)

            Dim ListaSpecjalne As New List(Of DoubleBufferPanel)
            Dim ListaZwykle As New List(Of DoubleBufferPanel)

            ' Whether a free neighbour goes to ListaSpecjalne or ListaZwykle depends only on that
            ' cell, not on the group, so no cell ends up in both. The lists accumulate across
            ' groups, and WspulneIWolne keeps each free of repeats. Example: a free cell
            ' orthogonally next to both a group and a listaKropekGracz2 cell goes to
            ' ListaSpecjalne.
            For x = 0 To listagrup.Count - 1
                Dim okrazbmp2 As List(Of DoubleBufferPanel) = koloZielonegoListaPrawolewo(listagrup(x))
                WspulneIWolne(okrazbmp2, ListaKoloZielonego, ListaSpecjalne, ListaZwykle)
            Next

            kandydaciHard.AddRange(ListaZwykle)
            kandydaciMeduim.AddRange(ListaSpecjalne)

            'skosy
            Dim listaskosy As List(Of DoubleBufferPanel) = koloZielonegoSkosy(listaKropekGracz2)
            ' grupowanie gathers the same cells as ListaSpecjalne and ListaZwykle together, each
            ' once, so the diagonal test below runs over every free orthogonal neighbour of the
            ' groups.
            Dim grupowanie As New List(Of DoubleBufferPanel)
            Dim wspolne As New List(Of DoubleBufferPanel)
            Dim wyjatkowe As New List(Of DoubleBufferPanel)
            For x = 0 To listagrup.Count - 1
                Dim listabmp3 As List(Of DoubleBufferPanel) = koloZielonegoListaPrawolewo(listagrup(x))
                For y = 0 To listabmp3.Count - 1
                    If Not grupowanie.Contains(listabmp3(y)) Then grupowanie.Add(listabmp3(y))
                Next

            Next
            ' wspolne receives group neighbours that lie diagonally next to some listaKropekGracz2
            ' cell; wyjatkowe keeps the rest for the second ring below.
            WspulneIWolne(grupowanie, listaskosy, wspolne, wyjatkowe) ' tutaj sa juz dobre wspolne zanowni kolo zielonego skosem nie jest tam kropka gracza opla

            ' kandydaciMeduim can now hold a cell twice, once from ListaSpecjalne and once from
            ' wspolne, which doubles its weight in the random draw.
            kandydaciMeduim.AddRange(wspolne)

            ' Second ring: the free orthogonal neighbours of those group neighbours that are not
            ' diagonal to listaKropekGracz2, with repeats.
            Dim ListaMozliwecalegoKoloZielonego As List(Of DoubleBufferPanel) = koloZielonegoListaPrawolewo(wyjatkowe)

            Dim WSPOLNE3, wyjatkowe4 As New List(Of DoubleBufferPanel)
            ' Of the second ring, only cells diagonally next to a listaKropekGracz2 cell land in
            ' WSPOLNE3, which is then added to kandydaciMeduim.
            WspulneIWolne(ListaMozliwecalegoKoloZielonego, listaskosy, WSPOLNE3, wyjatkowe4)

            kandydaciMeduim.AddRange(WSPOLNE3)

            ' Both lists lose every candidate that has three or more listaKropekGracz1 cells among
            ' its eight neighbours; the removal happens in place on the lists passed in.
            usuwanieNieoplacalnychDopolozenia(kandydaciHard)
            usuwanieNieoplacalnychDopolozenia(kandydaciMeduim)

            ' Free orthogonal neighbours that are the last free side of a listaKropekGracz2 cell
            ' and that takczynie accepts.
            Dim OKRAZ As List(Of DoubleBufferPanel) = okrazonelewoprawo(listaKropekGracz2)
            ' Cells that are the single free orthogonal neighbour of some listaKropekGracz1 group;
            ' a cell is listed once per such group.
            Dim potencjalneokrazenie As List(Of DoubleBufferPanel) = PotencjalneOkrazenieSlabe(listagrup)

            If potencjalneokrazenie.Count > 0 Then ' jezeli jest zadne okrazenie i sa jakies potencjalne to rozpatruje to

                Dim MozliwychBezPrzerw As New List(Of DoubleBufferPanel) ' chcialem zeby to robil ale algorytm wtedy sie nie miesci w 10 sek. a uzywanie infinuum odpada

                ' Candidates that, for some group, are the only Enabled orthogonal neighbour held
                ' by neither list. A candidate appears once per such group, and a group with no
                ' such neighbour at all lets every candidate through once more.
                Dim ListaMozliwych As List(Of DoubleBufferPanel) = SprawdzCzyJestPotencjalneOkrazenie(potencjalneokrazenie, listagrup)


                ' If ListaMozliwych is empty, the fallbacks are OKRAZ and then
                ' potencjalneokrazenie itself.
                If ListaMozliwych.Count > 0 Then
                    panelWybrany = ListaMozliwych(RAN.Next(0, ListaMozliwych.Count))
                    Return panelWybrany
                Else
                    If OKRAZ.Count > 0 Then
                        panelWybrany = OKRAZ(RAN.Next(0, OKRAZ.Count))
                        Return panelWybrany
                    Else
                        panelWybrany = potencjalneokrazenie(RAN.Next(0, potencjalneokrazenie.Count))
                        Return panelWybrany
                    End If

                End If
            Else 'przeciwnie do tego to sa tylko dwa wyjatki od tego ktore jakbym wybral mi zniszczylo cale zalozenie    
                ' No group has a single free neighbour: a cell from OKRAZ comes first, then
                ' kandydaciHard, then kandydaciMeduim.
                If OKRAZ.Count > 0 Then
                    panelWybrany = OKRAZ(RAN.Next(0, OKRAZ.Count))
                    Return panelWybrany
                Else
                    If kandydaciHard.Count > 0 Then
                        panelWybrany = kandydaciHard(RAN.Next(0, kandydaciHard.Count))
                        Return panelWybrany
                    Else
                        If kandydaciMeduim.Count > 0 Then
                            panelWybrany = kandydaciMeduim(RAN.Next(0, kandydaciMeduim.Count))
                            Return panelWybrany
                        Else
                            'na sama koniec totala

                            Dim KoncowaLista As New List(Of DoubleBufferPanel)
                            ' Every Enabled cell is a legal move here. If no cell is Enabled,
                            ' KoncowaLista is empty and reading it throws.
                            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                                    ' Final tier: any Enabled cell on the whole grid, including
                                    ' cells on the grid edge.
                                    If ListaWszystkichLokalizacji(x)(y).Enabled Then
                                        KoncowaLista.Add(ListaWszystkichLokalizacji(x)(y))
                                    End If
                                Next
                            Next

                            panelWybrany = KoncowaLista(RAN.Next(0, KoncowaLista.Count))
                            Return panelWybrany

                        End If
                    End If
                End If
            End If
        End If
        ' Only the opening branch reaches this line; every path of the other branch has already
        ' returned.
        Return panelWybrany
    End Function 'WYBRANA TAM OPCJA !
    ''' <summary>
    ''' Appends to LISTAMOZLIWOSCI, without clearing it, the Enabled cells among all eight
    ''' neighbours of each cell in pan. A free cell next to two members of pan is appended twice,
    ''' and duplicate Names add one neighbourhood per match.
    ''' </summary>
    Private Sub koloZielonego(ByRef LISTAMOZLIWOSCI As List(Of DoubleBufferPanel), ByRef pan As List(Of DoubleBufferPanel)) ' kolo zielonego wszystkie 8 pol

        Dim X1 = 0
        Dim Y1 = 0
        For p = 0 To pan.Count - 1
            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                    If ListaWszystkichLokalizacji(x)(y).Name = pan(p).Name Then
                        X1 = x
                        Y1 = y

                        If ListaWszystkichLokalizacji(X1 - 1)(Y1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1))
                        If ListaWszystkichLokalizacji(X1 + 1)(Y1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1))

                        If ListaWszystkichLokalizacji(X1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1)(Y1 + 1))
                        If ListaWszystkichLokalizacji(X1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1)(Y1 - 1))

                        If ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1))
                        If ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1))

                        If ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1))
                        If ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1))

                    End If
                Next
            Next
        Next


    End Sub
    ''' <summary>
    ''' Index-based counterpart of koloZielonego for a single cell: appends the Enabled neighbours
    ''' of (PX, PY) in the order x-1, x+1, y+1, y-1, then the diagonal pairs. PX must lie between 1
    ''' and the number of rows minus 2, and PY likewise for its row, or a read throws.
    ''' </summary>
    Private Sub ZWROCpANELENAOKOLO(ByVal PX As Integer, ByVal PY As Integer, ByRef LISTAMOZLIWOSCI As List(Of DoubleBufferPanel)) 'wszystki pola wokol daneog pionka ktore sa Wolne / disenable


        If ListaWszystkichLokalizacji(PX - 1)(PY).Enabled = True Then 'Y-1 'tu byla pomylka panel ktory wrzuca jest bledny w miejscu gdzie powtarza sie wyrazenia z lewej jest a z prawej niema ktorego brakuje a z prawej jest narzucony
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX - 1)(PY))
        End If

        If ListaWszystkichLokalizacji(PX + 1)(PY).Enabled = True Then 'Y-1 'tu byla pomylka panel ktory wrzuca jest bledny w miejscu gdzie powtarza sie wyrazenia z lewej jest a z prawej niema ktorego brakuje a z prawej jest narzucony
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX + 1)(PY))

        End If

        If ListaWszystkichLokalizacji(PX)(PY + 1).Enabled = True Then
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX)(PY + 1))
        End If

        If ListaWszystkichLokalizacji(PX)(PY - 1).Enabled = True Then
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX)(PY - 1))
        End If

        If ListaWszystkichLokalizacji(PX - 1)(PY - 1).Enabled = True Then
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX - 1)(PY - 1))
        End If

        If ListaWszystkichLokalizacji(PX + 1)(PY + 1).Enabled = True Then
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX + 1)(PY + 1))
        End If

        If ListaWszystkichLokalizacji(PX - 1)(PY + 1).Enabled = True Then
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX - 1)(PY + 1))
        End If

        If ListaWszystkichLokalizacji(PX + 1)(PY - 1).Enabled = True Then
            LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(PX + 1)(PY - 1))
        End If

    End Sub
    ''' <summary>
    ''' For each cell of pan, counts the non-Enabled cells among its four orthogonal neighbours and,
    ''' separately, among its four diagonal neighbours. A count of exactly three adds the cell
    ''' itself to LISTAMOZLIWOSCI or LISTAMOZLIWOSCIskos respectively. Four out of four adds
    ''' nothing, so a cell with no free side is not listed.
    ''' </summary>
    Private Sub jakisOkrazonyPrawie(ByRef LISTAMOZLIWOSCI As List(Of DoubleBufferPanel), ByRef LISTAMOZLIWOSCIskos As List(Of DoubleBufferPanel), ByRef pan As List(Of DoubleBufferPanel))  'tak zeby jak 3 strony sa zajete 

        Dim X1 = 0
        Dim Y1 = 0
        For p = 0 To pan.Count - 1
            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                    If ListaWszystkichLokalizacji(x)(y).Name = pan(p).Name Then
                        X1 = x
                        Y1 = y
                        Dim licznik1 = 0
                        Dim licznik2 = 0
                        If Not ListaWszystkichLokalizacji(X1 - 1)(Y1).Enabled Then licznik1 += 1

                        If Not ListaWszystkichLokalizacji(X1 + 1)(Y1).Enabled Then licznik1 += 1

                        If Not ListaWszystkichLokalizacji(X1)(Y1 + 1).Enabled Then licznik1 += 1
                        If Not ListaWszystkichLokalizacji(X1)(Y1 - 1).Enabled Then licznik1 += 1

                        If licznik1 = 3 Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1)(Y1))


                        If Not ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1).Enabled Then licznik2 += 1

                        If Not ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1).Enabled Then licznik2 += 1


                        If Not ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1).Enabled Then licznik2 += 1
                        If Not ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1).Enabled Then licznik2 += 1
                        If licznik2 = 3 Then LISTAMOZLIWOSCIskos.Add(ListaWszystkichLokalizacji(X1)(Y1))



                    End If


                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Appends the Enabled neighbours of each cell in pan: the four orthogonal ones when test is 0,
    ''' and the four diagonal ones for any other value.
    ''' </summary>
    Private Sub OkrazeniaUcieczka(ByRef LISTAMOZLIWOSCI As List(Of DoubleBufferPanel), ByRef pan As List(Of DoubleBufferPanel), ByVal test As Integer)


        Dim X1 = 0
        Dim Y1 = 0
        For p = 0 To pan.Count - 1
            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                    If ListaWszystkichLokalizacji(x)(y).Name = pan(p).Name Then
                        X1 = x
                        Y1 = y
                        If test = 0 Then ' pionowo
                            If ListaWszystkichLokalizacji(X1 - 1)(Y1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1))

                            If ListaWszystkichLokalizacji(X1 + 1)(Y1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1))

                            If ListaWszystkichLokalizacji(X1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1)(Y1 + 1))
                            If ListaWszystkichLokalizacji(X1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1)(Y1 - 1))
                        Else 'skosy

                            If ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1))
                            If ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1))


                            If ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1))
                            If ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1))

                        End If


                    End If


                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Splits listagracza into groups of cells joined through orthogonal contact; diagonal contact
    ''' alone keeps cells apart. First, each cell not already heading a group builds a group from
    ''' itself plus its orthogonal neighbours in listagracza. Then overlapping groups are merged,
    ''' and emptied groups are removed. listagracza itself is not changed.
    ''' </summary>
    Private Function grupuj(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of List(Of DoubleBufferPanel))

        'tworze tabice do ktorej beda wstawienie grupy
        Dim listagrup As New List(Of List(Of DoubleBufferPanel))
        'przechodze pierwsza petle w ktore mam wszytkie panele
        For x = 0 To listagracza.Count - 1
            Dim czypowtorzenia As Boolean = True
            ' Only a dot that already started a group is skipped. A dot placed in a group as
            ' someone's neighbour still starts its own, so that its other neighbours join it; the
            ' merge below then joins the groups, with repeats.
            For i = 0 To listagrup.Count - 1
                If listagrup(i)(0) Is listagracza(x) Then
                    czypowtorzenia = False
                    Exit For
                End If
            Next
            If czypowtorzenia Then
                Dim listabmp As New List(Of DoubleBufferPanel)

                ' The head goes in first, so during this phase listagrup(i)(0) is the cell that
                ' started group i, which is what the repeat check above compares.
                listabmp.Add(listagracza(x))

                Dim X1 = 0
                Dim Y1 = 0
                ' Indexes come from the last grid cell whose Name matches. A cell missing from the
                ' grid leaves (0, 0), and the x-1 read below throws.
                For xa = 0 To ListaWszystkichLokalizacji.Count - 1
                    For y = 0 To ListaWszystkichLokalizacji(xa).Count - 1
                        If ListaWszystkichLokalizacji(xa)(y).Name = listagracza(x).Name Then
                            X1 = xa
                            Y1 = y
                        End If
                    Next
                Next
                If Not listabmp.Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) And listagracza.Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) Then
                    listabmp.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1))
                End If
                If Not listabmp.Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) And listagracza.Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) Then
                    listabmp.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1))
                End If
                If Not listabmp.Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) And listagracza.Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) Then
                    listabmp.Add(ListaWszystkichLokalizacji(X1)(Y1 + 1))
                End If
                If Not listabmp.Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) And listagracza.Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) Then
                    listabmp.Add(ListaWszystkichLokalizacji(X1)(Y1 - 1))
                End If
                listagrup.Add(listabmp)

            End If
        Next

        ' Example: A at (3,3), B at (3,4), C at (7,7). Phase one gives [A,B], [B,A] and [C]. For x
        ' = 0, the first cell A is found in group 1, which becomes [B,A,A,B], and group 0 is
        ' cleared. Group 1 then shares nothing with [C], so the result is [[B,A,A,B],[C]].
        For x = 0 To listagrup.Count - 1
            ' Group x moves whole into the first group that shares a dot with it. That group is
            ' one not scanned yet, so the joining goes on from there.
            For y = 0 To listagrup(x).Count - 1
                Dim panel As DoubleBufferPanel = listagrup(x)(y)
                For i = 0 To listagrup.Count - 1
                    ' Group x is cleared rather than removed, so the indexes stay valid during the
                    ' scan; empty groups are dropped afterwards.
                    If i <> x And listagrup(i).Contains(panel) Then ' i to grupa z ktora polaczy x
                        listagrup(i).AddRange(listagrup(x))
                        listagrup(x).Clear()
                        Exit For
                    End If
                Next
                ' Once group x is emptied, its member loop must stop: the For bound was fixed
                ' before the clear, so reading further indexes would throw.
                If listagrup(x).Count = 0 Then Exit For
            Next
        Next
        ' Runs backwards so that RemoveAt does not shift groups still to be checked.
        For i = listagrup.Count - 1 To 0 Step -1
            If listagrup(i).Count = 0 Then listagrup.RemoveAt(i)
        Next
        Return listagrup
    End Function
    ''' <summary>
    ''' Returns the Enabled orthogonal neighbours of every cell in pan, in the order x-1, x+1, y+1,
    ''' y-1, keeping repeats: a free cell between two members of pan appears twice. An empty pan
    ''' gives an empty list.
    ''' </summary>
    Private Function koloZielonegoListaPrawolewo(ByRef pan As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel)
        ' zwraca liste panelow w kole zielonego zaznaczajacy ze to prawo lewo
        Dim LISTAMOZLIWOSCI As New List(Of DoubleBufferPanel)
        Dim X1 = 0
        Dim Y1 = 0

        For p = 0 To pan.Count - 1
            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                    If ListaWszystkichLokalizacji(x)(y).Name = pan(p).Name Then
                        X1 = x
                        Y1 = y
                        If ListaWszystkichLokalizacji(X1 - 1)(Y1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1))
                        If ListaWszystkichLokalizacji(X1 + 1)(Y1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1))

                        If ListaWszystkichLokalizacji(X1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1)(Y1 + 1))
                        If ListaWszystkichLokalizacji(X1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1)(Y1 - 1))
                    End If
                Next
            Next
        Next
        Return LISTAMOZLIWOSCI
    End Function
    ''' <summary>
    ''' Same scan as koloZielonegoListaPrawolewo, but over the four diagonal neighbours; repeats are
    ''' kept here too.
    ''' </summary>
    Private Function koloZielonegoSkosy(ByRef pan As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel)
        Dim LISTAMOZLIWOSCI As New List(Of DoubleBufferPanel)
        Dim X1 = 0
        Dim Y1 = 0
        For p = 0 To pan.Count - 1
            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                    If ListaWszystkichLokalizacji(x)(y).Name = pan(p).Name Then
                        X1 = x
                        Y1 = y
                        If ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1))
                        If ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1))


                        If ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1))
                        If ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1).Enabled Then LISTAMOZLIWOSCI.Add(ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1))

                    End If
                Next
            Next
        Next
        Return LISTAMOZLIWOSCI
    End Function
    ''' <summary>
    ''' Splits Lista1 by membership in Lista2 into wspolne and wyjatkowe, appending to whatever the
    ''' caller's lists already hold. Neither list receives the same cell twice, and a cell that
    ''' occurs twice in Lista1 goes to one list only.
    ''' </summary>
    Private Sub WspulneIWolne(ByVal Lista1 As List(Of DoubleBufferPanel), ByVal Lista2 As List(Of DoubleBufferPanel), ByVal wspolne As List(Of DoubleBufferPanel), ByVal wyjatkowe As List(Of DoubleBufferPanel))
        For i = 0 To Lista1.Count - 1
            If Lista2.Contains(Lista1(i)) Then
                If Not wspolne.Contains(Lista1(i)) Then wspolne.Add(Lista1(i))
            Else
                If Not wyjatkowe.Contains(Lista1(i)) Then wyjatkowe.Add(Lista1(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes, in place, every panel with three or more listaKropekGracz1 cells among its eight
    ''' neighbours; listaKropekGracz2 cells do not count. Example: listaKropekGracz1 cells at (x-1,
    ''' y), (x+1, y) and (x-1, y-1) give 3, so the panel is removed, while two such cells keep it.
    ''' </summary>
    Private Sub usuwanieNieoplacalnychDopolozenia(ByRef panele As List(Of DoubleBufferPanel))
        Dim X1 = 0
        Dim Y1 = 0
        ' Walks backwards so that RemoveAt(x) leaves the indexes of unchecked panels unchanged.
        ' Duplicate panels are judged one by one and get the same verdict.
        For x = panele.Count - 1 To 0 Step -1
            For y = 0 To ListaWszystkichLokalizacji.Count - 1
                Dim test As Boolean = True
                For z = 0 To ListaWszystkichLokalizacji(y).Count - 1
                    If ListaWszystkichLokalizacji(y)(z).Name = panele(x).Name Then
                        X1 = y
                        Y1 = z
                        Dim licznik = 0
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1 - 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1 + 1)) Then licznik += 1


                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1 + 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1 - 1)) Then licznik += 1

                        If licznik >= 3 Then
                            panele.RemoveAt(x)
                            test = False
                            Exit For
                        End If
                    End If
                Next
                ' After a removal, the row scan must stop at once: panele(x) may no longer exist,
                ' for example when x was the last index, and comparing its Name again would throw.
                If Not test Then Exit For
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns True when two or three of the eight neighbours of pan belong to listaKropekGracz1,
    ''' and False for any other count. If pan's Name matches no grid cell, test keeps its starting
    ''' value of True.
    ''' </summary>
    Private Function sprawdzaniedodatkowe(ByVal pan As DoubleBufferPanel) As Boolean
        Dim test As Boolean = True
        Dim X1 = 0
        Dim Y1 = 0
        For x = 0 To ListaWszystkichLokalizacji.Count - 1
            For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                If ListaWszystkichLokalizacji(x)(y).Name = pan.Name Then
                    X1 = x
                    Y1 = y
                    Dim licznik = 0
                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x + 1)(y)) Then licznik += 1


                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x - 1)(y)) Then licznik += 1

                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x)(y - 1)) Then licznik += 1

                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x)(y + 1)) Then licznik += 1


                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x - 1)(y - 1)) Then licznik += 1

                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x + 1)(y + 1)) Then licznik += 1

                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x - 1)(y + 1)) Then licznik += 1

                    If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x + 1)(y - 1)) Then licznik += 1
                    If licznik >= 2 And licznik < 4 Then test = True Else test = False
                    ' Leaves only the row loop; the outer loop keeps scanning the remaining rows,
                    ' and a later Name match would overwrite test.
                    Exit For
                End If
            Next
        Next

        Return test
    End Function
    ''' <summary>
    ''' Rejects the cell (x, y) when listaKropekGracz1 holds both cells on opposite sides of it
    ''' along any of the four lines through it: the x axis, the y axis or either diagonal. Example:
    ''' cells at (x-1, y+1) and (x+1, y-1) make it False, while one side alone leaves it True. Only
    ''' the eight neighbours are read, so (x, y) must not lie on the grid edge.
    ''' </summary>
    Private Function takczynie(ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim test As Boolean = True


        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x - 1)(y)) And listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x + 1)(y)) Then
            test = False
        ElseIf listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x)(y - 1)) And listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x)(y + 1)) Then
            test = False
        ElseIf listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x - 1)(y - 1)) And listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x + 1)(y + 1)) Then
            test = False
        ElseIf listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x - 1)(y + 1)) And listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x + 1)(y - 1)) Then
            test = False
        End If
        ' MometySpecjalne returns False for every input, so this step never changes test and the
        ' pair checks alone decide the result.
        If MometySpecjalne(x, y) Then
            test = False
        End If

        Return test
    End Function
    ''' <summary>
    ''' For each cell of pan with exactly three of its four orthogonal neighbours not Enabled,
    ''' returns the one Enabled neighbour if takczynie accepts it. A non-Enabled neighbour counts no
    ''' matter which list holds it.
    ''' </summary>
    Private Function okrazonelewoprawo(ByRef pan As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel) 'wszystki pola wokol daneog pionka ktore sa Wolne / disenable
        Dim OKRAZ As New List(Of DoubleBufferPanel)
        Dim X1 = 0
        Dim Y1 = 0
        ' Runs from the last cell of pan to the first, so OKRAZ lists results in that reverse
        ' order; a free cell that is the last side of two cells is listed twice.
        For p = pan.Count - 1 To 0 Step -1
            For x = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(x).Count - 1 'gorny kanar musze sprawdzic czy dookola tego pola ktore ma nie ma juz taki sam
                    If ListaWszystkichLokalizacji(x)(y).Name = pan(p).Name Then
                        X1 = x
                        Y1 = y
                        Dim licznikczyzajetychokolo = 0
                        ' panel only matters when exactly one neighbour is Enabled. In that case,
                        ' FI still False means takczynie accepted that neighbour and panel holds
                        ' it, so the new Panel made here is never the one added.
                        Dim panel As New Panel
                        Dim FI As Boolean = False
                        If Not ListaWszystkichLokalizacji(X1 - 1)(Y1).Enabled Then 'Y-1 'tu byla pomylka panel ktory wrzuca jest bledny w miejscu gdzie powtarza sie wyrazenia z lewej jest a z prawej niema ktorego brakuje a z prawej jest narzucony
                            licznikczyzajetychokolo += 1
                        Else
                            If ListaWszystkichLokalizacji(X1 - 1)(Y1).Enabled Then
                                If takczynie(X1 - 1, Y1) Then
                                    panel = ListaWszystkichLokalizacji(X1 - 1)(Y1)
                                Else
                                    FI = True
                                End If
                            End If
                        End If

                        If Not ListaWszystkichLokalizacji(X1 + 1)(Y1).Enabled Then 'Y-1 
                            licznikczyzajetychokolo += 1
                        Else
                            If ListaWszystkichLokalizacji(X1 + 1)(Y1).Enabled Then
                                If takczynie(X1 + 1, Y1) Then
                                    panel = ListaWszystkichLokalizacji(X1 + 1)(Y1)
                                Else
                                    FI = True
                                End If
                            End If
                        End If
                        If Not ListaWszystkichLokalizacji(X1)(Y1 + 1).Enabled Then
                            licznikczyzajetychokolo += 1
                        Else
                            If ListaWszystkichLokalizacji(X1)(Y1 + 1).Enabled Then
                                If takczynie(X1, Y1 + 1) Then
                                    panel = ListaWszystkichLokalizacji(X1)(Y1 + 1)
                                Else
                                    FI = True
                                End If
                            End If
                        End If
                        If Not ListaWszystkichLokalizacji(X1)(Y1 - 1).Enabled Then
                            licznikczyzajetychokolo += 1
                        Else
                            If ListaWszystkichLokalizacji(X1)(Y1 - 1).Enabled Then
                                If takczynie(X1, Y1 - 1) Then
                                    panel = ListaWszystkichLokalizacji(X1)(Y1 - 1)
                                Else
                                    FI = True
                                End If
                            End If
                        End If
                        ' Example: a cell at (4,4) with (3,4), (5,4) and (4,5) not Enabled and
                        ' (4,3) Enabled gives a count of 3. If listaKropekGracz1 holds no opposite
                        ' pair around (4,3), then (4,3) is added. With two or four free sides,
                        ' nothing is added.
                        If licznikczyzajetychokolo = 3 Then
                            If Not FI Then ' jezeli jest dobre polorzybcie sprawdzam czy jest dobre 
                                If panel.Enabled Then OKRAZ.Add(panel)

                            End If
                        End If
                        ' Stops the row scan after the first Name match; the loop over rows still
                        ' continues.
                        Exit For
                    End If
                Next
            Next
        Next
        Return OKRAZ
    End Function
    ''' <summary>
    ''' For each listaKropekGracz1 group, collects the distinct orthogonal neighbours of its cells
    ''' that are Enabled and belong to neither list. A group with exactly one such cell contributes
    ''' it. Groups are visited from last to first, and several groups can contribute the same cell.
    ''' </summary>
    Private Function PotencjalneOkrazenieSlabe(ByRef grupy As List(Of List(Of DoubleBufferPanel))) As List(Of DoubleBufferPanel)
        Dim potencjalneOkrazenie As New List(Of DoubleBufferPanel)

        For x = grupy.Count - 1 To 0 Step -1
            Dim BMP As New List(Of DoubleBufferPanel)
            For y = 0 To grupy(x).Count - 1
                Dim x1 = 0
                Dim y1 = 0
                For a = 0 To ListaWszystkichLokalizacji.Count - 1
                    For b = 0 To ListaWszystkichLokalizacji(a).Count - 1
                        If ListaWszystkichLokalizacji(a)(b).Name = grupy(x)(y).Name Then
                            x1 = a
                            y1 = b
                        End If
                    Next
                Next
                ' The empty Then branches skip a neighbour held by either list or not Enabled;
                ' only the last ElseIf adds, and it adds each cell once per group.
                If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Then
                ElseIf Not ListaWszystkichLokalizacji(x1 - 1)(y1).Enabled Then

                ElseIf Not BMP.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Then
                    BMP.Add(ListaWszystkichLokalizacji(x1 - 1)(y1))
                End If

                If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Then
                ElseIf Not ListaWszystkichLokalizacji(x1 + 1)(y1).Enabled Then

                ElseIf Not BMP.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Then
                    BMP.Add(ListaWszystkichLokalizacji(x1 + 1)(y1))
                End If

                If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Then
                ElseIf Not ListaWszystkichLokalizacji(x1)(y1 + 1).Enabled Then

                ElseIf Not BMP.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Then
                    BMP.Add(ListaWszystkichLokalizacji(x1)(y1 + 1))
                End If

                If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Then
                    Continue For
                ElseIf Not ListaWszystkichLokalizacji(x1)(y1 - 1).Enabled Then

                ElseIf Not BMP.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Then
                    BMP.Add(ListaWszystkichLokalizacji(x1)(y1 - 1))
                End If
            Next
            ' A cell is counted once, so a group whose only free cell touches two of its dots, as
            ' (6,6) for dots at (5,5), (5,6) and (6,5), is picked too.
            If BMP.Count = 1 Then
                potencjalneOkrazenie.AddRange(BMP)
            End If
        Next
        For x = 0 To potencjalneOkrazenie.Count - 1

        Next
        Return potencjalneOkrazenie
    End Function
    ''' <summary>
    ''' Grows each group outward through orthogonal neighbours until nothing changes. A neighbour
    ''' joins when it is in listaBrzegowa or is not a listaKropekGracz2 cell, and is not already in
    ''' the group. A group touching any cell of any Listastrefowa group is dropped. grupy is changed
    ''' in place and also returned.
    ''' </summary>
    Private Function PotencjalneOkrazenie(ByRef grupy As List(Of List(Of DoubleBufferPanel)), ByRef listaBrzegowa As List(Of DoubleBufferPanel), ByRef Listastrefowa As List(Of List(Of DoubleBufferPanel))) As List(Of List(Of DoubleBufferPanel)) ' bez strony nie okrazone bo latwo to chyba bedzie bypassowac
        'zwroci teraz mi gdy w grupie jest tylkoijedna mozliwosc
        Do
            ' zmiana is reset on every pass, so the Do loop ends after the first pass that adds
            ' nothing, or once every group has been dropped.
            Dim zmiana As Boolean = False
            For x = grupy.Count - 1 To 0 Step -1
                ' The For bound is taken once, so cells added during this pass are examined in the
                ' next pass of the Do loop.
                For y = 0 To grupy(x).Count - 1
                    Dim X1 = 0
                    Dim Y1 = 0
                    For a = 0 To ListaWszystkichLokalizacji.Count - 1
                        For b = 0 To ListaWszystkichLokalizacji(a).Count - 1
                            If ListaWszystkichLokalizacji(a)(b).Name = grupy(x)(y).Name Then
                                X1 = a
                                Y1 = b
                            End If
                        Next
                    Next
                    Dim test As Boolean = True

                    For g = 0 To Listastrefowa.Count - 1
                        ' A hit removes group x and clears test; the Else branch below then leaves
                        ' this group's member loop, so grupy(x) is not read after RemoveAt.
                        If Listastrefowa(g).Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) Or Listastrefowa(g).Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) Or Listastrefowa(g).Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) Or Listastrefowa(g).Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) Then
                            test = False
                            grupy.RemoveAt(x)
                            Exit For
                        End If

                    Next
                    If test Then
                        ' The listaBrzegowa test only adds what the second test would miss when
                        ' listaBrzegowa holds a listaKropekGracz2 cell. Otherwise any neighbour
                        ' outside listaKropekGracz2, free or not, joins the group.
                        If listaBrzegowa.Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) Then
                            grupy(x).Add(ListaWszystkichLokalizacji(X1 - 1)(Y1))
                            zmiana = True
                        ElseIf Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1 - 1)(Y1)) Then

                            grupy(x).Add(ListaWszystkichLokalizacji(X1 - 1)(Y1))
                            zmiana = True
                        End If
                        If listaBrzegowa.Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) Then
                            grupy(x).Add(ListaWszystkichLokalizacji(X1 + 1)(Y1))
                            zmiana = True
                        ElseIf Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1 + 1)(Y1)) Then
                            grupy(x).Add(ListaWszystkichLokalizacji(X1 + 1)(Y1))
                            zmiana = True
                        End If
                        If listaBrzegowa.Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) Then
                            grupy(x).Add(ListaWszystkichLokalizacji(X1)(Y1 + 1))
                            zmiana = True
                        ElseIf Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1)(Y1 + 1)) Then
                            grupy(x).Add(ListaWszystkichLokalizacji(X1)(Y1 + 1))
                            zmiana = True
                        End If
                        If listaBrzegowa.Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) Then
                            grupy(x).Add(ListaWszystkichLokalizacji(X1)(Y1 - 1))
                            zmiana = True
                        ElseIf Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) And Not grupy(x).Contains(ListaWszystkichLokalizacji(X1)(Y1 - 1)) Then
                            grupy(x).Add(ListaWszystkichLokalizacji(X1)(Y1 - 1))
                            zmiana = True
                        End If
                    Else
                        Exit For
                    End If
                Next

            Next

            If grupy.Count = 0 Then Exit Do
            If Not zmiana Then Exit Do
        Loop
        Return grupy
    End Function
    ''' <summary>
    ''' Returns each candidate once for every group in which it is the only Enabled orthogonal
    ''' neighbour held by neither list, matched by Name. Example: a group whose free neighbours are
    ''' (2,5) and (2,6) passes neither, while one whose only free neighbour is (2,5) passes (2,5). A
    ''' group with no such neighbour passes every candidate.
    ''' </summary>
    Private Function SprawdzCzyJestPotencjalneOkrazenie(ByRef listaPotencjalnych As List(Of DoubleBufferPanel), ByRef grupy As List(Of List(Of DoubleBufferPanel))) As List(Of DoubleBufferPanel)
        Dim listarozwiania As New List(Of DoubleBufferPanel)
        For p = 0 To listaPotencjalnych.Count - 1
            For g = 0 To grupy.Count - 1
                Dim test As Boolean = True
                Dim x1 = 0
                Dim y1 = 0
                For gp = 0 To grupy(g).Count - 1
                    x1 = 0
                    y1 = 0

                    For x = 0 To ListaWszystkichLokalizacji.Count - 1
                        For y = 0 To ListaWszystkichLokalizacji(x).Count - 1
                            If ListaWszystkichLokalizacji(x)(y).Name = grupy(g)(gp).Name Then
                                x1 = x
                                y1 = y
                            End If
                        Next
                    Next
                    ' Neighbours held by either list are ignored, as are non-Enabled ones; any
                    ' other neighbour whose Name differs from the candidate's sets test to False.
                    ' test is not reset per cell, so one failing cell fails the whole group.
                    If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Then
                    Else
                        If ListaWszystkichLokalizacji(x1)(y1 - 1).Enabled Then
                            If ListaWszystkichLokalizacji(x1)(y1 - 1).Name <> listaPotencjalnych(p).Name Then test = False
                        End If
                    End If

                    If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Then
                    Else
                        If ListaWszystkichLokalizacji(x1)(y1 + 1).Enabled Then
                            If ListaWszystkichLokalizacji(x1)(y1 + 1).Name <> listaPotencjalnych(p).Name Then test = False
                        End If

                    End If

                    If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Then
                    Else
                        If ListaWszystkichLokalizacji(x1 + 1)(y1).Enabled Then
                            If ListaWszystkichLokalizacji(x1 + 1)(y1).Name <> listaPotencjalnych(p).Name Then test = False
                        End If
                    End If


                    If listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Or listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Then
                        Continue For
                    Else
                        If ListaWszystkichLokalizacji(x1 - 1)(y1).Enabled Then
                            If ListaWszystkichLokalizacji(x1 - 1)(y1).Name <> listaPotencjalnych(p).Name Then test = False
                        End If
                    End If


                Next
                If test Then listarozwiania.Add(listaPotencjalnych(p))
            Next
        Next
        Return listarozwiania
    End Function
    ''' <summary>
    ''' Returns, each once, the orthogonal neighbours of the cells in listagracza that belong to
    ''' neither listaKropekGracz1 nor listaKropekGracz2. Enabled is not checked, so a non-Enabled
    ''' cell outside both lists is included.
    ''' </summary>
    Private Function brzegi(ByRef listagracza As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel)
        Dim listarozwiazan As New List(Of DoubleBufferPanel)
        For x = 0 To listagracza.Count - 1
            Dim x1, y1 As Integer
            x1 = 0
            y1 = 0
            For i = 0 To ListaWszystkichLokalizacji.Count - 1
                For y = 0 To ListaWszystkichLokalizacji(i).Count - 1
                    If ListaWszystkichLokalizacji(i)(y).Name = listagracza(x).Name Then
                        x1 = i
                        y1 = y
                    End If
                Next
            Next
            If Not listarozwiazan.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) And Not listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) And Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Then listarozwiazan.Add(ListaWszystkichLokalizacji(x1 - 1)(y1))
            If Not listarozwiazan.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) And Not listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) And Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Then listarozwiazan.Add(ListaWszystkichLokalizacji(x1 + 1)(y1))
            If Not listarozwiazan.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) And Not listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) And Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Then listarozwiazan.Add(ListaWszystkichLokalizacji(x1)(y1 + 1))
            If Not listarozwiazan.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) And Not listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) And Not listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Then listarozwiazan.Add(ListaWszystkichLokalizacji(x1)(y1 - 1))
        Next
        Return listarozwiazan
    End Function
    ''' <summary>
    ''' Applies two filters to panele, which itself is unchanged. The first keeps panels with at
    ''' least three of their eight neighbours held by either list; the second keeps those with at
    ''' least one neighbour in listaKropekGracz1. Example: two listaKropekGracz2 neighbours plus one
    ''' listaKropekGracz1 neighbour pass both filters, while three listaKropekGracz2 neighbours pass
    ''' only the first.
    ''' </summary>
    Private Function usuwanieNieoplacalnychDopolozenia2(ByRef panele As List(Of DoubleBufferPanel)) As List(Of DoubleBufferPanel)
        Dim rozwiazania As New List(Of DoubleBufferPanel)
        Dim x1 = 0
        Dim y1 = 0
        For x = 0 To panele.Count - 1

            For y = 0 To ListaWszystkichLokalizacji.Count - 1
                Dim test As Boolean = True
                For z = 0 To ListaWszystkichLokalizacji(y).Count - 1
                    If ListaWszystkichLokalizacji(y)(z).Name = panele(x).Name Then
                        x1 = y
                        y1 = z
                        Dim licznik = 0

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1 - 1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1 - 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1 + 1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1 + 1)) Then licznik += 1


                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1 + 1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1 + 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1 - 1)) Or listaKropekGracz2.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1 - 1)) Then licznik += 1

                        ' A failing panel stops both inner loops. A passing one is added and the
                        ' row scan goes on, adding it again only if another grid cell shares its
                        ' Name.
                        If licznik < 3 Then
                            test = False
                            Exit For
                        Else
                            rozwiazania.Add(panele(x))
                        End If
                    End If
                Next
                If Not test Then Exit For
            Next
        Next


        Dim listarozwiazania2 As New List(Of DoubleBufferPanel)
        For x = 0 To rozwiazania.Count - 1
            For y = 0 To ListaWszystkichLokalizacji.Count - 1
                Dim test As Boolean = True
                For z = 0 To ListaWszystkichLokalizacji(y).Count - 1
                    If ListaWszystkichLokalizacji(y)(z).Name = rozwiazania(x).Name Then
                        x1 = y
                        y1 = z
                        Dim licznik = 0

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 + 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1)(y1 - 1)) Then licznik += 1

                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1 - 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1 + 1)) Then licznik += 1


                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 - 1)(y1 + 1)) Then licznik += 1
                        If listaKropekGracz1.Contains(ListaWszystkichLokalizacji(x1 + 1)(y1 - 1)) Then licznik += 1

                        ' Same loop shape as the first pass, but counting only listaKropekGracz1
                        ' cells, so one such neighbour is enough to keep the panel.
                        If licznik < 1 Then
                            test = False
                            Exit For
                        Else
                            listarozwiazania2.Add(rozwiazania(x))
                        End If
                    End If
                Next
                If Not test Then Exit For
            Next
        Next
        Return listarozwiazania2
    End Function

    ''' <summary>
    ''' Declares test without a value and returns it, so the result is False for any (x, y).
    ''' </summary>
    Private Function MometySpecjalne(ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim test As Boolean
        Return test
    End Function

End Class
