''' <summary>
''' Runs a single-player slot machine on the same partides row. tirada draws three symbols from 1 to
''' 9, replaces the game's rows in aux_partides with them and returns "n1,n2,n3". comprobaResultats
''' reads those three values back from aux_partides and pays player 1 according to how many symbols
''' match and their value. It then writes the new balance and sets state 'A'.
''' </summary>
Public Class partida_escurabutxaques
    Private baseDeDades As gestor_bbdd = New gestor_bbdd
    Private ds As DataSet = New DataSet   'Inicialitza un objecte Dataset per emmagatemar el resultat de les consultes
    Private numeroRandom As Random = New Random()
    Private num1 As Integer
    Private num2 As Integer
    Private num3 As Integer
    Private missatge As String
    ''' <summary>
    ''' Same normalisation as the dice game: accepts surrounding whitespace and a sign, throws on
    ''' anything else and returns plain digits.
    ''' </summary>
    Private Shared Function idNumeric(ByVal idPartida As String) As String
        Return Long.Parse(idPartida, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    Public Function tirada(ByVal idPartida As String) As String
        'Aquesta funció calcula la tirada de l'escurabutxaques
        idPartida = idNumeric(idPartida)

        Randomize() 'Per obtenir un número aleatori
        ' Next(1, 10) excludes 10, so each symbol is 1 to 9.
        num1 = numeroRandom.Next(1, 10)
        Randomize() 'Per obtenir un número aleatori
        num2 = numeroRandom.Next(1, 10)
        Randomize() 'Per obtenir un número aleatori
        num3 = numeroRandom.Next(1, 10)
        ' Deleting first leaves exactly three rows per game for comprobaResultats to read.
        baseDeDades.sql_insert("DELETE FROM [aux_partides] WHERE [idPartida]=" + idPartida)
        baseDeDades.sql_insert("INSERT INTO [aux_partides] ([idPartida],[valor]) VALUES (" + idPartida + "," + num1.ToString + ")")
        baseDeDades.sql_insert("INSERT INTO [aux_partides] ([idPartida],[valor]) VALUES (" + idPartida + "," + num2.ToString + ")")
        baseDeDades.sql_insert("INSERT INTO [aux_partides] ([idPartida],[valor]) VALUES (" + idPartida + "," + num3.ToString + ")")
        missatge = num1.ToString + "," + num2.ToString + "," + num3.ToString
        Return missatge
    End Function
    Public Function comprobaResultats(ByVal idPartida As String) As String
        'Aquesta funció comprubea els resultats i prepara el missatge a enviar al client
        idPartida = idNumeric(idPartida)
        ds = baseDeDades.sql_query("SELECT [valor] FROM aux_partides WHERE [idPartida]=" + idPartida)
        ' Needs at least three rows, otherwise Rows(n) throws; the payout does not depend on the
        ' order the rows come back in.
        num1 = Convert.ToInt32(ds.Tables(0).Rows(0).Item(0).ToString)
        num2 = Convert.ToInt32(ds.Tables(0).Rows(1).Item(0).ToString)
        num3 = Convert.ToInt32(ds.Tables(0).Rows(2).Item(0).ToString)
        ds = baseDeDades.sql_query("SELECT * FROM partides WHERE [id]=" + idPartida)
        Dim saldo As Integer = Convert.ToInt32(ds.Tables(0).Rows(0)("saldopl1").ToString)
        ' Three equal symbols pay 100 for 1 to 3, 75 for 4 to 6 and 50 for 7 to 9.
        If num1 = num2 And num2 = num3 Then
            Select Case num1
                Case 1 'Bassos
                    saldo = saldo + 100
                Case 2
                    saldo = saldo + 100
                Case 3
                    saldo = saldo + 100
                Case 4 'Mitjans
                    saldo = saldo + 75
                Case 5
                    saldo = saldo + 75
                Case 6
                    saldo = saldo + 75
                Case 7 'Alts
                    saldo = saldo + 50
                Case 8
                    saldo = saldo + 50
                Case 9
                    saldo = saldo + 50
            End Select
            missatge = "El jugador guanya. 3 valors iguals."
        ElseIf (num1 = num2 And num2 <> num3) Or (num2 = num3 And num2 <> num1) Or (num1 = num3 And num2 <> num3) Then
            Select Case If(num2 = num3, num2, num1)
                Case 1 'Bassos
                    saldo = saldo + 10
                Case 2
                    saldo = saldo + 10
                Case 3
                    saldo = saldo + 10
                Case 4 'Mitjans
                    saldo = saldo + 5
                Case 5
                    saldo = saldo + 5
                Case 6
                    saldo = saldo + 5
                Case 7 'Alts
                    saldo = saldo + 3
                Case 8
                    saldo = saldo + 3
                Case 9
                    saldo = saldo + 3
            End Select
            missatge = "El jugador guanya. 2 valors iguals."
        Else
            ' A spin with no match costs a single unit.
            saldo = saldo - 1
            missatge = "El jugador perd. Cap valor igual."
        End If
        ' State 'A' and dataFi are set on every spin, and dataFi holds the current time formatted
        ' in the current culture.
        baseDeDades.sql_insert("UPDATE partides SET [estat]='A',[dataFi]='" + CStr(Now()) + "',[saldopl1]=" + saldo.ToString + " WHERE [id]=" + idPartida)
        Return missatge
    End Function
End Class
