''' <summary>
''' Makes a new SQLite file from Schema.sql for each test, as a database administrator would, and
''' puts test rows into it.
''' </summary>
Public Module TestDatabase

    Public Function Create() As String
        Dim connectionString = $"Data Source={Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))}.db"
        Using connection As New SqliteConnection(connectionString)
            connection.Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Schema.sql")))
        End Using
        Return connectionString
    End Function

    ''' <summary>
    ''' Inserts one row whose columns are the properties of the given object.
    ''' </summary>
    Public Sub Insert(connectionString As String, table As String, row As Object)
        Dim columns = row.GetType().GetProperties().Select(Function(p) p.Name).ToList()
        Using connection As New SqliteConnection(connectionString)
            connection.Execute($"INSERT INTO {table} ({String.Join(", ", columns)}) VALUES (@{String.Join(", @", columns)})", row)
        End Using
    End Sub

End Module
