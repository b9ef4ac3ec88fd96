Option Explicit On
Option Compare Binary

Imports System
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

''' <summary>
''' Reads and writes the SetLang table, whose rows pair a language kind with an area kind, over an
''' OleDb connection supplied through sqlCn. Reading is stateful: CreateRecordSet runs a SELECT and
''' keeps the reader in sqlDr, Read advances it one row at a time, LangKind and AreaKind return
''' columns of the current row, and CloseReader ends the read. InsertRecord adds one row and
''' DeleteRecord empties the table. Each method reports failure by returning False, putting the
''' message in sErr and logging it through WriteLogFile.
''' </summary>
Public Class clsSetLang

#Region " Const Define "

    ' SELECT構文
    Private Const SelectSQL As String = "SELECT * FROM SetLang "

    ' DELETE構文
    Private Const DeleteSQL As String = "DELETE FROM SetLang "

    ' INSERT構文
    Private Const InsertSQL As String = "INSERT INTO SetLang (LangKind, AreaKind) VALUES ("

    ' UPDATE構文
    Private Const UpdateSQL As String = "UPDATE SetLang SET "


    ' テーブル名定数
    Private Const TBL_NAME As String = "SetLang"


#End Region


#Region " member "
    ' OleDbのオブジェクト
    Private sqlConn As OleDbConnection
    ''' <summary>
    ''' Only CreateRecordSet assigns this; Read, CloseReader and every reader-based property use it,
    ''' so CreateRecordSet must succeed before any of them is called.
    ''' </summary>
    Private sqlDr As OleDbDataReader

    ' フィールド(SetLang.LangKind)
    Public ReadOnly Property LangKind() As String
        Get
            ' Concatenating with an empty string turns a NULL column into an empty string. The
            ' value is valid only after Read has just returned True.
            LangKind = "" & sqlDr("LangKind")
        End Get
    End Property

    ' フィールド(SetLang.AreaKind)
    Public ReadOnly Property AreaKind() As String
        Get
            AreaKind = "" & sqlDr("AreaKind")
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
            ' Replaces the connection created in the constructor. The connection passed in must be
            ' open before any query method runs.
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
            ' A closed reader cannot answer HasRows, so a closed reader is reported as having no
            ' rows.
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
            ' sCondition is appended as raw SQL after a space, so an empty value selects every
            ' row, and "WHERE LangKind = 'JP'" gives "SELECT * FROM SetLang  WHERE LangKind =
            ' 'JP'". The open reader stays in sqlDr after this method returns.
            sqlDr = sqlCmd.ExecuteReader()

        Catch ex As Exception
            ' The assignment to sqlDr never ran, so sqlDr still holds the previous reader, if
            ' there was one. Callers must check the return value before reading.
            sErr = ex.Message
            Call WriteLogFile("Err:SetLang:CreateRecordSet:" & ex.Message)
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
            ' Returns False when no query has run yet, because sqlDr is still Nothing in that
            ' case.
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:SetLang:CloseReader:" & ex.Message)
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
            ' Returns False both after the last row and on an error. Only the error case fills
            ' sErr, so sErr tells the two apart.
            Read = sqlDr.Read
        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:SetLang:Read:" & ex.Message)
            Read = False
        End Try

    End Function

    ' レコードを追加する
    ' <引数> 
    '   sLanguage   : 言語種別    
    '   sArea       : 地域種別    
    '   sErr        : エラー内容
    ' <戻り値>
    '   True    : 成功
    '   False   : 失敗
    Public Function InsertRecord(ByVal sLanguage As String, ByVal sArea As String, _
                        Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Dim sSql As String = ""

        Try
            ' 実行用のSQL文作成
            sSql = InsertSQL & "?,?);"

            ' データセット生成用オブジェクトの生成(大文字小文字区別なし)
            sqlCmd = New OleDbCommand(sSql, sqlConn)
            ' OleDb matches ? placeholders by position, not by name, so these parameters must be
            ' added in the column order of InsertSQL. A Nothing argument is stored as an empty
            ' string.
            sqlCmd.Parameters.AddWithValue("LangKind", If(sLanguage, ""))
            sqlCmd.Parameters.AddWithValue("AreaKind", If(sArea, ""))
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:SetLang:InsertRecord:" & ex.Message)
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
            ' DeleteSQL has no WHERE clause, so this removes every row of SetLang.
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            Call WriteLogFile("Err:SetLang:DeleteRecord:" & ex.Message)
            Return False

        Finally
            If Not IsNothing(sqlCmd) Then
                sqlCmd.Dispose()
            End If
        End Try

        Return True
    End Function

End Class
