' Stand-in for the OLE DB provider's OleDbCommand, OleDbParameter and OleDbParameterCollection.
' It hands the SQL to SQLite: parameters bind by position to the ? marks, as in OLE DB, Jet date
' literals #MM/dd/yyyy HH:mm:ss# become dates, and every date is stored in one text form.
Namespace System.Data.OleDb

    ''' <summary>
    ''' Only two members of the provider's OleDbType; their values, 0 and 7, match the provider's.
    ''' </summary>
    Public Enum OleDbType
        Empty = 0
        [Date] = 7
    End Enum

    Public Class OleDbCommand
        Inherits DbCommand

        ' A quoted string is kept as it is; a ? or a date literal outside one is rewritten.
        Private Shared ReadOnly Marks As New Regex("'[^']*'|\?|#[^#']*#")

        Private ReadOnly _parameters As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            DbConnection = connection
        End Sub

        Public Overrides Property CommandText As String
        ''' <summary>
        ''' Set but never passed on: the provider defaults to 30 seconds and enforces the value,
        ''' while here it defaults to 0 and has no effect.
        ''' </summary>
        Public Overrides Property CommandTimeout As Integer
        ''' <summary>
        ''' Only text is run: StoredProcedure or TableDirect would still be sent as SQL, unlike the
        ''' provider, which supports both.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
        Protected Overrides Property DbTransaction As DbTransaction

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Private Shared Function ToText(value As Date) As String
            Return value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A new SQLite command for this text and these values; whoever runs it disposes it.
        ''' </summary>
        Private Function ToSqlite() As SqliteCommand
            Dim count As Integer
            Dim sql As String = Marks.Replace(CommandText,
                Function(m As Match) As String
                    If m.Value.StartsWith("'") Then Return m.Value
                    If m.Value = "?" Then
                        count += 1
                        Return "@p" & count
                    End If
                    Return "'" & ToText(Date.Parse(m.Value.Trim("#"c), CultureInfo.InvariantCulture)) & "'"
                End Function)
            Dim command As SqliteCommand = DirectCast(DbConnection, OleDbConnection).Inner.CreateCommand()
            command.CommandText = sql
            For i As Integer = 0 To _parameters.Count - 1
                Dim value As Object = _parameters(i).Value
                If TypeOf value Is Date Then value = ToText(CDate(value))
                command.Parameters.AddWithValue("@p" & (i + 1), If(value, DBNull.Value))
            Next
            Return command
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using command As SqliteCommand = ToSqlite()
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using reader As DbDataReader = ExecuteReader()
                Return If(reader.Read(), reader.GetValue(0), Nothing)
            End Using
        End Function

        ''' <summary>
        ''' The reader owns its SQLite command, so disposing this command leaves it open.
        ''' </summary>
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            ' The CommandBehavior is ignored, so CloseConnection or SingleRow change nothing here,
            ' unlike the provider.
            Return New OleDbDataReader(ToSqlite())
        End Function

        ''' <summary>
        ''' Does nothing in this stub; the provider's Cancel tries to stop a running command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing; the provider's Prepare builds a prepared form of the command on the data
        ''' source.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function
    End Class

    Public Class OleDbParameter
        Inherits DbParameter

        Public Property OleDbType As OleDbType
        Public Overrides Property DbType As DbType
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.Object
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _items As New List(Of OleDbParameter)()

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim parameter As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            _items.Add(parameter)
            Return parameter
        End Function

        Default Public Shadows ReadOnly Property Item(index As Integer) As OleDbParameter
            Get
                Return _items(index)
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _items
            End Get
        End Property

        ''' <summary>
        ''' A Nothing value is added as it is, where the provider's collection throws
        ''' ArgumentNullException.
        ''' </summary>
        Public Overrides Function Add(value As Object) As Integer
            _items.Add(DirectCast(value, OleDbParameter))
            Return _items.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each value As Object In values
                Add(value)
            Next
        End Sub

        Public Overrides Sub Clear()
            _items.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            DirectCast(_items, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _items.GetEnumerator()
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _items.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _items.FindIndex(Function(p) p.ParameterName = parameterName)
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _items.Insert(index, DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _items.Remove(DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _items.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _items(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return _items(IndexOf(parameterName))
        End Function

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _items(index) = DirectCast(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            SetParameter(IndexOf(parameterName), value)
        End Sub
    End Class

End Namespace

