Imports System.Data
Imports System.Data.OleDb

Public Class clsHospital

    ''' <summary>
    ''' Carries one Hospital row between the caller and the bulk and write methods; ID and
    ''' CreateDateTime are filled only by GetData, and the write methods ignore both.
    ''' </summary>
    Public Structure tHospital
        Dim ID As Long
        Dim LastName As String
        Dim FirstName As String
        Dim Address As String
        Dim Phone As String
        Dim Email As String
        Dim CompanyName As String
        Dim CreateDateTime As DateTime
    End Structure

    Const SelectSQL As String = "SELECT * FROM Hospital"
    Const DeleteSQL As String = "DELETE FROM Hospital"
    Const InsertSQL As String = "INSERT INTO Hospital (LastName, FirstName, Address, Phone, Email, CompanyName) VALUES ("
    Const UpdateSQL As String = "UPDATE Hospital SET "
    Const TBL_NAME As String = "Hospital"


    ''' <summary>
    ''' Starts as an unconfigured connection until sqlCn replaces it; nothing here opens it, so the
    ''' caller owns its state. ExecuteReader and ExecuteNonQuery need it open, while the adapter's
    ''' Fill and Update open and close it themselves if it is closed.
    ''' </summary>
    Private sqlConn As New OleDb.OleDbConnection
    ''' <summary>
    ''' The reader left open by CreateRecordSet; every column property, FieldCount, Read and
    ''' CloseReader act on it, so they are valid only after a successful CreateRecordSet.
    ''' </summary>
    Private sqlDr As OleDb.OleDbDataReader

    ''' <summary>
    ''' Column properties read the current row, so call them only after Read returns True.
    ''' Concatenating with an empty string turns a DBNull column into an empty string before the
    ''' value is converted to the property's type.
    ''' </summary>
    Public ReadOnly Property ID() As Long
        Get
            ID = "" & sqlDr.Item("ID")
        End Get
    End Property
    Public ReadOnly Property LastName() As String
        Get
            LastName = "" & sqlDr.Item("LastName")
        End Get
    End Property
    Public ReadOnly Property FirstName() As String
        Get
            FirstName = "" & sqlDr.Item("FirstName")
        End Get
    End Property
    Public ReadOnly Property Address() As String
        Get
            Address = "" & sqlDr.Item("Address")
        End Get
    End Property
    Public ReadOnly Property Phone() As String
        Get
            Phone = "" & sqlDr.Item("Phone")
        End Get
    End Property
    Public ReadOnly Property Email() As String
        Get
            Email = "" & sqlDr.Item("Email")
        End Get
    End Property
    Public ReadOnly Property CompanyName() As String
        Get
            CompanyName = "" & sqlDr.Item("CompanyName")
        End Get
    End Property
    Public ReadOnly Property CreateDateTime() As DateTime
        Get
            CreateDateTime = "" & sqlDr.Item("CreateDateTime")
        End Get
    End Property


    ''' <summary>
    ''' Friend-only setter that replaces the default connection; it must be called before any query
    ''' method.
    ''' </summary>
    Friend WriteOnly Property sqlCn() As OleDb.OleDbConnection
        Set(ByVal Value As OleDb.OleDbConnection)
            sqlConn = Value
        End Set
    End Property

    Public ReadOnly Property FieldCount() As Integer
        Get
            FieldCount = sqlDr.FieldCount
        End Get
    End Property

    Public ReadOnly Property HasRows() As Boolean
        Get
            ' Checks IsClosed first so that asking after CloseReader returns False instead of
            ' reading HasRows from a closed reader.
            If sqlDr.IsClosed Then
                HasRows = False
            Else
                HasRows = sqlDr.HasRows
            End If
        End Get
    End Property

    ''' <summary>
    ''' Opens sqlDr over SELECT * FROM Hospital with sCondition appended verbatim after a space; for
    ''' example "WHERE ID = 5" yields "SELECT * FROM Hospital WHERE ID = 5", and an empty condition
    ''' selects every row. The text is not parameterised, so sCondition must already be valid SQL.
    ''' </summary>
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing

        Try
            sqlCmd = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            sqlDr = sqlCmd.ExecuteReader
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:CreateRecordSet:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Closes the cursor opened by CreateRecordSet; HasRows then reports False.
    ''' </summary>
    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:CloseReader:" & ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Advances sqlDr to the next row and returns False both at the end of the rows and on error,
    ''' so callers that need to tell them apart must check sErr.
    ''' </summary>
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            Return sqlDr.Read
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:Read:" & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row with six positional ? placeholders; OLE DB matches parameters by order, not
    ''' by the @ names, so the AddWithValue calls below must stay in the same order as the column
    ''' list in InsertSQL. ID and CreateDateTime are not supplied.
    ''' </summary>
    Public Function InsertRecord(ByVal tData As tHospital, Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sqlTxt As String = ""

        Console.WriteLine("InsertRecord()")
        Try
            sqlTxt = (InsertSQL & "?," _
                             & "?," _
                             & "?," _
                             & "?," _
                             & "?," _
                             & "?,")
            ' Replaces the trailing comma with a space, so "?,?,?,?,?,?," becomes "?,?,?,?,?,? "
            ' and the appended ");" closes the VALUES list.
            If Mid(sqlTxt, sqlTxt.Length, 1) = "," Then
                Mid$(sqlTxt, sqlTxt.Length, 1) = " "
            End If
            sqlTxt = sqlTxt & ");"
            sqlCmd = New OleDbCommand(sqlTxt, sqlConn)
            ' If picks the first value that is not Nothing, so a string field left as Nothing is
            ' sent as DBNull and stored as NULL, while an empty string is stored as empty text.
            sqlCmd.Parameters.AddWithValue("@LastName", If(CObj(tData.LastName), CObj(DBNull.Value)))
            sqlCmd.Parameters.AddWithValue("@FirstName", If(CObj(tData.FirstName), CObj(DBNull.Value)))
            sqlCmd.Parameters.AddWithValue("@Address", If(CObj(tData.Address), CObj(DBNull.Value)))
            sqlCmd.Parameters.AddWithValue("@Phone", If(CObj(tData.Phone), CObj(DBNull.Value)))
            sqlCmd.Parameters.AddWithValue("@Email", If(CObj(tData.Email), CObj(DBNull.Value)))
            sqlCmd.Parameters.AddWithValue("@CompanyName", If(CObj(tData.CompanyName), CObj(DBNull.Value)))
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:InsertRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs DeleteSQL with no WHERE clause, so it removes every row in Hospital; it takes no record
    ''' selector.
    ''' </summary>
    Public Function DeleteRecord(Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sqlTxt As String = ""

        Try
            sqlTxt = DeleteSQL
            sqlCmd = New OleDbCommand(sqlTxt, sqlConn)
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:DeleteRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sets the six text columns from tData using positional parameters; the statement carries no
    ''' WHERE clause, so every row in Hospital receives the same values.
    ''' </summary>
    Public Function UpdateRecord(ByVal tData As tHospital, Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sqlTxt As String = ""

        sqlTxt = UpdateSQL
        sqlTxt = sqlTxt & "LastName = ?,"
        sqlTxt = sqlTxt & "FirstName = ?,"
        sqlTxt = sqlTxt & "Address = ?,"
        sqlTxt = sqlTxt & "Phone = ?,"
        sqlTxt = sqlTxt & "Email = ?,"
        sqlTxt = sqlTxt & "CompanyName = ?,"
        ' Turns the comma after the last assignment into a space so the SET list ends cleanly.
        If Mid(sqlTxt, sqlTxt.Length, 1) = "," Then
            Mid$(sqlTxt, sqlTxt.Length, 1) = " "
        End If
        Try
            sqlCmd = New OleDbCommand(sqlTxt, sqlConn)
            ' Trim returns an empty string for Nothing, so unlike InsertRecord a missing field is
            ' stored as empty text rather than NULL; leading and trailing spaces are also removed.
            sqlCmd.Parameters.AddWithValue("@LastName", Trim(tData.LastName))
            sqlCmd.Parameters.AddWithValue("@FirstName", Trim(tData.FirstName))
            sqlCmd.Parameters.AddWithValue("@Address", Trim(tData.Address))
            sqlCmd.Parameters.AddWithValue("@Phone", Trim(tData.Phone))
            sqlCmd.Parameters.AddWithValue("@Email", Trim(tData.Email))
            sqlCmd.Parameters.AddWithValue("@CompanyName", Trim(tData.CompanyName))
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:UpdateRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Performs the same all-rows update as UpdateRecord but through a DataSet: it loads the whole
    ''' table, overwrites the six text columns in each loaded row, and lets the adapter write back
    ''' every changed row.
    ''' </summary>
    Public Function UpdateRecord2(ByVal tData As tHospital, Optional ByRef sErr As String = "") As Boolean
        Dim cmdBld As OleDbCommandBuilder
        Dim sqlDa As OleDbDataAdapter
        Dim dtSet As New DataSet
        Dim dRow As DataRow

        Try
            sqlDa = New OleDbDataAdapter(SelectSQL, sqlConn)
            sqlDa.Fill(dtSet, TBL_NAME)
            ' Constructing the builder attaches it to sqlDa so Update can generate the UPDATE
            ' command from the SELECT; the variable is never read, but the construction must
            ' happen before Update.
            cmdBld = New OleDbCommandBuilder(sqlDa)
            For Each dRow In dtSet.Tables(TBL_NAME).Rows
                dRow.BeginEdit()
                dRow.Item("LastName") = Trim(tData.LastName)
                dRow.Item("FirstName") = Trim(tData.FirstName)
                dRow.Item("Address") = Trim(tData.Address)
                dRow.Item("Phone") = Trim(tData.Phone)
                dRow.Item("Email") = Trim(tData.Email)
                dRow.Item("CompanyName") = Trim(tData.CompanyName)
                dRow.EndEdit()
            Next
            ' Sends one UPDATE per modified row; if the table is empty nothing is sent and True is
            ' still returned.
            sqlDa.Update(dtSet, TBL_NAME)
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:UpdateRecord2:" & ex.Message)
            Return False
        Finally
            dtSet.Dispose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Copies every row of Hospital into tData and the row count into lnCnt. The array grows by one
    ''' element per row, so with three rows it ends with bounds 0 to 2 and lnCnt is 3. With no rows
    ''' tData is left as passed and lnCnt becomes 0; on failure lnCnt is not written.
    ''' </summary>
    Public Function GetData(ByRef tData() As tHospital, ByRef lnCnt As Long, Optional ByRef sErr As String = "") As Boolean
        Dim cmdBld As OleDbCommandBuilder
        Dim sqlDa As OleDbDataAdapter
        Dim dtSet As New DataSet
        Dim dRow As DataRow
        Dim i As Integer

        Try
            sqlDa = New OleDbDataAdapter(SelectSQL, sqlConn)
            sqlDa.Fill(dtSet, TBL_NAME)
            cmdBld = New OleDbCommandBuilder(sqlDa)
            For Each dRow In dtSet.Tables(TBL_NAME).Rows
                ' ReDim Preserve keeps earlier elements while adding slot i, copying the array on
                ' each row.
                ReDim Preserve tData(i)
                With tData(i)
                    .ID = "" & dRow.Item("ID")
                    .LastName = "" & dRow.Item("LastName")
                    .FirstName = "" & dRow.Item("FirstName")
                    .Address = "" & dRow.Item("Address")
                    .Phone = "" & dRow.Item("Phone")
                    .Email = "" & dRow.Item("Email")
                    .CompanyName = "" & dRow.Item("CompanyName")
                    .CreateDateTime = "" & dRow.Item("CreateDateTime")
                End With
                i = i + 1
            Next
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:GetData:" & ex.Message)
            Return False
        Finally
            dtSet.Dispose()
        End Try
        lnCnt = i
        Return True
    End Function

    ''' <summary>
    ''' Adds one row through the adapter rather than a direct INSERT: the full table is filled to
    ''' get its schema, a new row is built from tData, and Update writes it as an INSERT.
    ''' </summary>
    Public Function PutData(ByRef tData As tHospital, Optional ByRef sErr As String = "") As Boolean
        Dim cmdBld As OleDbCommandBuilder
        Dim sqlDa As OleDbDataAdapter
        Dim dRow As DataRow
        Dim dtSet As New DataSet
        Dim tabHospital As New DataTable
        Dim ctime As DateTime = Now

        Try
            sqlDa = New OleDbDataAdapter(SelectSQL, sqlConn)
            sqlDa.Fill(dtSet, TBL_NAME)
            tabHospital = dtSet.Tables(TBL_NAME)
            dRow = tabHospital.NewRow
            dRow.Item("LastName") = tData.LastName
            dRow.Item("FirstName") = tData.FirstName
            dRow.Item("Address") = tData.Address
            dRow.Item("Phone") = tData.Phone
            dRow.Item("Email") = tData.Email
            dRow.Item("CompanyName") = tData.CompanyName
            ' CreateDateTime is stamped with the local time taken when PutData started, not with
            ' tData.CreateDateTime.
            dRow.Item("CreateDateTime") = ctime
            tabHospital.Rows.Add(dRow)
            ' The builder must exist before Update so the adapter can derive an INSERT for the
            ' added row.
            cmdBld = New OleDbCommandBuilder(sqlDa)
            sqlDa.Update(dtSet, TBL_NAME)
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:Hospital:PutData:" & ex.Message)
            Return False
        Finally
            dtSet.Dispose()
        End Try
        Return True
    End Function

End Class
