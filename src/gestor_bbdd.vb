''' <summary>
''' Gestor de la base de dades: executa les consultes de les partides sobre SQLite amb la cadena
''' de connexió "netCasino" de l'App.config.
''' </summary>
Public Class gestor_bbdd
    Private cadenaConnexio As String = System.Configuration.ConfigurationManager.ConnectionStrings("netCasino").ConnectionString

    'Executa una consulta SELECT i en retorna el resultat
    Public Function sql_query(ByVal sql As String) As DataSet
        Dim ds As New DataSet
        Using connexio As New Mono.Data.Sqlite.SqliteConnection(cadenaConnexio)
            Dim adaptador As New Mono.Data.Sqlite.SqliteDataAdapter(sql, connexio)
            adaptador.Fill(ds)
        End Using
        Return ds
    End Function

    'Executa una ordre UPDATE, INSERT o DELETE
    Public Sub sql_insert(ByVal sql As String)
        Using connexio As New Mono.Data.Sqlite.SqliteConnection(cadenaConnexio)
            connexio.Open()
            Using ordre As New Mono.Data.Sqlite.SqliteCommand(sql, connexio)
                ordre.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
