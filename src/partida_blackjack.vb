''' <summary>
''' Deals the bank's cards and settles rounds stored in the partides table. Values already drawn for
''' a game are tracked in aux_partides.
''' </summary>
Public Class partida_blackjack

    Dim baseDeDades As New gestor_bbdd
    ''' <summary>
    ''' ds, resultRow, missatge and saldo are overwritten by each call and carry nothing from one
    ''' call to the next.
    ''' </summary>
    Dim ds As New DataSet
    Dim resultRow As DataRow
    Dim numeroRandom As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
    Dim baralla As baralla

    Dim missatge As String

    Dim saldo As Integer

    Public Sub New()
        Me.baralla = New baralla()
    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Mètode     :	cartesBanca
    'Parámetros:    idPartida            (I)
    'Retorno	:   String
    'Descripción:	Demana dues cartes a la baralla per a la banca
    '              i actualitza els resultats.            
    ' 
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function cartesBanca(ByVal idPartida As String) As String
        idPartida = idValid(idPartida)
        ' Clears the values recorded by earlier draws for this game, so both cards below start
        ' from a full set. This must run before demanaCarta.
        baseDeDades.sql_insert("DELETE FROM aux_partides WHERE [idPartida]=" & idPartida)

        ' Each call draws and records a value, so for a numeric id result2 cannot reuse the value
        ' drawn for result1.
        baseDeDades.sql_insert("UPDATE partides SET [result1]=" & demanaCarta(idPartida).ToString & " WHERE [id]=" & idPartida)
        baseDeDades.sql_insert("UPDATE partides SET [result2]=" & demanaCarta(idPartida).ToString & " WHERE [id]=" & idPartida)

        missatge = "Blackjack - Cartes demanades per la banca."
        Return missatge
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Mètode	    :	demanaCarta
    'Parámetros:    vIdPartida            (I) 
    'Retorno    :   Integer
    'Descripción:	Demana una carta aleatòria a la baralla.
    ' 
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function demanaCarta(ByVal vIdPartida As String) As Integer
        'Variables que utilitzarem en la funció
        Dim carta As String
        Dim numeroCarta As Integer
        Dim cartaNova As Boolean = False


        'Generem un valor aleatori
        'Es comprova que no s'hagi utilitzat
        Do
            numeroCarta = numeroAleatori(1, 53)
            'Quan el sistema genera una nova carta,
            'desa el seu valor a la taula auxiliar 'aux_partides'.
            'Mitjançant aquesta via, podrem saber si la carta
            'generada ja ha estat utilitzada al joc
            ds = baseDeDades.sql_query("SELECT COUNT(*) FROM aux_partides WHERE [valor]=" & numeroCarta.ToString & " AND [idPartida]=" & vIdPartida)
            ' The draw repeats until a value has no row for this game in aux_partides, then
            ' records it so later draws skip it. The loop ends only while an unused value remains.
            If ds.Tables(0).Rows(0).Item(0).ToString = "0" Then
                baseDeDades.sql_insert("INSERT INTO [aux_partides] ([idPartida],[valor]) VALUES (" & vIdPartida & "," & numeroCarta.ToString & ")")
                cartaNova = True
            End If
        Loop Until cartaNova

        carta = baralla.demanaCarta(numeroCarta)

        'Ampliant aquest programa, es pot retornar el pal i la carta. Per
        'als efectes del nostre joc, nomès retornem el número de carta.
        Return puntsCarta(Mid(carta, 1, Len(carta) - 1))

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Mètode	    :	comprovaResultats
    'Parámetros:    idPartida                       (I)
    '               multijugador                    (I)
    'Retorno	:   String                                    
    'Descripción:	Comprova els resultats de la partida.                                 
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function comprovaResultats(ByVal idPartida As String, ByVal multijugador As String) As String
        idPartida = idValid(idPartida)

        'Mètode per a carregar les dades de la partida.
        ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [id]=" & idPartida)
        ' With no matching row, as when idValid returned NULL, Rows(0) throws. The row is read
        ' once, so every balance below starts from the values stored before this call.
        resultRow = ds.Tables(0).Rows(0)

        'Inicialització del missatge.
        missatge = ""

        'Comprovem que el jugador hagi realitzat apostes tal com fa les comprovacions.
        'Adjuntem tots els casos possibles en activitats d'un jugador segons la llista de l'enunciat.
        If Convert.ToInt32(resultRow.Item("jugapl1").ToString()) = 1 And Convert.ToInt32(resultRow.Item("valorApostapl1").ToString()) > 21 Then
            ' A NULL in any column read here becomes "" and Convert.ToInt32 throws
            ' FormatException. A declared value over 21 loses the stake whatever the bank holds.
            saldo = Convert.ToInt32(resultRow.Item("saldopl1").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl1").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl1]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 1 ha perdut." & vbCrLf

        ElseIf Convert.ToInt32(resultRow.Item("jugapl1").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) > Convert.ToInt32(resultRow.Item("valorApostapl1").ToString) And Convert.ToInt32(resultRow.Item("valorApostapl1").ToString()) <> 21 Then
            ' result1 plus result2 is the bank's total. A total above the declared value loses the
            ' stake unless the declared value is 21. Bank 10 + 9 = 19 against 18 subtracts
            ' quantApostapl1.
            saldo = Convert.ToInt32(resultRow.Item("saldopl1").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl1").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl1]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 1 ha perdut davant la banca." & vbCrLf
            'Únicament es donarà en el cas que la banca tingui més punts que l'aposta del jugador sense que aquest en passi de 21. 
        ElseIf Convert.ToInt32(resultRow.Item("jugapl1").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) = Convert.ToInt32(resultRow.Item("valorApostapl1").ToString) Then
            ' Equal totals keep the balance, which is still written back.
            saldo = Convert.ToInt32(resultRow.Item("saldopl1").ToString())
            baseDeDades.sql_insert("UPDATE partides SET [saldopl1]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 1 ha empatat amb la banca." & vbCrLf
        ElseIf Convert.ToInt32(resultRow.Item("jugapl1").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) <> Convert.ToInt32(resultRow.Item("valorApostapl1").ToString) Then
            ' Reached only after the branches above fail, so the bank's total is below the declared
            ' value, or above a declared 21 (22 from two aces). The stake is added.
            saldo = Convert.ToInt32(resultRow.Item("saldopl1").ToString()) + Convert.ToInt32(resultRow.Item("quantApostapl1").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl1]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 1 guanya a la banca." & vbCrLf
        End If
        'La resta de comprovacions per als altres jugadors es basaran en la mateixa
        'línia de pensament. Es mostren tots els possibles resultats.

        If Convert.ToInt32(resultRow.Item("jugapl2").ToString()) = 1 And Convert.ToInt32(resultRow.Item("valorApostapl2").ToString()) > 21 Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl2").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl2").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl2]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 2 ha perdut." & vbCrLf

        ElseIf Convert.ToInt32(resultRow.Item("jugapl2").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) > Convert.ToInt32(resultRow.Item("valorApostapl2").ToString) And Convert.ToInt32(resultRow.Item("valorApostapl2").ToString()) <> 21 Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl2").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl2").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl2]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 2 ha perdut davant la banca." & vbCrLf
            'Únicament es donarà en el cas que la banca tingui més punts que l'aposta del jugador sense que aquest en passi de 21. 
        ElseIf Convert.ToInt32(resultRow.Item("jugapl2").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) = Convert.ToInt32(resultRow.Item("valorApostapl2").ToString) Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl2").ToString())
            baseDeDades.sql_insert("UPDATE partides SET [saldopl2]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 2 ha empatat amb la banca." & vbCrLf
        ElseIf Convert.ToInt32(resultRow.Item("jugapl2").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) <> Convert.ToInt32(resultRow.Item("valorApostapl2").ToString) Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl2").ToString()) + Convert.ToInt32(resultRow.Item("quantApostapl2").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl2]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 2 guanya a la banca." & vbCrLf
        End If

        If Convert.ToInt32(resultRow.Item("jugapl3").ToString()) = 1 And Convert.ToInt32(resultRow.Item("valorApostapl3").ToString()) > 21 Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl3").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl3").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl3]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 3 ha perdut." & vbCrLf

        ElseIf Convert.ToInt32(resultRow.Item("jugapl3").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) > Convert.ToInt32(resultRow.Item("valorApostapl3").ToString) And Convert.ToInt32(resultRow.Item("valorApostapl3").ToString()) <> 21 Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl3").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl3").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl3]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 3 ha perdut davant la banca." & vbCrLf
            'Únicament es donarà en el cas que la banca tingui més punts que l'aposta del jugador sense que aquest en passi de 21. 
        ElseIf Convert.ToInt32(resultRow.Item("jugapl3").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) = Convert.ToInt32(resultRow.Item("valorApostapl3").ToString) Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl3").ToString())
            baseDeDades.sql_insert("UPDATE partides SET [saldopl3]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 3 ha empatat amb la banca." & vbCrLf
        ElseIf Convert.ToInt32(resultRow.Item("jugapl3").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) <> Convert.ToInt32(resultRow.Item("valorApostapl3").ToString) Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl3").ToString()) + Convert.ToInt32(resultRow.Item("quantApostapl3").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl3]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 3 guanya a la banca." & vbCrLf
        End If

        If Convert.ToInt32(resultRow.Item("jugapl4").ToString()) = 1 And Convert.ToInt32(resultRow.Item("valorApostapl4").ToString()) > 21 Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl4").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl4").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl4]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 4 ha perdut." & vbCrLf

        ElseIf Convert.ToInt32(resultRow.Item("jugapl4").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) > Convert.ToInt32(resultRow.Item("valorApostapl4").ToString) And Convert.ToInt32(resultRow.Item("valorApostapl4").ToString()) <> 21 Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl4").ToString()) - Convert.ToInt32(resultRow.Item("quantApostapl4").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl4]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 4 ha perdut davant la banca." & vbCrLf
            'Únicament es donarà en el cas que la banca tingui més punts que l'aposta del jugador sense que aquest en passi de 21. 
        ElseIf Convert.ToInt32(resultRow.Item("jugapl4").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) = Convert.ToInt32(resultRow.Item("valorApostapl4").ToString) Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl4").ToString())
            baseDeDades.sql_insert("UPDATE partides SET [saldopl4]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 4 ha empatat amb la banca." & vbCrLf
        ElseIf Convert.ToInt32(resultRow.Item("jugapl4").ToString()) = 1 And (Convert.ToInt32(resultRow.Item("result1").ToString()) + Convert.ToInt32(resultRow.Item("result2").ToString)) <> Convert.ToInt32(resultRow.Item("valorApostapl4").ToString) Then
            saldo = Convert.ToInt32(resultRow.Item("saldopl4").ToString()) + Convert.ToInt32(resultRow.Item("quantApostapl4").ToString)
            baseDeDades.sql_insert("UPDATE partides SET [saldopl4]=" & saldo.ToString & " WHERE [id]=" & idPartida)
            missatge = missatge & "El jugador 4 guanya a la banca." & vbCrLf
        End If

        'Comprovem si la partida ha estat finalitzada, és a dir, que cap jugador
        'hagi realitzat apostes en 4 tandes.

        If missatge = "" Then
            ' An empty message means no player branch matched, and that is counted as a round
            ' without bets.
            ds = baseDeDades.sql_query("SELECT [partidesSenseApostes] FROM partides WHERE [id]=" & idPartida)
            ' The stored count plus this round. A stored 3 gives 4 and ends the game with estat
            ' 'T'.
            Dim partidesSenseApostes As Integer = Convert.ToInt32(ds.Tables(0).Rows(0).Item("partidesSenseApostes").ToString()) + 1

            If partidesSenseApostes >= 4 Then
                missatge = "Cap jugador ha realitzat apostes. Partida Finalitzada." & vbCrLf
                baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'T',[dataFi]='" & Now() & "' WHERE [id]=" & idPartida)
            Else
                missatge = "Cap jugador ha realitzat apostes." & vbCrLf
                baseDeDades.sql_insert("UPDATE partides SET [dataFi]='" & Now() & "',[partidesSenseApostes]=" & partidesSenseApostes.ToString & " WHERE [id]=" & idPartida)
            End If
        ElseIf missatge <> "" And multijugador = "1" Then
            'Cas joc multijugador.
            baseDeDades.sql_insert("UPDATE [partides] SET [n]=1, [dataFi]='" & Now() & "',[dataAposta]=NULL, [partidesSenseApostes]=0 WHERE [id]=" & idPartida)
        ElseIf missatge <> "" And multijugador = "0" Then
            'Cas joc d'un sol jugador.
            baseDeDades.sql_insert("UPDATE [partides] SET [n]=1,[estat]='A',[dataFi]='" & Now() & "',[dataAposta]=NULL, [partidesSenseApostes]=0 WHERE [id]=" & idPartida)
        End If
        ' With a non-empty message, "1" keeps estat and "0" sets it to 'A'. Both reset the count
        ' of rounds without bets to 0. Any other multijugador value writes no round state.
        Return missatge

    End Function

    Public Sub finalitzaRonda(ByVal idPartida As String)
        idPartida = idValid(idPartida)
        'Canviem l'estat a 'A'.
        baseDeDades.sql_insert("UPDATE partides SET [estat]='A' WHERE [id]=" & idPartida)
    End Sub

    Public Sub novaRonda(ByVal idPartida As String)
        idPartida = idValid(idPartida)
        ' Clears every bet and both bank cards and reopens the round with estat 'O'. The jugapl
        ' and saldo columns stay, and aux_partides is left for cartesBanca to clear.
        Me.baseDeDades.sql_insert("UPDATE partides SET [estat]='O',[dataFi]=NULL,[tipusApostapl1]=0,[valorApostapl1]=0,[quantApostapl1]=0,[tipusApostapl2]=0,[valorApostapl2]=0,[quantApostapl2]=0,[tipusApostapl3]=0,[valorApostapl3]=0,[quantApostapl3]=0,[tipusApostapl4]=0,[valorApostapl4]=0,[quantApostapl4]=0, [result1]=0, [result2]=0 WHERE [id]=" & idPartida)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Métode	:	idValid
    'Paràmetres: valor        (I)
    'Retorn	:   String
    'Descripció:	Retorna l'identificador com a número, o NULL si no
    '               és un número vàlid.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function idValid(ByVal valor As String) As String
        Dim numero As Long
        ' TryParse accepts surrounding spaces and a sign, and ToString rewrites the number, so "
        ' 007" becomes "7". Anything else becomes the text NULL, and "[id]=NULL" matches no row in
        ' SQL.
        If Long.TryParse(valor, numero) Then
            Return numero.ToString
        End If
        Return "NULL"
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Métode	:	numeroAleatori
    'Paràmetres: minim        (I)
    '            maxim        (I)
    'Retorn	:   Integer
    'Descripció:	Retorna un número aleatori entre minim (inclòs) i
    '               maxim (exclòs).
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function numeroAleatori(ByVal minim As Integer, ByVal maxim As Integer) As Integer
        ' maxim must exceed minim. Equal values make rang 0 and the division fails, and a smaller
        ' maxim makes CUInt overflow. The result lies from minim to maxim - 1.
        Dim rang As UInteger = CUInt(maxim - minim)
        ' Only values below the largest multiple of rang are kept, so valor Mod rang favours no
        ' result. For rang 10 the limit is 4294967290, and the six values from there up to
        ' UInteger.MaxValue are drawn again.
        Dim limit As UInteger = (UInteger.MaxValue \ rang) * rang
        Dim bytes(3) As Byte
        Dim valor As UInteger
        Do
            ' Four bytes per attempt give a UInteger spread over the whole 0 to UInteger.MaxValue
            ' range.
            numeroRandom.GetBytes(bytes)
            valor = BitConverter.ToUInt32(bytes, 0)
        Loop While valor >= limit
        Return minim + CInt(valor Mod rang)
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Métode	:	puntsCarta
    'Paràmetres: carta        (I)
    'Retorn	:   Integer                                    
    'Descripció:	Entrem com a paràmatre l'ordre de la carta representada
    '               per la seva descripció en text. El retorn de la funció 
    '               és un Integer amb el valor segons les normes de blackjack.                                    
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function puntsCarta(ByVal carta As String) As Integer
        ' The String is converted to a number to compare with the cases, so "1" is an ace and
        ' non-numeric text throws InvalidCastException. An ace always scores 11 and any number
        ' outside 1 to 9 scores 10, so "12" gives 10 and two aces total 22.
        Select Case carta
            Case 1
                Return 11
            Case 2
                Return 2
            Case 3
                Return 3
            Case 4
                Return 4
            Case 5
                Return 5
            Case 6
                Return 6
            Case 7
                Return 7
            Case 8
                Return 8
            Case 9
                Return 9
            Case Else
                Return 10
        End Select
    End Function
End Class
