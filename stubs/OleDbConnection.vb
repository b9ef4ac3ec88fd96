' Stand-in for the OLE DB provider's OleDbConnection and the Jet database engine, which run on
' Windows alone. It opens the file named by Data Source as an SQLite database through
' Microsoft.Data.Sqlite, with the Jet database password as the database's key.
Namespace System.Data.OleDb

    Public Class OleDbConnection
        Inherits DbConnection

        Private _connectionString As String = ""

        Friend Property Inner As SqliteConnection

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                _connectionString = If(value, "")
            End Set
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
            End Get
        End Property

        ''' <summary>
        ''' As Jet does, fails on a missing file, a wrong password or a file that is no database.
        ''' </summary>
        Public Overrides Sub Open()
            Dim jet As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim sqlite As New SqliteConnectionStringBuilder With {
                .DataSource = CStr(jet("Data Source")), .Mode = SqliteOpenMode.ReadWrite, .Pooling = False}
            If jet.ContainsKey("Jet OLEDB:Database Password") Then sqlite.Password = CStr(jet("Jet OLEDB:Database Password"))
            Inner = New SqliteConnection(sqlite.ToString())
            Try
                Inner.Open()
                ' SQLite checks the key and the file's format only when it first reads a page.
                Using check As SqliteCommand = Inner.CreateCommand()
                    check.CommandText = "SELECT count(*) FROM sqlite_master"
                    check.ExecuteScalar()
                End Using
            Catch
                Close()
                Throw
            End Try
        End Sub

        Public Overrides Sub Close()
            If Inner Is Nothing Then Return
            Inner.Dispose()
            Inner = Nothing
        End Sub

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return If(Inner Is Nothing, "", Inner.DataSource)
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function
    End Class

End Namespace
