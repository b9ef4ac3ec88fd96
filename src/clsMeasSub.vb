' Reads and writes rows of the MeasSub table over an OLE DB connection that the caller supplies
' through sqlCn. Reading works in two ways: CreateRecordSet opens a forward-only reader that Read
' advances and the read-only properties expose column by column until CloseReader, or GetData
' copies a filtered result into an array of tMeasSub. Writes go either through
' positional-parameter commands (InsertRecord, UpdateRecord, DeleteRecord) or through a DataSet
' and an OleDbCommandBuilder (UpdateRecord2, PutData). Every insert and update path recomputes
' KSys, KMap and KDP, and the matching O columns, from the Pp, Dia and Pul inputs. Methods with an
' sErr parameter report failure by returning False, filling sErr and logging the message.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Each instance keeps its own current reader in sqlDr; the only thing shared with other code is
''' the connection passed to sqlCn.
''' </summary>
Public Class clsMeasSub

    '----- Start of Meassub table related definition ------
    Private Const SelectSQL As String = "SELECT * FROM MeasSub"
    ''' <summary>
    ''' Used by DeleteRecord; without an appended WHERE clause the statement removes every row in
    ''' the table.
    ''' </summary>
    Private Const DeleteSQL As String = "DELETE FROM MeasSub"
    ''' <summary>
    ''' The 25 column names here must stay in the same order as the values array in InsertRecord,
    ''' because OLE DB binds question-mark parameters by position, not by name.
    ''' </summary>
    Private Const InsertSQL As String = "INSERT INTO MeasSub (MeasureID,MeasDateTime,Exclude,Sleep,Manual,DataID,Comment,KorO,KPp,KDia,KPul,KSys,Kmap,KDP,KError,Kecode,Opp,ODia,OPul,Osys,Omap,ODP,OError,Oecode,KODataID) VALUES ("
    Private Const UpdateSQL As String = "UPDATE MeasSub SET "
    ''' <summary>
    ''' Also serves as the DataTable name in the DataSet methods and as the table tag in log
    ''' messages.
    ''' </summary>
    Private Const TBL_NAME As String = "MeasSub"

    '各機器付帯データ管理テーブル
    Public Structure tMeasSub
        ''' <summary>
        ''' Only GetData and the ID property fill this; no write path sends it, and the update
        ''' methods take the row key as a separate sID string instead.
        ''' </summary>
        Dim ID As Long          '変更ID
        Dim MeasureID As Long   '計測ID
        Dim MeasDateTime As Date    '計測日時
        Dim Exclude As Boolean      '除外フラグ
        Dim Sleep As Boolean        '睡眠フラグ
        Dim Manual As Boolean       '手動計測フラグ
        Dim DataID As String        'データID
        Dim Comment As String       'コメント
        Dim KorO As Integer
        Dim KPp As Integer
        Dim KDia As Integer
        Dim KPul As Integer
        ''' <summary>
        ''' The write paths overwrite KSys, KMap and KDP from KPp, KDia and KPul, so values a caller
        ''' sets in these fields are not what gets saved.
        ''' </summary>
        Dim KSys As Integer
        Dim KMap As Integer
        Dim KDP As Single
        Dim KError As String
        Dim KEcode As Integer
        Dim OPp As Integer
        Dim ODia As Integer
        Dim OPul As Integer
        ''' <summary>
        ''' As with the K group, OSys, OMap and ODP are recomputed from OPp, ODia and OPul on every
        ''' insert and update.
        ''' </summary>
        Dim OSys As Integer
        Dim OMap As Integer
        Dim ODP As Single
        Dim OError As String
        Dim OEcode As Integer
        Dim KODataID As Long
        ''' <summary>
        ''' InsertRecord and UpdateRecord never send CreateDateTime; PutData stamps it, and both
        ''' update methods stamp UpdateDateTime with Now.
        ''' </summary>
        Dim CreateDateTime As Date  'データ作成日時
        Dim UpdateDateTime As Date  'データ更新日時
    End Structure
    '----- End of Meassub table related definition ------

    '　メンバー変数定義
    Private sqlConn As New OleDbConnection()    'SQL DB Connection
    ''' <summary>
    ''' Set by CreateRecordSet and used by every column property, Read, HasRows, FieldCount and
    ''' CloseReader; it is Nothing until CreateRecordSet succeeds.
    ''' </summary>
    Private sqlDr As OleDbDataReader        'db reader

    '　プロパティ変数定義
    Public ReadOnly Property ID() As Long
        Get
            ' Each getter concatenates the column value onto an empty string and lets VB convert
            ' the text to the property type; a DBNull column therefore becomes an empty string,
            ' which works for String properties but throws for Long, Integer, Single, Date and
            ' Boolean ones. Read must have positioned the reader on a row first.
            ID = "" & sqlDr.Item("ID")
        End Get
    End Property

    Public ReadOnly Property MeasureID() As Long
        Get
            MeasureID = "" & sqlDr.Item("MeasureID")
        End Get
    End Property

    Public ReadOnly Property MeasDateTime() As Date
        Get
            ' The date travels through its string form, so converting it back depends on the
            ' current culture's date format.
            MeasDateTime = "" & sqlDr.Item("MeasDateTime")
        End Get
    End Property

    Public ReadOnly Property [Exclude]() As Boolean
        Get
            ' A Boolean column becomes "True" or "False" text, which converts back to the same
            ' Boolean.
            [Exclude] = "" & sqlDr.Item("Exclude")
        End Get
    End Property

    Public ReadOnly Property Sleep() As Boolean
        Get
            Sleep = "" & sqlDr.Item("Sleep")
        End Get
    End Property

    Public ReadOnly Property Manual() As Boolean
        Get
            Manual = "" & sqlDr.Item("Manual")
        End Get
    End Property

    Public ReadOnly Property DataID() As String
        Get
            DataID = "" & sqlDr.Item("DataID")
        End Get
    End Property

    Public ReadOnly Property [Comment]() As String
        Get
            Comment = "" & sqlDr.Item("Comment")
        End Get
    End Property

    Public ReadOnly Property KorO() As Integer
        Get
            KorO = "" & sqlDr.Item("KorO")
        End Get
    End Property

    Public ReadOnly Property KPp() As Integer
        Get
            KPp = "" & sqlDr.Item("KPp")
        End Get
    End Property

    Public ReadOnly Property KDia() As Integer
        Get
            KDia = "" & sqlDr.Item("KDia")
        End Get
    End Property

    Public ReadOnly Property KPul() As Integer
        Get
            KPul = "" & sqlDr.Item("KPul")
        End Get
    End Property

    Public ReadOnly Property KSys() As Integer
        Get
            KSys = "" & sqlDr.Item("KSys")
        End Get
    End Property

    Public ReadOnly Property KMap() As Integer
        Get
            KMap = "" & sqlDr.Item("KMap")
        End Get
    End Property

    Public ReadOnly Property KDP() As Single
        Get
            KDP = "" & sqlDr.Item("KDP")
        End Get
    End Property

    Public ReadOnly Property KError() As String
        Get
            KError = "" & sqlDr.Item("KError")
        End Get
    End Property

    Public ReadOnly Property KEcode() As Integer
        Get
            KEcode = "" & sqlDr.Item("KEcode")
        End Get
    End Property

    Public ReadOnly Property OPp() As Integer
        Get
            OPp = "" & sqlDr.Item("OPp")
        End Get
    End Property

    Public ReadOnly Property ODia() As Integer
        Get
            ODia = "" & sqlDr.Item("ODia")
        End Get
    End Property

    Public ReadOnly Property OPul() As Integer
        Get
            OPul = "" & sqlDr.Item("OPul")
        End Get
    End Property

    Public ReadOnly Property OSys() As Integer
        Get
            OSys = "" & sqlDr.Item("OSys")
        End Get
    End Property

    Public ReadOnly Property OMap() As Integer
        Get
            OMap = "" & sqlDr.Item("OMap")
        End Get
    End Property

    Public ReadOnly Property ODP() As Single
        Get
            ODP = "" & sqlDr.Item("ODP")
        End Get
    End Property

    Public ReadOnly Property OError() As String
        Get
            OError = "" & sqlDr.Item("OError")
        End Get
    End Property

    Public ReadOnly Property OEcode() As Integer
        Get
            OEcode = "" & sqlDr.Item("OEcode")
        End Get
    End Property

    Public ReadOnly Property KODataID() As Long
        Get
            KODataID = "" & sqlDr.Item("KODataID")
        End Get
    End Property

    Public ReadOnly Property CreateDateTime() As Date
        Get
            CreateDateTime = "" & sqlDr.Item("CreateDateTime")
        End Get
    End Property

    Public ReadOnly Property UpdateDateTime() As Date
        Get
            UpdateDateTime = "" & sqlDr.Item("UpdateDateTime")
        End Get
    End Property

    ''' <summary>
    ''' Code in the same assembly injects the shared connection here before calling anything else;
    ''' until then sqlConn is a new connection with no connection string.
    ''' </summary>
    Friend WriteOnly Property sqlCn() As OleDbConnection
        Set(ByVal Value As OleDbConnection)
            sqlConn = Value
        End Set
    End Property

    ''' <summary>
    ''' For SELECT * this counts every column of MeasSub.
    ''' </summary>
    Public ReadOnly Property FieldCount() As Integer
        Get
            FieldCount = sqlDr.FieldCount()
        End Get
    End Property

    Public ReadOnly Property HasRows() As Boolean
        Get
            ' A closed reader reports False instead of raising, so HasRows can be checked after
            ' CloseReader; if CreateRecordSet never ran, sqlDr is Nothing and this line throws.
            If (sqlDr.IsClosed()) Then
                HasRows = False
            Else
                HasRows = sqlDr.HasRows()
            End If
        End Get
    End Property

    '------ End of property definition ------

    '------ Start of method definition ------
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean
        ' Opens a reader on SELECT * plus sCondition and keeps it in sqlDr for Read and the
        ' properties; it stays open until CloseReader.
        Dim cmd As OleDbCommand = Nothing
        Try
            ' sCondition is appended after a space; an empty condition reads the whole table.
            cmd = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            sqlDr = cmd.ExecuteReader()
        Catch ex As Exception
            ' Every catch in the class follows this shape: the message goes to sErr and to
            ' WriteLogFile tagged with table and method name, and the method returns False.
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "CreateRecordSet:" & ex.Message)
            Return False
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
            End If
        End Try
        Return True
    End Function

    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            ' If CreateRecordSet never succeeded, sqlDr is Nothing and the resulting exception is
            ' reported through sErr.
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "CloseReader:" & ex.Message)
            Return False
        End Try
        Return True
    End Function

    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            ' True means a row is now current; False means either end of data or an error, and
            ' only a non-empty sErr tells them apart.
            Return sqlDr.Read()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "Read:" & ex.Message)
            Return False
        End Try
    End Function

    Public Function InsertRecord(ByVal tData As tMeasSub, Optional ByRef sErr As String = "") As Boolean

        Dim cmd As OleDbCommand = Nothing
        Dim sSql As String = ""
        Try
            ' Example: KPp 40, KDia 80, KPul 72 gives KSys 120, KMap Fix(80 + 13.33) = 93, and KDP
            ' Fix(120 * 72 / 100) = Fix(86.4) = 86, divided by 10 = 8.6. Fix truncates toward zero
            ' instead of rounding. tData is a structure passed ByVal, so these values reach only
            ' the statement, not the caller's copy.
            tData.KSys = tData.KPp + tData.KDia
            tData.KMap = VB.Fix(tData.KDia + (tData.KPp / 3))
            tData.KDP = VB.Fix((tData.KPp + tData.KDia) * tData.KPul / 100.0#) / 10

            ' The O group uses the same formulas on OPp, ODia and OPul.
            tData.OSys = tData.OPp + tData.ODia
            tData.OMap = VB.Fix(tData.ODia + (tData.OPp / 3))
            tData.ODP = VB.Fix((tData.OPp + tData.ODia) * tData.OPul / 100.0#) / 10

            '  -------------------------------------------------------------------------------------
            '    SQL文生成
            ' -------------------------------------------------------------------------------------
            Dim values() As Object = {tData.MeasureID, _
                    tData.MeasDateTime, _
                    tData.Exclude, _
                    tData.Sleep, _
                    tData.Manual, _
                    tData.DataID, _
                    tData.Comment, _
                    tData.KorO, _
                    tData.KPp, _
                    tData.KDia, _
                    tData.KPul, _
                    tData.KSys, _
                    tData.KMap, _
                    tData.KDP, _
                    tData.KError, _
                    tData.KEcode, _
                    tData.OPp, _
                    tData.ODia, _
                    tData.OPul, _
                    tData.OSys, _
                    tData.OMap, _
                    tData.ODP, _
                    tData.OError, _
                    tData.OEcode, _
                    tData.KODataID}

            sSql = InsertSQL
            ' One placeholder per value keeps the placeholder count equal to the 25 columns listed
            ' in InsertSQL.
            For Each v As Object In values
                sSql = sSql & "?,"
            Next


            '最後のカンマをスペースに展開
            If (Mid(sSql, sSql.Length, 1) = ",") Then
                ' Mid used as a statement overwrites the trailing comma in place, so "?,?,?,"
                ' becomes "?,?,? " before the closing parenthesis is added.
                Mid(sSql, sSql.Length, 1) = " "
            End If
            '閉じ括弧を追加
            sSql = sSql & ");"
            cmd = New OleDbCommand(sSql, sqlConn)
            ' Parameters are added in the values array order, which must match both the
            ' placeholders and the column list.
            For Each v As Object In values
                AddValueParameter(cmd, v)
            Next

            'SQL文の実行
            cmd.ExecuteNonQuery()        'SQL文の実行

       Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "InsertRecord:" & ex.Message)
            Return False
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' With sMeasureID Nothing, empty or blank, no WHERE is appended and the statement deletes
    ''' every row of MeasSub.
    ''' </summary>
    Public Function DeleteRecord(Optional ByVal sMeasureID As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim cmd As OleDbCommand = Nothing
        Dim sSql As String = ""
        Dim strWhere As String = ""
        Dim lstParam As New List(Of String)

        Try
            ' SQL文の生成
            If (sMeasureID <> Nothing) Then
                If (sMeasureID.Trim <> Nothing) Then
                    strWhere = strWhere & IIf(strWhere = "", "", " AND ") & _
                                "MeasureID = ?"
                    lstParam.Add(sMeasureID.Trim)
                End If
            End If

            sSql = DeleteSQL & IIf(strWhere = "", "", " WHERE " & strWhere)

            ' SQLコマンドオブジェクト
            cmd = New OleDbCommand(sSql, sqlConn)
            For Each sParam As String In lstParam
                ' CLng makes a non-numeric sMeasureID throw, which is caught and returned as False
                ' before anything is deleted.
                cmd.Parameters.AddWithValue("?", CLng(sParam))
            Next

            ' SQL文の実行
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "DeleteRecord:" & ex.Message)
            Return False
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes every column except ID and CreateDateTime to the rows matched by sID, sMeasureID or
    ''' both, joined with AND.
    ''' </summary>
    Public Function UpdateRecord(ByVal tData As tMeasSub, Optional ByVal sID As String = "", Optional ByVal sMeasureID As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim cmd As OleDbCommand = Nothing
        Dim sSql As String = ""
        Dim strWhere As String = ""
        Dim lstParam As New List(Of String)

        ' These run before the Try, so an exception here, such as an Integer overflow in the sums,
        ' reaches the caller instead of becoming False.
        tData.KSys = tData.KPp + tData.KDia
        tData.KMap = VB.Fix(tData.KDia + (tData.KPp / 3))
        tData.KDP = VB.Fix((tData.KPp + tData.KDia) * tData.KPul / 100.0#) / 10

        tData.OSys = tData.OPp + tData.ODia
        tData.OMap = VB.Fix(tData.ODia + (tData.OPp / 3))
        tData.ODP = VB.Fix((tData.OPp + tData.ODia) * tData.OPul / 100.0#) / 10


        ' Twenty-six values, the last being Now for UpdateDateTime, matching the twenty-six SET
        ' placeholders in order; key parameters are added after them to fill the WHERE
        ' placeholders.
        Dim values() As Object = {tData.MeasureID, _
                                tData.MeasDateTime, _
                                tData.Exclude, _
                                tData.Sleep, _
                                tData.Manual, _
                                tData.DataID, _
                                tData.Comment, _
                                tData.KorO, _
                                tData.KPp, _
                                tData.KDia, _
                                tData.KPul, _
                                tData.KSys, _
                                tData.KMap, _
                                tData.KDP, _
                                tData.KError, _
                                tData.KEcode, _
                                tData.OPp, _
                                tData.ODia, _
                                tData.OPul, _
                                tData.OSys, _
                                tData.OMap, _
                                tData.ODP, _
                                tData.OError, _
                                tData.OEcode, _
                                tData.KODataID, _
                                Now()}

        sSql = "UPDATE MeasSub SET MeasureID = ?, " & _
                                "MeasDateTime = ?, " & _
                                "Exclude	= ?, " & _
                                "Sleep = ?, " & _
                                "Manual = ?, " & _
                                "DataID = ?, " & _
                                "Comment = ?, " & _
                                "KorO = ?, " & _
                                "KPp	= ?, " & _
                                "KDia = ?, " & _
                                "KPul = ?, " & _
                                "KSys = ?, " & _
                                "KMap = ?, " & _
                                "KDP	= ?, " & _
                                "KError = ?, " & _
                                "KEcode = ?, " & _
                                "OPp	= ?, " & _
                                "ODia = ?, " & _
                                "OPul = ?, " & _
                                "OSys = ?, " & _
                                "OMap = ?, " & _
                                "ODP	= ?, " & _
                                "OError = ?, " & _
                                "OEcode = ?, " & _
                                "KODataID = ?, " & _
                                "UpdateDateTime = ?"

        ' 最後のカンマをスペースに展開
        If (Mid(sSql, sSql.Length, 1) = ",") Then
            Mid(sSql, sSql.Length, 1) = " "
        End If

        ' SQL文の生成    
        If Not (sID Is Nothing) Then
            If (sID.Trim <> "") Then
                strWhere = strWhere & "ID = ?"
                lstParam.Add(sID.Trim)
            End If
        End If

        If (sMeasureID <> Nothing) Then
            If (sMeasureID.Trim <> Nothing) Then
                strWhere = strWhere & IIf(strWhere = "", "", " AND ") & _
                            "MeasureID = ?"
                lstParam.Add(sMeasureID.Trim)
            End If
        End If

        Try
            ' If neither key was given, strWhere is empty and Mid raises an ArgumentException for
            ' a start position of 0, so the method returns False without updating anything.
            If Mid(strWhere, strWhere.Length, 1) = "," Then
                Mid(strWhere, strWhere.Length, 1) = " "
            End If

            sSql = sSql & IIf(strWhere = "", "", " WHERE " & strWhere)

            cmd = New OleDbCommand(sSql, sqlConn)
            For Each v As Object In values
                AddValueParameter(cmd, v)
            Next
            ' Key values pass through CLng, so a non-numeric key fails the whole call.
            For Each sParam As String In lstParam
                cmd.Parameters.AddWithValue("?", CLng(sParam))
            Next
            cmd.ExecuteNonQuery()               'SQL文の実行
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "UpdateRecord:" & ex.Message)
            Return False
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Nothing, such as an unset String field in tMeasSub, is sent as DBNull.Value so the column is
    ''' written as NULL.
    ''' </summary>
    Private Sub AddValueParameter(ByVal cmd As OleDbCommand, ByVal value As Object)
        Dim p As OleDbParameter = cmd.Parameters.AddWithValue("?", If(value Is Nothing, CObj(DBNull.Value), value))
        ' AddWithValue infers OleDbType.DBTimeStamp for a Date; this switches the parameter to
        ' OleDbType.Date.
        If (TypeOf value Is Date) Then
            p.OleDbType = OleDbType.Date
        End If
    End Sub

    ''' <summary>
    ''' Loads the matching rows into a DataSet, edits them and writes them back through
    ''' builder-generated UPDATE commands; unlike UpdateRecord, only rows returned by the select
    ''' change, and a selection with no rows still returns True.
    ''' </summary>
    Public Function UpdateRecord2(ByVal tData As tMeasSub, Optional ByVal sID As String = "", Optional ByVal sMeasureID As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim sSql, strWhere As String
        Dim dsMeasSub As New DataSet()
        Dim daMeasSub As OleDbDataAdapter
        Dim cbMeasSub As OleDbCommandBuilder
        Dim rowMeasSub As DataRow
        Dim lstParam As New List(Of String)

        strWhere = ""
        sSql = ""

        Try
            If Not (sID Is Nothing) Then
                If (sID.Trim <> "") Then
                    strWhere = strWhere & "ID = ?"
                    lstParam.Add(sID.Trim)
                End If
            End If

            If (sMeasureID <> Nothing) Then
                If (sMeasureID.Trim <> Nothing) Then
                    strWhere = strWhere & IIf(strWhere = "", "", " AND ") & _
                                "MeasureID = ?"
                    lstParam.Add(sMeasureID.Trim)
                End If
            End If

            ' As in UpdateRecord, an empty strWhere makes Mid throw here, so a call with no key
            ' returns False.
            If Mid(strWhere, strWhere.Length, 1) = "," Then
                Mid(strWhere, strWhere.Length, 1) = " "
            End If

            ' sSql begins with " WHERE ", which supplies the space needed when it is joined
            ' directly to SelectSQL below.
            sSql = sSql & IIf(strWhere = "", "", " WHERE " & strWhere)

            daMeasSub = New OleDbDataAdapter(SelectSQL & sSql, sqlConn)
            For Each sParam As String In lstParam
                daMeasSub.SelectCommand.Parameters.AddWithValue("?", CLng(sParam))
            Next
            daMeasSub.Fill(dsMeasSub, TBL_NAME)

            ' The builder attaches to the adapter and supplies the UPDATE command that Update
            ' uses; it needs the select to return a primary key or unique column.
            cbMeasSub = New OleDbCommandBuilder(daMeasSub)


            For Each rowMeasSub In dsMeasSub.Tables(TBL_NAME).Rows
                rowMeasSub.BeginEdit()
                rowMeasSub("MeasureID") = tData.MeasureID
                rowMeasSub("MeasDateTime") = tData.MeasDateTime                '計測日時
                rowMeasSub("Exclude") = tData.Exclude                           '除外フラグ
                rowMeasSub("Sleep") = tData.Sleep                             '睡眠フラグ
                rowMeasSub("Manual") = tData.Manual                            '手動計測フラグ
                rowMeasSub("DataID") = tData.DataID  'データID
                rowMeasSub("Comment") = tData.Comment   'コメント
                rowMeasSub("KorO") = tData.KorO
                rowMeasSub("KPp") = tData.KPp
                rowMeasSub("KDia") = tData.KDia
                rowMeasSub("KPul") = tData.KPul
                ' VB's / operator always divides in floating point, so 3.0# here gives the same
                ' KMap as / 3 in the other methods.
                rowMeasSub("KSys") = (tData.KPp + tData.KDia)
                rowMeasSub("KMap") = VB.Fix(tData.KDia + (tData.KPp / 3.0#))
                rowMeasSub("KDP") = VB.Fix((tData.KPp + tData.KDia) * tData.KPul / 100.0#) / 10
                rowMeasSub("KError") = tData.KError
                rowMeasSub("KEcode") = tData.KEcode
                rowMeasSub("OPp") = tData.OPp
                rowMeasSub("ODia") = tData.ODia
                rowMeasSub("OPul") = tData.OPul
                rowMeasSub("OSys") = (tData.OPp + tData.ODia)
                rowMeasSub("OMap") = VB.Fix(tData.ODia + (tData.OPp / 3.0#))
                rowMeasSub("ODP") = VB.Fix((tData.OPp + tData.ODia) * tData.OPul / 100.0#) / 10
                rowMeasSub("OError") = tData.OError
                rowMeasSub("OEcode") = tData.OEcode
                rowMeasSub("KODataID") = tData.KODataID
                ' CreateDateTime keeps its loaded value; only UpdateDateTime is stamped.
                rowMeasSub("UpdateDateTime") = Now()

                rowMeasSub.EndEdit()
            Next rowMeasSub

            ' Sends one UPDATE per row whose state is Modified.
            daMeasSub.Update(dsMeasSub, TBL_NAME)

        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "UpdateRecord2:" & ex.Message)
            Return False
        Finally
            dsMeasSub.Dispose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Fills tData with the rows matching sCondition and returns their count in lnCnt.
    ''' </summary>
    Public Function GetData(ByVal sCondition As String, ByRef tData() As tMeasSub, ByRef lnCnt As Long, Optional ByRef sErr As String = "") As Boolean
        Dim dsMeasSub As New DataSet()
        Dim daMeasSub As OleDbDataAdapter
        Dim cbMeasSub As OleDbCommandBuilder
        Dim rowMeasSub As DataRow
        Dim nCnt As Integer

        Try
            daMeasSub = New OleDbDataAdapter(SelectSQL & " " & sCondition, sqlConn)
            daMeasSub.Fill(dsMeasSub, TBL_NAME)

            cbMeasSub = New OleDbCommandBuilder(daMeasSub)

            For Each rowMeasSub In dsMeasSub.Tables(TBL_NAME).Rows

                ' The array grows by one element per row; after three rows tData has upper bound 2
                ' and lnCnt is 3. With no rows, tData stays as the caller passed it and lnCnt is
                ' 0.
                ReDim Preserve tData(nCnt)


                ' Same string-and-convert pattern as the reader properties: a NULL in a numeric,
                ' Date or Boolean column throws, and the catch returns False with the rows copied
                ' so far.
                tData(nCnt).ID = "" & rowMeasSub("ID")
                tData(nCnt).MeasureID = "" & rowMeasSub("MeasureID")
                tData(nCnt).MeasDateTime = "" & rowMeasSub("MeasDateTime")
                tData(nCnt).Exclude = "" & rowMeasSub("Exclude")
                tData(nCnt).Sleep = "" & rowMeasSub("Sleep")
                tData(nCnt).Manual = "" & rowMeasSub("Manual")
                tData(nCnt).DataID = "" & rowMeasSub("DataID")
                tData(nCnt).Comment = "" & rowMeasSub("Comment")
                tData(nCnt).KorO = "" & rowMeasSub("KorO")
                tData(nCnt).KPp = "" & rowMeasSub("KPp")
                tData(nCnt).KDia = "" & rowMeasSub("KDia")
                tData(nCnt).KPul = "" & rowMeasSub("KPul")
                tData(nCnt).KSys = "" & rowMeasSub("KSys")
                tData(nCnt).KMap = "" & rowMeasSub("KMap")
                tData(nCnt).KDP = "" & rowMeasSub("KDP")
                tData(nCnt).KError = "" & rowMeasSub("KError")
                tData(nCnt).KEcode = "" & rowMeasSub("KEcode")
                tData(nCnt).OPp = "" & rowMeasSub("OPp")
                tData(nCnt).ODia = "" & rowMeasSub("ODia")
                tData(nCnt).OPul = "" & rowMeasSub("OPul")
                tData(nCnt).OSys = "" & rowMeasSub("OSys")
                tData(nCnt).OMap = "" & rowMeasSub("OMap")
                tData(nCnt).ODP = "" & rowMeasSub("ODP")
                tData(nCnt).OError = "" & rowMeasSub("OError")
                tData(nCnt).OEcode = "" & rowMeasSub("OEcode")
                tData(nCnt).KODataID = "" & rowMeasSub("KODataID")
                tData(nCnt).CreateDateTime = "" & rowMeasSub("CreateDateTime")
                tData(nCnt).UpdateDateTime = "" & rowMeasSub("UpdateDateTime")
                nCnt = nCnt + 1

            Next rowMeasSub


        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "GetData:" & ex.Message)
            Return False
        Finally
            dsMeasSub.Dispose()
            ' Runs on success and failure alike, so after a failure lnCnt still counts the
            ' elements filled before the error.
            lnCnt = nCnt
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Inserts each element of tData as a new row, with one timestamp shared by the whole call.
    ''' </summary>
    Public Function PutData(ByRef tData() As tMeasSub, Optional ByRef sErr As String = "") As Boolean
        Dim dsMeasSub As New DataSet()
        Dim daMeasSub As OleDbDataAdapter
        Dim cbMeasSub As OleDbCommandBuilder
        Dim tbMeasSub As New DataTable
        Dim rowMeasSub As DataRow
        Dim nRow As Long
        Dim ldDateTime As DateTime

        ldDateTime = Now()

        Try
            ' Fill loads the whole table; those rows only give the DataTable its schema and the
            ' adapter its select for the command builder.
            daMeasSub = New OleDbDataAdapter(SelectSQL, sqlConn)
            daMeasSub.Fill(dsMeasSub, TBL_NAME)

            tbMeasSub = dsMeasSub.Tables(TBL_NAME)

            ' If tData is Nothing, LBound throws and the call returns False.
            For nRow = LBound(tData) To UBound(tData)
                rowMeasSub = tbMeasSub.NewRow()

                rowMeasSub("MeasureID") = tData(nRow).MeasureID
                rowMeasSub("MeasDateTime") = tData(nRow).MeasDateTime
                rowMeasSub("Exclude") = tData(nRow).Exclude
                rowMeasSub("Sleep") = tData(nRow).Sleep
                rowMeasSub("Manual") = tData(nRow).Manual
                rowMeasSub("DataID") = tData(nRow).DataID
                rowMeasSub("Comment") = tData(nRow).Comment
                rowMeasSub("KorO") = tData(nRow).KorO
                rowMeasSub("KPp") = tData(nRow).KPp
                rowMeasSub("KDia") = tData(nRow).KDia
                rowMeasSub("KPul") = tData(nRow).KPul
                rowMeasSub("KSys") = (tData(nRow).KPp + tData(nRow).KDia)
                rowMeasSub("KMap") = VB.Fix(tData(nRow).KDia + (tData(nRow).KPp / 3.0#))
                rowMeasSub("KDP") = VB.Fix((tData(nRow).KPp + tData(nRow).KDia) * tData(nRow).KPul / 100.0#) / 10
                rowMeasSub("KError") = tData(nRow).KError
                rowMeasSub("KEcode") = tData(nRow).KEcode
                rowMeasSub("OPp") = tData(nRow).OPp
                rowMeasSub("ODia") = tData(nRow).ODia
                rowMeasSub("OPul") = tData(nRow).OPul
                rowMeasSub("OSys") = (tData(nRow).OPp + tData(nRow).ODia)
                rowMeasSub("OMap") = VB.Fix(tData(nRow).ODia + (tData(nRow).OPp / 3.0#))
                rowMeasSub("ODP") = VB.Fix((tData(nRow).OPp + tData(nRow).ODia) * tData(nRow).OPul / 100.0#) / 10
                rowMeasSub("OError") = tData(nRow).OError
                rowMeasSub("OEcode") = tData(nRow).OEcode
                rowMeasSub("KODataID") = tData(nRow).KODataID
                ' ldDateTime is read once before the loop, so every row from one call gets the
                ' same create and update time.
                rowMeasSub("CreateDateTime") = ldDateTime
                rowMeasSub("UpdateDateTime") = ldDateTime

                ' Rows.Add marks the row Added, which makes Update issue an INSERT for it; rows
                ' loaded by Fill stay Unchanged and are not sent.
                tbMeasSub.Rows.Add(rowMeasSub)
            Next

            ' Creating the builder after the rows were added works because it generates the INSERT
            ' command when Update runs.
            cbMeasSub = New OleDbCommandBuilder(daMeasSub)


            ' Rows are inserted one by one with no transaction in this method, so a failure
            ' partway leaves earlier inserts in place and returns False.
            daMeasSub.Update(dsMeasSub, TBL_NAME)

        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:" & TBL_NAME & ":" & "PutData:" & ex.Message)
            Return False
        Finally
            dsMeasSub.Dispose()
        End Try
        Return True
    End Function
End Class
