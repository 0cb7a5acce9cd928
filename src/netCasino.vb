''' <summary>
''' This form advances games stored in partides through the states 'O', 'J', 'E' and 'A', and closes
''' them as 'T'. The game engine chosen depends on jocid: 2 for blackjack, 3 for roulette, 4 for
''' dice and 5 for the slot machine.
''' </summary>
Public Class netCasino
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' ds and row are shared by every query. Each query replaces ds, so values must be read from
    ''' row before the next query runs.
    ''' </summary>
    Dim baseDeDades As New gestor_bbdd
    Dim ds As New DataSet
    Dim row As DataRow

    Private Sub iniciar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles iniciar.Click
        registre.Text = "REGISTRE DEL SISTEMA - " & Now.ToString & vbCrLf
        registre.Text = registre.Text & vbCrLf
        ' The cleanup runs before the timer starts, so the first tick never sees games left over
        ' from an earlier run.
        netejaPartides()
        Temporitzador.Enabled = True
        ' Ticks come every 2 seconds. The 2, 5 and 10 second limits below are checked only on
        ' ticks, so they can run up to one interval late.
        Temporitzador.Interval = 2000 ' Temporizador ajustat a 2 segons
    End Sub

    Private Sub parar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles parar.Click
        ' Stopping only halts the ticks. Games keep their state in the database until the next
        ' Iniciar closes them.
        Temporitzador.Enabled = False
    End Sub

    Private Sub Temporitzador_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Temporitzador.Tick
        ' All state changes happen in this one handler on the UI thread, so one tick finishes
        ' before the next begins.
        consultaPartides()
    End Sub

    Protected Sub netejaPartides()
        ' Every game not already 'T' is closed, and the auxiliary table is emptied. This happens
        ' on each press of Iniciar, so games left from an earlier run are never resumed.
        baseDeDades.sql_insert("UPDATE partides SET [estat] = 'T' WHERE [estat]<>'T'")
        registre.Text = registre.Text & "Tancant partides obertes antigues..." & vbCrLf
        baseDeDades.sql_insert("DELETE FROM aux_partides")
        registre.Text = registre.Text & "Borrant taules auxiliars..." & vbCrLf & vbCrLf
    End Sub

    Protected Sub consultaPartides()

        ' Aquest mètode gestiona els canvis d'estat de les partides
        ' a cada tic del temporitzador

        Dim nouN As Integer
        Dim nPartida As Integer
        Dim dataAposta As Date
        Dim columnaJugapl As Integer
        Dim columnaValorAposta As Integer
        Dim jugapl1 As Integer
        Dim jugapl2 As Integer
        Dim jugapl3 As Integer
        Dim jugapl4 As Integer
        Dim njugadors As Integer
        Dim partida_daus As partida_daus
        Dim partida_ruleta As partida_ruleta
        Dim partida_blackjack As partida_blackjack
        Dim dataFi As Date
        Dim columnaIdpl As Integer

        ' Only the first row of this grouped count is read, so each tick moves at most one state
        ' of multiplayer games. With no ORDER BY, the database decides which state comes first,
        ' and the others wait for later ticks. If there are no multiplayer games, no row comes
        ' back and the else branch logs that there are none.
        ds = baseDeDades.sql_query("SELECT [estat],COUNT(*) FROM partides WHERE [multijugador]=1 GROUP BY [estat]")
        If ds.Tables(0).Rows.Count <> 0 Then
            row = ds.Tables.Item(0).Rows.Item(0)
            ' Canvi d'estat de les partides "Oberta" a "Jugant-se"                   
            If row(0).ToString = "O" And row(1).ToString <> "0" Then
                registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " Partides obertes: " & row(1).ToString
                registre.Text = registre.Text & vbCrLf

                ' Si hi ha partides obertes sense cap jugador, finalitzem aquestes partides
                ds = baseDeDades.sql_query("SELECT COUNT(*) FROM partides WHERE [estat]='O' AND [multijugador]=1 AND ((idpl1 is NULL OR idpl1=0) AND (idpl2 is NULL OR idpl2=0) AND (idpl3 is NULL OR idpl3=0) AND (idpl4 is NULL OR idpl4=0))")
                row = ds.Tables.Item(0).Rows.Item(0)
                If row(0).ToString <> "0" Then
                    registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " Partides obertes sense jugadors: " & row(0).ToString
                    registre.Text = registre.Text & vbCrLf
                    ' Each empty game is closed with its own UPDATE, which logs its id and stamps
                    ' dataFi with the time of closing.
                    ds = baseDeDades.sql_query("SELECT [id],[estat] FROM partides WHERE [estat]='O' AND [multijugador]=1 AND ((idpl1 is NULL OR idpl1=0) AND (idpl2 is NULL OR idpl2=0) AND (idpl3 is NULL OR idpl3=0) AND (idpl4 is NULL OR idpl4=0))")
                    For Each row In ds.Tables.Item(0).Rows
                        registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " Partida oberta sense jugadors finalitzada: " & row(0).ToString
                        registre.Text = registre.Text & vbCrLf
                        baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'T',[dataFi]='" & Now & "' WHERE [id]=" & row(0).ToString)
                    Next
                End If
                ' Games closed just above are now 'T' and no longer match, so only games with at
                ' least one seat filled are switched to 'J'.
                ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [estat]='O' AND [multijugador]=1")
                For Each row In ds.Tables.Item(0).Rows
                    jugapl1 = 0
                    jugapl2 = 0
                    jugapl3 = 0
                    jugapl4 = 0
                    njugadors = 0
                    registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " Canvi d'estat 'O' => 'J' idPartida:" & row("id").ToString
                    registre.Text = registre.Text & vbCrLf

                    'Si la partida es de Blackjack:
                    If row("jocid").ToString = "2" Then
                        'Nomes es calcula amb Blackjack
                        partida_blackjack = New partida_blackjack
                        ' The dealer's cards are dealt while the game is still 'O', before it is
                        ' switched to 'J'.
                        registre.Text = registre.Text & partida_blackjack.cartesBanca(row("id").ToString) & vbCrLf
                    End If

                    ' Comprovem si a la partida paràmetre totes les variables amb informació
                    ' dels jugadors són plenes, escrivint en altres variables de control 
                    ' mitjançant un 0/1 i efectuant la suma de variables a la final.
                    If Not String.IsNullOrEmpty(row("idpl1").ToString) Then jugapl1 = 1
                    If Not String.IsNullOrEmpty(row("idpl2").ToString) Then jugapl2 = 1
                    If Not String.IsNullOrEmpty(row("idpl3").ToString) Then jugapl3 = 1
                    If Not String.IsNullOrEmpty(row("idpl4").ToString) Then jugapl4 = 1

                    ' Calculem el número de jugadors que tenen amb informació pròpia
                    ' Serveix per gestionar les condicions de canvi al nou estat
                    ' de joc que es determinen al gestor de base de dades.
                    njugadors = jugapl1 + jugapl2 + jugapl3 + jugapl4

                    ' Canviem l'estat de la partida a "Jugant-se", actualitzem la data de l'aposta 
                    ' i actualitzem el número de jugadors que conté i en quins llocs asseguts.
                    ' La pàgina d'acollida por fer canvis de partida filtrant automàticament els jugadors
                    ' que executen una partida en l'estat "Oberta" o "Jugant-se" al ser-hi dins amb els 
                    ' que s'uneixen.

                    baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'J',[dataAposta]='" & Now & _
                                            "',[njugadors]=" & njugadors.ToString & ",[jugapl1]=" & jugapl1.ToString & _
                                            ",[jugapl2]=" & jugapl2.ToString & ",[jugapl3]=" & jugapl3.ToString & _
                                            ",[jugapl4]=" & jugapl4.ToString & _
                                            " WHERE [id]=" & row("id").ToString)

                Next
                'Sinó, Canvi d'estat de les partides "Jugant-se" a "Executant-se"
            ElseIf row(0).ToString = "J" And row(1).ToString <> "0" Then
                registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " Partides jugant-se: " & row(1).ToString & vbCrLf
                registre.Text = registre.Text & vbCrLf

                ' Si hi ha partides jugant-se, pels quals no hi ha cap usuari associat
                ' finalitzem aquestes partides
                ds = baseDeDades.sql_query("SELECT COUNT(*) FROM partides WHERE [estat]='J' AND [multijugador]=1 AND ((idpl1 is NULL OR idpl1=0) AND (idpl2 is NULL OR idpl2=0) AND (idpl3 is NULL OR idpl3=0) AND (idpl4 is NULL OR idpl4=0))")
                row = ds.Tables.Item(0).Rows.Item(0)
                If row(0).ToString <> "0" Then
                    registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " Partides jugant-se sense jugadors: " & row(0).ToString
                    registre.Text = registre.Text & vbCrLf
                    ds = baseDeDades.sql_query("SELECT [id],[estat] FROM partides WHERE [estat]='J' AND [multijugador]=1 AND ((idpl1 is NULL OR idpl1=0) AND (idpl2 is NULL OR idpl2=0) AND (idpl3 is NULL OR idpl3=0) AND (idpl4 is NULL OR idpl4=0))")
                    For Each row In ds.Tables.Item(0).Rows
                        registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " Partida jugant-se sense jugadors finalitzada: " & row("id").ToString
                        registre.Text = registre.Text & vbCrLf
                        baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'T',[dataFi]='" & Now & "' WHERE [id]=" & row("id").ToString)
                    Next
                End If

                'Sinó, PARTIDES QUE TRANSICIONEN CAP A 'EXECUTANT-SE' (CAP A 'E')

                ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [estat]='J' AND [multijugador]=1")
                For Each row In ds.Tables.Item(0).Rows
                    ' Busquem si la partida que estem visualitzant a la fila fins al moment
                    ' porta un temps superior al determinat com a límit d'espera d'acció per un usuari
                    ' en cas afirmatiu, treiem una tirada del joc a la que està asignada.
                    dataAposta = Convert.ToDateTime(row("dataAposta").ToString)
                    ' Both variables start from n. nouN is the running counter raised for
                    ' each timed-out seat and written back to the row. nPartida keeps the
                    ' value as read, for the comparison.
                    nouN = Convert.ToInt32(row("n").ToString)
                    nPartida = Convert.ToInt32(row("n").ToString)
                    ' A game runs once its counter n is greater than njugadors. For example, with
                    ' njugadors 2 and n 2 it waits. If one seat then times out, n becomes 3 and
                    ' the game runs on a later tick. The estat check repeats the WHERE filter.
                    If nPartida > Convert.ToInt32(row("njugadors").ToString) And row("estat").ToString = "J" Then

                        registre.Text = registre.Text & "Hora:" & vbCrLf & Now.ToString & " idPartida:" & row("id").ToString & " Executa JOC" & vbCrLf

                        If row("jocid").ToString = "4" Then
                            'Nomes es calcula amb daus
                            partida_daus = New partida_daus
                            ' The row is set to 'E' before the draw. It then leaves the 'J'
                            ' selection, so a later tick does not run it again even if the engine
                            ' call throws partway.
                            baseDeDades.sql_insert("UPDATE partides SET [estat]='E' WHERE [id]=" & row("id").ToString)

                            Dim cad_resultat As String = partida_daus.tira_daus(row("id").ToString)
                            registre_daus.Text = registre_daus.Text & "Executant idPartida:" & row("id").ToString & vbCrLf
                            registre_daus.Text = registre_daus.Text & "Valor dels daus: " & cad_resultat & vbCrLf
                            cad_resultat = partida_daus.comproba_resultats(row("id").ToString, row("multijugador").ToString)
                            registre_daus.Text = registre_daus.Text & "Resultat de les apostes: " & vbCrLf & cad_resultat & vbCrLf & vbCrLf


                        ElseIf row("jocid").ToString = "3" Then
                            'Nomes es calcula amb ruleta
                            partida_ruleta = New partida_ruleta
                            baseDeDades.sql_insert("UPDATE partides SET [estat]='E' WHERE [id]=" & row("id").ToString)
                            Dim cad_resultat As String = partida_ruleta.tirada_ruleta(row("id").ToString)
                            registre_ruleta.Text = registre_ruleta.Text & "Executant idPartida:" & row("id").ToString & vbCrLf
                            registre_ruleta.Text = registre_ruleta.Text & "Valor del la ruleta: " & cad_resultat & vbCrLf
                            cad_resultat = partida_ruleta.comproba_resultats(row("id").ToString, row("multijugador").ToString)
                            registre_ruleta.Text = registre_ruleta.Text & "Resultat de les apostes: " & vbCrLf & cad_resultat & vbCrLf & vbCrLf


                        ElseIf row("jocid").ToString = "2" Then
                            'Nomes es calcula amb Blackjack
                            partida_blackjack = New partida_blackjack
                            baseDeDades.sql_insert("UPDATE partides SET [estat]='E' WHERE [id]=" & row("id").ToString)
                            ' Calculem la jugada amb les cartes actuals dels 4 jugadors
                            registre_blackjack.Text = registre_blackjack.Text & "Executant idPartida:" & row("id").ToString & vbCrLf
                            Dim cad_resultat As String = partida_blackjack.comprovaResultats(row("id").ToString, row("multijugador").ToString)
                            registre_blackjack.Text = registre_blackjack.Text & "Resultat de les apostes:" & vbCrLf & cad_resultat & vbCrLf & vbCrLf

                        End If

                    ElseIf (Now() > dataAposta.AddSeconds(10)) And row("jocid").ToString <> "2" Then
                        ' row(0) is taken as the game id, which holds only while id is the first
                        ' column of partides.
                        registre.Text = registre.Text & "Partida " & row(0).ToString & " amb temps d'aposta esgotat." & vbCrLf
                        registre.Text = registre.Text & "temps inicial aposta:" & dataAposta.ToString & vbCrLf
                        registre.Text = registre.Text & "temps maxim aposta:" & dataAposta.AddSeconds(10).ToString & vbCrLf

                        ' Si algun usuari es passa el temps de resposta amb alguna aposta
                        ' pròpia determinada al sistema, le seva aposta desapareix i 
                        ' no serà vàlida per a la partida
                        columnaIdpl = 8
                        columnaJugapl = 10
                        columnaValorAposta = 12
                        ' Seat columns are read by position from SELECT *. Starting at 8, 10 and
                        ' 12 and stepping by 6, the four passes read columns 8/14/20/26,
                        ' 10/16/22/28 and 12/18/24/30. Reordering or inserting columns in partides
                        ' changes which fields these reads hit.
                        For i = 1 To 4
                            If Not (String.IsNullOrEmpty(row(columnaIdpl).ToString) And (Not row(columnaIdpl).ToString = "0")) Then
                                If row(columnaJugapl).ToString = "1" Then
                                    If (String.IsNullOrEmpty(row(columnaValorAposta).ToString) Or row(columnaValorAposta).ToString = "0") Then
                                        ' Each seat counted here adds 1 to n, so enough timed-out
                                        ' seats lift n above njugadors and release the game
                                        ' without waiting for those players.
                                        nouN = nouN + 1
                                        If columnaIdpl = 8 Then
                                            baseDeDades.sql_insert("UPDATE [partides] SET [jugapl1]=0 WHERE [id]=" & row(0).ToString)
                                            registre.Text = registre.Text & "Jugador 1 amb temps d'aposta excedit." & vbCrLf & vbCrLf
                                        ElseIf columnaIdpl = 14 Then
                                            baseDeDades.sql_insert("UPDATE [partides] SET [jugapl2]=0 WHERE [id]=" & row(0).ToString)
                                            registre.Text = registre.Text & "Jugador 2 amb temps d'aposta excedit." & vbCrLf & vbCrLf
                                        ElseIf columnaIdpl = 20 Then
                                            baseDeDades.sql_insert("UPDATE [partides] SET [jugapl3]=0 WHERE [id]=" & row(0).ToString)
                                            registre.Text = registre.Text & "Jugador 3 amb temps d'aposta excedit." & vbCrLf & vbCrLf
                                        ElseIf columnaIdpl = 26 Then
                                            baseDeDades.sql_insert("UPDATE [partides] SET [jugapl4]=0 WHERE [id]=" & row(0).ToString)
                                            registre.Text = registre.Text & "Jugador 4 amb temps d'aposta excedit." & vbCrLf & vbCrLf
                                        End If
                                    End If


                                End If


                            End If
                            columnaIdpl = columnaIdpl + 6
                            columnaJugapl = columnaJugapl + 6
                            columnaValorAposta = columnaValorAposta + 6
                        Next
                        ' n is written even when no seat was counted, and then it keeps the value
                        ' it had.
                        baseDeDades.sql_insert("UPDATE [partides] SET [n]=" & nouN.ToString & " WHERE [id]=" & row(0).ToString)
                    End If

                Next


                ' Canvi d'estat de les partides "Executant-se" a "Finalitzat"
            ElseIf row(0).ToString = "E" And row(1).ToString <> "0" Then
                ' jocid values other than 2, 3 and 4 are left in 'E' by this loop.
                ds = baseDeDades.sql_query("SELECT [id],[dataFi], [jocid] FROM partides WHERE [estat]='E' AND [multijugador]=1")
                For Each row In ds.Tables.Item(0).Rows
                    ' A NULL dataFi throws FormatException here in the same way. The 2-second wait
                    ' after dataFi is checked only on ticks, so it acts between 2 and about 4
                    ' seconds later.
                    dataFi = Convert.ToDateTime(row("dataFi").ToString)
                    If (row("jocid").ToString = "4") And (Now > dataFi.AddSeconds(2)) Then
                        'Si els daus
                        partida_daus = New partida_daus
                        partida_daus.finalitzaRonda(row("id").ToString)
                    ElseIf (row("jocid").ToString = "3") And (Now > dataFi.AddSeconds(2)) Then
                        'Si la ruleta
                        partida_ruleta = New partida_ruleta
                        partida_ruleta.finalitzaRonda(row("id").ToString)
                    ElseIf (row("jocid").ToString = "2") And (Now > dataFi.AddSeconds(2)) Then
                        'Si el blackjack
                        partida_blackjack = New partida_blackjack
                        partida_blackjack.finalitzaRonda(row("id").ToString)
                    End If
                Next


                ' Canvi d'estat de les partides "Afegint-se a la cua" a "Oberta"
            ElseIf row(0).ToString = "A" And row(1).ToString <> "0" Then
                ds = baseDeDades.sql_query("SELECT [id],[dataFi], [jocid] FROM partides WHERE [estat]='A' AND [multijugador]=1")
                For Each row In ds.Tables.Item(0).Rows
                    registre.Text = registre.Text & "Hora:" & Now.ToString & vbCrLf & "Canvi d'estat 'A' -> 'O'"
                    ' A game in 'A' only gets a new round once 5 seconds have passed since dataFi.
                    ' Until then it stays in 'A' and is checked again on every tick.
                    dataFi = Convert.ToDateTime(row("dataFi").ToString)
                    If (row("jocid").ToString = "4") Then
                        'Si els daus
                        partida_daus = New partida_daus
                        If (Now > dataFi.AddSeconds(5)) Then
                            partida_daus.novaRonda(row("id").ToString)
                        End If
                    ElseIf (row("jocid").ToString = "3") Then
                        'Si la ruleta
                        partida_ruleta = New partida_ruleta
                        If (Now > dataFi.AddSeconds(5)) Then
                            partida_ruleta.novaRonda(row("id").ToString)
                        End If
                    ElseIf (row("jocid").ToString = "2") Then
                        'Si el blackjack
                        partida_blackjack = New partida_blackjack
                        If (Now > dataFi.AddSeconds(5)) Then
                            partida_blackjack.novaRonda(row("id").ToString)
                        End If
                    End If
                Next
            Else
                registre.Text = registre.Text & "Hora:" & Now.ToString & vbCrLf & "No hi han partides." & vbCrLf
            End If
        Else
            registre.Text = registre.Text & "Hora:" & Now.ToString & vbCrLf & "No hi han partides." & vbCrLf
        End If
        ' Jocs d'un jugador

        ' Determinem el número de partides que hi ha
        ' en estat Oberta per a jocs d'un sol jugador
        ds = baseDeDades.sql_query("SELECT COUNT(*) FROM partides WHERE [estat]='O' AND [multijugador]=0")
        row = ds.Tables.Item(0).Rows.Item(0)
        If row(0).ToString <> "0" Then
            registre_jugador.Text = registre_jugador.Text & "Hora:" & Now.ToString & " Partides obertes: " & row(0).ToString
            registre_jugador.Text = registre_jugador.Text & vbCrLf

            ' Si hi ha partides obertes sense cap jugador, finalitzem aquestes partides linia a linia
            ' Comprova els jugadors mitjançant l'unic jugador possible 'idpl1'
            ds = baseDeDades.sql_query("SELECT COUNT(*) FROM partides WHERE [estat]='O' AND [multijugador]=0 AND (idpl1 is NULL OR idpl1=0)")
            row = ds.Tables.Item(0).Rows.Item(0)
            If row(0).ToString <> "0" Then
                ' Si hi ha partides obertes sense jugadors, s'en fan n files de registres de control
                ' i es tanquen.
                ds = baseDeDades.sql_query("SELECT [id],[estat] FROM partides WHERE [estat]='O' AND [multijugador]=0 AND (idpl1 is NULL OR idpl1=0)")
                For Each row In ds.Tables.Item(0).Rows
                    registre_jugador.Text = registre_jugador.Text & "Hora:" & Now.ToString & " Partida oberta sense jugadors finalitzada: " & row(0).ToString
                    registre_jugador.Text = registre_jugador.Text & vbCrLf
                    baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'T',[dataFi]='" & Now & "' WHERE [id]=" & row(0).ToString)
                Next
            End If

            '*********************************************************************************************************************
            ' Commutem a l'estat "Jugant-se", prèviament desem la carta de la banca en els jocs de
            ' tipus Blackjack, tal i com es fa en partides multijugador.
            '*********************************************************************************************************************
            ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [estat]='O' AND [multijugador]=0")
            For Each row In ds.Tables.Item(0).Rows
                If row("jocid").ToString = "2" Then
                    'Nomes es calcula amb Blackjack
                    partida_blackjack = New partida_blackjack
                    registre.Text = registre.Text & partida_blackjack.cartesBanca(row("id").ToString) & vbCrLf
                End If

                ' Single-player games start with n = 1 and njugadors = 1, so they run only after n
                ' rises above 1. dataFi is cleared so that an old end time is not carried into the
                ' new round.
                baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'J',[dataAposta]='" & Now() & _
                        "',[dataFi]=NULL,[n]=1, [njugadors]= 1,[jugapl1]=1 WHERE [id]=" & row("id").ToString)
            Next

        End If

        ' Canvi d'estat de les partides "Jugant-se" a "Executant-se"
        ds = baseDeDades.sql_query("SELECT COUNT(*) FROM partides WHERE [estat]='J' AND [multijugador]=0")
        row = ds.Tables.Item(0).Rows.Item(0)
        If row(0).ToString <> "0" Then
            registre_jugador.Text = registre_jugador.Text & "Hora:" & Now.ToString & " Partides jugant-se: " & row(0).ToString & vbCrLf
            registre_jugador.Text = registre_jugador.Text & vbCrLf

            ' Comprova els jugadors mitjançant l'únic jugador possible 'idpl1'
            ds = baseDeDades.sql_query("SELECT COUNT(*) FROM partides WHERE [estat]='J' AND [multijugador]=0 AND (idpl1 is NULL OR idpl1=0)")
            row = ds.Tables.Item(0).Rows.Item(0)
            If row(0).ToString <> "0" Then
                ' Si hi ha partides jugant-se sense jugadors, s'en fan n files de registres de control
                ' i es tanquen.
                registre_jugador.Text = registre_jugador.Text & "Hora:" & Now.ToString & " Partides jugant-se sense jugadors: " & row(0).ToString
                registre_jugador.Text = registre_jugador.Text & vbCrLf
                ds = baseDeDades.sql_query("SELECT [id],[estat] FROM partides WHERE [estat]='J' AND [multijugador]=0 AND (idpl1 is NULL OR idpl1=0)")
                For Each row In ds.Tables.Item(0).Rows
                    registre_jugador.Text = registre_jugador.Text & "Hora:" & Now.ToString & " Partida jugant-se sense jugadors finalitzada: " & row("id").ToString
                    registre_jugador.Text = registre_jugador.Text & vbCrLf
                    baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'T',[dataFi]='" & Now & "' WHERE [id]=" & row("id").ToString)
                Next
            End If


            ' Revisem les partides que estan jugant-se per als casinos amb
            ' jugador únic per treure cartes o fer seleccions a la ruleta
            ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [estat]='J' AND [multijugador]=0")
            For Each row In ds.Tables.Item(0).Rows
                ' Si es detecta una partida que s'està jugant amb un jugador
                ' es decideix si es treu una carta per a aquest tipus de jocs o es
                ' passa al motor de ruleta i s'acaba la partida al seu torn segons l'id de joc
                nPartida = Convert.ToInt32(row("n").ToString)
                ' This uses the same trigger rule as multiplayer, n greater than njugadors. There
                ' is no bet timeout for single-player games.
                If nPartida > Convert.ToInt32(row("njugadors").ToString) And row("estat").ToString = "J" Then

                    registre_jugador.Text = registre_jugador.Text & "Hora:" & Now.ToString & " idPartida:" & row("id").ToString & " Executa JOC" & vbCrLf

                    ' The slot machine (jocid 5) is handled only for single-player games.
                    If row("jocid").ToString = "5" Then
                        ''-------------------------------------------- Maquina Escurabutxaques ---------------------------------------------------------------------
                        Dim escurabutxaques As New partida_escurabutxaques
                        registre_jugador.Text = registre_jugador.Text & "Executant Maq.escurabutxaques idPartida:" & row("id").ToString & vbCrLf
                        ' As in multiplayer, the state is set to 'E' before the engine call, so
                        ' the game is not picked up again as 'J'.
                        baseDeDades.sql_insert("UPDATE partides SET [estat]='E' WHERE [id]=" & row("id").ToString)
                        registre_jugador.Text = registre_jugador.Text & escurabutxaques.tirada(row("id").ToString) & vbCrLf
                        registre_jugador.Text = registre_jugador.Text & escurabutxaques.comprobaResultats(row("id").ToString) & vbCrLf

                        '*****************************************************************************************************************
                    ElseIf row("jocid").ToString = "4" Then
                        '--------------------------------------------------- Daus ---------------------------------------------------------------------
                        partida_daus = New partida_daus
                        registre_jugador.Text = registre_jugador.Text & "Executant Daus idPartida:" & row("id").ToString & vbCrLf
                        baseDeDades.sql_insert("UPDATE partides SET [estat]='E' WHERE [id]=" & row("id").ToString)
                        ' The id is read from column 0 here, which assumes id is the first column
                        ' returned by SELECT *.
                        registre_jugador.Text = registre_jugador.Text & partida_daus.tira_daus(row(0).ToString)
                        registre_jugador.Text = registre_jugador.Text & partida_daus.comproba_resultats(row("id").ToString, row("multijugador").ToString)
                        '*****************************************************************************************************************

                    ElseIf row("jocid").ToString = "3" Then
                        '--------------------------------------------------- Ruleta ---------------------------------------------------------------------
                        partida_ruleta = New partida_ruleta
                        registre_jugador.Text = registre_jugador.Text & "Executant Ruleta idPartida:" & row("id").ToString & vbCrLf
                        baseDeDades.sql_insert("UPDATE partides SET [estat]='E' WHERE [id]=" & row("id").ToString)
                        registre_jugador.Text = registre_jugador.Text & partida_ruleta.tirada_ruleta(row("id").ToString)
                        registre_jugador.Text = registre_jugador.Text & partida_ruleta.comproba_resultats(row("id").ToString, row("multijugador").ToString)
                        '*****************************************************************************************************************

                    ElseIf row("jocid").ToString = "2" Then
                        '--------------------------------------------------- Blackjack ---------------------------------------------------------------------
                        partida_blackjack = New partida_blackjack 'Instanciem una variable de tipus partida_blackjack
                        registre_jugador.Text = registre_jugador.Text & "Executant Blackjack idPartida:" & row("id").ToString & vbCrLf
                        baseDeDades.sql_insert("UPDATE partides SET [estat]='E' WHERE [id]=" & row("id").ToString)
                        registre_jugador.Text = registre_jugador.Text & partida_blackjack.comprovaResultats(row("id").ToString, row("multijugador").ToString)

                        '*****************************************************************************************************************
                    End If
                End If
            Next
        End If

        ' Single-player games waiting in 'A' get a new round once 5 seconds have passed since
        ' dataFi, checked only at tick granularity.
        ds = baseDeDades.sql_query("SELECT COUNT(*) FROM partides WHERE [estat]='A' AND [multijugador]=0")
        row = ds.Tables.Item(0).Rows.Item(0)
        If row(0).ToString <> "0" Then
            ds = baseDeDades.sql_query("SELECT [id],[dataFi],[jocid] FROM partides WHERE [estat]='A' AND [multijugador]=0")
            For Each row In ds.Tables.Item(0).Rows
                ' A NULL dataFi throws FormatException here before any game type is checked.
                dataFi = Convert.ToDateTime(row("dataFi").ToString)
                If (row("jocid").ToString = "4") Then
                    'Si els daus
                    partida_daus = New partida_daus
                    dataFi = Convert.ToDateTime(row("dataFi").ToString)
                    If (Now > dataFi.AddSeconds(5)) Then
                        partida_daus.novaRonda(row("id").ToString)
                    End If
                ElseIf (row("jocid").ToString = "3") Then
                    'Si la ruleta
                    partida_ruleta = New partida_ruleta
                    dataFi = Convert.ToDateTime(row("dataFi").ToString)
                    If (Now > dataFi.AddSeconds(5)) Then
                        partida_ruleta.novaRonda(row("id").ToString)
                    End If
                ElseIf (row("jocid").ToString = "2") Then
                    'Si el blackjack
                    partida_blackjack = New partida_blackjack
                    dataFi = Convert.ToDateTime(row("dataFi").ToString)
                    If (Now > dataFi.AddSeconds(5)) Then
                        partida_blackjack.novaRonda(row("id").ToString)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' This clears only the on-screen panels. No game or database row changes.
    ''' </summary>
    Private Sub esborra_registre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles esborra_registre.Click
        registre.Text = ""
        registre_jugador.Text = ""
        registre_daus.Text = ""
        registre_ruleta.Text = ""
        registre_blackjack.Text = ""
    End Sub

    Private Sub sortir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sortir.Click
        Me.Close()
    End Sub
End Class
