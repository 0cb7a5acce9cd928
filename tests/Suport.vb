<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets its own SQLite database, made from netCasino.sql in a new temporary folder that
''' |DataDirectory| in the program's connection string points to.
''' </summary>
Public MustInherit Class ProvaAmbBaseDeDades
    Implements IDisposable

    Private ReadOnly carpeta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Protected Sub New()
        Directory.CreateDirectory(carpeta)
        AppDomain.CurrentDomain.SetData("DataDirectory", carpeta & Path.DirectorySeparatorChar)
        Executa(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "netCasino.sql")))
    End Sub

    ' Runs SQL with its values as parameters @p0, @p1, ... and returns the first value it selects.
    Protected Function Executa(ByVal sql As String, ByVal ParamArray valors() As Object) As Object
        Using connexio As New SqliteConnection("Data Source=" & Path.Combine(carpeta, "netCasino.db"))
            connexio.Open()
            Using ordre As New SqliteCommand(sql, connexio)
                For i = 0 To valors.Length - 1
                    ordre.Parameters.AddWithValue("@p" & i, valors(i))
                Next
                Return ordre.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Inserts a game as a player's page would: "jocid,estat", 4, "O" ... Returns its id.
    Protected Function NovaPartida(ByVal columnes As String, ByVal ParamArray valors() As Object) As String
        Dim parametres = Enumerable.Range(0, valors.Length).Select(Function(i) "@p" & i)
        Executa("INSERT INTO partides (" & columnes & ") VALUES (" & String.Join(",", parametres) & ")", valors)
        Return Executa("SELECT MAX(id) FROM partides").ToString
    End Function

    Protected Sub Canvia(ByVal id As String, ByVal columnes As String, ByVal ParamArray valors() As Object)
        Dim assignacions = columnes.Split(","c).Select(Function(c, i) c & "=@p" & (i + 1))
        Executa("UPDATE partides SET " & String.Join(",", assignacions) & " WHERE id=@p0", {CObj(id)}.Concat(valors).ToArray)
    End Sub

    Protected Function Valor(ByVal id As String, ByVal columna As String) As String
        Return Executa("SELECT " & columna & " FROM partides WHERE id=@p0", id).ToString
    End Function

    ' The values drawn for a game and kept in aux_partides.
    Protected Function Cartes(ByVal id As String) As Integer()
        Dim valors = Executa("SELECT group_concat(valor) FROM aux_partides WHERE idPartida=@p0", id).ToString
        Return valors.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) CInt(v)).ToArray
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(carpeta, True)
    End Sub
End Class

''' <summary>
''' The program's window, shown, with its tick at hand as the timer would run it.
''' </summary>
Public Class CasinoProva
    Inherits netCasino

    Public Sub New()
        Show()
    End Sub

    Public Sub Tic()
        consultaPartides()
    End Sub

    Public Function Panell(ByVal nom As String) As String
        Return Controls.Find(nom, True)(0).Text
    End Function

    Public Sub Prem(ByVal nom As String)
        CType(Controls.Find(nom, True)(0), Button).PerformClick()
    End Sub

    ' Lets the window's timer run for a while.
    Public Sub Espera(ByVal segons As Double)
        Dim fi = Now.AddSeconds(segons)
        Do While Now < fi
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
End Class
