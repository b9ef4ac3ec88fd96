Imports System.Data.OleDb
''' <summary>
''' Wraps the LoginUser table behind two access styles: a forward-only reader that callers step
''' through with Read and the row properties, and GetData, which copies a whole result into an array
''' of tLoginUser. Both use the connection handed in through sqlCn.
''' </summary>
Public Class clsLoginUser
    ''///////////////////////////////////////////////////////////////////
    ''/// 内部定数
    ''///////////////////////////////////////////////////////////////////
    Private Const SelectSQL As String = _
                                    "SELECT * FROM LoginUser "
    Private Const DeleteSQL As String = _
                                        "DELETE FROM LoginUser "
    Private Const InsertSQL As String = _
                                        "INSERT INTO LoginUser (" & _
                                        "UserName, " & _
                                        "UserPassword, " & _
                                        "Authority)" & _
                                        " VALUES ("
    Private Const UpdateSQL As String = "UPDATE LoginUser SET "
    ''' <summary>
    ''' Name of the DataTable that GetData fills and then reads the rows back from, so Fill and the
    ''' Tables lookup must use the same name.
    ''' </summary>
    Private Const TBL_NAME As String = "LoginUser"  'データセットに対する格納場所
    ''///////////////////////////////////////////////////////////////////
    ''/// 内部変数
    ''///////////////////////////////////////////////////////////////////
    Private sqlConn As New OleDbConnection
    ''' <summary>
    ''' Reader shared by CreateRecordSet, Read, CloseReader and every row property; the properties
    ''' return the current row only after Read has returned True.
    ''' </summary>
    Private sqlDr As OleDbDataReader
    ''///////////////////////////////////////////////////////////////////
    ''/// 構造体定義
    ''///////////////////////////////////////////////////////////////////
    Structure tLoginUser
        ''' <summary>
        ''' Holds one row per array element in GetData, with every column of the SELECT * query.
        ''' </summary>
        Dim ID As Long
        Dim UserName As String
        Dim UserPassword As String
        Dim Authority As Integer
        Dim Hide As Boolean
        Dim LastLoginDateTime As Date
        Dim LastLogoutDateTime As Date
        Dim Reserve As String
        Dim CreateDateTime As Date
    End Structure
    ''///////////////////////////////////////////////////////////////////
    ''/// プロパティ
    ''///////////////////////////////////////////////////////////////////
    Public ReadOnly Property ID As Long
        Get
            ' Concatenating with an empty string turns a DBNull column into an empty string before
            ' the implicit conversion to the property type; the String properties therefore return
            ' an empty string for a null column.
            Return "" & sqlDr.Item("ID")
        End Get
    End Property
    Public ReadOnly Property UserName As String
        Get
            Return "" & sqlDr.Item("UserName")
        End Get
    End Property
    Public ReadOnly Property UserPassword As String
        Get
            Return "" & sqlDr.Item("UserPassword")
        End Get
    End Property
    Public ReadOnly Property Authority As Integer
        Get
            Return "" & sqlDr.Item("Authority")
        End Get
    End Property
    Public ReadOnly Property Hide As Boolean
        Get
            Return "" & sqlDr.Item("Hide")
        End Get
    End Property
    Public ReadOnly Property LastLoginDateTime As Date
        Get
            ' A null date column returns Nothing, which as a Date is the type's default value
            ' rather than an error.
            Return IIf(IsDBNull(sqlDr.Item("LastLoginDateTime")), Nothing, sqlDr.Item("LastLoginDateTime"))
        End Get
    End Property
    Public ReadOnly Property LastLogoutDateTime As Date
        Get
            Return IIf(IsDBNull(sqlDr.Item("LastLogoutDateTime")), Nothing, sqlDr.Item("LastLogoutDateTime"))
        End Get
    End Property
    Public ReadOnly Property Reserve As String
        Get
            Return "" & sqlDr.Item("Reserve")
        End Get
    End Property
    Public ReadOnly Property CreateDateTime As Date
        Get
            Return "" & sqlDr.Item("CreateDateTime")
        End Get
    End Property
    ''///////////////////////////////////////////////////////////////////
    ''/// Friendプロパティ
    ''///////////////////////////////////////////////////////////////////
    ''DBへの接続情報を記憶
    Friend WriteOnly Property sqlCn As OleDbConnection
        Set(ByVal value As OleDbConnection)

            ' Must be set before any query method runs, because each command is built on this
            ' connection.
            sqlConn = value
        End Set
    End Property

    ''///////////////////////////////////////////////////////////////////
    ''/// Readerに入っているフィールド数 
    ''///////////////////////////////////////////////////////////////////
    Public ReadOnly Property FieldCount As Integer
        Get
            Return sqlDr.FieldCount
        End Get
    End Property
    ''///////////////////////////////////////////////////////////////////
    ''/// Readerが閉じられている場合false
    ''///////////////////////////////////////////////////////////////////
    Public ReadOnly Property HasRows As Boolean
        Get
            ' A closed reader reports no rows here instead of letting HasRows be asked of a closed
            ' reader.
            If sqlDr.IsClosed Then
                HasRows = False
            Else
                HasRows = sqlDr.HasRows
            End If
            Return HasRows
        End Get
    End Property

    ''///////////////////////////////////////////////////////////////////
    ''/// Reader Read
    ''///////////////////////////////////////////////////////////////////
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", _
                                    Optional ByRef sErr As String = "") As Boolean
        Dim sqlCm As OleDbCommand = Nothing
        Try
            ' The condition is appended verbatim after the SELECT, so the caller passes whole
            ' clauses such as a WHERE or ORDER BY; an empty condition selects every row.
            sqlCm = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            ' The reader opened here stays in sqlDr for Read and the properties until CloseReader
            ' is called.
            sqlDr = sqlCm.ExecuteReader()
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:LoginUser:CloseReader:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCm) Then
                sqlCm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''///////////////////////////////////////////////////////////////////
    ''/// Reader Close
    ''///////////////////////////////////////////////////////////////////
    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            ' Callers are expected to call this after reading, since the reader holds the shared
            ' connection until it is closed.
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:LoginUser:CloseReader:" & ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''///////////////////////////////////////////////////////////////////
    ''/// Reader Read
    ''///////////////////////////////////////////////////////////////////
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            ' Returns False both at the end of the rows and on an error; only the latter fills
            ' sErr.
            Read = sqlDr.Read()
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:LoginUser:Read:" & ex.Message)
            Read = False
        End Try
    End Function
    ''///////////////////////////////////////////////////////////////////
    ''/// レコード挿入
    ''///////////////////////////////////////////////////////////////////
    Public Function InsertRecord(ByVal sUserName As String, _
                                 ByVal sUserPassword As String, _
                                 ByVal nAuthority As Integer, _
                                 Optional ByRef sErr As String = "") As Boolean
        Dim sqlCm As OleDbCommand = Nothing                        ' 更新用SQL実行コマンド
        Dim sSQL As String = ""                                    ' 更新用SQL文
        Try
            ' OleDb binds "?" placeholders by position, so the three parameters below must be
            ' added in column order.
            sSQL = InsertSQL & "?,?,?);"
            sqlCm = New OleDbCommand(sSQL, sqlConn)
            ' Name and password are stored trimmed, so " bob " is saved as "bob".
            sqlCm.Parameters.AddWithValue("?", sUserName.Trim)
            sqlCm.Parameters.AddWithValue("?", sUserPassword.Trim)
            sqlCm.Parameters.AddWithValue("?", nAuthority)
            sqlCm.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:LoginUser:InsertRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCm) Then
                sqlCm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''///////////////////////////////////////////////////////////////////
    ''/// レコード削除
    ''///////////////////////////////////////////////////////////////////
    Public Function DeleteRecord(Optional ByVal sUserName As String = "", _
                                 Optional ByRef sErr As String = "") As Boolean
        Dim sqlCm As OleDbCommand = Nothing                        ' 更新用SQL実行コマンド
        Dim sSQL As String = ""                                    ' 更新用SQL文
        Try
            ' In Visual Basic a string compared with Nothing is compared with the empty string, so
            ' a blank or all-space name takes this branch and the DELETE has no WHERE clause,
            ' removing every row. A name of Nothing makes Trim throw inside the Try, so the method
            ' returns False.
            If sUserName.Trim = Nothing Then
                sSQL = DeleteSQL
            Else
                sSQL = DeleteSQL & " WHERE UserName = ?"
            End If
            sqlCm = New OleDbCommand(sSQL, sqlConn)
            If sUserName.Trim <> Nothing Then
                sqlCm.Parameters.AddWithValue("?", sUserName.Trim)
            End If
            sqlCm.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:LoginUser:DeleteRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCm) Then
                sqlCm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''///////////////////////////////////////////////////////////////////
    ''/// レコード変更
    ''///////////////////////////////////////////////////////////////////
    Public Function UpdateRecord(ByVal sUserName As String, _
                                 Optional ByVal sUserPassword As String = "", _
                                 Optional ByVal sAuthority As String = "", _
                                 Optional ByVal sLastLoginDateTime As String = "", _
                                 Optional ByVal sLastLogoutDateTime As String = "", _
                                 Optional ByVal sReserve As String = "", _
                                 Optional ByRef sErr As String = "") As Boolean
        Dim sqlCm As OleDbCommand = Nothing
        Dim sSQL As String = ""
        Dim lstParam As New List(Of Object)
        ' These checks run before the Try and return False without setting sErr or logging.
        ' Authority must have a Val between 10 and 39: "25" passes, while "40", "5" and "abc" (Val
        ' 0) are all refused.
        If sAuthority <> Nothing Then
            If Val(sAuthority) < 10 Then Return False
            If Val(sAuthority) >= 40 Then Return False
        End If
        If sLastLoginDateTime <> Nothing Then
            If Not IsDate(sLastLoginDateTime) Then
                Return False
            End If

        End If
        If sLastLogoutDateTime <> Nothing Then
            If Not IsDate(sLastLogoutDateTime) Then
                Return False
            End If
        End If
        ' Each non-empty optional value appends one "column = ?," and adds its parameter in the
        ' same step, keeping placeholder order and parameter order aligned. An empty string counts
        ' as Nothing and leaves its column unchanged, but "  " is not empty, so it passes the test
        ' and writes a trimmed empty string.
        sSQL = UpdateSQL
        If sUserPassword <> Nothing Then
            sSQL = sSQL & " UserPassword = ?,"
            lstParam.Add(sUserPassword.Trim)
        End If
        If sAuthority <> Nothing Then
            sSQL = sSQL & " Authority = ?,"
            ' Authority is bound as its trimmed string, not as a number.
            lstParam.Add(sAuthority.Trim)
        End If
        If sLastLoginDateTime <> Nothing Then
            sSQL = sSQL & " LastLoginDateTime = ?,"
            ' Dates passed IsDate above, so CDate here converts them to Date parameters rather
            ' than sending text.
            lstParam.Add(CDate(sLastLoginDateTime.Trim))
        End If
        If sLastLogoutDateTime <> Nothing Then
            sSQL = sSQL & " LastLogoutDateTime = ?,"
            lstParam.Add(CDate(sLastLogoutDateTime.Trim))
        End If
        If sReserve <> Nothing Then
            sSQL = sSQL & " Reserve = ?,"
            lstParam.Add(sReserve.Trim)
        End If
        ' Replaces the trailing comma of the last assignment with a space. With only a password
        ' and a reserve given, the text becomes "UPDATE LoginUser SET  UserPassword = ?, Reserve =
        ' ?  WHERE UserName = ?" with parameters in that same order. At least one optional value
        ' must be given for the statement to contain any assignment.
        If Mid(sSQL, sSQL.Length, 1) = "," Then
            Mid(sSQL, sSQL.Length, 1) = " "
        End If
        sSQL = sSQL & " WHERE UserName = ?"
        ' The user name is always the last parameter because its placeholder is the last one in
        ' the text; Nothing is sent as an empty string.
        lstParam.Add(If(sUserName, ""))
        Try
            sqlCm = New OleDbCommand(sSQL, sqlConn)
            ' Parameters are added in list order, which matches the order of the "?" marks built
            ' above.
            For Each objParam As Object In lstParam
                sqlCm.Parameters.AddWithValue("?", objParam)
            Next
            sqlCm.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:LoginUser:UpdateRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCm) Then
                sqlCm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''///////////////////////////////////////////////////////////////////
    ''/// レコード取得
    ''///////////////////////////////////////////////////////////////////
    Public Function GetData(ByVal sCondition As String, _
                            ByRef tData As tLoginUser(), _
                            ByRef lnCnt As Long, _
                            Optional ByRef sErr As String = "") As Boolean

        Dim sqlDa As OleDbDataAdapter
        Dim rowUser As DataRow
        Dim ds As New DataSet
        Dim intIdx As Integer
        Try
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''' レコードの取り込み
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            sqlDa = New OleDbDataAdapter(SelectSQL & " " & sCondition, sqlConn)
            ' The condition is appended verbatim, as in CreateRecordSet, and the whole result is
            ' loaded into memory, so no reader stays open afterwards.
            sqlDa.Fill(ds, TBL_NAME)
            Dim sqlCb As New OleDbCommandBuilder(sqlDa)
            For Each rowUser In ds.Tables(TBL_NAME).Rows
                ' The array grows by one element per row and keeps the caller's earlier contents.
                ' With no rows, tData is left as it was passed in.
                ReDim Preserve tData(intIdx)           ' 配列の再定義() 
                With tData(intIdx)
                    .ID = "" & rowUser.Item("ID")
                    .UserName = "" & rowUser.Item("UserName")
                    .UserPassword = "" & rowUser.Item("UserPassword")
                    .Authority = "" & rowUser.Item("Authority")
                    .Hide = "" & rowUser.Item("Hide")
                    ' A null date is skipped rather than assigned. A new element keeps the Date
                    ' default, but an element that the caller's array already held keeps its old
                    ' date.
                    If Not IsDBNull(rowUser.Item("LastLoginDateTime")) Then
                        .LastLoginDateTime = rowUser.Item("LastLoginDateTime")
                    End If
                    If Not IsDBNull(rowUser.Item("LastLogoutDateTime")) Then
                        .LastLogoutDateTime = rowUser.Item("LastLogoutDateTime")
                    End If
                    .Reserve = "" & rowUser.Item("Reserve")
                    .CreateDateTime = "" & rowUser.Item("CreateDateTime")

                End With
                intIdx += 1
            Next
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:LoginUser:GetData:" & ex.Message)
            Return False
        Finally
            ds.Dispose()
        End Try
        ' Set only on success; after an error the method has already returned False and lnCnt
        ' keeps the caller's value. For three rows it becomes 3, matching the upper bound of 2 in
        ' tData.
        lnCnt = intIdx

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Return True
    End Function

End Class
