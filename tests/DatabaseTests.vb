''' <summary>
''' Each test gets a new SQLite file made from Schema.sql, as a database administrator would make it.
''' </summary>
Public MustInherit Class DatabaseTests

    Protected ReadOnly ConnectionString As String = $"Data Source={Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))}.db"

    Protected Sub New()
        Using connection As New SqliteConnection(ConnectionString)
            connection.Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Schema.sql")))
        End Using
    End Sub

    ''' <summary>
    ''' Inserts the rows into the table; the columns are the properties of the first row.
    ''' </summary>
    Protected Sub Add(table As String, ParamArray rows As Object())
        Dim columns = rows(0).GetType().GetProperties().Select(Function(p) p.Name).ToList()
        Using connection As New SqliteConnection(ConnectionString)
            connection.Execute($"INSERT INTO {table} ({String.Join(", ", columns)}) VALUES (@{String.Join(", @", columns)})", rows)
        End Using
    End Sub

End Class
