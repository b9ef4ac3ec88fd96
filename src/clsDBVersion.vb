' Reads and writes the DBVersion table through the connection that clsControlDB.OpenDB supplies
' via the write-only sqlCn property, replacing the connection created at construction. Three
' styles sit side by side: a forward-only reader (CreateRecordSet, then Read in a loop with DBVer
' and CreateDateTime giving the current row, then CloseReader); plain commands that insert, delete
' or update rows; and DataSet round trips through OleDbDataAdapter and OleDbCommandBuilder for
' GetData, PutData and UpdateRecord2. Each Function logs a failure, copies the message into sErr
' and returns False instead of throwing.
Imports System.Data.OleDb

Public Class clsDBVersion
#Region "構造体"
    ''' <summary>
    ''' Carries one row; InsertRecord and the update methods write only DBVer, while PutData also
    ''' stamps CreateDateTime.
    ''' </summary>
    Public Structure tDBVersion
        Public DBVer As String
        Public CreateDateTime As Date
    End Structure
#End Region
#Region "定数エリア"
    Private Const SelectSQL As String = "SELECT * FROM DBVersion"
    Private Const DeleteSQL As String = "DELETE FROM DBVersion"
    Private Const InsertSQL As String = "INSERT INTO DBVersion (DBVer) VALUES ("
    Private Const UpdateSQL As String = "UPDATE DBVersion SET "
    Private Const TBL_NAME As String = "DBVersion"
