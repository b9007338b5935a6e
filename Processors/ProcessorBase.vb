''' <summary>The connection string and the data helpers that every processor uses.</summary>
Public MustInherit Class ProcessorBase

    Public Const DefaultConnectionString As String = "Data Source=Records.db"

    Private ReadOnly _connectionString As String

    Protected Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Each helper opens its own connection and disposes of it when done, so no connection or
    ''' transaction is shared between calls.
    ''' </summary>
    Protected Function Open() As SqliteConnection
        Dim returnValue As New SqliteConnection(_connectionString)
        returnValue.Open()
        Return returnValue
    End Function

    Protected Function Query(Of T)(sql As String, Optional param As Object = Nothing) As List(Of T)
        ' ToList materialises every row before the connection closes.
        Using connection = Open()
            Return connection.Query(Of T)(sql, param).ToList()
        End Using
    End Function

    Protected Sub Execute(sql As String, param As Object)
        Using connection = Open()
            connection.Execute(sql, param)
        End Using
    End Sub

    Protected Function Scalar(Of T)(sql As String, Optional param As Object = Nothing) As T
        Using connection = Open()
            Return connection.ExecuteScalar(Of T)(sql, param)
        End Using
    End Function

    Protected Function Exists(sql As String, param As Object) As Boolean
        ' EXISTS yields 0 or 1, which is read back as False or True.
        Return Scalar(Of Boolean)("SELECT EXISTS (" & sql & ")", param)
    End Function

    Protected Function Insert(sql As String, param As Object) As Long
        ' last_insert_rowid is per connection, so it has to run in the same command as the insert;
        ' a separate call would open a fresh connection.
        Return Scalar(Of Long)(sql & "; SELECT last_insert_rowid()", param)
    End Function

    ''' <summary>The query's Id and Text rows, headed by an entry of Id 0 when the criteria asks.</summary>
    Protected Function ForSelection(sql As String, criteria As SelectionCriteria) As List(Of SelectionItem)
        Dim returnValue = Query(Of SelectionItem)(sql, criteria)
        ' The header entry's Id defaults to 0, and a Nothing InitialEntryText becomes blank;
        ' criteria must not be Nothing.
        If criteria.IncludeInitialEntry Then returnValue.Insert(0, New SelectionItem With {.Text = If(criteria.InitialEntryText, "")})
        Return returnValue
    End Function

End Class
