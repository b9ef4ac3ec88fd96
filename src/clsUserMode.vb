Option Explicit On
Option Compare Binary

Imports System
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

''' <summary>
''' Reads and changes the UserMode table, which holds a single-user-mode flag with a record ID and a
''' creation time, over an OleDb connection supplied through sqlCn. As in clsSetLang,
''' CreateRecordSet opens a reader kept in sqlDr, Read moves it row by row, the ID, SingleUserMode
''' and CreateDateTime properties convert columns of the current row, and CloseReader ends the read.
''' InsertRecord, UpdateRecord and DeleteRecord each run one command, with the flag written into the
''' SQL as a True or False literal. Failures return False, fill sErr and are logged through
''' WriteLogFile.
''' </summary>
Public Class clsUserMode

#Region " Const Define "

    ' SELECT構文
    Private Const SelectSQL As String = "SELECT * FROM UserMode "

    ' DELETE構文
    Private Const DeleteSQL As String = "DELETE FROM UserMode "

    ' INSERT構文
    Private Const InsertSQL As String = "INSERT INTO UserMode (SingleUserMode) VALUES ("

    ' UPDATE構文
    Private Const UpdateSQL As String = "UPDATE UserMode SET "

    ' テーブル名定数
    Private Const TBL_NAME As String = "UserMode"


#End Region


#Region " member "
    ' OleDbのオブジェクト
    Private sqlConn As OleDbConnection
    Private sqlDr As OleDbDataReader

    'テーブルの構造体定義
    Structure tUserMode
        ''' <summary>
        ''' Mirrors the columns of one UserMode row.
        ''' </summary>
        Dim ID As Long                  'レコードID
        Dim SingleUserMode As Boolean                  'シングルユーザーモード
        Dim CreateDateTime As DateTime    '作成日時
    End Structure

    ' フィールド(UserMode.ID)
    Public ReadOnly Property ID() As Long
        Get
            ' The column is first turned into text, so a NULL becomes an empty string and CLng
            ' then throws. The same holds for the two properties below.
            ID = CLng("" & sqlDr("ID"))
        End Get
    End Property

    ' フィールド(UserMode.SingleUserMode)
    Public ReadOnly Property SingleUserMode() As Boolean
        Get
            ' CBool parses the text form of the column, so a stored True or False converts back to
            ' the flag.
            SingleUserMode = CBool("" & sqlDr("SingleUserMode"))
        End Get
    End Property

    ' フィールド(UserMode.CreateDateTime)
    Public ReadOnly Property CreateDateTime() As DateTime
        Get
            ' CDate parses the text form of the column, so the result depends on the current
            ' culture's date format.
            CreateDateTime = CDate("" & sqlDr("CreateDateTime"))
        End Get
    End Property

#End Region


#Region " Constructor/Destructor "

    ' コンストラクタ
    Public Sub New()
        'オブジェクトを初期化
        '-----------------------------------------------------------------------
        ' データベース接続  
        sqlConn = New OleDbConnection()

    End Sub


#End Region


    ''' <summary>
    '''             書き込み専用
    ''' </summary>
    ''' <value>
    ''' </value>
    Friend WriteOnly Property sqlCn() As OleDbConnection
        Set(ByVal Value As OleDbConnection)
            ' Replaces the connection created in the constructor. It must be open before any query
            ' runs.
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
            ' Checking IsClosed first avoids asking a closed reader for HasRows, which it cannot
            ' answer.
            If sqlDr.IsClosed = True Then
                HasRows = False
            Else
                HasRows = sqlDr.HasRows
            End If
        End Get
    End Property


    ' レコードセットの取得
    ' <引数> 
    '   sCondition : WHERE条件,ORDER BY句
    '   sErr       : エラー内容
    ' <戻り値>
    '   True       : 成功
    '   False      : 失敗
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", _
                                    Optional ByRef sErr As String = "") As Boolean

        Dim sqlCmd As OleDbCommand = Nothing

        Try

            ' データセット生成用オブジェクトの生成(大文字小文字区別なし)
            sqlCmd = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            ' sCondition is appended as raw SQL after a space, so "ORDER BY ID DESC" yields
            ' "SELECT * FROM UserMode  ORDER BY ID DESC". On success the open reader is kept in
            ' sqlDr for Read and the properties.
            sqlDr = sqlCmd.ExecuteReader()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:UserMode:CreateRecordSet:" & ex.Message)
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True

    End Function

    ' データリーダを閉じる
    ' <引数> 
    '   sErr : エラー内容
    ' <戻り値>
    '   True    : 成功
    '   False   : 失敗
    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:UserMode:CloseReader:" & ex.Message)
            Return False
        End Try
        Return True
    End Function

    ' レコード読み込み
    ' <引数> 
    '   sErr : エラー内容
    ' <戻り値>
    '   True    : 読込レコードあり
    '   False   : 失敗又は読込レコードなし
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            ' False means either no more rows or an error. Only the error case fills sErr.
            Read = sqlDr.Read
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:UserMode:Read:" & ex.Message)
            Read = False
        End Try

    End Function

    ' レコードを追加する
    ' <引数> 
    ' <戻り値>
    '   True    : 成功
    '   False   : 失敗
    Public Function InsertRecord(ByVal bSingleUserMode As Boolean, Optional ByRef sErr As String = "") As Boolean

        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSql As String = ""

        ' Boolean.ToString gives the literal True or False, so passing False builds "INSERT INTO
        ' UserMode (SingleUserMode) VALUES (False);". Only SingleUserMode is supplied.
        Try
            ' 実行用のSQL文作成
            sSql = InsertSQL & bSingleUserMode.ToString() & ");"

            Console.WriteLine("sSql=>" & sSql)

            ' データセット生成用オブジェクトの生成(大文字小文字区別なし)
            sqlCmd = New OleDbCommand(sSql, sqlConn)
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:UserMode:InsertRecord:" & ex.Message)
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function

    ' レコードを削除する
    ' <引数> 
    '   sErr : エラー内容
    ' <戻り値>
    '   True    : 成功
    '   False   : 失敗
    Public Function DeleteRecord(Optional ByRef sErr As String = "") As Boolean

        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSql As String = ""
        Console.WriteLine("DeleteRecord()")

        Try
            ' 実行用のSQL文作成
            sSql = DeleteSQL

            ' データセット生成用オブジェクトの生成(大文字小文字区別なし)
            sqlCmd = New OleDbCommand(sSql, sqlConn)
            ' There is no WHERE clause, so every UserMode row is removed.
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:UserMode:DeleteRecord:" & ex.Message)
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function

    ' レコードを更新する
    ' <引数> 
    ' <戻り値>
    '   True    : 成功
    '   False   : 失敗
    Public Function UpdateRecord(ByVal bSingleUserMode As Boolean, Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSql As String = ""

        ' 実行用のSQL文作成
        sSql = "UPDATE UserMode SET " & "SingleUserMode = " & bSingleUserMode.ToString() & ";"

        ' The SQL has no WHERE clause, so every row receives the flag. For example, passing True
        ' builds "UPDATE UserMode SET SingleUserMode = True;".
        Try

            ' データセット生成用オブジェクトの生成(大文字小文字区別なし)
            sqlCmd = New OleDbCommand(sSql, sqlConn)
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:UserMode:UpdateRecord:" & ex.Message)
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function


End Class