#End Region
#Region "変数エリア"
    ''' <summary>
    ''' Replaced through sqlCn before use; no method here opens this instance.
    ''' </summary>
    Private sqlConn As New OleDbConnection()
    Private sqlDr As OleDbDataReader
#End Region
#Region "プロパティエリア"
    Public ReadOnly Property DBVer() As String
        Get
            ' Reads the reader's current row, so it is valid only after Read has returned True;
            ' concatenating with an empty string turns a DB null into an empty string.
            DBVer = "" & sqlDr.Item("DBVer")
        End Get
    End Property
    Public ReadOnly Property CreateDateTime() As Date
        Get
            ' The text is converted to Date implicitly using the current culture; a null column
            ' yields an empty string, which fails conversion and throws.
            CreateDateTime = "" & sqlDr.Item("CreateDateTime")
        End Get
    End Property
#End Region
#Region "セット専用プロパティエリア"
    Friend WriteOnly Property sqlCn() As OleDbConnection
        Set(ByVal vNewValue As OleDbConnection)
            ' Receives the shared connection from OpenDB; opening and closing it stay with
            ' clsControlDB.
            sqlConn = vNewValue
        End Set
    End Property
#End Region
#Region "ReadOnlyプロパティエリア"
    Public ReadOnly Property FieldCount() As Integer
        Get
            Return sqlDr.FieldCount
        End Get
    End Property
    Public ReadOnly Property HasRows() As Boolean
        Get
            ' A closed reader reports no rows instead of throwing, but sqlDr must still exist, so
            ' CreateRecordSet has to have run first.
            If sqlDr.IsClosed = True Then HasRows = False : Exit Property
            Return sqlDr.HasRows
        End Get
    End Property
#End Region

    Public Function CreateRecordSet(Optional ByRef sErr As String = "") As Boolean

        Dim cmd As OleDbCommand = Nothing
        Try
            cmd = New OleDbCommand(SelectSQL, sqlConn)
            ' The open reader is kept in sqlDr for Read and the properties and stays open until
            ' CloseReader.
            sqlDr = cmd.ExecuteReader
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:CreateRecordSet:" & Ex.Message)
            Return False
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
        End Try
        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    sSQL入力
    ' 　説明:   　　データリーダーを閉じるメソッド
    ' 　引数名:      sErr:CloseReaderメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　  True=成功  False=失敗
    ' 　特記事項:　　失敗时は必ずsErrのエラーを見て下さい
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function CloseReader(Optional ByRef sErr As String = "") As Boolean

        Try
            ' Fails into the catch when no reader was ever created, returning False with the
            ' message.
            sqlDr.Close()
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:CloseReader:" & Ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    Read
    ' 　説明:   　　ReadOnly Propertyのデータを取得する、Trueになるまでループする
    ' 　戻り値:　　 True=データが有った False=データ無し
    ' 　特記事項:　　
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            ' False means either no more rows or an error; only sErr tells them apart.
            Read = sqlDr.Read
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:Read:" & Ex.Message)
            Return False
        End Try
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    
    ' 　説明:   　　行挿入
    ' 　　　　　　　InsertRrecord、DeleteRrecord、UpdateRrecord、UpdateRrecord2で使用
    ' 　引数名:      ByVal tData:各メンバーを行にセットする構造体   
    '                Optional ByRef sErr:InsertRecordメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　 True=成功  False=失敗
    ' 　特記事項:　　変換する場合は変換後の値をセット
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function InsertRecord(ByVal tData As tDBVersion, Optional ByRef sErr As String = "") As Boolean

        Dim cmd As OleDbCommand = Nothing
        Dim sW As String = ""
        System.Console.WriteLine("InsertRecord()")

        ' The value passes through ChgObjToSqlStr and is concatenated into the statement text;
        ' only DBVer is inserted, and CreateDateTime is not written here.
        Try
            'INSERT文を作成
            sW = InsertSQL & ChgObjToSqlStr(tData.DBVer)
            '最後に文字があればそれを消してから閉じかっこを付ける
            If Mid(sW, sW.Length, 1) = "," Then
                ' Mid as a statement overwrites a trailing comma in place with a space, so text
                ' ending "(X," becomes "(X );" once the closing bracket is added.
                Mid(sW, sW.Length, 1) = " "
            End If
            sW = sW & ");"
            cmd = New OleDbCommand(sW, sqlConn)
            cmd.ExecuteNonQuery()
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:InsertRecord:" & Ex.Message)
            Return False
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
        End Try
        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    
    ' 　説明:   　　全ての行を削除する
    ' 　　　　　　　InsertRrecord、DeleteRrecord、UpdateRrecord、UpdateRrecord2で使用
    ' 　引数名:      Optional ByRef sErr:DeleteRecordメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　 True=成功  False=失敗
    ' 　特記事項:　　
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function DeleteRecord(Optional ByRef sErr As String = "") As Boolean

        Dim cmd As OleDbCommand = Nothing
        Dim sW As String = ""
        Try
            '行を全部削除するSQLを作成
            sW = DeleteSQL
            ' The statement has no WHERE clause, so every row in DBVersion is removed.
            cmd = New OleDbCommand(sW, sqlConn)
            cmd.ExecuteNonQuery()
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:DeleteRecord:" & Ex.Message)
            Return False
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
        End Try
        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    
    ' 　説明:   　　全ての行を更新する
    ' 　　　　　　　InsertRrecord、DeleteRrecord、UpdateRrecord、UpdateRrecord2で使用
    ' 　引数名:      ByVal tData:各メンバーを行にセットする構造体   
    '                Optional ByRef sErr:UpdateRecordメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　 True=成功  False=失敗
    ' 　特記事項:　　
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function UpdateRecord(ByVal tData As tDBVersion, Optional ByRef sErr As String = "") As Boolean

        Dim cmd As OleDbCommand = Nothing
        Dim sW As String = ""
        '全ての行を更新するSQLを作成
        sW = UpdateSQL
        sW = sW & "DBVer = ?,"
        '最後に文字があればそれを消す
        If Mid(sW, sW.Length, 1) = "," Then
            ' After the comma is blanked the text is "UPDATE DBVersion SET DBVer = ? "; with no
            ' WHERE clause every row receives the same value.
            Mid(sW, sW.Length, 1) = " "
        End If
        Try
            cmd = New OleDbCommand(sW, sqlConn)
            ' OleDb binds ? placeholders by position, not by name, so the order of AddWithValue
            ' calls must match the placeholders; a Nothing DBVer fails at Trim and returns False.
            cmd.Parameters.AddWithValue("DBVer", tData.DBVer.Trim)
            cmd.ExecuteNonQuery()
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:UpdateRecord:" & Ex.Message)
            Return False
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
        End Try
        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    
    ' 　説明:   　　一行を更新する
    ' 　　　　　　　InsertRrecord、DeleteRrecord、UpdateRrecord、UpdateRrecord2で使用
    ' 　引数名:      ByVal tData:該当する行に書込む構造体  
    '                Optional ByRef sErr:UpdateRecordメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　 True=成功  False=失敗
    ' 　特記事項:　　
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function UpdateRecord2(ByVal tData As tDBVersion, Optional ByRef sErr As String = "") As Boolean

        Dim DS As New DataSet
        Dim Row As DataRow
        Try
            'データセットへの格納
            Dim DA As New OleDbDataAdapter(SelectSQL, sqlConn)
            ' The DataSet holds every row; an empty table leaves the loop with nothing to change
            ' and the method still returns True.
            DA.Fill(DS, TBL_NAME)
            'データの書き新え
            Dim CB As New OleDbCommandBuilder(DA)
            For Each Row In DS.Tables(TBL_NAME).Rows
                Row.BeginEdit()
                Row("DBVer") = tData.DBVer.Trim
                ' EndEdit leaves each row marked Modified, which is what DA.Update sends back.
                Row.EndEdit()
            Next
            'データセットの更新
            DA.Update(DS, TBL_NAME)
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:UpdateRecord2:" & Ex.Message)
            Return False
        Finally
            DS.Dispose()
        End Try
        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    
    ' 　説明:   　　全ての行を構造体に入れる
    ' 　　　　　　　InsertRrecord、DeleteRrecord、UpdateRrecord、UpdateRrecord2で使用
    ' 　引数名:      ByRef tData:各行の内容を入れる構造体の配列 ※外で必ずDim変数定義   
    '                ByRef lnCnt:読込んだ行数   
    '                Optional ByRef sErr:UpdateRecordメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　 True=成功  False=失敗
    ' 　特記事項:　　
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetData(ByRef tData() As tDBVersion, ByRef lnCnt As Long, Optional ByRef sErr As String = "") As Boolean

        Dim DS As New DataSet
        Dim Row As DataRow
        Dim i As Integer
        Try
            'データセットへの格納
            Dim DA As New OleDbDataAdapter(SelectSQL, sqlConn)
            DA.Fill(DS, TBL_NAME)
            Dim CB As New OleDbCommandBuilder(DA)
            For Each Row In DS.Tables(TBL_NAME).Rows
                ' The caller's array grows by one slot per row while keeping earlier entries; with
                ' zero rows it is left as passed in and lnCnt becomes 0.
                ReDim Preserve tData(i)
                With tData(i)
                    .DBVer = "" & Row("DBVer")
                    ' A null CreateDateTime gives an empty string that cannot convert to Date,
                    ' aborting the whole read with False.
                    .CreateDateTime = "" & Row("CreateDateTime")
                End With
                i = i + 1
            Next
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:GetData:" & Ex.Message)
            Return False
        Finally
            DS.Dispose()
        End Try
        ' lnCnt is set only on success; after a failure it keeps its old value while tData may
        ' already hold some rows.
        lnCnt = i
        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    
    ' 　説明:   　　末尾に１行追加する
    ' 　　　　　　　InsertRrecord、DeleteRrecord、UpdateRrecord、UpdateRrecord2で使用
    ' 　引数名:      ByVal tData:各行の内容を入れる構造体   
    '                Optional ByRef sErr:PutDataメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　 True=成功  False=失敗
    ' 　特記事項:　　
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function PutData(ByRef tData As tDBVersion, Optional ByRef sErr As String = "") As Boolean

        Dim DS As New DataSet
        Dim DT As New DataTable
        Dim Row As DataRow
        ' The timestamp is taken once on entry, before the database work, and becomes the new
        ' row's CreateDateTime.
        Dim Dat As Date = Now
        Try
            'データセットへの格納
            Dim DA As New OleDbDataAdapter(SelectSQL, sqlConn)
            ' Filling loads the table's columns so NewRow has DBVer and CreateDateTime; the
            ' existing rows come along but stay unchanged.
            DA.Fill(DS, TBL_NAME)
            'DataTable
            DT = DS.Tables(TBL_NAME)
            '行追加
            Row = DT.NewRow()
            Row("DBVer") = tData.DBVer
            Row("CreateDateTime") = Dat
            DT.Rows.Add(Row)
            '反映
            Dim CB As New OleDbCommandBuilder(DA)
            ' Only the added row is pending, so the builder's INSERT writes that single row; tData
            ' itself is not modified despite being ByRef.
            DA.Update(DS, TBL_NAME)
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:DBVersion:PutData:" & Ex.Message)
            Return False
        Finally
            DS.Dispose()
        End Try
        Return True
    End Function

End Class
