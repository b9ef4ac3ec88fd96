' Stand-in for the OLE DB provider's OleDbDataReader over an SQLite reader. Values come back with
' the .NET types that Access gives the column's declared type, and names match without regard to
' case, as in Jet.
Namespace System.Data.OleDb

    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _command As SqliteCommand
        Private ReadOnly _reader As SqliteDataReader

        Friend Sub New(command As SqliteCommand)
            _command = command
            Try
                _reader = command.ExecuteReader()
            Catch
                command.Dispose()
                Throw
            End Try
        End Sub

        Public Overrides Sub Close()
            _reader.Dispose()
            _command.Dispose()
        End Sub

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Select Case _reader.GetDataTypeName(ordinal).ToUpperInvariant()
                Case "DATETIME" : Return GetType(Date)
                Case "YESNO" : Return GetType(Boolean)
                Case "LONG", "INTEGER" : Return GetType(Integer)
                Case "DOUBLE" : Return GetType(Double)
                Case "SINGLE" : Return GetType(Single)
                Case "TEXT", "MEMO" : Return GetType(String)
                Case Else : Return _reader.GetFieldType(ordinal)
            End Select
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Dim value As Object = _reader.GetValue(ordinal)
            If TypeOf value Is DBNull Then Return value
            Select Case Type.GetTypeCode(GetFieldType(ordinal))
                Case TypeCode.DateTime : Return Date.Parse(CStr(value), CultureInfo.InvariantCulture)
                Case TypeCode.Boolean : Return CBool(value)
                Case TypeCode.Int32 : Return CInt(value)
                Case TypeCode.Double : Return CDbl(value)
                Case TypeCode.Single : Return CSng(value)
                Case TypeCode.String : Return Convert.ToString(value, CultureInfo.InvariantCulture)
                Case Else : Return value
            End Select
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            For i As Integer = 0 To FieldCount - 1
                If String.Equals(GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim count As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To count - 1
                values(i) = GetValue(i)
            Next
            Return count
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Dim table As DataTable = _reader.GetSchemaTable()
            For Each row As DataRow In table.Rows
                row("DataType") = GetFieldType(CInt(row("ColumnOrdinal")))
            Next
            Return table
        End Function

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _reader.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _reader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _reader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _reader.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            Return _reader.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return _reader.NextResult()
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return _reader.GetName(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return _reader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return _reader.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        ''' <summary>
        ''' These typed getters convert through GetValue with VB casts, so a Double column holding
        ''' 2.5 read with GetInt32 gives 2 (CInt rounds to even), where the provider's reader throws
        ''' InvalidCastException.
        ''' </summary>
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return CBool(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return CByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return _reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return CChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return _reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return CDate(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return CDec(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return CDbl(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return CSng(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return _reader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return CShort(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return CInt(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return CLng(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function
    End Class

End Namespace
