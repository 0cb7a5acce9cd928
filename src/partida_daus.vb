''' <summary>
''' Stores and settles a dice game kept as one row of the partides table, with per-player columns
''' suffixed pl1 to pl4. tira_daus rolls two dice, writes them to result1/result2 and keeps them in
''' the dau1/dau2 fields. comproba_resultats must then be called on the same instance, because it
''' settles bets against those fields rather than rereading the row. Settlement adds or subtracts
''' each active player's stake from their balance, then moves the row on to another round or ends
''' the game. novaRonda clears all bets and dice back to 0 with state 'O', and finalitzaRonda only
''' sets state 'A'. Every public method first normalises the id through idNumeric before it is
''' concatenated into SQL.
''' </summary>
Public Class partida_daus
    Private baseDeDades As gestor_bbdd = New gestor_bbdd
    Private ds As DataSet = New DataSet   'Inicialitza un objecte Dataset per emmagatemar el resultat de les consultes
    Private resultRow As DataRow
    ''' <summary>
    ''' One Random per instance; Next(1, 7) has an exclusive upper bound, so each die is 1 to 6 and
    ''' the sum is 2 to 12.
    ''' </summary>
    Private numeroRandom As Random = New Random()
    ''' <summary>
    ''' Holds the last roll: tira_daus sets it and comproba_resultats reads it. An instance that has
    ''' not rolled holds 0 for both dice, giving a sum of 0.
    ''' </summary>
    Private dau1 As Integer
    Private dau2 As Integer
    ''' <summary>
    ''' Scratch values reused for each player in turn; every player block reloads saldo from the row
    ''' before changing it, so nothing carries over between players.
    ''' </summary>
    Private saldo As Integer
    Private quantitatApostada As Integer
    Private missatge As String
    ''' <summary>
    ''' Returns the two dice as "d1,d2", e.g. "3,4", after storing them on the row; a non-numeric id
    ''' throws in idNumeric before any roll or write.
    ''' </summary>
    Public Function tira_daus(ByVal idPartida As String) As String
        'Aquesta funció tira els daus i guarda el resultat a la BBDD
        idPartida = idNumeric(idPartida)

        Randomize() 'Per obtenir un número aleatori
        dau1 = numeroRandom.Next(1, 7)
        dau2 = numeroRandom.Next(1, 7)
        ' result1/result2 are only written here; settlement does not read them back.
        baseDeDades.sql_insert("UPDATE partides SET [result1]=" + dau1.ToString + ",[result2]=" + dau2.ToString + " WHERE [id]=" + idPartida)
        missatge = dau1.ToString + "," + dau2.ToString
        Return missatge
    End Function
    ''' <summary>
    ''' Settles this instance's last roll against the row's bets and returns either the per-player
    ''' summary text or a round status line. multijugador "1" keeps the game open for another round
    ''' and "0" closes it with state 'A'. Any other value leaves the round fields untouched and
    ''' returns the summary, though balances are still written.
    ''' </summary>
    Public Function comproba_resultats(ByVal idPartida As String, ByVal multijugador As String) As String
        'Aquesta funció comproba la quantitat guanyada/perduda pels jugadors 

        idPartida = idNumeric(idPartida)
        ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [id]=" + idPartida)
        ' Only the first row is used; an id with no row makes Rows(0) throw before any balance is
        ' written.
        resultRow = ds.Tables(0).Rows(0)
        missatge = ""
        'Jugador 1
        If resultRow("jugapl1").ToString = "1" Then
            ' Bet type 1 is an exact-sum bet. With dice 3 and 4 and valorAposta 7, a balance of
            ' 100 with a stake of 20 becomes 120; any other valorAposta makes it 80.
            If resultRow("tipusApostapl1").ToString = "1" Then
                If Convert.ToInt32(resultRow("valorApostapl1").ToString) = dau1 + dau2 Then
                    missatge = missatge + "El jugador 1 ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 1 no ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                    saldo = saldo - quantitatApostada
                End If
            ElseIf resultRow("tipusApostapl1").ToString = "2" Then
                ' VB And does not short-circuit, so valorAposta is converted even when the parity
                ' test fails, and a non-numeric value throws here. A type 2 bet whose value is
                ' neither 13 nor 14 always falls to the losing branch.
                If (dau1 + dau2) Mod 2 = 0 And Convert.ToInt32(resultRow("valorApostapl1").ToString) = 13 Then ' Fins a 13 correspon als parells
                    missatge = missatge + "El jugador 1 ha encertat que la suma dels daus es parell." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                    saldo = saldo + quantitatApostada
                ElseIf ((dau1 + dau2) Mod 2) <> 0 And Convert.ToInt32(resultRow("valorApostapl1").ToString) = 14 Then 'A partir de 14 correspon als senars
                    missatge = missatge + "El jugador 1 ha encertat que la suma dels daus es senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 1 no ha encertat si la suma dels daus era parell/senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                    saldo = saldo - quantitatApostada
                End If
            Else
                ' An active player with any other bet type, such as the 0 written by novaRonda,
                ' has the balance written back unchanged and adds no text, so they count as not
                ' having bet.
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
            End If
            ' Each balance is written as soon as that player is settled, so a failure on a later
            ' player leaves the earlier players' balances already updated.
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl1]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If
        'Jugador 2
        If resultRow("jugapl2").ToString = "1" Then
            ' Players 2 to 4 repeat player 1's rules against their own pl2 to pl4 columns; a
            ' change to the payout rules must be made in all four blocks.
            If resultRow("tipusApostapl2").ToString = "1" Then
                If Convert.ToInt32(resultRow("valorApostapl2").ToString) = dau1 + dau2 Then
                    missatge = missatge + "El jugador 2 ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 2 no ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                    saldo = saldo - quantitatApostada
                End If
            ElseIf resultRow("tipusApostapl2").ToString = "2" Then
                If (dau1 + dau2) Mod 2 = 0 And Convert.ToInt32(resultRow("valorApostapl2").ToString) = 13 Then
                    missatge = missatge + "El jugador 2 ha encertat que la suma dels daus es parell." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                    saldo = saldo + quantitatApostada
                ElseIf ((dau1 + dau2) Mod 2) <> 0 And Convert.ToInt32(resultRow("valorApostapl2").ToString) = 14 Then
                    missatge = missatge + "El jugador 2 ha encertat que la suma dels daus es senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 2 no ha encertat si la suma dels daus era parell/senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                    saldo = saldo - quantitatApostada
                End If
            Else
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
            End If
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl2]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If
        'Jugador 3
        If resultRow("jugapl3").ToString = "1" Then
            If resultRow("tipusApostapl3").ToString = "1" Then
                If Convert.ToInt32(resultRow("valorApostapl3").ToString) = dau1 + dau2 Then
                    missatge = missatge + "El jugador 3 ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 3 no ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                    saldo = saldo - quantitatApostada
                End If
            ElseIf resultRow("tipusApostapl3").ToString = "2" Then
                If (dau1 + dau2) Mod 2 = 0 And Convert.ToInt32(resultRow("valorApostapl3").ToString) = 13 Then
                    missatge = missatge + "El jugador 3 ha encertat que la suma dels daus es parell." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                    saldo = saldo + quantitatApostada
                ElseIf ((dau1 + dau2) Mod 2) <> 0 And Convert.ToInt32(resultRow("valorApostapl3").ToString) = 14 Then
                    missatge = missatge + "El jugador 3 ha encertat que la suma dels daus es senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 3 no ha encertat si la suma dels daus era parell/senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                    saldo = saldo - quantitatApostada
                End If
            Else
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
            End If
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl3]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If
        'Jugador 4
        If resultRow("jugapl4").ToString = "1" Then
            If resultRow("tipusApostapl4").ToString = "1" Then
                If Convert.ToInt32(resultRow("valorApostapl4").ToString) = dau1 + dau2 Then
                    missatge = missatge + "El jugador 4 ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 4 no ha encertat el número dels daus." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                    saldo = saldo - quantitatApostada
                End If
            ElseIf resultRow("tipusApostapl4").ToString = "2" Then
                If (dau1 + dau2) Mod 2 = 0 And Convert.ToInt32(resultRow("valorApostapl4").ToString) = 13 Then
                    missatge = missatge + "El jugador 4 ha encertat que la suma dels daus es parell." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                    saldo = saldo + quantitatApostada
                ElseIf ((dau1 + dau2) Mod 2) <> 0 And Convert.ToInt32(resultRow("valorApostapl4").ToString) = 14 Then
                    missatge = missatge + "El jugador 4 ha encertat que la suma dels daus es senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                    saldo = saldo + quantitatApostada
                Else
                    missatge = missatge + "El jugador 4 no ha encertat si la suma dels daus era parell/senar." & vbCrLf
                    saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                    quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                    saldo = saldo - quantitatApostada
                End If
            Else
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
            End If
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl4]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If
        ' Empty text means no active player had bet type 1 or 2, because only those branches
        ' append text.
        If missatge = "" Then
            'Ningú ha apostat
            'Preparem per a la següent ronda
            ds = baseDeDades.sql_query("SELECT [partidesSenseApostes] FROM partides WHERE [id]=" + idPartida)
            ' Takes the stored count plus one, with the row reread here. For example, a stored 3
            ' becomes 4, which ends the game with state 'T'.
            Dim partidesSenseApostes As Integer = Convert.ToInt32(ds.Tables(0).Rows(0)("partidesSenseApostes").ToString) + 1 'Comprovem a veure si ja ha estat 4 vegades sense apostar el 4 jugadors
            If partidesSenseApostes >= 4 Then
                'Ningú ha jugat en 4 ocasions, acabem la partida
                missatge = "Cap jugador ha realitzat apostes. Partida Finalitzada." & vbCrLf
                ' CStr(Now()) formats with the current culture, so the stored dataFi text depends
                ' on the server's regional settings.
                baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'T',[dataFi]='" + CStr(Now()) + "' WHERE [id]=" + idPartida)
            Else
                missatge = "Cap jugador ha realitzat apostes." & vbCrLf
                ' Below the limit the new count is stored and n is set to 1, while estat is left
                ' as it was.
                baseDeDades.sql_insert("UPDATE partides SET [n]=1,[dataFi]='" + CStr(Now()) + "',[partidesSenseApostes]=" + partidesSenseApostes.ToString + " WHERE [id]=" + idPartida)
            End If
        ElseIf missatge <> "" And multijugador = "1" Then
            'Preparem per a la següent ronda
            baseDeDades.sql_insert("UPDATE [partides] SET [n]=1, [dataFi]='" + CStr(Now()) + "',[dataAposta]=NULL, [partidesSenseApostes]=0 WHERE [id]=" + idPartida)
            ' Multiplayer rounds reset the no-bet counter to 0 and clear dataAposta but leave
            ' estat unchanged. The per-player text is discarded and only this status line is
            ' returned.
            missatge = "Ronda finalitzada."
        ElseIf missatge <> "" And multijugador = "0" Then 'Si re jugador és el que ha apostat, la partida acabarà aquí.
            'Finalitzem la partida
            baseDeDades.sql_insert("UPDATE [partides] SET [n]=1,[estat]='A',[dataFi]='" + CStr(Now()) + "',[dataAposta]=NULL, [partidesSenseApostes]=0 WHERE [id]=" + idPartida)
            ' Single-player mode closes the game with state 'A' after one settled round.
            missatge = "Ronda finalitzada."
        End If
        Return missatge
    End Function
    ''' <summary>
    ''' Sets state 'A' without touching balances, bets or dice.
    ''' </summary>
    Public Sub finalitzaRonda(ByVal idPartida As String)
        idPartida = idNumeric(idPartida)
        baseDeDades.sql_insert("UPDATE partides SET [estat]='A' WHERE [id]=" + idPartida)
    End Sub
    ''' <summary>
    ''' Long.Parse with NumberStyles.Integer accepts only surrounding whitespace and a leading sign,
    ''' so " 0042 " becomes "42". Anything else throws FormatException, and values outside the Long
    ''' range throw OverflowException. The result is the only form of the id that reaches the SQL
    ''' text.
    ''' </summary>
    Private Shared Function idNumeric(ByVal idPartida As String) As String
        Return Long.Parse(idPartida, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    Public Sub novaRonda(ByVal idPartida As String)
        idPartida = idNumeric(idPartida)
        ' Resets every bet column and both dice to 0 and dataFi to NULL for a new round; balances,
        ' the no-bet counter and dataAposta are kept.
        baseDeDades.sql_insert("UPDATE partides SET [estat]='O',[dataFi]=NULL,[tipusApostapl1]=0,[valorApostapl1]=0,[quantApostapl1]=0,[tipusApostapl2]=0,[valorApostapl2]=0,[quantApostapl2]=0,[tipusApostapl3]=0,[valorApostapl3]=0,[quantApostapl3]=0,[tipusApostapl4]=0,[valorApostapl4]=0,[quantApostapl4]=0, [result1]=0, [result2]=0 WHERE [id]=" + idPartida)
    End Sub
End Class
