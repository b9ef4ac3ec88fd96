Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Public Class clsMeasCondition

	''' <summary>
	''' One row of the MeasCondition table. Its fields carry the same names as the columns, apart
	''' from MaxRate, whose column is MAXRate. InsertRecord, UpdateRecord and UpdateRecord2 do not
	''' write ID, CreateDateTime or UpdateDateTime from this structure. GetData fills every field
	''' from the row it reads.
	''' </summary>
	Public Structure tMeasCondition
		Dim ID As Long
		Dim PatientID As Long
		Dim RecorderType As String
		Dim LendDateTime As Date
        Dim RecorderSN As String
		Dim Display As Boolean
		Dim DataID As String
		Dim IntervalMode As Integer
		Dim Sleep As Integer
		Dim Start1 As Date
		Dim Interval1 As Integer
		Dim Start2 As Date
		Dim Interval2 As Integer
		Dim Start3 As Date
		Dim Interval3 As Integer
		Dim Start4 As Date
		Dim Interval4 As Integer
		Dim Start5 As Date
		Dim Interval5 As Integer
		Dim Start6 As Date
		Dim Interval6 As Integer
		Dim EndTime As Date
		Dim Buzzer As Boolean
        Dim FirstRate As String
        Dim MaxRate As String
        Dim CreateDateTime As Date
        Dim UpdateDateTime As Date
	End Structure

	Private Const SelectSQL As String = "SELECT * FROM MeasCondition"
	Private Const DeleteSQL As String = "DELETE FROM MeasCondition"
    ''' <summary>
    ''' The text ends at "VALUES (". InsertRecord appends the converted values directly after it and
    ''' then closes the statement with ");".
    ''' </summary>
    Private Const InsertSQL As String = "INSERT INTO MeasCondition(PatientID,RecorderType,LendDateTime,RecorderSN,Display,DataID,IntervalMode,Sleep,Start1,Interval1,Start2,Interval2,Start3,Interval3,Start4,Interval4,Start5,Interval5,Start6,Interval6,EndTime,Buzzer,FirstRate,MAXRate) VALUES ("
	Private Const UpdateSQL As String = "UPDATE MeasCondition SET "
	Private Const TBL_NAME As String = "MeasCondition"
	''' <summary>
	''' Every command in the class runs on this connection. It starts out as a new, unconfigured
	''' instance, so a caller has to assign one through sqlCn before calling any query method.
	''' ExecuteReader and ExecuteNonQuery also need that connection to be open.
	''' </summary>
	Private sqlConn As New OleDbConnection
	''' <summary>
	''' This is the one forward-only reader that CreateRecordSet opens. All the column properties,
	''' FieldCount, HasRows, Read and CloseReader work against it. Calling CreateRecordSet again
	''' swaps in a new reader, and CloseReader only closes the reader held at that moment.
	''' </summary>
	Private sqlDr As OleDbDataReader

	''' <summary>
	''' Every column property reads the current row of sqlDr, so the order must be CreateRecordSet
	''' and then Read returning True before any getter is used. Before CreateRecordSet, sqlDr is
	''' Nothing and the getter throws. Each getter concatenates the field into a string and then
	''' lets late-bound conversion, allowed by Option Strict Off, turn it into the declared type.
	''' Text that does not convert to that type raises an exception from the getter.
	''' </summary>
	Public ReadOnly Property ID() As Long
	    Get
	        ID = Nothing & sqlDr.Item("ID")
	    End Get
	End Property

	Public ReadOnly Property PatientID() As Long
	    Get
	        PatientID = Nothing & sqlDr.Item("PatientID")
	    End Get
	End Property

	Public ReadOnly Property RecorderType() As String
	    Get
	        RecorderType = Nothing & sqlDr.Item("RecorderType")
	    End Get
	End Property

	Public ReadOnly Property LendDateTime() As Date
	    Get
	        LendDateTime = Nothing & sqlDr.Item("LendDateTime")
	    End Get
	End Property

    Public ReadOnly Property RecorderSN() As String
        Get
            RecorderSN = Nothing & sqlDr.Item("RecorderSN")
        End Get
    End Property

	Public ReadOnly Property Display() As Boolean
	    Get
	        Display = Nothing & sqlDr.Item("Display")
	    End Get
	End Property

	Public ReadOnly Property DataID() As String
	    Get
	        DataID = Nothing & sqlDr.Item("DataID")
	    End Get
	End Property

	Public ReadOnly Property IntervalMode() As Integer
	    Get
	        IntervalMode = Nothing & sqlDr.Item("IntervalMode")
	    End Get
	End Property

	Public ReadOnly Property Sleep() As Long
	    Get
	        Sleep = Nothing & sqlDr.Item("Sleep")
	    End Get
	End Property

	Public ReadOnly Property Start1() As Date
	    Get
	        Start1 = Nothing & sqlDr.Item("Start1")
	    End Get
	End Property

	Public ReadOnly Property Start2() As Date
	    Get
	        Start2 = Nothing & sqlDr.Item("Start2")
	    End Get
	End Property

	Public ReadOnly Property Start3() As Date
	    Get
	        Start3 = Nothing & sqlDr.Item("Start3")
	    End Get
	End Property

	Public ReadOnly Property Start4() As Date
	    Get
	        Start4 = Nothing & sqlDr.Item("Start4")
	    End Get
	End Property

	Public ReadOnly Property Start5() As Date
	    Get
	        Start5 = Nothing & sqlDr.Item("Start5")
	    End Get
	End Property

	Public ReadOnly Property Start6() As Date
	    Get
	        Start6 = Nothing & sqlDr.Item("Start6")
	    End Get
	End Property

    Public ReadOnly Property Interval1() As Integer
        Get
            Interval1 = Nothing & sqlDr.Item("Interval1")
        End Get
    End Property

    Public ReadOnly Property Interval2() As Integer
        Get
            Interval2 = Nothing & sqlDr.Item("Interval2")
        End Get
    End Property

    Public ReadOnly Property Interval3() As Integer
        Get
            Interval3 = Nothing & sqlDr.Item("Interval3")
        End Get
    End Property

    Public ReadOnly Property Interval4() As Integer
        Get
            Interval4 = Nothing & sqlDr.Item("Interval4")
        End Get
    End Property

    Public ReadOnly Property Interval5() As Integer
        Get
            Interval5 = Nothing & sqlDr.Item("Interval5")
        End Get
    End Property

    Public ReadOnly Property Interval6() As Integer
        Get
            Interval6 = Nothing & sqlDr.Item("Interval6")
        End Get
    End Property

	Public ReadOnly Property EndTime() As Date
	    Get
	        EndTime = Nothing & sqlDr.Item("EndTime")
	    End Get
	End Property

    Public ReadOnly Property Buzzer() As Boolean
        Get
            Buzzer = Nothing & sqlDr.Item("Buzzer")
        End Get
    End Property

    Public ReadOnly Property FirstRate() As String
        Get
            FirstRate = Nothing & sqlDr.Item("FirstRate")
        End Get
    End Property

    ''' <summary>
    ''' The property is named MaxRate, but the field is read from the column spelled MAXRate.
    ''' </summary>
    Public ReadOnly Property MaxRate() As String
        Get
            MaxRate = Nothing & sqlDr.Item("MAXRate")
        End Get
    End Property

	Public ReadOnly Property CreateDateTime() As Date
	    Get
	        CreateDateTime = Nothing & sqlDr.Item("CreateDateTime")
	    End Get
	End Property

	Public ReadOnly Property UpdateDateTime() As Date
	    Get
	        UpdateDateTime = Nothing & sqlDr.Item("UpdateDateTime")
	    End Get
	End Property

	''' <summary>
	''' This is write-only. It replaces the shared connection used by every later call, and nothing
	''' in the class reads it back.
	''' </summary>
	Friend WriteOnly Property sqlCn() As OleDbConnection
	    Set(ByVal Value As OleDbConnection)
			sqlConn = Value
		End Set
	End Property

    Public ReadOnly Property FieldCount() As Integer
        Get
            FieldCount = sqlDr.FieldCount
        End Get
    End Property

    ''' <summary>
    ''' A closed reader is checked first. After CloseReader the property returns False without
    ''' querying the closed reader.
    ''' </summary>
    Public ReadOnly Property HasRows() As Boolean
        Get
            If sqlDr.IsClosed Then
                HasRows = False
            Else
                HasRows = sqlDr.HasRows
            End If
        End Get
    End Property

    ''' <summary>
    ''' This opens sqlDr for row-by-row access through Read and the column properties. sCondition is
    ''' appended after a single space, so it has to be a complete SQL tail such as "WHERE PatientID
    ''' = 5 ORDER BY ID". That produces "SELECT * FROM MeasCondition WHERE PatientID = 5 ORDER BY
    ''' ID". An empty sCondition selects every row. On failure the message goes into sErr, is
    ''' logged, and the method returns False.
    ''' </summary>
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean

        Dim SelCmd As OleDbCommand = Nothing

        Try
            SelCmd = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            sqlDr = SelCmd.ExecuteReader()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasCondition:CreateRecordSet:" & ex.Message)
            Return False
        Finally
            ' The command is disposed here, but the reader it returned is kept in sqlDr and left
            ' open for the caller.
            If Not IsNothing(SelCmd) Then
                SelCmd.Dispose()
            End If
        End Try
        Return True
    End Function

	''' <summary>
	''' This closes the reader opened by CreateRecordSet. If no reader was ever opened, the call on
	''' Nothing throws, and the method reports that through sErr and returns False.
	''' </summary>
	Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
	    Try
	        sqlDr.Close()
	    Catch ex As Exception
	        sErr = ex.Message
	        WriteLogFile("Err:MeasCondition:CloseReader:" & ex.Message)
	        Return False
	    End Try
	    Return True
	End Function

	''' <summary>
	''' The method advances sqlDr one row. It returns False both when the rows are exhausted and
	''' when an error occurs, and only a non-empty sErr tells the two cases apart.
	''' </summary>
	Public Function Read(Optional ByRef sErr As String = "") As Boolean
	    Try
	        Read = sqlDr.Read
	    Catch ex As Exception
	        sErr = ex.Message
	        WriteLogFile("Err:MeasCondition:Read:" & ex.Message)
	        Read = False
	    End Try
	End Function

    ''' <summary>
    ''' This adds one row from tData. ID, CreateDateTime and UpdateDateTime are left out of the
    ''' column list, so the values tData holds for them are ignored.
    ''' </summary>
    Public Function InsertRecord(ByVal tData As tMeasCondition, Optional ByRef sErr As String = "") As Boolean

        Dim InsCmd As OleDbCommand = Nothing
        Dim sSql As String = ""

        Try
            ' The 24 converted values are joined with no separator of their own. The column list
            ' therefore depends on each ChgObjToSqlStr piece bringing its own trailing comma, and
            ' the trailing-comma check below relies on the same thing.
            sSql = InsertSQL & ChgObjToSqlStr(tData.PatientID) & ChgObjToSqlStr(tData.RecorderType) & ChgObjToSqlStr(tData.LendDateTime) & ChgObjToSqlStr(tData.RecorderSN) & ChgObjToSqlStr(tData.Display) & ChgObjToSqlStr(tData.DataID) & ChgObjToSqlStr(tData.IntervalMode) & ChgObjToSqlStr(tData.Sleep) & ChgObjToSqlStr(tData.Start1) & ChgObjToSqlStr(tData.Interval1) & ChgObjToSqlStr(tData.Start2) & ChgObjToSqlStr(tData.Interval2) & ChgObjToSqlStr(tData.Start3) & ChgObjToSqlStr(tData.Interval3) & ChgObjToSqlStr(tData.Start4) & ChgObjToSqlStr(tData.Interval4) & ChgObjToSqlStr(tData.Start5) & ChgObjToSqlStr(tData.Interval5) & ChgObjToSqlStr(tData.Start6) & ChgObjToSqlStr(tData.Interval6) & ChgObjToSqlStr(tData.EndTime) & ChgObjToSqlStr(tData.Buzzer) & ChgObjToSqlStr(tData.FirstRate) & ChgObjToSqlStr(tData.MaxRate)
            ' If the last character is a comma, the Mid statement overwrites it in place with a
            ' space. Otherwise ");" would follow a dangling comma.
            If Mid(sSql, sSql.Length, 1) = "," Then
                Mid(sSql, sSql.Length, 1) = " "
            End If
            sSql = sSql & ");"
            InsCmd = New OleDbCommand(sSql, sqlConn)
            InsCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasCondition:InsertRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(InsCmd) Then
                InsCmd.Dispose()
            End If
        End Try
        Return True
    End Function

	''' <summary>
	''' This deletes rows matching the given ID and/or PatientID, joined with AND. For example, sID
	''' " 12 " and sPatientID "3" produce "DELETE FROM MeasCondition WHERE ID = 12 AND PatientID =
	''' 3". When both are empty or blank, no WHERE is added and every row in the table is deleted.
	''' </summary>
	Public Function DeleteRecord(Optional ByVal sID As String = "", Optional ByVal sPatientID As String = "", Optional ByRef sErr As String = "") As Boolean

	    Dim DelCmd As OleDbCommand = Nothing
        Dim sSql As String = ""
        Dim sWhere As String = ""

        Try
            If sID <> vbNullString AndAlso sID.Trim <> vbNullString Then
                ' CLng turns the trimmed text into a number. Non-numeric text throws, so the
                ' method logs the error and returns False before anything is run.
                sWhere = sWhere & "ID = " & CLng(sID.Trim)
            End If
            If sPatientID <> vbNullString AndAlso sPatientID.Trim <> vbNullString Then
                sWhere = sWhere & IIf(sWhere = "", "", " AND ") & "PatientID = " & CLng(sPatientID.Trim)
            End If

            sSql = DeleteSQL & IIf(sWhere = "", "", " WHERE " & sWhere)
            DelCmd = New OleDbCommand(sSql, sqlConn)
            DelCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasCondition:DeleteRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(DelCmd) Then
                DelCmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' This rewrites every column except ID, CreateDateTime and UpdateDateTime in each row matched
    ''' by the optional ID, PatientID and RecorderType filters. With all three filters empty, every
    ''' row in the table is updated.
    ''' </summary>
    Public Function UpdateRecord(ByVal tData As tMeasCondition, Optional ByVal sID As String = "", Optional ByVal sPatientID As String = "", Optional ByVal sRecorderType As String = "", Optional ByRef sErr As String = "") As Boolean

        Dim UpdCmd As OleDbCommand = Nothing
        Dim sSql As String = ""
        Dim sWhere As String = ""

        ' This SET list is built before the Try. An exception raised while converting a value is
        ' not logged or placed in sErr; it goes straight to the caller. As with InsertRecord, each
        ' converted value is expected to supply its own separating comma.
        sSql = UpdateSQL & "PatientID = " & ChgObjToSqlStr(tData.PatientID) & "RecorderType = " & ChgObjToSqlStr(tData.RecorderType) & "LendDateTime = " & ChgObjToSqlStr(tData.LendDateTime) & "RecorderSN = " & ChgObjToSqlStr(tData.RecorderSN) & "Display = " & ChgObjToSqlStr(tData.Display) & "DataID = " & ChgObjToSqlStr(tData.DataID) & "IntervalMode = " & ChgObjToSqlStr(tData.IntervalMode) & "Sleep = " & ChgObjToSqlStr(tData.Sleep) & "Start1 = " & ChgObjToSqlStr(tData.Start1) & "Interval1 = " & ChgObjToSqlStr(tData.Interval1) & "Start2 = " & ChgObjToSqlStr(tData.Start2) & "Interval2 = " & ChgObjToSqlStr(tData.Interval2) & "Start3 = " & ChgObjToSqlStr(tData.Start3) & "Interval3 = " & ChgObjToSqlStr(tData.Interval3) & "Start4 = " & ChgObjToSqlStr(tData.Start4) & "Interval4 = " & ChgObjToSqlStr(tData.Interval4) & "Start5 = " & ChgObjToSqlStr(tData.Start5) & "Interval5 = " & ChgObjToSqlStr(tData.Interval5) & "Start6 = " & ChgObjToSqlStr(tData.Start6) & "Interval6 = " & ChgObjToSqlStr(tData.Interval6) & "EndTime = " & ChgObjToSqlStr(tData.EndTime) & "Buzzer = " & ChgObjToSqlStr(tData.Buzzer) & "FirstRate = " & ChgObjToSqlStr(tData.FirstRate) & "MaxRate = " & ChgObjToSqlStr(tData.MaxRate)
        If Mid(sSql, sSql.Length, 1) = "," Then
            Mid(sSql, sSql.Length, 1) = " "
        End If

        Try
            If sID <> vbNullString AndAlso sID.Trim <> vbNullString Then
                sWhere = sWhere & "ID = " & CLng(sID.Trim)
            End If
            If sPatientID <> vbNullString AndAlso sPatientID.Trim <> vbNullString Then
                sWhere = sWhere & IIf(sWhere = "", "", " AND ") & "PatientID = " & CLng(sPatientID.Trim)
            End If
            If sRecorderType <> vbNullString AndAlso sRecorderType.Trim <> vbNullString Then
                ' Single quotes in the recorder type are doubled so that the text stays inside the
                ' quoted SQL literal. For example, O'B becomes 'O''B'.
                sWhere = sWhere & IIf(sWhere = "", "", " AND ") & "RecorderType = '" & Replace(sRecorderType.Trim, "'", "''") & "'"
            End If

            ' The WHERE clause follows the SET list. The trailing comma was already blanked above,
            ' so for example "... MaxRate = x  WHERE ID = 4" is left valid.
            sSql = sSql & IIf(sWhere = "", "", " WHERE " & sWhere)

            UpdCmd = New OleDbCommand(sSql, sqlConn)
            UpdCmd.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasCondition:UpdateRecord:" & ex.Message)
            Return False
        Finally
            If Not IsNothing(UpdCmd) Then
                UpdCmd.Dispose()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' This does the same update as UpdateRecord but through a DataSet and the adapter. It loads
    ''' the matching rows, edits them in memory and writes them back. Unlike UpdateRecord, it also
    ''' stamps UpdateDateTime with the current time on each row. If no row matches, nothing is
    ''' written and the method still returns True.
    ''' </summary>
    Public Function UpdateRecord2(ByVal tData As tMeasCondition, Optional ByVal sID As String = "", Optional ByVal sPatientID As String = "", Optional ByVal sRecorderType As String = "", Optional ByRef sErr As String = "") As Boolean

        Dim sWhere As String = ""
        Dim sSql As String = ""
        Dim drUpd As DataRow
        Dim dsUpdSet As DataSet = New DataSet
        Try
            If sID <> vbNullString AndAlso sID.Trim <> vbNullString Then
                sWhere = sWhere & "ID = " & CLng(sID.Trim)
            End If
            If sPatientID <> vbNullString AndAlso sPatientID.Trim <> vbNullString Then
                sWhere = sWhere & IIf(sWhere = "", "", " AND ") & "PatientID = " & CLng(sPatientID.Trim)
            End If
            If sRecorderType <> vbNullString AndAlso sRecorderType.Trim <> vbNullString Then
                sWhere = sWhere & IIf(sWhere = "", "", " AND ") & "RecorderType = '" & Replace(sRecorderType.Trim, "'", "''") & "'"
            End If

            ' sSql starts out empty, so it holds only the WHERE part. Its leading space lets it be
            ' appended directly to SelectSQL, giving for example "SELECT * FROM MeasCondition
            ' WHERE PatientID = 7". With no filters it is empty and every row is loaded.
            sSql = sSql & IIf(sWhere = "", "", " WHERE " & sWhere)

            Dim daView As New OleDbDataAdapter(SelectSQL & sSql, sqlConn)
            daView.Fill(dsUpdSet, TBL_NAME)

            ' Once attached, the command builder supplies the UPDATE command that daView.Update
            ' uses. It generates that command from the SELECT, so the table needs a key column
            ' returned by SELECT * for the write-back to work.
            Dim odcb As New OleDbCommandBuilder(daView)

            For Each drUpd In dsUpdSet.Tables(TBL_NAME).Rows
                ' BeginEdit and EndEdit group the assignments into a single edit. The row is left
                ' marked Modified, which is what daView.Update looks for when it sends changes.
                drUpd.BeginEdit()
                drUpd("PatientID") = tData.PatientID
                drUpd("RecorderType") = tData.RecorderType
                drUpd("LendDateTime") = tData.LendDateTime
                drUpd("RecorderSN") = tData.RecorderSN
                drUpd("Display") = tData.Display
                drUpd("DataID") = tData.DataID
                drUpd("IntervalMode") = tData.IntervalMode
                drUpd("Sleep") = tData.Sleep
                drUpd("Start1") = tData.Start1
                drUpd("Interval1") = tData.Interval1
                drUpd("Start2") = tData.Start2
                drUpd("Interval2") = tData.Interval2
                drUpd("Start3") = tData.Start3
                drUpd("Interval3") = tData.Interval3
                drUpd("Start4") = tData.Start4
                drUpd("Interval4") = tData.Interval4
                drUpd("Start5") = tData.Start5
                drUpd("Interval5") = tData.Interval5
                drUpd("Start6") = tData.Start6
                drUpd("Interval6") = tData.Interval6
                drUpd("EndTime") = tData.EndTime
                drUpd("Buzzer") = tData.Buzzer
                drUpd("FirstRate") = tData.FirstRate
                ' The value is written to the column spelled MAXRate, matching the name used by
                ' GetData.
                drUpd("MAXRate") = tData.MaxRate
                drUpd("UpdateDateTime") = Now
                drUpd.EndEdit()
            Next
            ' Only now are the changes sent to the database, one UPDATE for each modified row.
            ' Before this call the edits exist only in dsUpdSet.
            daView.Update(dsUpdSet, TBL_NAME)

        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasCondition:UpdateRecord2:" & ex.Message)
            Return False
        Finally
            dsUpdSet.Dispose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' This copies every row selected by sCondition (appended after a space, as in CreateRecordSet)
    ''' into tData, and sets lnCnt to the number of rows copied. When no rows are returned, tData is
    ''' not touched and keeps whatever array the caller passed in, while lnCnt becomes 0.
    ''' </summary>
    Public Function GetData(ByVal sCondition As String, ByRef tData() As tMeasCondition, ByRef lnCnt As Long, Optional ByRef sErr As String = "") As Boolean
        Dim drSelect As DataRow
        Dim dsGetSet As DataSet = New DataSet
        Dim odcb As OleDbCommandBuilder
        Dim daView As OleDbDataAdapter
        Dim lLoopCnt As Integer

        Try
            daView = New OleDbDataAdapter(SelectSQL & " " & sCondition, sqlConn)
            daView.Fill(dsGetSet, TBL_NAME)
            odcb = New OleDbCommandBuilder(daView)

            For Each drSelect In dsGetSet.Tables(TBL_NAME).Rows

                ' The array grows by one element per row, keeping earlier rows. With 3 rows, tData
                ' ends up holding indices 0 to 2 and lnCnt is 3.
                ReDim Preserve tData(lLoopCnt)

                With tData(lLoopCnt)
                    ' The same concatenate-then-convert pattern as the column properties is used
                    ' here. A field that does not convert to the structure field's type throws,
                    ' which ends the loop and makes the method return False.
                    .ID = Nothing & drSelect.Item("ID")
				    .PatientID = Nothing & drSelect.Item("PatientID")
				    .RecorderType = Nothing & drSelect.Item("RecorderType")
				    .LendDateTime = Nothing & drSelect.Item("LendDateTime")
				    .RecorderSN = Nothing & drSelect.Item("RecorderSN")
				    .Display = Nothing & drSelect.Item("Display")
				    .DataID = Nothing & drSelect.Item("DataID")
				    .IntervalMode = Nothing & drSelect.Item("IntervalMode")
				    .Sleep = Nothing & drSelect.Item("Sleep")
				    .Start1 = Nothing & drSelect.Item("Start1")
				    .Interval1 = Nothing & drSelect.Item("Interval1")
				    .Start2 = Nothing & drSelect.Item("Start2")
				    .Interval2 = Nothing & drSelect.Item("Interval2")
				    .Start3 = Nothing & drSelect.Item("Start3")
				    .Interval3 = Nothing & drSelect.Item("Interval3")
				    .Start4 = Nothing & drSelect.Item("Start4")
				    .Interval4 = Nothing & drSelect.Item("Interval4")
				    .Start5 = Nothing & drSelect.Item("Start5")
				    .Interval5 = Nothing & drSelect.Item("Interval5")
				    .Start6 = Nothing & drSelect.Item("Start6")
				    .Interval6 = Nothing & drSelect.Item("Interval6")
				    .EndTime = Nothing & drSelect.Item("EndTime")
				    .Buzzer = Nothing & drSelect.Item("Buzzer")
                    .FirstRate = Nothing & drSelect.Item("FirstRate")
                    .MaxRate = Nothing & drSelect.Item("MAXRate")
                    .CreateDateTime = Nothing & drSelect.Item("CreateDateTime")
                    .UpdateDateTime = Nothing & drSelect.Item("UpdateDateTime")
                End With

                ' The counter advances only after a row has been fully copied, so it always equals
                ' the number of complete entries in tData.
                lLoopCnt = lLoopCnt + 1
            Next

        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasCondition:GetData:" & ex.Message)
            Return False

        Finally
            dsGetSet.Dispose()

            ' This is set in Finally, so it runs on failure as well. After an error, lnCnt still
            ' reports how many rows were copied before the exception.
            lnCnt = lLoopCnt
        End Try
        Return True
    End Function

End Class
