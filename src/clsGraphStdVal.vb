' Reads and writes the GraphStdVal table through OLE DB, one integer or Boolean column per member
' of tGraphStdVal. Two access styles sit side by side: a forward-only reader kept in sqlDr, opened
' by CreateRecordSet, advanced by Read, read column by column through the read-only properties and
' ended by CloseReader; and whole-row methods that move a tGraphStdVal structure in or out.
' InsertRecord and UpdateRecord build SQL text from the structure, DeleteRecord empties the table,
' GetData copies rows into the structure through a DataSet, and PutData appends one row through a
' data adapter. Every method reports failure by returning False, putting the exception message in
' sErr and writing a log line through modCommon.
Option Explicit On 
Imports System.Data
Imports System.Data.OleDb


''' <summary>
''' An instance holds one connection (sqlConn), used by all methods, and at most one reader (sqlDr).
''' The reader-based properties only give values between a successful CreateRecordSet, a Read that
''' returned True, and CloseReader.
''' </summary>
Public Class clsGraphStdVal
    ''' <summary>
    ''' Base query for the reader and for both adapters. CreateRecordSet appends a caller-supplied
    ''' clause after a space, while GetData and PutData use it unchanged and so see every row.
    ''' </summary>
    Const SelectSQL As String = "SELECT * FROM GraphStdVal"
    ''' <summary>
    ''' Has no condition, so DeleteRecord removes every row of the table.
    ''' </summary>
    Const DeleteSQL As String = "DELETE FROM GraphStdVal"
    ''' <summary>
    ''' Lists 35 columns, and the values InsertRecord appends must follow exactly this order.
    ''' CreateDateTime and UpdateDateTime are not listed, so an inserted row gets the table's
    ''' default for those two columns.
    ''' </summary>
    Const InsertSQL As String = "INSERT INTO GraphStdVal (BpLo,BpHi,PulLo,PulHi,DpLo,DpHi,TmHi,TmHiHome,ModeKorO," & _
                                "HpAIS,HpAID,HpSIS,HpSID,HoAIS,HoAID,HoSIS,HoSID," & _
                                "PrnDatalist,PrnCorrelation,PrnHistogram,PrnCircadian,PrnHBI,PrnAve,PrnDP,PrnMini," & _
                                "PrBpPulLo,PrBpPulHi,PrDPLo,PrDPHi,PrTmHi,PrnPersonal1,PrnPersonal2,PrnMeas1,PrnMeas2,PrnPersonal3) VALUES ("
    Const UpdateSQL As String = "UPDATE GraphStdVal SET "
    ''' <summary>
    ''' Name given to the DataTable that GetData and PutData fill. Fill and Update must use the same
    ''' name so the adapter finds the table again.
    ''' </summary>
    Const TBL_NAME As String = "GraphStdVal"             '//テーブル名

    ''' <summary>
    ''' Starts as a connection with no settings, and sqlCn must replace it before any query runs.
    ''' </summary>
    Private sqlConn As New OleDbConnection
    ''' <summary>
    ''' Set by CreateRecordSet and used by the column properties, FieldCount, HasRows, Read and
    ''' CloseReader. It is Nothing until CreateRecordSet succeeds.
    ''' </summary>
    Private sqlDr As OleDbDataReader

    '-------------------------------------------------------------------------------
    '型の定義
    '-------------------------------------------------------------------------------
    Public Structure tGraphStdVal
        ''' <summary>
        ''' In-memory copy of one GraphStdVal row, used by InsertRecord, UpdateRecord, GetData and
        ''' PutData. Each member has the same name as its column, Integer members for integer
        ''' columns and Boolean members for the flag columns.
        ''' </summary>
        Public BpLo As Integer
        Public BpHi As Integer
        Public PulLo As Integer
        Public PulHi As Integer
        Public DpLo As Integer
        Public DpHi As Integer
        Public TmHi As Integer
        Public TmHiHome As Integer
        Public ModeKorO As Integer
        Public HpAIS As Integer
        Public HpAID As Integer
        Public HpSIS As Integer
        Public HpSID As Integer
        Public HoAIS As Integer
        Public HoAID As Integer
        Public HoSIS As Integer
        Public HoSID As Integer
        Public PrnDatalist As Boolean
        Public PrnCorrelation As Boolean
        Public PrnHistogram As Boolean
        Public PrnCircadian As Boolean
        Public PrnHBI As Boolean
        Public PrnAve As Boolean        'NO,ANALYSIS 14/3/14
        Public PrnDP As Boolean
        Public PrnMini As Boolean
        Public PrBpPulLo As Integer
        Public PrBpPulHi As Integer
        Public PrDPLo As Integer
        Public PrDPHi As Integer
        Public PrTmHi As Integer
        ''' <summary>
        ''' These two are filled only by GetData. InsertRecord and UpdateRecord ignore both members,
        ''' and PutData writes the current clock into both columns instead.
        ''' </summary>
        Public CreateDateTime As DateTime
        Public UpdateDateTime As DateTime
        Public PrnPersonal1 As Boolean
        Public PrnPersonal2 As Boolean
        Public PrnMeas1 As Boolean
        Public PrnMeas2 As Boolean
        ''' <summary>
        ''' PrnPersonal3 has no reader property, unlike the other flags, so it is read only through
        ''' GetData.
        ''' </summary>
        Public PrnPersonal3 As Boolean
    End Structure


    '-------------------------------------------------------------------------------
    'データ項目
    '-------------------------------------------------------------------------------
    Public ReadOnly Property BpLo() As Integer
        Get
            ' Concatenating with "" turns the field value into a string before CInt, so both a
            ' numeric column and numeric text convert. A value that is not a number makes CInt
            ' throw, and this getter does not catch it.
            Return CInt("" & sqlDr("BpLo"))
        End Get
    End Property
    Public ReadOnly Property BpHi() As Integer
        Get
            Return CInt("" & sqlDr("BpHi"))
        End Get
    End Property
    Public ReadOnly Property PulLo() As Integer
        Get
            Return CInt("" & sqlDr("PulLo"))
        End Get
    End Property
    Public ReadOnly Property PulHi() As Integer
        Get
            Return CInt("" & sqlDr("PulHi"))
        End Get
    End Property
    Public ReadOnly Property DpLo() As Integer
        Get
            Return CInt("" & sqlDr("DpLo"))
        End Get
    End Property
    Public ReadOnly Property DpHi() As Integer
        Get
            Return CInt("" & sqlDr("DpHi"))
        End Get
    End Property
    Public ReadOnly Property TmHi() As Integer
        Get
            Return CInt("" & sqlDr("TmHi"))
        End Get
    End Property
    Public ReadOnly Property TmHiHome() As Integer
        Get
            Return CInt("" & sqlDr("TmHiHome"))
        End Get
    End Property
    Public ReadOnly Property ModeKorO() As Integer
        Get
            Return CInt("" & sqlDr("ModeKorO"))
        End Get
    End Property
    Public ReadOnly Property HpAIS() As Integer
        Get
            Return CInt("" & sqlDr("HpAIS"))
        End Get
    End Property
    Public ReadOnly Property HpAID() As Integer
        Get
            Return CInt("" & sqlDr("HpAID"))
        End Get
    End Property
    Public ReadOnly Property HpSIS() As Integer
        Get
            Return CInt("" & sqlDr("HpSIS"))
        End Get
    End Property
    Public ReadOnly Property HpSID() As Integer
        Get
            Return CInt("" & sqlDr("HpSID"))
        End Get
    End Property
    Public ReadOnly Property HoAIS() As Integer
        Get
            Return CInt("" & sqlDr("HoAIS"))
        End Get
    End Property
    Public ReadOnly Property HoAID() As Integer
        Get
            Return CInt("" & sqlDr("HoAID"))
        End Get
    End Property
    Public ReadOnly Property HoSIS() As Integer
        Get
            Return CInt("" & sqlDr("HoSIS"))
        End Get
    End Property
    Public ReadOnly Property HoSID() As Integer
        Get
            Return CInt("" & sqlDr("HoSID"))
        End Get
    End Property
    Public ReadOnly Property PrnDatalist() As Boolean
        Get
            ' Same pattern for flags. CBool on the string form accepts "True" or "False" or a
            ' numeric string, and any nonzero number yields True.
            Return CBool("" & sqlDr("PrnDatalist"))
        End Get
    End Property
    Public ReadOnly Property PrnCorrelation() As Boolean
        Get
            Return CBool("" & sqlDr("PrnCorrelation"))
        End Get
    End Property
    Public ReadOnly Property PrnHistogram() As Boolean
        Get
            Return CBool("" & sqlDr("PrnHistogram"))
        End Get
    End Property
    Public ReadOnly Property PrnCircadian() As Boolean
        Get
            Return CBool("" & sqlDr("PrnCircadian"))
        End Get
    End Property
    Public ReadOnly Property PrnHBI() As Boolean
        Get
            Return CBool("" & sqlDr("PrnHBI"))
        End Get
    End Property
    Public ReadOnly Property PrnAve() As Boolean
        Get
            Return CBool("" & sqlDr("PrnAve"))
        End Get
    End Property
    Public ReadOnly Property PrnDP() As Boolean
        Get
            Return CBool("" & sqlDr("PrnDP"))
        End Get
    End Property
    Public ReadOnly Property PrnMini() As Boolean
        Get
            Return CBool("" & sqlDr("PrnMini"))
        End Get
    End Property
    Public ReadOnly Property PrBpPulLo() As Integer
        Get
            Return CInt("" & sqlDr("PrBpPulLo"))
        End Get
    End Property

    Public ReadOnly Property PrBpPulHi() As Integer
        Get
            Return CInt("" & sqlDr("PrBpPulHi"))
        End Get
    End Property

    Public ReadOnly Property PrDPLo() As Integer
        Get
            Return CInt("" & sqlDr("PrDPLo"))
        End Get
    End Property

    Public ReadOnly Property PrDPHi() As Integer
        Get
            Return CInt("" & sqlDr("PrDPHi"))
        End Get
    End Property

    Public ReadOnly Property PrTmHi() As Integer
        Get
            Return CInt("" & sqlDr("PrTmHi"))
        End Get
    End Property

    Public ReadOnly Property CreateDateTime() As DateTime
        Get
            ' CDate parses the string form of the stored value, so a value that is not a date
            ' makes the getter throw.
            Return CDate("" & sqlDr("CreateDateTime"))
        End Get
    End Property

    Public ReadOnly Property UpdateDateTime() As DateTime
        Get
            Return CDate("" & sqlDr("UpdateDateTime"))
        End Get
    End Property

    ''' <summary>
    ''' Unlike the getters above, the raw field value goes straight to CBool without string
    ''' concatenation. The property name PrnPerson1 differs from the column PrnPersonal1 that it
    ''' reads, and PrnPerson2 below does the same.
    ''' </summary>
    Public ReadOnly Property PrnPerson1() As Boolean
        Get
            Return CBool(sqlDr("PrnPersonal1"))
        End Get
    End Property

    Public ReadOnly Property PrnPerson2() As Boolean
        Get
            Return CBool(sqlDr("PrnPersonal2"))
        End Get
    End Property

    Public ReadOnly Property PrnMeas1() As Boolean
        Get
            Return CBool(sqlDr("PrnMeas1"))
        End Get
    End Property

    Public ReadOnly Property PrnMeas2() As Boolean
        Get
            Return CBool(sqlDr("PrnMeas2"))
        End Get
    End Property

    '-------------------------------------------------------------------------------
    '書込み専用データ項目 
    '-------------------------------------------------------------------------------
    Friend WriteOnly Property sqlCn() As OleDbConnection
        Set(ByVal value As OleDbConnection)
            ' Friend, so only code in the same assembly can supply the connection. It replaces the
            ' instance created when the field was initialized, and every later query runs on it.
            sqlConn = value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    '関数:FieldCount
    '   :データリーダに含まれるすべてのフィールドの数
    '-------------------------------------------------------------------------------
    Public ReadOnly Property FieldCount() As Integer
        Get
            ' Number of columns in the current result. With SELECT * that is the table's column
            ' count, whatever condition was given.
            Return sqlDr.FieldCount
        End Get
    End Property

    '-------------------------------------------------------------------------------
    '関数:HasRows
    '   :データリーダに1つ以上のレコードが含まれているかどうかを取得します
    '-------------------------------------------------------------------------------
    Public ReadOnly Property HasRows() As Boolean
        Get
            ' Checked first so that, once CloseReader has run, the property answers False instead
            ' of asking a closed reader for HasRows.
            If sqlDr.IsClosed Then Return False
            Return sqlDr.HasRows
        End Get
    End Property

  '各メソッドの引数のoptional文字列はコンパイルエラーを回避するため、追加した 

    '-------------------------------------------------------------------------------
    '関数:CreateRecordSet(データ取得)
    '   :データのレコードを作る
    '-------------------------------------------------------------------------------
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean

        ' Declared outside Try so the Finally block can dispose it, whether construction or
        ' execution failed.
        Dim sqlCmd As OleDbCommand = Nothing

        Try
            '//検索コマンド
            sqlCmd = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            ' sCondition is placed after a space with no checks. For example, "WHERE BpLo > 100"
            ' gives "SELECT * FROM GraphStdVal WHERE BpLo > 100", and an empty string reads the
            ' whole table. ExecuteReader needs sqlConn to be open already, and the reader is kept
            ' in sqlDr for Read and the properties.
            sqlDr = sqlCmd.ExecuteReader()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:CreateRecordSet:" & ex.Message)
            ' On failure sqlDr keeps whatever reader it held before, so callers must check the
            ' return value before using the properties.
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try

        ' True means only that the query ran. Whether any row came back is found through HasRows
        ' or Read.
        Return True
    End Function

    '-------------------------------------------------------------------------------
    '関数:CloseReader(データリーダクローズ)
    '   :データのレコードを閉じる   
    '-------------------------------------------------------------------------------
    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            ' After this, HasRows answers False and the column properties no longer return data.
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:CloseReader:" & ex.Message)
            Return False
        End Try
        Return True
    End Function

    '   :レコードを１件ずつ読出す
    '-------------------------------------------------------------------------------
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            ' Advances to the next row. True means a row is ready for the properties, and False
            ' means the end was reached.
            Read = sqlDr.Read()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:Read:" & ex.Message)
            ' An error also yields False, so a loop such as Do While Read() stops the same way as
            ' at the end of the data. Only sErr tells the two cases apart, because it is left as
            ' the caller passed it on a normal end.
            Read = False
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '関数:InsertRecord(データ挿入)
    '   :データのレコードを挿入する   
    '-------------------------------------------------------------------------------
    Public Function InsertRecord(ByVal tData As tGraphStdVal, Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSQL As String = ""

        ' Writes a trace line to the console on every call, before any SQL is built.
        Console.WriteLine("InsertRecord()")

        ' The string is built inside Try so that a failure in any modCommon.ChgObjToSqlStr call is
        ' logged and reported like a database error. Values are appended in the same order as the
        ' InsertSQL column list.
        Try
            '//insert クエリー
            sSQL = InsertSQL _
            & modCommon.ChgObjToSqlStr(tData.BpLo) _
            & modCommon.ChgObjToSqlStr(tData.BpHi) _
            & modCommon.ChgObjToSqlStr(tData.PulLo) _
            & modCommon.ChgObjToSqlStr(tData.PulHi) _
            & modCommon.ChgObjToSqlStr(tData.DpLo) _
            & modCommon.ChgObjToSqlStr(tData.DpHi) _
            & modCommon.ChgObjToSqlStr(tData.TmHi) _
            & modCommon.ChgObjToSqlStr(tData.TmHiHome) _
            & modCommon.ChgObjToSqlStr(tData.ModeKorO) _
            & modCommon.ChgObjToSqlStr(tData.HpAIS) _
            & modCommon.ChgObjToSqlStr(tData.HpAID) _
            & modCommon.ChgObjToSqlStr(tData.HpSIS) _
            & modCommon.ChgObjToSqlStr(tData.HpSID) _
            & modCommon.ChgObjToSqlStr(tData.HoAIS) _
            & modCommon.ChgObjToSqlStr(tData.HoAID) _
            & modCommon.ChgObjToSqlStr(tData.HoSIS) _
            & modCommon.ChgObjToSqlStr(tData.HoSID) _
            & modCommon.ChgObjToSqlStr(tData.PrnDatalist) _
            & modCommon.ChgObjToSqlStr(tData.PrnCorrelation) _
            & modCommon.ChgObjToSqlStr(tData.PrnHistogram) _
            & modCommon.ChgObjToSqlStr(tData.PrnCircadian) _
            & modCommon.ChgObjToSqlStr(tData.PrnHBI) _
            & modCommon.ChgObjToSqlStr(tData.PrnAve) _
            & modCommon.ChgObjToSqlStr(tData.PrnDP) _
            & modCommon.ChgObjToSqlStr(tData.PrnMini) _
            & modCommon.ChgObjToSqlStr(tData.PrBpPulLo) _
            & modCommon.ChgObjToSqlStr(tData.PrBpPulHi) _
            & modCommon.ChgObjToSqlStr(tData.PrDPLo) _
            & modCommon.ChgObjToSqlStr(tData.PrDPHi) _
            & modCommon.ChgObjToSqlStr(tData.PrTmHi) _
            & modCommon.ChgObjToSqlStr(tData.PrnPersonal1) _
            & modCommon.ChgObjToSqlStr(tData.PrnPersonal2) _
            & modCommon.ChgObjToSqlStr(tData.PrnMeas1) _
            & modCommon.ChgObjToSqlStr(tData.PrnMeas2) _
            & modCommon.ChgObjToSqlStr(tData.PrnPersonal3)

            ' Mid used as a statement overwrites one character in place. A text ending "...,1,"
            ' becomes "...,1 ", and the next line turns it into "...,1 );", so the value list
            ' closes without a dangling separator.
            If Mid(sSQL, sSQL.Length, 1) = "," Then Mid(sSQL, sSQL.Length, 1) = " "
            sSQL += ");"

            sqlCmd = New OleDbCommand(sSQL, sqlConn)
            ' Runs on the connection from sqlCn, which must be open. The number of affected rows
            ' is not checked, so True only means no exception occurred.
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:InsertRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try

        Return True
    End Function

    '-------------------------------------------------------------------------------
    '関数:DeleteRecord(データ削除)
    '   :データのレコードを削除する   
    '-------------------------------------------------------------------------------
    Public Function DeleteRecord(Optional ByRef sErr As String = "") As Boolean
        '//delete クエリー
        Dim sqlCmd As OleDbCommand = Nothing

        Try
            sqlCmd = New OleDbCommand(DeleteSQL, sqlConn)
            ' Every row is removed in one statement. An empty table is not an error and still
            ' returns True.
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:DeleteRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try

        Return True
    End Function

    '-------------------------------------------------------------------------------
    '関数:UpdateRecord(データ更新)
    '   :データのレコードを更新する   
    '-------------------------------------------------------------------------------
    Public Function UpdateRecord(ByVal tData As tGraphStdVal, Optional ByRef sErr As String = "") As Boolean
        '//update クエリー
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSQL As String = ""

        ' The SET list has no WHERE clause, so the statement applies to every row in the table.
        ' Each value is appended directly after its "Column = " text, so the separators between
        ' assignments come from whatever modCommon.ChgObjToSqlStr returns. UpdateDateTime takes
        ' the current time from Now() rather than from tData, and CreateDateTime is not touched.
        sSQL = "UPDATE GraphStdVal SET " _
            & "BpLo = " & modCommon.ChgObjToSqlStr(tData.BpLo) _
            & "BpHi =" & modCommon.ChgObjToSqlStr(tData.BpHi) _
            & "PulLo = " & modCommon.ChgObjToSqlStr(tData.PulLo) _
            & "PulHi = " & modCommon.ChgObjToSqlStr(tData.PulHi) _
            & "DpLo = " & modCommon.ChgObjToSqlStr(tData.DpLo) _
            & "DpHi = " & modCommon.ChgObjToSqlStr(tData.DpHi) _
            & "TmHi = " & modCommon.ChgObjToSqlStr(tData.TmHi) _
            & "TmHiHome = " & modCommon.ChgObjToSqlStr(tData.TmHiHome) _
            & "ModeKorO = " & modCommon.ChgObjToSqlStr(tData.ModeKorO) _
            & "HpAIS = " & modCommon.ChgObjToSqlStr(tData.HpAIS) _
            & "HpAID = " & modCommon.ChgObjToSqlStr(tData.HpAID) _
            & "HpSIS = " & modCommon.ChgObjToSqlStr(tData.HpSIS) _
            & "HpSID = " & modCommon.ChgObjToSqlStr(tData.HpSID) _
            & "HoAIS = " & modCommon.ChgObjToSqlStr(tData.HoAIS) _
            & "HoAID = " & modCommon.ChgObjToSqlStr(tData.HoAID) _
            & "HoSIS = " & modCommon.ChgObjToSqlStr(tData.HoSIS) _
            & "HoSID = " & modCommon.ChgObjToSqlStr(tData.HoSID) _
            & "PrnDatalist = " & modCommon.ChgObjToSqlStr(tData.PrnDatalist) _
            & "PrnCorrelation = " & modCommon.ChgObjToSqlStr(tData.PrnCorrelation) _
            & "PrnHistogram = " & modCommon.ChgObjToSqlStr(tData.PrnHistogram) _
            & "PrnCircadian = " & modCommon.ChgObjToSqlStr(tData.PrnCircadian) _
            & "PrnHBI = " & modCommon.ChgObjToSqlStr(tData.PrnHBI) _
            & "PrnAve = " & modCommon.ChgObjToSqlStr(tData.PrnAve) _
            & "PrnDP = " & modCommon.ChgObjToSqlStr(tData.PrnDP) _
            & "PrnMini = " & modCommon.ChgObjToSqlStr(tData.PrnMini) _
            & "PrBpPulLo = " & modCommon.ChgObjToSqlStr(tData.PrBpPulLo) _
            & "PrBpPulHi = " & modCommon.ChgObjToSqlStr(tData.PrBpPulHi) _
            & "PrDPLo = " & modCommon.ChgObjToSqlStr(tData.PrDPLo) _
            & "PrDPHi = " & modCommon.ChgObjToSqlStr(tData.PrDPHi) _
            & "PrTmHi = " & modCommon.ChgObjToSqlStr(tData.PrTmHi) _
            & "UpdateDateTime = " & modCommon.ChgObjToSqlStr(Now()) _
            & "PrnPersonal1 = " & modCommon.ChgObjToSqlStr(tData.PrnPersonal1) _
            & "PrnPersonal2 = " & modCommon.ChgObjToSqlStr(tData.PrnPersonal2) _
            & "PrnMeas1 = " & modCommon.ChgObjToSqlStr(tData.PrnMeas1) _
            & "PrnMeas2 = " & modCommon.ChgObjToSqlStr(tData.PrnMeas2) _
            & "PrnPersonal3 = " & modCommon.ChgObjToSqlStr(tData.PrnPersonal3)

        ' Same in-place blanking of a trailing comma as in InsertRecord. Nothing is appended
        ' afterwards, because an UPDATE has no closing parenthesis.
        If Mid(sSQL, sSQL.Length, 1) = "," Then Mid(sSQL, sSQL.Length, 1) = " "

        Try
            '更新クエリ実行
            sqlCmd = New OleDbCommand(sSQL, sqlConn)
            ' The number of affected rows is not checked, so updating an empty table also returns
            ' True.
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:UpdateRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try

        Return True
    End Function

    '-------------------------------------------------------------------------------
    '関数:GetData
    '   :データを取得する
    '-------------------------------------------------------------------------------
    Public Function GetData(ByRef tData As tGraphStdVal, _
                            ByRef lnCnt As Long, _
                            Optional ByRef sErr As String = "") As Boolean

        Dim sqlDa As OleDbDataAdapter
        Dim sqlCb As OleDbCommandBuilder
        Dim sqlDs As New DataSet
        Dim sqlRow As DataRow

        '//ローカル変数
        Dim nCnt As Integer
        Try
            ' Fill opens and closes sqlConn itself when the connection is closed. Unlike the
            ' reader path, this works without opening the connection first.
            sqlDa = New OleDbDataAdapter(SelectSQL, sqlConn)

            '//データ入力
            sqlDa.Fill(sqlDs, TBL_NAME)

            '//データ更新処理
            sqlCb = New OleDbCommandBuilder(sqlDa)

            '///////////////////////////////////////////////////     
            '//参照処理
            '/////////////////////////////////////////////////// 
            '//SELECT *
            For Each sqlRow In sqlDs.Tables(TBL_NAME).Rows()

                ' Each row overwrites every member of tData, so after the loop tData holds the
                ' last row returned. With no rows, tData keeps the values the caller passed in and
                ' lnCnt becomes 0. A column value that does not convert makes the method return
                ' False.
                tData.BpLo = CInt("" & sqlRow("BpLo"))
                tData.BpHi = CInt("" & sqlRow("BpHi"))
                tData.PulLo = CInt("" & sqlRow("PulLo"))
                tData.PulHi = CInt("" & sqlRow("PulHi"))
                tData.DpLo = CInt("" & sqlRow("DpLo"))
                tData.DpHi = CInt("" & sqlRow("DpHi"))
                tData.TmHi = CInt("" & sqlRow("TmHi"))
                tData.TmHiHome = CInt("" & sqlRow("TmHiHome"))
                tData.ModeKorO = CInt("" & sqlRow("ModeKorO"))
                tData.HpAIS = CInt("" & sqlRow("HpAIS"))
                tData.HpAID = CInt("" & sqlRow("HpAID"))
                tData.HpSIS = CInt("" & sqlRow("HpSIS"))
                tData.HpSID = CInt("" & sqlRow("HpSID"))
                tData.HoAIS = CInt("" & sqlRow("HoAIS"))
                tData.HoAID = CInt("" & sqlRow("HoAID"))
                tData.HoSIS = CInt("" & sqlRow("HoSIS"))
                tData.HoSID = CInt("" & sqlRow("HoSID"))
                tData.PrnDatalist = CBool("" & sqlRow("PrnDatalist"))
                tData.PrnCorrelation = CBool("" & sqlRow("PrnCorrelation"))
                tData.PrnHistogram = CBool("" & sqlRow("PrnHistogram"))
                tData.PrnCircadian = CBool("" & sqlRow("PrnCircadian"))
                tData.PrnHBI = CBool("" & sqlRow("PrnHBI"))
                tData.PrnAve = CBool("" & sqlRow("PrnAve"))
                tData.PrnDP = CBool("" & sqlRow("PrnDP"))
                tData.PrnMini = CBool("" & sqlRow("PrnMini"))
                tData.PrBpPulLo = CInt("" & sqlRow("PrBpPulLo"))
                tData.PrBpPulHi = CInt("" & sqlRow("PrBpPulHi"))
                tData.PrDPLo = CInt("" & sqlRow("PrDPLo"))
                tData.PrDPHi = CInt("" & sqlRow("PrDPHi"))
                tData.PrTmHi = CInt("" & sqlRow("PrTmHi"))
                tData.CreateDateTime = CDate("" & sqlRow("CreateDateTime"))
                tData.UpdateDateTime = CDate("" & sqlRow("UpdateDateTime"))
                tData.PrnPersonal1 = CBool("" & sqlRow("PrnPersonal1"))
                tData.PrnPersonal2 = CBool("" & sqlRow("PrnPersonal2"))
                tData.PrnMeas1 = CBool("" & sqlRow("PrnMeas1"))
                tData.PrnMeas2 = CBool("" & sqlRow("PrnMeas2"))
                tData.PrnPersonal3 = CBool("" & sqlRow("PrnPersonal3"))

                ' Counts the rows read. For example, a table with two rows leaves tData holding
                ' the second row and lnCnt at 2, which lets the caller notice more than one row.
                nCnt += 1
            Next sqlRow

        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:GetData:" & ex.Message)
            ' On failure lnCnt is left unchanged, because this Return skips the assignment below.
            ' tData may already hold part of a row, since it is passed ByRef and filled member by
            ' member.
            Return False
        Finally
            sqlDs.Dispose()
        End Try

        ' The Integer counter is copied to the Long output only on success.
        lnCnt = nCnt

        Return True
    End Function

    '-------------------------------------------------------------------------------
    '関数:PutData
    '   :データを書き込む
    '-------------------------------------------------------------------------------
    Public Function PutData(ByRef tData As tGraphStdVal, _
                            Optional ByRef sErr As String = "") As Boolean

        Dim sqlDa As OleDbDataAdapter
        Dim sqlCb As OleDbCommandBuilder
        Dim sqlDs As New DataSet
        Dim sqlRow As DataRow
        Dim sqlTbl As New DataTable
        ' One timestamp is taken before the work starts, so the new row's CreateDateTime and
        ' UpdateDateTime are identical.
        Dim nowTime As Date = Now()

        Try
            ' Fill loads the existing rows together with the table's columns, which NewRow needs.
            ' The existing rows stay unchanged, so Update sends only the added row.
            sqlDa = New OleDbDataAdapter(SelectSQL, sqlConn)

            '//データ入力
            sqlDa.Fill(sqlDs, TBL_NAME)

            '///////////////////////////////////////////////////     
            '//登録処理
            '/////////////////////////////////////////////////// 
            sqlTbl = sqlDs.Tables(TBL_NAME)
            ' NewRow gives a detached row with the table's columns. Every column named below must
            ' exist in the filled table, or the assignment throws.
            sqlRow = sqlTbl.NewRow()

            sqlRow("BpLo") = tData.BpLo
            sqlRow("BpHi") = tData.BpHi
            sqlRow("PulLo") = tData.PulLo
            sqlRow("PulHi") = tData.PulHi
            sqlRow("DpLo") = tData.DpLo
            sqlRow("DpHi") = tData.DpHi
            sqlRow("TmHi") = tData.TmHi
            sqlRow("TmHiHome") = tData.TmHiHome
            sqlRow("ModeKorO") = tData.ModeKorO
            sqlRow("HpAIS") = tData.HpAIS
            sqlRow("HpAID") = tData.HpAID
            sqlRow("HpSIS") = tData.HpSIS
            sqlRow("HpSID") = tData.HpSID
            sqlRow("HoAIS") = tData.HoAIS
            sqlRow("HoAID") = tData.HoAID
            sqlRow("HoSIS") = tData.HoSIS
            sqlRow("HoSID") = tData.HoSID
            sqlRow("PrnDatalist") = tData.PrnDatalist
            sqlRow("PrnCorrelation") = tData.PrnCorrelation
            sqlRow("PrnHistogram") = tData.PrnHistogram
            sqlRow("PrnCircadian") = tData.PrnCircadian
            sqlRow("PrnHBI") = tData.PrnHBI
            sqlRow("PrnAve") = tData.PrnAve
            sqlRow("PrnDP") = tData.PrnDP
            sqlRow("PrnMini") = tData.PrnMini
            sqlRow("PrBpPulLo") = tData.PrBpPulLo
            sqlRow("PrBpPulHi") = tData.PrBpPulHi
            sqlRow("PrDPLo") = tData.PrDPLo
            sqlRow("PrDPHi") = tData.PrDPHi
            sqlRow("PrTmHi") = tData.PrTmHi
            sqlRow("CreateDateTime") = nowTime
            sqlRow("UpdateDateTime") = nowTime
            sqlRow("PrnPersonal1") = tData.PrnPersonal1
            sqlRow("PrnPersonal2") = tData.PrnPersonal2
            sqlRow("PrnMeas1") = tData.PrnMeas1
            sqlRow("PrnMeas2") = tData.PrnMeas2

            ' Adding the row marks it as Added, and that state is what makes Update issue an
            ' INSERT for it.
            sqlTbl.Rows.Add(sqlRow)

            ' This assignment after Rows.Add still reaches the database, because the row stays in
            ' the Added state until Update runs.
            sqlRow("PrnPersonal3") = tData.PrnPersonal3

            '//データ更新処理
            sqlCb = New OleDbCommandBuilder(sqlDa)
            ' The command builder, created on the line above, derives the INSERT from SelectSQL
            ' and must exist before Update. Update opens and closes the connection itself if it is
            ' closed. tData is passed ByRef but is not changed.
            sqlDa.Update(sqlDs, TBL_NAME)

        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:GraphStdVal:PutData:" & ex.Message)
            Return False
        Finally
            ' Disposing the DataSet in Finally runs on both success and failure.
            sqlDs.Dispose()
        End Try

        Return True
    End Function


End Class
