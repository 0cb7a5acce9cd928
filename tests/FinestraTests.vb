''' <summary>
''' The window and its buttons, jobs 1 to 5.
''' </summary>
Public Class FinestraTests
    Inherits ProvaAmbBaseDeDades

    ''' <summary>
    ''' Names of the five log panels; each must be a TextBox, and Esborra registres must clear them
    ''' all.
    ''' </summary>
    Private ReadOnly panells As String() = {"registre", "registre_jugador", "registre_blackjack", "registre_daus", "registre_ruleta"}

    <Fact>
    Public Sub LaFinestraEsElPuntDEntradaIMostraBotonsIPanells()
        ' The form itself is the assembly's entry point, so it is what the program starts on.
        Assert.Equal(GetType(netCasino), GetType(netCasino).Assembly.EntryPoint.DeclaringType)
        Using finestra As New CasinoProva
            Assert.Equal("NET.Casino Server Manager v1.0", finestra.Text)
            ' Panell reads the Text of any control by name, so it also yields each button's
            ' caption.
            Assert.Equal({"Iniciar", "Esborra registres", "Parar", "Sortir"}, {"iniciar", "esborra_registre", "parar", "sortir"}.Select(Function(b) finestra.Panell(b)))
            Assert.All(panells, Sub(p) Assert.IsType(Of TextBox)(finestra.Controls.Find(p, True).Single))
        End Using
    End Sub

    <Fact>
    Public Sub IniciarTancaLesPartidesBuidaAuxPartidesIEngegaElTemporitzador()
        ' One game in each of the states O, J, E and A, plus an aux_partides row for the first,
        ' all of which Iniciar must reset.
        Dim ids = {"O", "J", "E", "A"}.Select(Function(e) NovaPartida("jocid,estat,multijugador,idpl1", 4, e, 1, 7)).ToList
        Executa("INSERT INTO aux_partides (idPartida, valor) VALUES (@p0, 5)", ids(0))
        Using finestra As New CasinoProva
            finestra.Prem("iniciar")
            ' Iniciar writes the log header, forces every game to T and clears its drawn values
            ' without running a tick; the empty-list message shows only after the timer fires
            ' within Espera's 2.5 seconds.
            Assert.StartsWith("REGISTRE DEL SISTEMA - ", finestra.Panell("registre"))
            Assert.All(ids, Sub(id) Assert.Equal("T", Valor(id, "estat")))
            Assert.Empty(Cartes(ids(0)))
            Assert.DoesNotContain("No hi han partides.", finestra.Panell("registre"))
            finestra.Espera(2.5)
            Assert.Contains("No hi han partides.", finestra.Panell("registre"))
        End Using
    End Sub

    <Fact>
    Public Sub PararAturaElTemporitzadorIDeixaLesPartides()
        Using finestra As New CasinoProva
            finestra.Prem("iniciar")
            finestra.Prem("parar")
            ' Inserted after Parar, so the game stays in O and the log stays unchanged only if the
            ' timer really stopped.
            Dim id = NovaPartida("jocid,estat,multijugador,idpl1", 4, "O", 0, 7)
            Dim registre = finestra.Panell("registre")
            finestra.Espera(2.5)
            Assert.Equal("O", Valor(id, "estat"))
            Assert.Equal(registre, finestra.Panell("registre"))
        End Using
    End Sub

    <Fact>
    Public Sub EsborraRegistresBuidaElsPanellsSenseTocarLesPartides()
        Dim id = NovaPartida("jocid,estat,multijugador,idpl1", 4, "O", 0, 7)
        Using finestra As New CasinoProva
            For Each p In panells
                finestra.Controls.Find(p, True)(0).Text = "text"
            Next
            finestra.Prem("esborra_registre")
            Assert.All(panells, Sub(p) Assert.Equal("", finestra.Panell(p)))
            Assert.Equal("O", Valor(id, "estat"))
        End Using
    End Sub

    <Fact>
    Public Sub SortirTancaLaFinestra()
        Using finestra As New CasinoProva
            finestra.Prem("sortir")
            Assert.True(finestra.IsDisposed)
        End Using
    End Sub
End Class
