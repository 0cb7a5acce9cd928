' Runs one round of a roulette game for up to four players whose bets and balances live in a
' single row of the partides table. tirada_ruleta draws a number from 1 to 36 with a cryptographic
' generator, stores it in result1 and keeps it in the numeroRuleta field. comproba_resultats must
' then be called on the same instance, because it settles each active player's bet against that
' field and not against the stored column. Settling adds or subtracts each stake from the player's
' balance, then moves the game row on, or closes it after four rounds in a row with no active
' player. novaRonda clears the bets for the next round, finalitzaRonda only changes the state
' column, and every method first passes the game id through idNumeric before building its SQL
' text.
Imports System.Security.Cryptography

''' <summary>
''' Keeps state in instance fields between calls, so the draw and its settlement must happen on one
''' instance, in that order.
''' </summary>
Public Class partida_ruleta
    ''' <summary>
    ''' Every write goes through sql_insert, including the UPDATE statements. Reads go through
    ''' sql_query, and only table 0, row 0 of the returned DataSet is used.
    ''' </summary>
    Dim baseDeDades As New gestor_bbdd
    ''' <summary>
    ''' Overwritten by each query. comproba_resultats reuses it for the no-bet counter after the
    ''' game row has already been copied into resultRow.
    ''' </summary>
    Dim ds As New DataSet
    ''' <summary>
    ''' Holds the game row as read at the start of comproba_resultats, so every balance and stake
    ''' used in that method comes from that single read.
    ''' </summary>
    Dim resultRow As DataRow
    ''' <summary>
    ''' Shared and created once, so all instances draw from the same cryptographic generator.
    ''' numeroAleatori is its only user here.
    ''' </summary>
    Private Shared ReadOnly generadorAleatori As RandomNumberGenerator = RandomNumberGenerator.Create()
    ''' <summary>
    ''' Set by tirada_ruleta and read by comproba_resultats. The value lives only in this instance,
    ''' and a new instance holds 0 until a draw is made.
    ''' </summary>
    Dim numeroRuleta As Integer
    ''' <summary>
    ''' Scratch values reused for each player in turn. Every branch reloads both from resultRow
    ''' before using them, so nothing carries over from one player to the next.
    ''' </summary>
    Dim saldo As Integer
    Dim quantitatApostada As Integer
    ''' <summary>
    ''' Built up and returned by the methods. comproba_resultats also treats an empty value as a
    ''' round with no active player.
    ''' </summary>
    Dim missatge As String

    ''' <summary>
    ''' Retorna l'identificador de la partida com a número, per no inserir text lliure a les consultes.
    ''' </summary>
    ''' <param name="idPartida">Identificador de la partida</param>
    ''' <returns>Identificador numèric, o 0 si no és vàlid</returns>
    Private Function idNumeric(ByVal idPartida As String) As String
        ' Long.TryParse accepts an optional sign and surrounding white space, so " 42 " becomes
        ' "42". Text such as "abc", an empty string, Nothing or a number beyond Long's range fails
        ' and gives "0".
        Dim id As Long
        If Long.TryParse(idPartida, id) Then
            ' Returning the parsed number re-formatted means only digits and a possible minus sign
            ' reach the SQL text built by the callers.
            Return id.ToString
        End If
        ' Callers carry on with id 0, so their statements target the row whose id is 0 and no
        ' error is raised here.
        Return "0"
    End Function

    ''' <summary>
    ''' Retorna un enter aleatori uniforme entre minim (inclòs) i maxim (exclòs).
    ''' </summary>
    Private Function numeroAleatori(ByVal minim As Integer, ByVal maxim As Integer) As Integer
        ' The range must be positive. If maxim equals minim, the integer division below divides by
        ' zero, and a negative difference cannot convert to ULong. For the call (1, 37), rang is
        ' 36.
        Dim rang As ULong = CULng(maxim - minim)
        ' limit is the largest multiple of rang that does not exceed 2^32. For rang 36 it is
        ' 119304647 × 36 = 4294967292, so only the four raw values 4294967292 to 4294967295 are
        ' rejected.
        Dim limit As ULong = (4294967296UL \ rang) * rang
        ' Four bytes give one unsigned 32-bit value, from 0 to 4294967295, widened to ULong so the
        ' comparison with limit cannot overflow.
        Dim bytes(3) As Byte
        Dim valor As ULong
        ' Values at or above limit are discarded and redrawn, so every remainder modulo rang is
        ' equally likely. Without this, the lowest remainders would come up slightly more often.
        ' For rang 36, a redraw happens only 4 times in 2^32.
        Do
            generadorAleatori.GetBytes(bytes)
            valor = CULng(BitConverter.ToUInt32(bytes, 0))
        Loop While valor >= limit
        ' valor Mod 36 lies from 0 to 35, so with minim 1 the result is 1 to 36. For example, a
        ' raw value of 73 gives 73 Mod 36 = 1 and returns 2.
        Return minim + CInt(valor Mod rang)
    End Function

    ''' <summary>
    ''' Retorna el número aleatori tret a la ruleta
    ''' </summary>
    ''' <param name="idPartida">Identificador de la partida</param>
    ''' <returns>Número tret a la ruleta</returns>
    Public Function tirada_ruleta(ByVal idPartida As String) As String
        ' The normalised id is the one written into the UPDATE below.
        idPartida = idNumeric(idPartida)
        Randomize()
        ' The upper bound is exclusive, so the draw is 1 to 36 and never 0. These are the same
        ' values that comproba_resultats treats as straight-number bets.
        numeroRuleta = numeroAleatori(1, 37)
        ' result1 receives the number, but the column is not read back. Settlement uses the
        ' numeroRuleta field set on the line above.
        baseDeDades.sql_insert("UPDATE partides SET [result1]=" + numeroRuleta.ToString + " WHERE [id]=" + idPartida)
        ' The caller gets the drawn number as text, for example "17".
        missatge = numeroRuleta.ToString
        Return missatge
    End Function

    ''' <summary>
    ''' Valora els resultats de la ruleta i modifica el saldo de cada jugador en funció del seu resultat.
    ''' </summary>
    ''' <param name="idPartida">Identificador de la partida</param>
    ''' <param name="multijugador">Cadena de text que determina si la partida és multijugador (1) o unijugador (0).</param>
    ''' <returns>Cadena de text que informa del resultat de l'aposta</returns>
    Public Function comproba_resultats(ByVal idPartida As String, ByVal multijugador As String) As String
        ' The id is normalised once here and reused in every statement this method issues.
        idPartida = idNumeric(idPartida)
        ' Reads the whole game row a single time. Later balance updates write new values computed
        ' from this copy, not from a fresh read.
        ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [id]=" + idPartida)
        ' If no row has that id, the table is empty and Rows(0) throws, so nothing is settled or
        ' written.
        resultRow = ds.Tables(0).Rows(0)
        ' Reset because the field survives between calls. Each active player appends exactly one
        ' line, so the message stays empty only when no player is active.
        missatge = ""


        ' Only players whose jugapl1 column reads "1" are settled. Any other value skips them,
        ' including a null, which ToString turns into an empty string, and their balance is left
        ' untouched.
        If resultRow("jugapl1").ToString = "1" Then
            '' jugador 1 ''
            If Convert.ToInt32(resultRow("valorApostapl1").ToString) <= 36 And Convert.ToInt32(resultRow("valorApostapl1").ToString) = numeroRuleta Then
                missatge = missatge + "El jugador 1 ha encertat el número de la ruleta." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                ' Every winning branch adds the stake once, whatever the bet type. A balance of
                ' 100 with a stake of 10 becomes 110 for a straight number and for a twelve-number
                ' bet alike.
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 37 And (numeroRuleta = 1 Or numeroRuleta = 4 Or numeroRuleta = 7 Or numeroRuleta = 10 Or numeroRuleta = 13 Or numeroRuleta = 16 Or numeroRuleta = 19 Or numeroRuleta = 22 Or numeroRuleta = 25 Or numeroRuleta = 28 Or numeroRuleta = 31 Or numeroRuleta = 34) Then
                missatge = missatge + "El jugador 1 ha encertat el número de la fila1." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 38 And (numeroRuleta = 2 Or numeroRuleta = 5 Or numeroRuleta = 8 Or numeroRuleta = 11 Or numeroRuleta = 14 Or numeroRuleta = 17 Or numeroRuleta = 20 Or numeroRuleta = 23 Or numeroRuleta = 26 Or numeroRuleta = 29 Or numeroRuleta = 32 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 1 ha encertat el número de la fila2." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 39 And (numeroRuleta = 3 Or numeroRuleta = 6 Or numeroRuleta = 9 Or numeroRuleta = 12 Or numeroRuleta = 15 Or numeroRuleta = 18 Or numeroRuleta = 21 Or numeroRuleta = 24 Or numeroRuleta = 27 Or numeroRuleta = 30 Or numeroRuleta = 33 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 1 ha encertat el número de la fila3." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 40 And (numeroRuleta = 1 Or numeroRuleta = 2 Or numeroRuleta = 3 Or numeroRuleta = 4 Or numeroRuleta = 5 Or numeroRuleta = 6 Or numeroRuleta = 7 Or numeroRuleta = 8 Or numeroRuleta = 9 Or numeroRuleta = 10 Or numeroRuleta = 11 Or numeroRuleta = 12) Then
                missatge = missatge + "El jugador 1 ha encertat el número del primer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 41 And (numeroRuleta = 13 Or numeroRuleta = 14 Or numeroRuleta = 15 Or numeroRuleta = 16 Or numeroRuleta = 17 Or numeroRuleta = 18 Or numeroRuleta = 19 Or numeroRuleta = 20 Or numeroRuleta = 21 Or numeroRuleta = 22 Or numeroRuleta = 23 Or numeroRuleta = 24) Then
                missatge = missatge + "El jugador 1 ha encertat el número del segon quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 42 And (numeroRuleta = 25 Or numeroRuleta = 26 Or numeroRuleta = 27 Or numeroRuleta = 28 Or numeroRuleta = 29 Or numeroRuleta = 30 Or numeroRuleta = 31 Or numeroRuleta = 32 Or numeroRuleta = 33 Or numeroRuleta = 34 Or numeroRuleta = 35 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 1 ha encertat el número del tercer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 43 And (numeroRuleta = 2 Or numeroRuleta = 4 Or numeroRuleta = 6 Or numeroRuleta = 8 Or numeroRuleta = 10 Or numeroRuleta = 12 Or numeroRuleta = 14 Or numeroRuleta = 16 Or numeroRuleta = 18 Or numeroRuleta = 20 Or numeroRuleta = 22 Or numeroRuleta = 24 Or numeroRuleta = 26 Or numeroRuleta = 28 Or numeroRuleta = 30 Or numeroRuleta = 32 Or numeroRuleta = 34 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 1 ha encertat el color negre del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl1").ToString) = 44 And (numeroRuleta = 1 Or numeroRuleta = 3 Or numeroRuleta = 5 Or numeroRuleta = 7 Or numeroRuleta = 9 Or numeroRuleta = 11 Or numeroRuleta = 13 Or numeroRuleta = 15 Or numeroRuleta = 17 Or numeroRuleta = 19 Or numeroRuleta = 21 Or numeroRuleta = 23 Or numeroRuleta = 25 Or numeroRuleta = 27 Or numeroRuleta = 29 Or numeroRuleta = 31 Or numeroRuleta = 33 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 1 ha encertat el color vermell del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                saldo += quantitatApostada

            Else
                missatge = missatge + "El jugador 1 no ha encertat el valor del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl1").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl1").ToString)
                ' The subtraction has no lower bound. A balance of 100 with a stake of 10 becomes
                ' 90, and a balance of 5 with a stake of 10 is written as -5.
                saldo -= quantitatApostada 'en aquest cas, tractem les apostes en negatiu
            End If

            ' es modifica el saldo del jugador 1 a la base de dades 
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl1]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If

        ' Player 2 follows player 1's rules exactly, using the pl2 columns. Any change to the bet
        ' rules has to be repeated in all four player blocks.
        If resultRow("jugapl2").ToString = "1" Then
            '' jugador 2 ''

            If Convert.ToInt32(resultRow("valorApostapl2").ToString) <= 36 And Convert.ToInt32(resultRow("valorApostapl2").ToString) = numeroRuleta Then
                missatge = missatge + "El jugador 2 ha encertat el número de la ruleta." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                ' The winnings are added once, and the balance is written to saldopl2 after the
                ' If.
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 37 And (numeroRuleta = 1 Or numeroRuleta = 4 Or numeroRuleta = 7 Or numeroRuleta = 10 Or numeroRuleta = 13 Or numeroRuleta = 16 Or numeroRuleta = 19 Or numeroRuleta = 22 Or numeroRuleta = 25 Or numeroRuleta = 28 Or numeroRuleta = 31 Or numeroRuleta = 34) Then
                missatge = missatge + "El jugador 2 ha encertat el número de la fila1." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 38 And (numeroRuleta = 2 Or numeroRuleta = 5 Or numeroRuleta = 8 Or numeroRuleta = 11 Or numeroRuleta = 14 Or numeroRuleta = 17 Or numeroRuleta = 20 Or numeroRuleta = 23 Or numeroRuleta = 26 Or numeroRuleta = 29 Or numeroRuleta = 32 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 2 ha encertat el número de la fila2." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 39 And (numeroRuleta = 3 Or numeroRuleta = 6 Or numeroRuleta = 9 Or numeroRuleta = 12 Or numeroRuleta = 15 Or numeroRuleta = 18 Or numeroRuleta = 21 Or numeroRuleta = 24 Or numeroRuleta = 27 Or numeroRuleta = 30 Or numeroRuleta = 33 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 2 ha encertat el número de la fila3." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 40 And (numeroRuleta = 1 Or numeroRuleta = 2 Or numeroRuleta = 3 Or numeroRuleta = 4 Or numeroRuleta = 5 Or numeroRuleta = 6 Or numeroRuleta = 7 Or numeroRuleta = 8 Or numeroRuleta = 9 Or numeroRuleta = 10 Or numeroRuleta = 11 Or numeroRuleta = 12) Then
                missatge = missatge + "El jugador 2 ha encertat el número del primer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 41 And (numeroRuleta = 13 Or numeroRuleta = 14 Or numeroRuleta = 15 Or numeroRuleta = 16 Or numeroRuleta = 17 Or numeroRuleta = 18 Or numeroRuleta = 19 Or numeroRuleta = 20 Or numeroRuleta = 21 Or numeroRuleta = 22 Or numeroRuleta = 23 Or numeroRuleta = 24) Then
                missatge = missatge + "El jugador 2 ha encertat el número del segon quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 42 And (numeroRuleta = 25 Or numeroRuleta = 26 Or numeroRuleta = 27 Or numeroRuleta = 28 Or numeroRuleta = 29 Or numeroRuleta = 30 Or numeroRuleta = 31 Or numeroRuleta = 32 Or numeroRuleta = 33 Or numeroRuleta = 34 Or numeroRuleta = 35 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 2 ha encertat el número del tercer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 43 And (numeroRuleta = 2 Or numeroRuleta = 4 Or numeroRuleta = 6 Or numeroRuleta = 8 Or numeroRuleta = 10 Or numeroRuleta = 12 Or numeroRuleta = 14 Or numeroRuleta = 16 Or numeroRuleta = 18 Or numeroRuleta = 20 Or numeroRuleta = 22 Or numeroRuleta = 24 Or numeroRuleta = 26 Or numeroRuleta = 28 Or numeroRuleta = 30 Or numeroRuleta = 32 Or numeroRuleta = 34 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 2 ha encertat el color negre del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl2").ToString) = 44 And (numeroRuleta = 1 Or numeroRuleta = 3 Or numeroRuleta = 5 Or numeroRuleta = 7 Or numeroRuleta = 9 Or numeroRuleta = 11 Or numeroRuleta = 13 Or numeroRuleta = 15 Or numeroRuleta = 17 Or numeroRuleta = 19 Or numeroRuleta = 21 Or numeroRuleta = 23 Or numeroRuleta = 25 Or numeroRuleta = 27 Or numeroRuleta = 29 Or numeroRuleta = 31 Or numeroRuleta = 33 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 2 ha encertat el color vermell del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                saldo += quantitatApostada

            Else
                missatge = missatge + "El jugador 2 no ha encertat el valor del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl2").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl2").ToString)
                ' A loss still writes the new balance, so the saldo column of every active player
                ' is rewritten each round.
                saldo -= quantitatApostada 'en aquest cas, tractem les apostes en negatiu
            End If

            ' es modifica el saldo del jugador 2 a la base de dades 
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl2]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If

        ' Player 3 repeats the same rules on the pl3 columns and is skipped unless jugapl3 is "1".
        If resultRow("jugapl3").ToString = "1" Then
            '' jugador 3 ''
            If Convert.ToInt32(resultRow("valorApostapl3").ToString) <= 36 And Convert.ToInt32(resultRow("valorApostapl3").ToString) = numeroRuleta Then
                missatge = missatge + "El jugador 3 ha encertat el número de la ruleta." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 37 And (numeroRuleta = 1 Or numeroRuleta = 4 Or numeroRuleta = 7 Or numeroRuleta = 10 Or numeroRuleta = 13 Or numeroRuleta = 16 Or numeroRuleta = 19 Or numeroRuleta = 22 Or numeroRuleta = 25 Or numeroRuleta = 28 Or numeroRuleta = 31 Or numeroRuleta = 34) Then
                missatge = missatge + "El jugador 3 ha encertat el número de la fila1." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 38 And (numeroRuleta = 2 Or numeroRuleta = 5 Or numeroRuleta = 8 Or numeroRuleta = 11 Or numeroRuleta = 14 Or numeroRuleta = 17 Or numeroRuleta = 20 Or numeroRuleta = 23 Or numeroRuleta = 26 Or numeroRuleta = 29 Or numeroRuleta = 32 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 3 ha encertat el número de la fila2." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 39 And (numeroRuleta = 3 Or numeroRuleta = 6 Or numeroRuleta = 9 Or numeroRuleta = 12 Or numeroRuleta = 15 Or numeroRuleta = 18 Or numeroRuleta = 21 Or numeroRuleta = 24 Or numeroRuleta = 27 Or numeroRuleta = 30 Or numeroRuleta = 33 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 3 ha encertat el número de la fila3." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 40 And (numeroRuleta = 1 Or numeroRuleta = 2 Or numeroRuleta = 3 Or numeroRuleta = 4 Or numeroRuleta = 5 Or numeroRuleta = 6 Or numeroRuleta = 7 Or numeroRuleta = 8 Or numeroRuleta = 9 Or numeroRuleta = 10 Or numeroRuleta = 11 Or numeroRuleta = 12) Then
                missatge = missatge + "El jugador 3 ha encertat el número del primer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 41 And (numeroRuleta = 13 Or numeroRuleta = 14 Or numeroRuleta = 15 Or numeroRuleta = 16 Or numeroRuleta = 17 Or numeroRuleta = 18 Or numeroRuleta = 19 Or numeroRuleta = 20 Or numeroRuleta = 21 Or numeroRuleta = 22 Or numeroRuleta = 23 Or numeroRuleta = 24) Then
                missatge = missatge + "El jugador 3 ha encertat el número del segon quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 42 And (numeroRuleta = 25 Or numeroRuleta = 26 Or numeroRuleta = 27 Or numeroRuleta = 28 Or numeroRuleta = 29 Or numeroRuleta = 30 Or numeroRuleta = 31 Or numeroRuleta = 32 Or numeroRuleta = 33 Or numeroRuleta = 34 Or numeroRuleta = 35 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 3 ha encertat el número del tercer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 43 And (numeroRuleta = 2 Or numeroRuleta = 4 Or numeroRuleta = 6 Or numeroRuleta = 8 Or numeroRuleta = 10 Or numeroRuleta = 12 Or numeroRuleta = 14 Or numeroRuleta = 16 Or numeroRuleta = 18 Or numeroRuleta = 20 Or numeroRuleta = 22 Or numeroRuleta = 24 Or numeroRuleta = 26 Or numeroRuleta = 28 Or numeroRuleta = 30 Or numeroRuleta = 32 Or numeroRuleta = 34 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 3 ha encertat el color negre del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl3").ToString) = 44 And (numeroRuleta = 1 Or numeroRuleta = 3 Or numeroRuleta = 5 Or numeroRuleta = 7 Or numeroRuleta = 9 Or numeroRuleta = 11 Or numeroRuleta = 13 Or numeroRuleta = 15 Or numeroRuleta = 17 Or numeroRuleta = 19 Or numeroRuleta = 21 Or numeroRuleta = 23 Or numeroRuleta = 25 Or numeroRuleta = 27 Or numeroRuleta = 29 Or numeroRuleta = 31 Or numeroRuleta = 33 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 3 ha encertat el color vermell del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                ' Odd-number win for player 3, adding the stake once.
                saldo += quantitatApostada

            Else
                missatge = missatge + "El jugador 3 no ha encertat el valor del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl3").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl3").ToString)
                ' Player 3's stake is subtracted, and the result is stored in saldopl3 after the
                ' If.
                saldo -= quantitatApostada 'en aquest cas, tractem les apostes en negatiu
            End If

            ' es modifica el saldo del jugador 3 a la base de dades 
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl3]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If

        ' Player 4 is the last block of the same rules, using the pl4 columns and the jugapl4
        ' flag.
        If resultRow("jugapl4").ToString = "1" Then
            '' jugador 4 ''
            If Convert.ToInt32(resultRow("valorApostapl4").ToString) <= 36 And Convert.ToInt32(resultRow("valorApostapl4").ToString) = numeroRuleta Then
                missatge = missatge + "El jugador 4 ha encertat el número de la ruleta." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 37 And (numeroRuleta = 1 Or numeroRuleta = 4 Or numeroRuleta = 7 Or numeroRuleta = 10 Or numeroRuleta = 13 Or numeroRuleta = 16 Or numeroRuleta = 19 Or numeroRuleta = 22 Or numeroRuleta = 25 Or numeroRuleta = 28 Or numeroRuleta = 31 Or numeroRuleta = 34) Then
                missatge = missatge + "El jugador 4 ha encertat el número de la fila1." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 38 And (numeroRuleta = 2 Or numeroRuleta = 5 Or numeroRuleta = 8 Or numeroRuleta = 11 Or numeroRuleta = 14 Or numeroRuleta = 17 Or numeroRuleta = 20 Or numeroRuleta = 23 Or numeroRuleta = 26 Or numeroRuleta = 29 Or numeroRuleta = 32 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 4 ha encertat el número de la fila2." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 39 And (numeroRuleta = 3 Or numeroRuleta = 6 Or numeroRuleta = 9 Or numeroRuleta = 12 Or numeroRuleta = 15 Or numeroRuleta = 18 Or numeroRuleta = 21 Or numeroRuleta = 24 Or numeroRuleta = 27 Or numeroRuleta = 30 Or numeroRuleta = 33 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 4 ha encertat el número de la fila3." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 40 And (numeroRuleta = 1 Or numeroRuleta = 2 Or numeroRuleta = 3 Or numeroRuleta = 4 Or numeroRuleta = 5 Or numeroRuleta = 6 Or numeroRuleta = 7 Or numeroRuleta = 8 Or numeroRuleta = 9 Or numeroRuleta = 10 Or numeroRuleta = 11 Or numeroRuleta = 12) Then
                missatge = missatge + "El jugador 4 ha encertat el número del primer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 41 And (numeroRuleta = 13 Or numeroRuleta = 14 Or numeroRuleta = 15 Or numeroRuleta = 16 Or numeroRuleta = 17 Or numeroRuleta = 18 Or numeroRuleta = 19 Or numeroRuleta = 20 Or numeroRuleta = 21 Or numeroRuleta = 22 Or numeroRuleta = 23 Or numeroRuleta = 24) Then
                missatge = missatge + "El jugador 4 ha encertat el número del segon quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 42 And (numeroRuleta = 25 Or numeroRuleta = 26 Or numeroRuleta = 27 Or numeroRuleta = 28 Or numeroRuleta = 29 Or numeroRuleta = 30 Or numeroRuleta = 31 Or numeroRuleta = 32 Or numeroRuleta = 33 Or numeroRuleta = 34 Or numeroRuleta = 35 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 4 ha encertat el número del tercer quadrant." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 43 And (numeroRuleta = 2 Or numeroRuleta = 4 Or numeroRuleta = 6 Or numeroRuleta = 8 Or numeroRuleta = 10 Or numeroRuleta = 12 Or numeroRuleta = 14 Or numeroRuleta = 16 Or numeroRuleta = 18 Or numeroRuleta = 20 Or numeroRuleta = 22 Or numeroRuleta = 24 Or numeroRuleta = 26 Or numeroRuleta = 28 Or numeroRuleta = 30 Or numeroRuleta = 32 Or numeroRuleta = 34 Or numeroRuleta = 36) Then
                missatge = missatge + "El jugador 4 ha encertat el color negre del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                saldo += quantitatApostada

            ElseIf Convert.ToInt32(resultRow("valorApostapl4").ToString) = 44 And (numeroRuleta = 1 Or numeroRuleta = 3 Or numeroRuleta = 5 Or numeroRuleta = 7 Or numeroRuleta = 9 Or numeroRuleta = 11 Or numeroRuleta = 13 Or numeroRuleta = 15 Or numeroRuleta = 17 Or numeroRuleta = 19 Or numeroRuleta = 21 Or numeroRuleta = 23 Or numeroRuleta = 25 Or numeroRuleta = 27 Or numeroRuleta = 29 Or numeroRuleta = 31 Or numeroRuleta = 33 Or numeroRuleta = 35) Then
                missatge = missatge + "El jugador 4 ha encertat el color vermell del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                ' Odd-number win for player 4, adding the stake once.
                saldo += quantitatApostada

            Else
                missatge = missatge + "El jugador 4 no ha encertat el valor del número." + vbNewLine
                saldo = Convert.ToInt32(resultRow("saldopl4").ToString)
                quantitatApostada = Convert.ToInt32(resultRow("quantApostapl4").ToString)
                ' Player 4's loss follows the same rule as the others, with no lower bound on the
                ' balance.
                saldo -= quantitatApostada 'en aquest cas, tractem les apostes en negatiu
            End If

            ' es modifica el saldo del jugador 4 a la base de dades 
            baseDeDades.sql_insert("UPDATE [partides] SET [saldopl4]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        End If

        ' An empty message means no player had jugapl set to "1", because an active player adds a
        ' line whatever the outcome.
        If missatge = "" Then
            '' Si cap jugador no ha realitzat l'aposta, es compta la partida sense apostes
            ds = baseDeDades.sql_query("SELECT [partidesSenseApostes] FROM partides WHERE [id]=" + idPartida)
            Dim partidesSenseApostesCont As Integer
            ' The counter is read again from the database instead of from resultRow, then
            ' incremented, so a stored 3 becomes 4.
            partidesSenseApostesCont = Convert.ToInt32(ds.Tables(0).Rows(0).Item("partidesSenseApostes").ToString) + 1

            ' Starting from a stored 0, the first three empty rounds only record the new count,
            ' and the fourth closes the game with estat 'T'. Rounds that settle bets reset the
            ' counter to 0, so only consecutive empty rounds count.
            If partidesSenseApostesCont >= 4 Then
                missatge = "Cap jugador ha realitzat apostes. Partida Finalitzada." + vbNewLine
                ' Now() is joined to the SQL text through VB's implicit Date-to-String conversion,
                ' so the stored text follows the current culture's date format. The incremented
                ' counter is not saved on this branch.
                baseDeDades.sql_insert("UPDATE [partides] SET [estat] = 'T',[dataFi]='" + Now() + "' WHERE [id]=" + idPartida)
            Else
                missatge = "Cap jugador ha realitzat apostes." + vbNewLine
                ' Sets n to 1, stamps dataFi as a settled round does and saves the new count.
                ' dataAposta is left as it is.
                baseDeDades.sql_insert("UPDATE partides SET [n]=1,[dataFi]='" + Now() + "',[partidesSenseApostes]=" + partidesSenseApostesCont.ToString + " WHERE [id]=" + idPartida)
            End If

        ElseIf multijugador = "1" Then
            ' Multiplayer games keep their estat, clear dataAposta and reset the no-bet counter to
            ' 0.
            baseDeDades.sql_insert("UPDATE [partides] SET [n]=1, [dataFi]='" + Now() + "',[dataAposta]=NULL, [partidesSenseApostes]=0 WHERE [id]=" + idPartida)
        ElseIf multijugador = "0" Then
            ' Single-player games also set estat to 'A'. A multijugador value other than "0" or
            ' "1" skips both updates, so only the balance changes above are written.
            baseDeDades.sql_insert("UPDATE [partides] SET [n]=1,[estat]='A',[dataFi]='" + Now() + "',[dataAposta]=NULL, [partidesSenseApostes]=0 WHERE [id]=" + idPartida)
        End If


        ' Returns one line per active player in player order, or a single no-bets line.
        Return missatge
    End Function

    ''' <summary>
    ''' Finalitza una ronda de joc i passa l'estat de la partida a acabat.
    ''' </summary>
    ''' <param name="idPartida">Identificador de la partida.</param>
    Public Sub finalitzaRonda(ByVal idPartida As String)
        ' Normalised like the other entry points, so an unparseable id updates the row with id 0.
        idPartida = idNumeric(idPartida)
        ' Only estat changes, to 'A'. Bets, results, balances and dates are left as they are.
        baseDeDades.sql_insert("UPDATE partides SET [estat]='A' WHERE [id]=" + idPartida)
    End Sub

    ''' <summary>
    ''' Torna els paràmetres de la partida actual al seu estat inicial per tal de poder iniciar una nova ronda.
    ''' </summary>
    ''' <param name="idPartida">Identificador de la partida.</param>
    Public Sub novaRonda(ByVal idPartida As String)
        ' Normalised id, as in the other methods.
        idPartida = idNumeric(idPartida)
        ' Sets estat to 'O', clears dataFi and zeroes the bet type, value and stake for all four
        ' players, plus result1 and result2. Balances, the jugapl flags, n, dataAposta and
        ' partidesSenseApostes keep their values. An active player who places no new bet is later
        ' settled with value 0 and stake 0 and loses nothing, since tirada_ruleta never draws 0.
        baseDeDades.sql_insert("UPDATE partides SET [estat]='O',[dataFi]=NULL,[tipusApostapl1]=0,[valorApostapl1]=0,[quantApostapl1]=0,[tipusApostapl2]=0,[valorApostapl2]=0,[quantApostapl2]=0,[tipusApostapl3]=0,[valorApostapl3]=0,[quantApostapl3]=0,[tipusApostapl4]=0,[valorApostapl4]=0,[quantApostapl4]=0, [result1]=0, [result2]=0 WHERE [id]=" + idPartida)
    End Sub

End Class
