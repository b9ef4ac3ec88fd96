Option Explicit On
Option Compare Binary

Imports System
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.IO
Imports System.Text


''' <summary>
''' Holds program-wide state and helpers shared by the table classes: the log folder, a shared OleDb
''' connection, a database file path, a daily log writer called by every error handler, and two
''' helpers that escape values for inline SQL literals.
''' </summary>
Module modCommon

    Public sLogPath As String               'ＬＯＧデータ出力先パス

    Public oConn As OleDbConnection = New OleDbConnection()
    Public AccessMDBFile As String

    ''' <summary>
    ''' ログファイル書込処理
    ''' </summary>
    ''' <param name="sWriteMsg"></param>
    Friend Sub WriteLogFile(ByVal sWriteMsg As String)
        ' Writes one file per day, named ControlDB_yyyyMMdd.log, inside sLogPath, which must be
        ' set first.
        Dim fs As FileStream = File.OpenWrite(Path.Combine(sLogPath, "ControlDB_" & Format(Now, "yyyyMMdd") & ".log"))
        Dim sw As StreamWriter = New StreamWriter(fs, Encoding.GetEncoding(932))

        ' OpenWrite starts at offset 0, so seeking to the end makes each call append rather than
        ' overwrite earlier lines.
        sw.BaseStream.Seek(0, SeekOrigin.End)
        sw.WriteLine(Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & sWriteMsg)
        sw.Flush()
        sw.Close()
    End Sub

    ''' <summary>
    ''' SQL用文字列変換
    ''' </summary>
    ''' <param name="objTmp">変換したいオブジェクト</param>
    ''' <returns>変換後文字列</returns>
    Friend Function ChgObjToSqlStr(ByVal objTmp As Object) As String
        Dim sWorkData As String = ""
        Dim stmp As String = ""

        ' Returns a SQL literal followed by a comma, for a VALUES list. Nothing, "" and DBNull
        ' give NULL, "it's" gives 'it''s', and 42 gives 42. Unlisted types give an empty string.
        If objTmp Is Nothing Then
            sWorkData = "NULL,"
        Else
            Select Case TypeName(objTmp)
                Case "String"
                    If objTmp = "" Then
                        sWorkData = "NULL,"
                    Else
                        stmp = CStr(objTmp)
                        stmp = Replace(stmp, "'", "''")
                        sWorkData = "'" & stmp & "',"
                    End If
                Case "Boolean"
                    sWorkData = CBool(objTmp).ToString & ","
                Case "Date", "DateTime"
                    ' Dates are written as #MM/dd/yyyy HH:mm:ss#, month first whatever the
                    ' culture.
                    sWorkData = "#" & CDate(objTmp).Month.ToString("00") & "/" & CDate(objTmp).Day.ToString("00") & "/" & CDate(objTmp).Year.ToString("0000") & " " & _
                                Format(CDate(objTmp), "HH:mm:ss") & "#,"
                Case "DBNull"
                    sWorkData = "NULL,"
                Case "Integer", "Long", "Single", "Double", "Byte", "Short", "Decimal"
                    sWorkData = Val(objTmp).ToString & ","
            End Select
        End If

        ChgObjToSqlStr = sWorkData

    End Function

    ''' <summary>
    ''' 文字列に含まれるシングルクォートをエスケープ
    ''' </summary>
    ''' <returns>変換後文字列</returns>
    Public Function ChgQuotaChar(ByVal val As String) As String

        ChgQuotaChar = val
        ChgQuotaChar = ChgQuotaChar.Replace("'", "''")

    End Function

End Module
