' Owns the one OleDb connection to a password-protected Jet database and the table-access objects
' that share it. The constructor records the log path, registers code-page encodings and creates
' the table objects. SetMDBFile must set the database path before OpenDB opens the connection and
' hands that same connection object to each table object. ExecuteFreeSQL runs ad-hoc statements on
' it, and CloseDB or Dispose closes it, which cuts off every table object at once.
Imports System.Data.OleDb

Public Class clsControlDB
    Implements IDisposable

#Region "定数エリア"
    Private Const FIX_CONNECT As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Private Const CPT_FILE As String = "Optimize.mdb"
#End Region

#Region "変数エリア"
    Private sqlCn As New OleDbConnection()
    Private sqlDr As OleDbDataReader
#End Region

    Public Folder As clsFolder
    Public UserMode As clsUserMode
    Public LoginUser As clsLoginUser

    Public Patient As clsPatient
    Public Hospital As clsHospital
    Public GraphStdVal As clsGraphStdVal
    Public MeasModeMain As clsMeasModeMain
    Public MeasModeSub As clsMeasModeSub


    Public MeasMain As clsMeasMain
    Public MeasSub As clsMeasSub
    Public MeasCondition As clsMeasCondition

    Public SetLang As clsSetLang
    Public DBVersion As clsDBVersion

#Region "コンストラクタ/デストラクタ/Disposeメソッド"
    Sub New(ByVal sPath As String)
        ' The path goes into the shared sLogPath first, before any object that could log is
        ' created.
        sLogPath = sPath
        ' Makes legacy code-page encodings available through Encoding.GetEncoding for the whole
        ' process; on .NET Core and later they are absent until registered.
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
        Folder = New clsFolder
        UserMode = New clsUserMode
        LoginUser = New clsLoginUser
        Patient = New clsPatient
        Hospital = New clsHospital
        GraphStdVal = New clsGraphStdVal
        MeasModeMain = New clsMeasModeMain
        MeasModeSub = New clsMeasModeSub
        MeasMain = New clsMeasMain
        MeasSub = New clsMeasSub
        MeasCondition = New clsMeasCondition
        SetLang = New clsSetLang
        DBVersion = New clsDBVersion
    End Sub

    '子オブジェクトnothingは親オブジェクトでやる、自分のnothingは親オブジェクトがセットした時、
    'Disposeされたとき、ファイナライズされた時のいずれかの瞬間にされる

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The connection is closed here too, so a caller that skips CloseDB leaves no file open.
        Folder = Nothing
        UserMode = Nothing
        LoginUser = Nothing
        Patient = Nothing
        Hospital = Nothing
        GraphStdVal = Nothing
        MeasModeMain = Nothing
        MeasModeSub = Nothing
        MeasMain = Nothing
        MeasSub = Nothing
        MeasCondition = Nothing
        SetLang = Nothing
        DBVersion = Nothing
        ' Runs before sqlCn is set to Nothing so the live connection can still be reached and
        ' closed.
        CloseDB()
        sqlCn = Nothing
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)  '2回実行されないため
    End Sub
#End Region


    Public Function SetMDBFile(ByVal Value As String) As Boolean
        '機能：オープンするMDBファイル名をセットする
        '引数：オープンするMDBファイル名
        '戻値：True=成功、False=指定されたマスタファイル名が不正

        SetMDBFile = False
        ' Dir returns an empty string when no file matches, and that compares equal to Nothing in
        ' VB, so a missing file returns False and leaves AccessMDBFile unchanged.
        If Dir(Value) = Nothing Then Exit Function

        'グローバル関数にセット
        AccessMDBFile = Value

        Return (True)

    End Function

    Public Function OpenDB(ByVal sPassword As String, Optional ByRef sErr As String = "") As Boolean
        'データベースをオープンする関数
        '成功->Return True ,失敗->Return False and sErr <-エラーメッセージ

        Try
            ' An already-open connection returns True at once, without rebuilding the connection
            ' string or re-sharing it, so a new password or file has no effect until CloseDB.
            If sqlCn.State = ConnectionState.Open Then Return True
            ' AccessMDBFile comes from SetMDBFile, which therefore has to succeed first; the
            ' password is placed inside single quotes in the connection string.
            sqlCn.ConnectionString = FIX_CONNECT & AccessMDBFile _
                    & ";Jet OLEDB:Database Password='" & sPassword & "'" _
                    & ";Persist Security Info=False"
            sqlCn.Open()

            ' Each table object receives the same connection instance, not a copy, so they all
            ' read and write through one open file.
            Folder.sqlCn = sqlCn                        'Set by Dispose
            UserMode.sqlCn = sqlCn                      'Set by Dispose
            LoginUser.sqlCn = sqlCn                     'Set by Dispose 
            Patient.sqlCn = sqlCn                       'Set by Dispose 
            Hospital.sqlCn = sqlCn                       'Set by Dispose 
            GraphStdVal.sqlCn = sqlCn                   'Set by Dispose 
            MeasModeMain.sqlCn = sqlCn                  'Set by Dispose 
            MeasModeSub.sqlCn = sqlCn                   'Set by Dispose 
            MeasMain.sqlCn = sqlCn                      'Set by Dispose 
            MeasSub.sqlCn = sqlCn                       'Set by Dispose 
            MeasCondition.sqlCn = sqlCn                 'Set by Dispose
            SetLang.sqlCn = sqlCn                       'Set by Dispose
            DBVersion.sqlCn = sqlCn                     'Set by Dispose
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:clsControlDB:OpenDB:" & Ex.Message)
            ' Closing on failure leaves the state Closed, so the next OpenDB call tries a fresh
            ' open instead of returning early.
            sqlCn.Close()
            Return False
        End Try

        Return True
    End Function

    Public Function CloseDB(Optional ByRef sErr As String = "") As Boolean
        'データベースを閉じる関数

        Try
            ' sqlCn is Nothing after Dispose, so a second Dispose reaches here; both checks make
            ' CloseDB return True when there is nothing to close.
            If sqlCn Is Nothing Then Exit Try
            If sqlCn.State = ConnectionState.Closed Then Exit Try
            sqlCn.Close()
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:clsControlDB:CloseDB:" & Ex.Message)
            Return False
        End Try

        Return True
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' プロパティ:    sSQL入力
    ' 　説明:   　　INSERT/UPDATE/DELETE文を入力する
    ' 　引数名:      sSQL:入力するSQL文
    '                sErr:ExecuteNonQueryメソッドでエラーが発生した場合の内容
    ' 　戻り値:　　  True=成功  False=失敗
    ' 　特記事項:　　失敗时は必ずsErrのエラーを見て下さい
    ' 　制約事項：
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function ExecuteFreeSQL(ByVal sSQL As String, Optional ByRef sErr As String = "") As Boolean

        Dim cmd As OleDbCommand = Nothing
        Dim intReturn As Integer
        Try
            ' A closed connection returns False with sErr left untouched, so callers cannot rely
            ' on sErr to explain this case.
            If sqlCn.State <> ConnectionState.Open Then Return False
            cmd = New OleDbCommand(sSQL, sqlCn)
            ' The affected-row count is discarded; a statement that touches zero rows still
            ' returns True.
            intReturn = cmd.ExecuteNonQuery()
        Catch Ex As Exception
            sErr = Ex.Message
            WriteLogFile("Err:clsControlDB:ExecuteFreeSQL:" & Ex.Message)
            Return False
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
        End Try
        Return True
    End Function
End Class
