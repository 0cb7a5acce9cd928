''' <summary>
''' The tick: the multiplayer and single-player cycles, the bet timeout and rounds without bets.
''' </summary>
Public Class CicleTests
    Inherits ProvaAmbBaseDeDades

    ''' <summary>
    ''' Turns a moment segons seconds ago into text with CStr, in the current culture's date format,
    ''' for dataAposta or dataFi; Fa(11) backdates a betting window by eleven seconds.
    ''' </summary>
    Private Shared Function Fa(ByVal segons As Integer) As String
        Return CStr(Now.AddSeconds(-segons))
    End Function

    <Fact>
    Public Sub PartidaMultijugadorPassaPerOJEAIToraAO()
        Using finestra As New CasinoProva
            finestra.Tic()
            Assert.Contains("No hi han partides.", finestra.Panell("registre"))
            ' Seats 1 and 3 are taken and 2 and 4 are left empty, while the next game has nobody
            ' seated and is expected to close straight to T.
            Dim id = NovaPartida("jocid,estat,multijugador,idpl1,saldopl1,idpl3,saldopl3", 4, "O", 1, 7, 100, 9, 100)
            Dim buida = NovaPartida("jocid,estat,multijugador", 4, "O", 1)

            ' One tick moves the seated game from O to J, counts two players, flags only seats 1
            ' and 3 and stamps dataAposta to start the betting clock.
            finestra.Tic()
            Assert.Equal("T", Valor(buida, "estat"))
            Assert.Equal("J", Valor(id, "estat"))
            Assert.Equal("2", Valor(id, "njugadors"))
            Assert.Equal({"1", "0", "1", "0"}, {1, 2, 3, 4}.Select(Function(n) Valor(id, "jugapl" & n)))
            Assert.NotEqual("", Valor(id, "dataAposta"))

            finestra.Tic()
            Assert.Equal("J", Valor(id, "estat"))
            ' Seat 1 bets an exact sum of 7 and seat 3 bets type 2 with value 13, the even choice;
            ' the move to E comes once n reaches 3, one more than the two players.
            Canvia(id, "n,tipusApostapl1,valorApostapl1,quantApostapl1", 2, 1, 7, 10)
            Canvia(id, "n,tipusApostapl3,valorApostapl3,quantApostapl3", 3, 2, 13, 10)
            finestra.Tic()
            Assert.Equal("E", Valor(id, "estat"))
            Assert.Contains("Executant idPartida:" & id, finestra.Panell("registre_daus"))

            ' E holds until dataFi is backdated: three seconds back is enough to reach A, and six
            ' seconds back then turns A into O, clearing seat 1's bet type to 0.
            finestra.Tic()
            Assert.Equal("E", Valor(id, "estat"))
            Canvia(id, "dataFi", Fa(3))
            finestra.Tic()
            Assert.Equal("A", Valor(id, "estat"))

            finestra.Tic()
            Assert.Equal("A", Valor(id, "estat"))
            Canvia(id, "dataFi", Fa(6))
            finestra.Tic()
            Assert.Equal("O", Valor(id, "estat"))
            Assert.Equal("0", Valor(id, "tipusApostapl1"))
        End Using
    End Sub

    <Fact>
    Public Sub JugadorSenseApostaPerdElLlocQuanPassenDeuSegons()
        ' A roulette game with betting opened eleven seconds ago, where only seat 1 has bet (code
        ' 43, stake 10) and n is 2, so seat 2 still owes a bet.
        Dim id = NovaPartida("jocid,estat,multijugador,njugadors,n,dataAposta,idpl1,saldopl1,jugapl1,valorApostapl1,quantApostapl1,idpl2,saldopl2,jugapl2",
                             3, "J", 1, 2, 2, Fa(11), 7, 100, 1, 43, 10, 8, 100, 1)
        Using finestra As New CasinoProva
            ' The first tick only drops seat 2 and raises n to 3; the round runs on the second
            ' tick, paying seat 1 on an even number and leaving seat 2 at 100.
            finestra.Tic()
            Assert.Contains("Jugador 2 amb temps d'aposta excedit.", finestra.Panell("registre"))
            Assert.DoesNotContain("Jugador 1 amb", finestra.Panell("registre"))
            Assert.Equal("0", Valor(id, "jugapl2"))
            Assert.Equal("1", Valor(id, "jugapl1"))
            Assert.Equal("3", Valor(id, "n"))

            finestra.Tic()
            Assert.Equal("E", Valor(id, "estat"))
            Dim parell = CInt(Valor(id, "result1")) Mod 2 = 0
            Assert.Equal(If(parell, "110", "90"), Valor(id, "saldopl1"))
            Assert.Equal("100", Valor(id, "saldopl2"))
            Assert.DoesNotContain("jugador 2", finestra.Panell("registre_ruleta"))
        End Using
    End Sub

    <Fact>
    Public Sub JugadorQueNoHaEsgotatElTempsNoPerdElLloc()
        ' Five seconds is under the limit that Fa(11) crosses above, so the tick keeps seat 1 and
        ' n as they were.
        Dim id = NovaPartida("jocid,estat,multijugador,njugadors,n,dataAposta,idpl1,jugapl1", 3, "J", 1, 1, 1, Fa(5), 7, 1)
        Using finestra As New CasinoProva
            finestra.Tic()
            Assert.Equal("1", Valor(id, "jugapl1"))
            Assert.Equal("1", Valor(id, "n"))
        End Using
    End Sub

    <Fact>
    Public Sub PartidaDUnJugadorPassaPerOJAIToraAO()
        ' With multijugador 0 the game skips E: O goes to J with n, njugadors and jugapl1 all 1,
        ' and once n is 2 one tick plays the dice and leaves it in A, logged in registre_jugador.
        Dim id = NovaPartida("jocid,estat,multijugador,idpl1,saldopl1", 4, "O", 0, 7, 100)
        Dim buida = NovaPartida("jocid,estat,multijugador", 4, "O", 0)
        Using finestra As New CasinoProva
            finestra.Tic()
            Assert.Equal("T", Valor(buida, "estat"))
            Assert.Equal({"J", "1", "1", "1"}, {"estat", "n", "njugadors", "jugapl1"}.Select(Function(c) Valor(id, c)))

            finestra.Tic()
            Assert.Equal("J", Valor(id, "estat"))
            ' Type 2 with value 14 is the odd choice, so seat 1 ends at 110 when result1 plus
            ' result2 is odd and 90 otherwise.
            Canvia(id, "n,tipusApostapl1,valorApostapl1,quantApostapl1", 2, 2, 14, 10)
            finestra.Tic()
            Assert.Equal("A", Valor(id, "estat"))
            Dim senar = (CInt(Valor(id, "result1")) + CInt(Valor(id, "result2"))) Mod 2 = 1
            Assert.Equal(If(senar, "110", "90"), Valor(id, "saldopl1"))
            Assert.Contains("Executant Daus idPartida:" & id, finestra.Panell("registre_jugador"))

            Canvia(id, "dataFi", Fa(6))
            finestra.Tic()
            Assert.Equal("O", Valor(id, "estat"))
        End Using
    End Sub

    <Fact>
    Public Sub QuatreRondesSeguidesSenseApostesTanquenLaPartida()
        Const columnes = "jocid,estat,multijugador,njugadors,n,dataAposta,idpl1,idpl2,jugapl1,tipusApostapl1,valorApostapl1,quantApostapl1,partidesSenseApostes"
        ' Three empty rounds are already counted, so this fourth one closes the game to T instead
        ' of running it.
        Dim quarta = NovaPartida(columnes, 4, "J", 1, 2, 3, Fa(1), 7, 8, 0, 0, 0, 0, 3)
        Dim primera = NovaPartida(columnes, 4, "J", 1, 2, 3, Fa(1), 7, 8, 0, 0, 0, 0, 0)
        Dim ambAposta = NovaPartida(columnes, 4, "J", 1, 2, 3, Fa(1), 7, 8, 1, 1, 7, 10, 2)
        Using finestra As New CasinoProva
            finestra.Tic()
        End Using
        Assert.Equal("T", Valor(quarta, "estat"))
        ' An empty round counted from zero still runs to E, counts 1 and sets n back to 1; a round
        ' with a bet resets the count to 0.
        Assert.Equal({"E", "1", "1"}, {"estat", "partidesSenseApostes", "n"}.Select(Function(c) Valor(primera, c)))
        Assert.Equal({"E", "0"}, {"estat", "partidesSenseApostes"}.Select(Function(c) Valor(ambAposta, c)))
    End Sub
End Class
