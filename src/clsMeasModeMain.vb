Imports System.Data.OleDb

''' <summary>
''' Wraps the MeasModeMain table over an OleDb connection that the caller supplies through sqlCn.
''' There are two ways to read it. CreateRecordSet opens a forward-only reader kept in sqlDr, Read
''' advances it, and the column properties read the current row until CloseReader. GetData instead
''' fills a DataSet and copies every matching row into an array of tMeasModeMain. InsertRecord,
''' UpdateRecord and DeleteRecord each build and run one command. Each Function returns False with
''' the exception text in sErr on failure, and all of them except CreateRecordSet also write the
''' error to the log.
''' </summary>
Public Class clsMeasModeMain

    '***********************************************************
    '* 構造体名	: tMeasModeMain
    '* 機能		: 測定モード
    '* 備考		: 
    '* 履歴		: 新規作成 2009/11/25
    '***********************************************************
    Structure tMeasModeMain
        ''' <summary>
        ''' One MeasModeMain row as GetData copies it; the fields use the same names as the columns
        ''' and as the reader properties below.
        ''' </summary>
        Dim ID As Long
        Dim ModeName As String
        Dim CreateDateTime As Date
        Dim UpdateDateTime As Date
    End Structure

    '**********************************************************
    ' SELECT 文の定数定義
    '**********************************************************
    Private Const SelectSQL As String = "SELECT * FROM MeasModeMain"
    ''' <summary>
    ''' Without a WHERE clause this removes every row; DeleteRecord adds one only when it receives a
    ''' non-blank ID.
    ''' </summary>
    Private Const DeleteSQL As String = "DELETE FROM MeasModeMain"
    ''' <summary>
    ''' Ends right after the opening parenthesis; InsertRecord appends the placeholder and the
    ''' closing ");".
    ''' </summary>
    Private Const InsertSQL As String = "INSERT INTO MeasModeMain (ModeName) VALUES ("
    Private Const UpdateSQL As String = "UPDATE MeasModeMain SET "

    ''' <summary>
    ''' Name under which GetData stores the filled table in its DataSet and then looks it up again.
    ''' </summary>
    Private Const TBL_NAME As String = "MeasModeMain"

    ''' <summary>
    ''' Starts as a connection with no connection string, so sqlCn must be set before any query. The
    ''' class never opens or closes it, so the caller owns its lifetime and must open it before
    ''' CreateRecordSet, InsertRecord, UpdateRecord or DeleteRecord runs.
    ''' </summary>
    Private sqlConn As New OleDbConnection   ' コネクション
    ''' <summary>
    ''' Reader left open by CreateRecordSet and shared by Read, CloseReader, HasRows, FieldCount and
    ''' the column properties; it is Nothing until CreateRecordSet first succeeds.
    ''' </summary>
    Private sqlDr As OleDbDataReader         ' データリーダオブジェクト

    '***********************************************************
    '* プロパティ名	: ID
    '* 機能			: 
    '* 返り値		: 項目の値
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-23
    '***********************************************************
    ReadOnly Property ID() As Long
        Get
            ' Reads the reader's current row, so it is valid only after Read has returned True.
            ' Prefixing "" turns a DBNull into an empty string, which CLng cannot convert, so a
            ' null ID throws here.
            ID = CLng("" & sqlDr("ID"))
        End Get
    End Property
    '***********************************************************
    '* プロパティ名	: ModeName
    '* 機能			: 測定モード名
    '* 返り値		: 測定モード名
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-24
    '***********************************************************
    ReadOnly Property ModeName() As String
        Get
            ' A DBNull column comes back as an empty string rather than an error.
            ModeName = "" & sqlDr("ModeName")
        End Get
    End Property
    '***********************************************************
    '* プロパティ名	: CreateDateTime
    '* 機能			: 作成日時
    '* 返り値		: 作成日時
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-24
    '***********************************************************
    ReadOnly Property CreateDateTime() As Date
        Get
            ' As with ID, a null date becomes "" and CDate throws, since nothing in the getter
            ' catches it.
            CreateDateTime = CDate("" & sqlDr("CreateDateTime"))
        End Get
    End Property
    '***********************************************************
    '* プロパティ名	: UpdateDateTime
    '* 機能			: 属性更新日時
    '* 返り値		: 属性更新日時
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-24
    '***********************************************************
    ReadOnly Property UpdateDateTime() As Date
        Get
            UpdateDateTime = CDate("" & sqlDr("UpdateDateTime"))
        End Get
    End Property
    '***********************************************************
    '* プロパティ名	: sqlCn
    '* 機能			: OleDbConnectionオブジェクトの設定
    '* 返り値		: なし
    '* 引数			: 
    '*				: Value	-	OleDbConnectionオブジェクト
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-24
    '***********************************************************
    Friend WriteOnly Property sqlCn() As OleDbConnection
        Set(ByVal Value As OleDbConnection)
            ' Only the reference is stored; the caller keeps ownership, and closing or disposing
            ' that connection later affects this object too.
            sqlConn = Value
        End Set
    End Property

    '***********************************************************
    '* プロパティ名	: FieldCount
    '* 機能			: レコードセットの項目数
    '* 返り値		: 項目数	=0	項目なし、>0 項目数
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-24
    '***********************************************************
    ReadOnly Property FieldCount() As Integer
        Get
            ' Counts the columns returned by SELECT *, so the value follows the table layout
            ' rather than a fixed number.
            FieldCount = sqlDr.FieldCount()
        End Get
    End Property

    '***********************************************************
    '* プロパティ名	: hasRows
    '* 機能			: レコードセットのレコードの有無
    '* 返り値		: True = レコード有り、False = なし
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-24
    '***********************************************************
    ReadOnly Property HasRows() As Boolean
        Get
            ' A reader already closed by CloseReader is reported as having no rows without being
            ' queried.
            If sqlDr.IsClosed Then
                HasRows = False
            Else
                HasRows = sqlDr.HasRows()
            End If
        End Get
    End Property

    '***********************************************************
    '* 関数名	: CreateRecordSet
    '* 機能			: テーブルからレコードセットの作成
    '* 返り値		: 正常終了時True、異常終了時False
    '* 引数			: 
    '*				: sCondition：（オプショナル）条件式、省略時は"" 
    '*				: sErr：（オプショナル）エラーメッセージ、省略時は""
    '* 備考			: 
    '* 履歴			: 新規作成 2012-02-24
    '***********************************************************
    Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing

        Try
            ' sCondition is appended after a space as SQL text, so it must be a complete clause
            ' such as "WHERE ID = 3" or "ORDER BY ID"; the default empty string selects every row.
            sqlCmd = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            ' The reader outlives this method: it is stored in sqlDr and stays open until
            ' CloseReader, while only the command is disposed in Finally.
            sqlDr = sqlCmd.ExecuteReader()

        Catch ex As Exception
            ' Unlike the other methods, a failure here is returned in sErr but not written to the
            ' log.
            sErr = ex.Message
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function

    '***********************************************************
    '* 関数名	: CloseReader
    '* 機能		: 
    '* 返り値	: 正常終了時True、異常終了時False
    '* 備考		: DBアクセス用のインスタンスを解放する
    '* 履歴		: 新規作成 2012-02-24
    '***********************************************************
    Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            ' Only the reader is closed; the connection stays open for the caller.
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:MeasModeMain:CloseReader:" & ex.Message)
            Return False
        End Try
        Return True
    End Function

    '***********************************************************
    '* 関数名	: Read
    '* 機能		: 測定モード情報の参照
    '* 返り値	: 正常終了時True、異常終了時False
    '* 備考		: 
    '* 履歴		: 新規作成 2012-02-24
    '***********************************************************
    Function Read(Optional ByRef sErr As String = "") As Boolean
        ' Returns True while a row is current and False once the rows run out, which is the same
        ' value an error gives, so only a filled sErr tells the two apart.
        Try
            '１レコード読み込み
            Read = sqlDr.Read()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:MeasModeMain:Read:" & ex.Message)
            Read = False
        End Try
    End Function

    '***********************************************************
    '* 関数名	: InsertRecord
    '* 機能		: レコード挿入インタフェース
    '* 返り値	: 正常終了時True、異常終了時False
    '* 備考		: 
    '* 履歴		: 新規作成 2012-02-24
    '***********************************************************
    Function InsertRecord(ByVal sModeName As String, Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSQL As String = ""

        Try
            ' The finished text is "INSERT INTO MeasModeMain (ModeName) VALUES (?);", so only
            ' ModeName is written and the other columns take whatever the table supplies.
            sSQL = InsertSQL & "?"

            If Mid(sSQL, sSQL.Length, 1) = "," Then     ' 最後の１文字（カンマ）をスペースに置換
                Mid(sSQL, sSQL.Length, 1) = " "
            End If

            sSQL = sSQL & ");"

            sqlCmd = New OleDbCommand(sSQL, sqlConn)
            ' A Nothing name is stored as DBNull, while an empty string is stored as an empty
            ' string.
            sqlCmd.Parameters.AddWithValue("ModeName", If(sModeName Is Nothing, CObj(DBNull.Value), CObj(sModeName)))
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:MeasModeMain:InsertRecord:" & ex.Message)
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function

    '***********************************************************
    '* 関数名	: DeleteRecord
    '* 機能		: レコード削除インタフェース
    '* 返り値	: 正常終了時True、異常終了時False
    '* 備考		: 
    '* 履歴		: 新規作成 2012-02-24
    '***********************************************************
    Function DeleteRecord(Optional ByVal sID As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSQL As String = ""
        Dim sWhere As String = ""

        Try
            ' In VB, comparing a String with Nothing also matches "", so Nothing, "" and all-blank
            ' IDs leave sWhere empty. Example: " 12 " gives "DELETE FROM MeasModeMain WHERE ID =
            ' ?" with 12 bound, while "" deletes every row.
            If Not sID = Nothing AndAlso Not sID.Trim = Nothing Then
                sWhere = sWhere & "ID = ?"
            End If

            sSQL = DeleteSQL & IIf(sWhere = "", "", " WHERE " & sWhere)

            sqlCmd = New OleDbCommand(sSQL, sqlConn)
            If sWhere <> "" Then
                ' CDec of a non-numeric ID throws, which goes to the Catch and returns False
                ' before anything is deleted.
                sqlCmd.Parameters.AddWithValue("ID", CDec(sID.Trim))
            End If
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:MeasModeMain:DeleteRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function

    '***********************************************************
    '* 関数名	: UpdateRecord
    '* 機能		: レコードの更新
    '* 返り値	: 正常終了時True、異常終了時False
    '* 引数		: 
    '*		: sID	- ID
    '*		: sModeName	- 測定モード名
    '*		: sErr	- エラーメッセージ、省略時は""
    '* 備考		: 
    '* 履歴		: 新規作成 2012-02-24
    '***********************************************************
    Function UpdateRecord(ByVal sID As String, ByVal sModeName As String, Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSQL As String = ""

        sSQL = UpdateSQL & _
                "ModeName = ?"

        If Mid(sSQL, sSQL.Length, 1) = "," Then     ' 最後の１文字（カンマ）をスペースに置換
            Mid(sSQL, sSQL.Length, 1) = " "
        End If

        ' OleDb binds ? placeholders by position, not by name, so the ModeName parameter must be
        ' added before the ID parameter to match their order in "UPDATE MeasModeMain SET ModeName
        ' = ? WHERE ID = ?".
        sSQL = sSQL & " WHERE ID = ?"

        Try
            sqlCmd = New OleDbCommand(sSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("ModeName", If(sModeName Is Nothing, CObj(DBNull.Value), CObj(sModeName)))
            ' sID is converted without trimming; a non-numeric value throws and returns False. An
            ' ID that matches no row is not an error: zero rows change and True is still returned.
            sqlCmd.Parameters.AddWithValue("ID", CDec(sID))
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:MeasModeMain:UpdateRecord:" & ex.Message)
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function

    '***********************************************************
    '* 関数名	: GetData
    '* 機能		: 多次元データ取得インタフェース
    '* 返り値	: 正常終了時True、異常終了時False
    '* 引数		: 
    '*		: sCondition			- 条件式
    '*		: tData	(OUT)	- 該当レコードの値
    '*		: sErr	(OPT)	- エラーメッセージ、省略時は""
    '* 備考		: 測定モードのデータを配列にコピーする
    '*		  呼び出し側は配列の要素数を意識する必要なし
    '*  ※本関数を呼ぶ側で要素数は拡張する
    '* 履歴		: 新規作成 2012-02-24
    '***********************************************************
    Function GetData(ByVal sCondition As String, ByRef tData() As tMeasModeMain, Optional ByRef sErr As String = "") As Boolean
        Dim myDs As New DataSet()  ' データセット
        Dim MyTable As DataTable   ' データテーブル
        Dim MyRow As DataRow       ' データテーブルの行

        Try
            Dim nCount As Integer   ' レコード数

            '
            ' テーブルに接続
            '
            Dim sqlDa As New OleDbDataAdapter(SelectSQL & " " & sCondition, sqlConn)

            ' データセットに読み込む
            sqlDa.Fill(myDs, TBL_NAME)
            ' コマンドビルダーを作成する
            Dim sqlCb As New OleDbCommandBuilder(sqlDa)

            ' By this point Fill has loaded every matching row at once, opening and closing the
            ' connection itself if it was closed; sCondition is used the same way as in
            ' CreateRecordSet.
            MyTable = myDs.Tables(TBL_NAME)

            '
            ' レコードを１件ずつセットする
            '
            nCount = 0
            For Each MyRow In MyTable.Rows
                ' The array grows by one element per row and keeps the earlier ones; with three
                ' rows it ends with indices 0 to 2. With no rows tData is never touched, so the
                ' caller gets back whatever it passed in, possibly Nothing.
                ReDim Preserve tData(nCount)

                ' 各１列のデータをクラスのプロパティにセットする
                ' データセットからのコピーは"CType"をかけると新合致しない
                tData(nCount).ID = CLng("" & MyRow("ID"))
                ' A null ModeName becomes "", but a null ID or date column throws in CLng or
                ' CDate. That ends the copy with False and leaves the rows copied so far in tData.
                tData(nCount).ModeName = "" & MyRow("ModeName")
                tData(nCount).CreateDateTime = CDate("" & MyRow("CreateDateTime"))
                tData(nCount).UpdateDateTime = CDate("" & MyRow("UpdateDateTime"))
                nCount = nCount + 1
            Next

        Catch ex As Exception
            sErr = ex.Message
            modCommon.WriteLogFile("Err:MeasModeMain:GetData:" & ex.Message)
            Return False
        Finally
            ' データセットを閉じる
            myDs.Dispose()
        End Try
        Return True
    End Function

End Class
