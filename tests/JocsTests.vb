''' <summary>
''' A round of each game engine as the tick runs it, then the rules that settle the bets.
''' </summary>
Public Class JocsTests
    Inherits ProvaAmbBaseDeDades

    ''' <summary>
    ''' Column template for one seat's bet, with {0} filled by the seat number; each bet is given as
    ''' {type, value, stake}.
    ''' </summary>
    Private Const apostes = "tipusApostapl{0},valorApostapl{0},quantApostapl{0}"

    ' A multiplayer game in 'J' with every seat taken and every bet made, ready to run.
    Private Function PartidaApostada(ByVal jocid As Integer, ByVal ParamArray bets()() As Integer) As String
        ' n is one more than the seats, which earlier tests show marks every bet as made, and
        ' dataAposta is now, so no seat times out before the round runs.
        Dim id = NovaPartida("jocid,estat,multijugador,njugadors,n,dataAposta", jocid, "J", 1, bets.Length, bets.Length + 1, CStr(Now))
        For i = 1 To bets.Length
            Canvia(id, String.Format("idpl{0},saldopl{0},jugapl{0}," & apostes, i), 10 + i, 100, 1, bets(i - 1)(0), bets(i - 1)(1), bets(i - 1)(2))
        Next
        Return id
    End Function

    Private Sub AssertSaldos(ByVal id As String, ByVal guanya As Func(Of Integer, Boolean), ByVal ParamArray stakes() As Integer)
        For i = 1 To stakes.Length
            ' Seat i, counted from 1, must end at 100 plus its stake on a win and 100 minus it on
            ' a loss: a stake of 10 gives "110" or "90".
            Assert.Equal(CStr(If(guanya(i), 100 + stakes(i - 1), 100 - stakes(i - 1))), Valor(id, "saldopl" & i))
        Next
    End Sub

    <Fact>
    Public Sub RondesDeDausLiquidenSumaExactaIParellSenarATotsElsSeients()
        ' Range(2, 10) yields exact-sum bets of 2 to 11 for seat 1, one per game; seats 2 to 4 bet
        ' by parity, 13 for even and 14 for odd.
        Dim ids = Enumerable.Range(2, 10).Select(Function(n) PartidaApostada(4, {1, n, 10}, {2, 13, 5}, {2, 14, 6}, {2, 13, 7})).ToList
        Using finestra As New CasinoProva
            finestra.Tic()
        End Using
        For Each id In ids
            Dim suma = CInt(Valor(id, "result1")) + CInt(Valor(id, "result2"))
            Assert.InRange(suma, 2, 12)
            Dim encerts = {suma = CInt(Valor(id, "valorApostapl1")), suma Mod 2 = 0, suma Mod 2 = 1, suma Mod 2 = 0}
            AssertSaldos(id, Function(i) encerts(i - 1), 10, 5, 6, 7)
        Next
    End Sub

    Private Shared Function Encerta(ByVal codi As Integer, ByVal numero As Integer) As Boolean
        ' Codes 1 to 36 are single numbers; 37 to 39 are columns, so 38 wins on 2, 5, 8 and so on;
        ' 40 to 42 are dozens, so 41 wins on 13 to 24; 43 is even and 44 odd. Number 17 wins codes
        ' 17, 38, 41 and 44.
        If codi <= 36 Then Return codi = numero
        If codi <= 39 Then Return (numero - (codi - 36)) Mod 3 = 0
        If codi <= 42 Then Return (numero - 1) \ 12 = codi - 40
        Return numero Mod 2 = If(codi = 43, 0, 1)
    End Function

    <Fact>
    Public Sub RondaDeRuletaLiquidaCadaApostaSegonsElNumero()
        Dim id = PartidaApostada(3, {0, 17, 10}, {0, 37, 5}, {0, 41, 6}, {0, 44, 7})
        Using finestra As New CasinoProva
            finestra.Tic()
        End Using
        Dim numero = CInt(Valor(id, "result1"))
        Assert.InRange(numero, 1, 36)
        Dim codis = {17, 37, 41, 44}
        AssertSaldos(id, Function(i) Encerta(codis(i - 1), numero), 10, 5, 6, 7)
    End Sub

    <Fact>
    Public Sub CodisDApostaDeLaRuleta()
        ' Each set is bet 100 times by calling tirada_ruleta and comproba_resultats directly,
        ' covering every column, dozen and parity code and a few single numbers.
        For Each codis In {({37, 38, 39, 40}), ({41, 42, 43, 44}), ({1, 18, 36, 5})}
            For ronda = 1 To 100
                Dim id = PartidaApostada(3, codis.Select(Function(c) {0, c, 10}).ToArray)
                Dim ruleta As New partida_ruleta
                Dim numero = CInt(ruleta.tirada_ruleta(id))
                ruleta.comproba_resultats(id, "1")
                Dim codisRonda = codis
                AssertSaldos(id, Function(i) Encerta(codisRonda(i - 1), numero), 10, 10, 10, 10)
            Next
        Next
    End Sub

    <Fact>
    Public Sub BlackjackLaBancaDemanaDuesCartesILiquidaElValorDeclarat()
        Dim ids = Enumerable.Range(1, 20).Select(Function(i) NovaPartida("jocid,estat,multijugador,idpl1,saldopl1", 2, "O", 1, 7, 100)).ToList
        Using finestra As New CasinoProva
            finestra.Tic()
            Assert.Contains("Blackjack - Cartes demanades per la banca.", finestra.Panell("registre"))
            For Each id In ids
                Assert.Equal("J", Valor(id, "estat"))
                Dim valors = Cartes(id)
                Assert.Equal(2, valors.Distinct.Count)
                ' Card to points by (c - 1) Mod 13: cards 1 and 14 count 11, then face value up to
                ' 10, and the last three of each suit count 10; card 25 gives index 11 and so 10.
                Dim punts = valors.Select(Function(c) {11, 2, 3, 4, 5, 6, 7, 8, 9, 10, 10, 10, 10}((c - 1) Mod 13))
                Assert.Equal(punts, {CInt(Valor(id, "result1")), CInt(Valor(id, "result2"))})
            Next

            ' Seat 1 declares 3 points for a stake of 10; two different cards score at least 4, so
            ' the bank wins and the balance drops to 90.
            Canvia(ids(0), "n,valorApostapl1,quantApostapl1", 2, 3, 10)
            finestra.Tic()
            Assert.Contains("El jugador 1 ha perdut davant la banca.", finestra.Panell("registre_blackjack"))
            Assert.Equal("90", Valor(ids(0), "saldopl1"))
        End Using
    End Sub

    <Fact>
    Public Sub BarallaDonaCadaCartaUnCop()
        Dim baralla As New baralla
        Dim cartes = Enumerable.Range(1, 52).Select(Function(n) baralla.demanaCarta(n)).ToList
        Assert.Equal(52, cartes.Distinct.Count)
        ' A card is its number 1 to 13 followed by one suit letter, so cutting the last character
        ' groups the 52 cards into 13 numbers of four each.
        Assert.All(cartes.GroupBy(Function(c) c.Substring(0, c.Length - 1)), Sub(g) Assert.Equal(4, g.Count))
        Assert.Equal(Enumerable.Range(1, 13).Select(Function(n) n.ToString), cartes.Select(Function(c) c.Substring(0, c.Length - 1)).Distinct.OrderBy(Function(c) CInt(c)))

        ' The bank's draws reach every card of the deck, the 52nd too.
        Dim id = NovaPartida("jocid,estat,multijugador", 2, "J", 1)
        Dim repartides As New HashSet(Of Integer)
        For ronda = 1 To 1000
            Call New partida_blackjack().cartesBanca(id)
            ' Me.Cartes is needed because the local list cartes hides the helper in
            ' case-insensitive VB; the loop stops once all 52 numbers, the 52nd included, have
            ' come up.
            repartides.UnionWith(Me.Cartes(id))
            If repartides.Count = 52 Then Exit For
        Next
        Assert.Equal(Enumerable.Range(1, 52), repartides.OrderBy(Function(c) c))
    End Sub

    <Fact>
    Public Sub BlackjackPassatDe21BancaMesAltaEmpatBancaMesBaixaIVintIUContraDosAsos()
        Dim id = PartidaApostada(2, {0, 25, 10}, {0, 18, 10}, {0, 19, 10}, {0, 20, 10})
        ' The bank totals 10 + 9 = 19: a declared 25 is over 21 and loses outright, 18 loses to
        ' the bank, 19 ties and keeps the stake, and 20 wins.
        Canvia(id, "result1,result2", 10, 9)
        Dim missatge = New partida_blackjack().comprovaResultats(id, "1")
        Assert.Contains("El jugador 1 ha perdut.", missatge)
        Assert.Contains("El jugador 2 ha perdut davant la banca.", missatge)
        Assert.Contains("El jugador 3 ha empatat amb la banca.", missatge)
        Assert.Contains("El jugador 4 guanya a la banca.", missatge)
        Assert.Equal({"90", "90", "100", "110"}, {1, 2, 3, 4}.Select(Function(i) Valor(id, "saldopl" & i)))

        Dim asos = PartidaApostada(2, {0, 21, 10})
        ' Two aces give the bank 22, so a declared 21 wins.
        Canvia(asos, "result1,result2", 11, 11)
        Assert.Contains("El jugador 1 guanya a la banca.", New partida_blackjack().comprovaResultats(asos, "1"))
        Assert.Equal("110", Valor(asos, "saldopl1"))
    End Sub

    <Fact>
    Public Sub EscurabutxaquesDUnJugadorTiraTresRodetsIPaga()
        Dim id = NovaPartida("jocid,estat,multijugador,idpl1,saldopl1", 5, "O", 0, 7, 100)
        Using finestra As New CasinoProva
            finestra.Tic()
            Canvia(id, "n", 2)
            finestra.Tic()
            Assert.Contains("Executant Maq.escurabutxaques idPartida:" & id, finestra.Panell("registre_jugador"))
        End Using
        Assert.Equal("A", Valor(id, "estat"))
        Dim rodets = Cartes(id)
        Assert.Equal(3, rodets.Length)
        Assert.All(rodets, Sub(r) Assert.InRange(r, 1, 9))
        ' All three equal pays 100, 75 or 50 for reels 1–3, 4–6 or 7–9; a pair pays 10, 5 or 3 by
        ' the pair's value in the same bands; all different costs 1. Reels 8, 8, 1 pay 3.
        Dim premi = {100, 75, 50}((rodets(0) - 1) \ 3)
        If rodets.Distinct.Count = 2 Then premi = {10, 5, 3}((rodets.First(Function(r) rodets.Count(Function(x) x = r) = 2) - 1) \ 3)
        If rodets.Distinct.Count = 3 Then premi = -1
        Assert.Equal(CStr(100 + premi), Valor(id, "saldopl1"))
    End Sub

    <Fact>
    Public Sub EscurabutxaquesPagaTresIgualsDosIgualsOCapIgual()
        Dim id = NovaPartida("jocid,estat,multijugador,idpl1,saldopl1", 5, "E", 0, 7, 100)
        Dim saldo = 100
        ' Each row is three reels and the expected balance change; {6, 3, 6} and {7, 2, 2} check
        ' that a pair counts wherever it sits, and the DELETE leaves only these reels.
        For Each tirada In {({1, 1, 1, 100}), ({5, 5, 5, 75}), ({9, 9, 9, 50}), ({2, 2, 7, 10}), ({6, 3, 6, 5}), ({8, 8, 1, 3}), ({7, 2, 2, 10}), ({1, 2, 3, -1})}
            Executa("DELETE FROM aux_partides")
            For r = 0 To 2
                Executa("INSERT INTO aux_partides (idPartida, valor) VALUES (@p0, @p1)", id, tirada(r))
            Next
            Call New partida_escurabutxaques().comprobaResultats(id)
            saldo += tirada(3)
            Assert.Equal(CStr(saldo), Valor(id, "saldopl1"))
        Next
    End Sub

    <Fact>
    Public Sub UnIdQueNoEsUnNumeroNoTocaCapPartida()
        Dim id = NovaPartida("jocid,estat,multijugador,idpl1", 3, "J", 1, 7)
        ' An id with text appended must touch no game: dice and the slot machine reject it with
        ' FormatException, roulette and blackjack return without error, and both results stay 0.
        Assert.Throws(Of FormatException)(Function() New partida_daus().tira_daus(id & " OR 1=1"))
        Assert.Throws(Of FormatException)(Function() New partida_escurabutxaques().tirada(id & " OR 1=1"))
        Call New partida_ruleta().tirada_ruleta(id & " OR 1=1")
        Call New partida_blackjack().cartesBanca(id & " OR 1=1")
        Assert.Equal({"0", "0"}, {"result1", "result2"}.Select(Function(c) Valor(id, c)))
    End Sub
End Class
