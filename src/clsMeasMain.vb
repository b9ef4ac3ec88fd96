Option Explicit On 

Imports System
Imports System.Data.OleDb

''' <summary>
''' Gives access to the MeasMain table in two styles: a shared forward-only reader with per-column
''' properties, or whole rows copied to and from tMeasMain structures through commands and DataSets.
''' </summary>
Public Class clsMeasMain
    ''' <summary>
    ''' Holds one MeasMain row in memory. GetData fills every member, while InsertRecord,
    ''' UpdateRecord, UpdateRecord2 and PutData each write a different subset of members back; none
    ''' of them writes ID.
    ''' </summary>
    Public Structure tMeasMain
        Public ID As Long
        Public PatientID As Long
        Public MeasDateTime As Date
        Public MeasMach As String
        Public ModeCSV As String
        Public AnalyzeMode As Integer
        Public StartAll As Date
        Public PeriodAll As Long
        Public StartPart As Date
        Public PeriodPart As Long
        Public H1Amin As Integer
        Public H1Amax As Integer
        Public H2Amin As Integer
        Public H2Amax As Integer
        Public H1Pmin As Integer
        Public H1Pmax As Integer
        Public H2Pmin As Integer
        Public H2Pmax As Integer
        Public Val1A As Integer
        Public Val2A As Integer
        Public Val1P As Integer
        Public Val2P As Integer
        Public DataSelected As Boolean
        Public RiseTime As String
        Public BedTime As String
        Public FirstPrs As String
        Public CuffSize As String
        Public RecorderID As String
        Public BuzzerMode As Boolean
        Public DispMode As Boolean
        Public MeasMode As Integer
        Public LastSelected As Boolean
        Public CreateUserName As String
        Public UpdateUserName As String
        Public CreateDateTime As Date
        Public UpdateDateTime As Date
        Public Comment As String
    End Structure
    ''' <summary>
    ''' The SELECT text has no trailing space, so anything appended to it must start with a space,
    ''' as the " WHERE " built in UpdateRecord2 does.
    ''' </summary>
    Const SelectSQL = "SELECT * FROM MeasMain"
    Const DeleteSQL = "DELETE FROM MeasMain"
    ''' <summary>
    ''' Ends with "VALUES (" and names sixteen columns; InsertRecord appends exactly sixteen "?"
    ''' placeholders plus the closing parenthesis, so a column added here needs a placeholder and a
    ''' parameter in the same position.
    ''' </summary>
    Const InsertSQL = "INSERT INTO MeasMain " _
                    & "(PatientID,MeasDateTime,MeasMach,ModeCSV,StartAll,PeriodAll,StartPart,PeriodPart,DataSelected," _
                    & "RiseTime,BedTime,RecorderID,LastSelected,CreateUserName,UpdateUserName,Comment) VALUES ("
    ''' <summary>
    ''' Ends after "SET " so UpdateRecord can append its column assignments directly.
    ''' </summary>
    Const UpdateSQL = "UPDATE MeasMain SET "

    ''' <summary>
    ''' Used as the DataSet table key in Fill, Update and Tables(...), so the filled table is found
    ''' again under the same name.
    ''' </summary>
    Const TBL_NAME = "MeasMain"
    ''' <summary>
    ''' Connection used by every command and adapter here; New gives an empty one with no connection
    ''' string, so the real connection must be supplied through sqlCn before any query.
    ''' </summary>
    Private sqlConn As OleDbConnection
    ''' <summary>
    ''' Reader shared by CreateRecordSet, Read, CloseReader, HasRows, FieldCount and all the column
    ''' properties; they all refer to the row on which it currently sits.
    ''' </summary>
    Private sqlDr As OleDbDataReader
    Public Sub New()
        sqlConn = New OleDbConnection
    End Sub
    ''' <summary>
    ''' Each column property reads the reader's current row, so Read must have returned True first.
    ''' Concatenating with Nothing turns the value into text (a DBNull column becomes an empty
    ''' string), and that text is then converted implicitly to the property's type; a String
    ''' property therefore returns "" for a null column.
    ''' </summary>
    Public ReadOnly Property ID() As Long
        Get
            Return Nothing & sqlDr.Item("ID")
        End Get
    End Property
    Public ReadOnly Property PatientID() As Long
        Get
            Return Nothing & sqlDr.Item("PatientID")
        End Get
    End Property
    Public ReadOnly Property MeasDateTime() As Date
        Get
            Return Nothing & sqlDr.Item("MeasDateTime")
        End Get
    End Property
    Public ReadOnly Property MeasMach() As String
        Get
            Return Nothing & sqlDr.Item("MeasMach")
        End Get
    End Property
    Public ReadOnly Property ModeCSV() As String
        Get
            Return Nothing & sqlDr.Item("ModeCSV")
        End Get
    End Property
    Public ReadOnly Property AnalyzeMode() As Integer
        Get
            Return Nothing & sqlDr.Item("AnalyzeMode")
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other properties, the two start dates test for DBNull explicitly and return
    ''' Nothing, which for a Date is its default value (midnight, January 1 of year 1), instead of
    ''' passing the null through text.
    ''' </summary>
    Public ReadOnly Property StartAll() As Date
        Get
            StartAll = IIf(IsDBNull(sqlDr.Item("StartAll")) = True, Nothing, sqlDr.Item("StartAll"))
        End Get
    End Property
    Public ReadOnly Property PeriodAll() As Long
        Get
            Return Nothing & sqlDr.Item("PeriodAll")
        End Get
    End Property
    ''' <summary>
    ''' Same DBNull handling as StartAll.
    ''' </summary>
    Public ReadOnly Property StartPart() As Date
        Get
            StartPart = IIf(IsDBNull(sqlDr.Item("StartPart")) = True, Nothing, sqlDr.Item("StartPart"))
        End Get
    End Property
    Public ReadOnly Property PeriodPart() As Long
        Get
            Return Nothing & sqlDr.Item("PeriodPart")
        End Get
    End Property
    Public ReadOnly Property H1Amin() As Integer
        Get
            Return Nothing & sqlDr.Item("H1Amin")
        End Get
    End Property
    Public ReadOnly Property H1Amax() As Integer
        Get
            Return Nothing & sqlDr.Item("H1Amax")
        End Get
    End Property
    Public ReadOnly Property H2Amin() As Integer
        Get
            Return Nothing & sqlDr.Item("H2Amin")
        End Get
    End Property
    Public ReadOnly Property H2Amax() As Integer
        Get
            Return Nothing & sqlDr.Item("H2Amax")
        End Get
    End Property
    Public ReadOnly Property H1Pmin() As Integer
        Get
            Return Nothing & sqlDr.Item("H1Pmin")
        End Get
    End Property
    Public ReadOnly Property H1Pmax() As Integer
        Get
            Return Nothing & sqlDr.Item("H1Pmax")
        End Get
    End Property
    Public ReadOnly Property H2Pmin() As Integer
        Get
            Return Nothing & sqlDr.Item("H2Pmin")
        End Get
    End Property
    Public ReadOnly Property H2Pmax() As Integer
        Get
            Return Nothing & sqlDr.Item("H2Pmax")
        End Get
    End Property
    Public ReadOnly Property Val1A() As Integer
        Get
            Return Nothing & sqlDr.Item("Val1A")
        End Get
    End Property
    Public ReadOnly Property Val2A() As Integer
        Get
            Return Nothing & sqlDr.Item("Val2A")
        End Get
    End Property
    Public ReadOnly Property Val1P() As Integer
        Get
            Return Nothing & sqlDr.Item("Val1P")
        End Get
    End Property
    Public ReadOnly Property Val2P() As Integer
        Get
            Return Nothing & sqlDr.Item("Val2P")
        End Get
    End Property
    ''' <summary>
    ''' Boolean columns go through the same text round trip: the value becomes "True" or "False" and
    ''' is parsed back into a Boolean.
    ''' </summary>
    Public ReadOnly Property DataSelected() As Boolean
        Get
            Return Nothing & sqlDr.Item("DataSelected")
        End Get
    End Property
    Public ReadOnly Property RiseTime() As String
        Get
            Return Nothing & sqlDr.Item("RiseTime")
        End Get
    End Property
    Public ReadOnly Property BedTime() As String
        Get
            Return Nothing & sqlDr.Item("BedTime")
        End Get
    End Property
    Public ReadOnly Property FirstPrs() As String
        Get
            Return Nothing & sqlDr.Item("FirstPrs")
        End Get
    End Property
    Public ReadOnly Property CuffSize() As String
        Get
            Return Nothing & sqlDr.Item("CuffSize")
        End Get
    End Property
    Public ReadOnly Property RecorderID() As String
        Get
            Return Nothing & sqlDr.Item("RecorderID")
        End Get
    End Property
    Public ReadOnly Property BuzzerMode() As Boolean
        Get
            Return Nothing & sqlDr.Item("BuzzerMode")
        End Get
    End Property
    Public ReadOnly Property DispMode() As Boolean
        Get
            Return Nothing & sqlDr.Item("DispMode")
        End Get
    End Property
    Public ReadOnly Property MeasMode() As Integer
        Get
            Return Nothing & sqlDr.Item("MeasMode")
        End Get
    End Property
    Public ReadOnly Property LastSelected() As Boolean
        Get
            Return Nothing & sqlDr.Item("LastSelected")
        End Get
    End Property
    Public ReadOnly Property CreateUserName() As String
        Get
            Return Nothing & sqlDr.Item("CreateUserName")
        End Get
    End Property
    Public ReadOnly Property UpdateUserName() As String
        Get
            Return Nothing & sqlDr.Item("UpdateUserName")
        End Get
    End Property
    Public ReadOnly Property CreateDateTime() As Date
        Get
            Return Nothing & sqlDr.Item("CreateDateTime")
        End Get
    End Property
    Public ReadOnly Property UpdateDateTime() As Date
        Get
            Return Nothing & sqlDr.Item("UpdateDateTime")
        End Get
    End Property
    Public ReadOnly Property Comment() As String
        Get
            Return Nothing & sqlDr.Item("Comment")
        End Get
    End Property
    ''' <summary>
    ''' Friend and write-only, so only code in the same assembly can swap in the connection; the new
    ''' value replaces the one created in New.
    ''' </summary>
    Friend WriteOnly Property sqlCn() As OleDbConnection
        Set(ByVal value As OleDbConnection)
            sqlConn = value
        End Set
    End Property
    ''' <summary>
    ''' Valid only after CreateRecordSet has produced a reader; before that sqlDr is Nothing.
    ''' </summary>
    Public ReadOnly Property FieldCount() As Integer
        Get
            FieldCount = sqlDr.FieldCount
        End Get
    End Property
    Public ReadOnly Property HasRows() As Boolean
        Get
            ' A closed reader reports no rows here, so HasRows can still be asked after
            ' CloseReader; the reader's own HasRows may not be read once it is closed.
            ' CreateRecordSet must still have run at least once.
            If sqlDr.IsClosed = True Then
                Return False
            Else
                Return sqlDr.HasRows
            End If
        End Get
    End Property
    ''' <summary>
    ''' Opens the shared reader with sCondition appended verbatim after the table name, so it must
    ''' be a complete SQL tail; for example "WHERE PatientID = 3" gives "SELECT * FROM MeasMain
    ''' WHERE PatientID = 3". Like the other methods here, a failure returns False, puts the
    ''' exception message in sErr and logs it with an "Err:MeasMain:&lt;method&gt;:" prefix instead
    ''' of throwing.
    ''' </summary>
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim sqlComm As OleDbCommand = Nothing
        Try
            sqlComm = New OleDbCommand("SELECT * FROM MeasMain " & sCondition, sqlConn)
            ' ExecuteReader needs sqlConn to be open already. The reader then stays in sqlDr for
            ' Read and the properties until CloseReader.
            sqlDr = sqlComm.ExecuteReader
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:CreateRecordSet:" & ex.Message)
            Return False
        Finally
            If IsNothing(sqlComm) = False Then
                sqlComm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' After this, HasRows reports False until CreateRecordSet opens a new reader.
    ''' </summary>
    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            sqlDr.Close()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:CloseReader:" & ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns False both at the end of the rows and on an error, so a caller that must tell the
    ''' two apart has to check whether sErr was filled.
    ''' </summary>
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            Read = sqlDr.Read()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:Read:" & ex.Message)
            Read = False
        End Try
    End Function
    ''' <summary>
    ''' Inserts one row with the sixteen columns listed in InsertSQL, passed as positional OleDb
    ''' parameters. Columns outside that list, such as AnalyzeMode, the H and Val values, FirstPrs,
    ''' CuffSize and both date stamps, are not supplied by this statement.
    ''' </summary>
    Public Function InsertRecord(ByVal tData As tMeasMain, _
                                 Optional ByRef sErr As String = "") As Boolean
        Dim sqlComm As OleDbCommand = Nothing
        Dim cCmd As String = ""
        Try
            ' tData is passed by value, so forcing LastSelected to True here affects only the
            ' inserted row, not the caller's structure.
            tData.LastSelected = True
            cCmd = InsertSQL & "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?"
            cCmd = cCmd & ");"
            sqlComm = New OleDbCommand(cCmd, sqlConn)
            ' OleDb matches "?" placeholders by position, not by the names given here, so these
            ' calls must stay in the order of the column list in InsertSQL. String members pass
            ' through If(...,"") so that a Nothing string is sent as empty text.
            With sqlComm.Parameters
                .AddWithValue("@PatientID", tData.PatientID)
                .AddWithValue("@MeasDateTime", tData.MeasDateTime)
                .AddWithValue("@MeasMach", If(tData.MeasMach, ""))
                .AddWithValue("@ModeCSV", If(tData.ModeCSV, ""))
                ' Dates are sent as they are; a StartAll or StartPart that was never set holds the
                ' default Date value.
                .AddWithValue("@StartAll", tData.StartAll)
                .AddWithValue("@PeriodAll", tData.PeriodAll)
                .AddWithValue("@StartPart", tData.StartPart)
                .AddWithValue("@PeriodPart", tData.PeriodPart)
                .AddWithValue("@DataSelected", tData.DataSelected)
                .AddWithValue("@RiseTime", If(tData.RiseTime, ""))
                .AddWithValue("@BedTime", If(tData.BedTime, ""))
                .AddWithValue("@RecorderID", If(tData.RecorderID, ""))
                .AddWithValue("@LastSelected", tData.LastSelected)
                .AddWithValue("@CreateUserName", If(tData.CreateUserName, ""))
                .AddWithValue("@UpdateUserName", If(tData.UpdateUserName, ""))
                .AddWithValue("@Comment", If(tData.Comment, ""))
            End With
            sqlComm.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:InsertRecord:" & ex.Message)
            Return False
        Finally
            If IsNothing(sqlComm) = False Then
                sqlComm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Deletes the rows that match every non-empty criterion, joined with AND; with all three left
    ''' empty the statement has no WHERE clause and removes every row of MeasMain. Example: sID "7"
    ''' and sPatientID "12" give "DELETE FROM MeasMain WHERE ID = 7 AND PatientID = 12".
    ''' </summary>
    Public Function DeleteRecord(Optional ByVal sID As String = "", _
                                 Optional ByVal sPatientID As String = "", _
                                 Optional ByVal sMeasDateTime As String = "", _
                                 Optional ByRef sErr As String = "") As Boolean
        Dim sqlComm As OleDbCommand = Nothing
        Dim cCmd As String = ""
        Dim cCndt As String = ""
        Try
            ' Comparing a String with Nothing treats "" as equal, so the outer test skips empty
            ' text and the Trim test skips text that is only spaces. Val reads the leading number
            ' and drops the rest, so "15x" becomes 15 and "abc" becomes 0, and only a number
            ' reaches the SQL text.
            If sID <> Nothing Then
                If sID.Trim <> Nothing Then
                    cCndt = cCndt & "ID = " & Val(sID.Trim)
                End If
            End If
            If sPatientID <> Nothing Then
                If sPatientID.Trim <> Nothing Then
                    cCndt = cCndt & IIf(cCndt = "", "", " AND ") & "PatientID = " & Val(sPatientID.Trim)
                End If
            End If
            If sMeasDateTime <> Nothing Then
                ' Text that is not a date makes the method return False at once, with sErr left
                ' unset and nothing logged. This check comes before the Trim test, so "  " fails
                ' here as not a date.
                If IsDate(sMeasDateTime) = False Then Return False
                If sMeasDateTime.Trim <> Nothing Then
                    ' The parsed date is written into the SQL text through ChgObjToSqlStr rather
                    ' than passed as a parameter.
                    cCndt = cCndt & IIf(cCndt = "", "", " AND ") & "MeasDateTime = " & ChgObjToSqlStr(CType(sMeasDateTime, Date))
                End If
            End If

            cCmd = DeleteSQL & IIf(cCndt = "", "", " WHERE " & cCndt)
            If cCmd.EndsWith(",") Then Mid(cCmd, cCmd.Length, 1) = " "
            sqlComm = New OleDbCommand(cCmd, sqlConn)
            ' The count of affected rows is discarded, so a delete that matches nothing still
            ' returns True.
            sqlComm.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:DeleteRecord:" & ex.Message)
            Return False
        Finally
            If IsNothing(sqlComm) = False Then
                sqlComm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Overwrites thirty-four columns of every row that matches the criteria, which are built as in
    ''' DeleteRecord; with no criteria every row is updated. CreateUserName and CreateDateTime are
    ''' not in the SET list, so creation stamps are kept, and unlike InsertRecord the caller's
    ''' LastSelected is written as given.
    ''' </summary>
    Public Function UpdateRecord(ByVal tData As tMeasMain, _
                                 Optional ByVal sID As String = "", _
                                 Optional ByVal sPatientID As String = "", _
                                 Optional ByVal sMeasDateTime As String = "", _
                                 Optional ByRef sErr As String = "") As Boolean
        Dim sqlComm As OleDbCommand = Nothing
        Dim cCmd As String = ""
        Dim cCndt As String = ""
        ' Thirty-four placeholders, bound by position to the parameter calls below, whose order
        ' must match this list exactly.
        cCmd = UpdateSQL _
            & "PatientID = ?, MeasDateTime = ?, MeasMach = ?, ModeCSV = ?, AnalyzeMode = ?, " _
            & "StartAll = ?, PeriodAll = ?, StartPart = ?, PeriodPart = ?, " _
            & "H1Amin = ?, H1Amax = ?, H2Amin = ?, H2Amax = ?, " _
            & "H1Pmin = ?, H1Pmax = ?, H2Pmin = ?, H2Pmax = ?, " _
            & "Val1A = ?, Val2A = ?, Val1P = ?, Val2P = ?, " _
            & "DataSelected = ?, RiseTime = ?, BedTime = ?, FirstPrs = ?, CuffSize = ?, " _
            & "RecorderID = ?, BuzzerMode = ?, DispMode = ?, MeasMode = ?, LastSelected = ?, " _
            & "UpdateUserName = ?, UpdateDateTime = ?, Comment = ?"
        If Mid(cCmd, cCmd.Length, 1) = "," Then
            Mid(cCmd, cCmd.Length, 1) = " "
        End If
        If sID <> Nothing Then
            If sID.Trim <> Nothing Then
                cCndt = cCndt & "ID = " & Val(sID.Trim)
            End If
        End If
        If sPatientID <> Nothing Then
            If sPatientID.Trim <> Nothing Then
                cCndt = cCndt & IIf(cCndt = "", "", " AND ") & "PatientID = " & Val(sPatientID.Trim)
            End If
        End If
        If sMeasDateTime <> Nothing Then
            ' This check runs before the Try, so a value that is not a date returns False without
            ' logging and without touching sErr.
            If IsDate(sMeasDateTime) = False Then Return False
            If sMeasDateTime.Trim <> Nothing Then
                cCndt = cCndt & IIf(cCndt = "", "", " AND ") & "MeasDateTime = " & ChgObjToSqlStr(CType(sMeasDateTime, Date))
            End If
        End If
        ' The criteria are literal SQL text while the SET values are parameters, so every "?"
        ' marker stays in the SET part and positional binding is unaffected.
        cCmd = cCmd & IIf(cCndt = "", "", " WHERE " & cCndt)

        If Mid(cCmd, cCmd.Length, 1) = "," Then
            Mid(cCmd, cCmd.Length, 1) = " "
        End If
        Try
            sqlComm = New OleDbCommand(cCmd, sqlConn)
            With sqlComm.Parameters
                .AddWithValue("@PatientID", tData.PatientID)
                .AddWithValue("@MeasDateTime", tData.MeasDateTime)
                .AddWithValue("@MeasMach", If(tData.MeasMach, ""))
                .AddWithValue("@ModeCSV", If(tData.ModeCSV, ""))
                ' AnalyzeMode, the H and Val values, FirstPrs, CuffSize, BuzzerMode, DispMode and
                ' MeasMode are absent from InsertRecord, so after an insert they are set only
                ' here, in UpdateRecord2 or through PutData.
                .AddWithValue("@AnalyzeMode", tData.AnalyzeMode)
                .AddWithValue("@StartAll", tData.StartAll)
                .AddWithValue("@PeriodAll", tData.PeriodAll)
                .AddWithValue("@StartPart", tData.StartPart)
                .AddWithValue("@PeriodPart", tData.PeriodPart)
                .AddWithValue("@H1Amin", tData.H1Amin)
                .AddWithValue("@H1Amax", tData.H1Amax)
                .AddWithValue("@H2Amin", tData.H2Amin)
                .AddWithValue("@H2Amax", tData.H2Amax)
                .AddWithValue("@H1Pmin", tData.H1Pmin)
                .AddWithValue("@H1Pmax", tData.H1Pmax)
                .AddWithValue("@H2Pmin", tData.H2Pmin)
                .AddWithValue("@H2Pmax", tData.H2Pmax)
                .AddWithValue("@Val1A", tData.Val1A)
                .AddWithValue("@Val2A", tData.Val2A)
                .AddWithValue("@Val1P", tData.Val1P)
                .AddWithValue("@Val2P", tData.Val2P)
                .AddWithValue("@DataSelected", tData.DataSelected)
                .AddWithValue("@RiseTime", If(tData.RiseTime, ""))
                .AddWithValue("@BedTime", If(tData.BedTime, ""))
                .AddWithValue("@FirstPrs", If(tData.FirstPrs, ""))
                .AddWithValue("@CuffSize", If(tData.CuffSize, ""))
                .AddWithValue("@RecorderID", If(tData.RecorderID, ""))
                .AddWithValue("@BuzzerMode", tData.BuzzerMode)
                .AddWithValue("@DispMode", tData.DispMode)
                .AddWithValue("@MeasMode", tData.MeasMode)
                .AddWithValue("@LastSelected", tData.LastSelected)
                .AddWithValue("@UpdateUserName", If(tData.UpdateUserName, ""))
                ' UpdateDateTime always takes the local clock at execution; tData.UpdateDateTime
                ' is ignored.
                .AddWithValue("@UpdateDateTime", Now)
                .AddWithValue("@Comment", If(tData.Comment, ""))
            End With
            sqlComm.ExecuteNonQuery()
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:UpdateRecord:" & ex.Message)
            Return False
        Finally
            If IsNothing(sqlComm) = False Then
                sqlComm.Dispose()
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Performs the same update as UpdateRecord through a DataSet: the matching rows are loaded,
    ''' each is overwritten in memory from tData, and the adapter writes them back. Creating the
    ''' OleDbCommandBuilder attaches it to the adapter, which then derives the UPDATE from the
    ''' SELECT; that needs a primary key or unique column in the result. cb is never read again, but
    ''' creating it is what makes da.Update work.
    ''' </summary>
    Public Function UpdateRecord2(ByVal tData As tMeasMain, _
                                 Optional ByVal sID As String = "", _
                                 Optional ByVal sPatientID As String = "", _
                                 Optional ByVal sMeasDateTime As String = "", _
                                 Optional ByRef sErr As String = "") As Boolean
        Dim wRow As DataRow
        Dim da As OleDbDataAdapter
        Dim cb As OleDbCommandBuilder
        Dim cCmd As String = ""
        Dim wDs As DataSet = New DataSet
        Dim cCndt As String = ""
        Try
            If sID <> Nothing Then
                If sID.Trim <> Nothing Then
                    cCndt = cCndt & "ID = " & Val(sID.Trim)
                End If
            End If
            If sPatientID <> Nothing Then
                If sPatientID.Trim <> Nothing Then
                    cCndt = cCndt & IIf(cCndt = "", "", " AND ") & "PatientID = " & Val(sPatientID.Trim)
                End If
            End If
            If sMeasDateTime <> Nothing Then
                ' Inside the Try, so the Finally still disposes wDs when a value that is not a
                ' date returns False here.
                If IsDate(sMeasDateTime) = False Then Return False
                If sMeasDateTime.Trim <> Nothing Then
                    cCndt = cCndt & IIf(cCndt = "", "", " AND ") & "MeasDateTime = " & ChgObjToSqlStr(CType(sMeasDateTime, Date))
                End If
            End If
            ' cCmd starts empty, so it becomes just " WHERE ..." or stays empty and is then
            ' appended to SelectSQL; for example sID "3" gives "SELECT * FROM MeasMain WHERE ID =
            ' 3".
            cCmd = cCmd & IIf(cCndt = "", "", " WHERE " & cCndt)
            If cCmd.EndsWith(",") Then Mid(cCmd, cCmd.Length, 1) = " "

            da = New OleDbDataAdapter(SelectSQL & cCmd, sqlConn)
            ' Unlike ExecuteReader, Fill opens a closed sqlConn itself and closes it again
            ' afterwards.
            da.Fill(wDs, TBL_NAME)
            cb = New OleDbCommandBuilder(da)
            ' Every matching row receives the same values, so criteria that match several rows
            ' leave them identical except for the columns not written here, such as ID and the
            ' creation stamps.
            For Each wRow In wDs.Tables(TBL_NAME).Rows
                wRow.BeginEdit()
                wRow.Item("PatientID") = tData.PatientID
                wRow.Item("MeasDateTime") = tData.MeasDateTime
                ' String members are assigned without the If(...,"") replacement used by the
                ' parameter-based methods.
                wRow.Item("MeasMach") = tData.MeasMach
                wRow.Item("ModeCSV") = tData.ModeCSV
                wRow.Item("AnalyzeMode") = tData.AnalyzeMode
                wRow.Item("StartAll") = tData.StartAll
                wRow.Item("PeriodAll") = tData.PeriodAll
                wRow.Item("StartPart") = tData.StartPart
                wRow.Item("PeriodPart") = tData.PeriodPart
                wRow.Item("H1Amin") = tData.H1Amin
                wRow.Item("H1Amax") = tData.H1Amax
                wRow.Item("H2Amin") = tData.H2Amin
                wRow.Item("H2Amax") = tData.H2Amax
                wRow.Item("H1Pmin") = tData.H1Pmin
                wRow.Item("H1Pmax") = tData.H1Pmax
                wRow.Item("H2Pmin") = tData.H2Pmin
                wRow.Item("H2Pmax") = tData.H2Pmax
                wRow.Item("Val1A") = tData.Val1A
                wRow.Item("Val2A") = tData.Val2A
                wRow.Item("Val1P") = tData.Val1P
                wRow.Item("Val2P") = tData.Val2P
                wRow.Item("DataSelected") = tData.DataSelected
                wRow.Item("RiseTime") = tData.RiseTime
                wRow.Item("BedTime") = tData.BedTime
                wRow.Item("FirstPrs") = tData.FirstPrs
                wRow.Item("CuffSize") = tData.CuffSize
                wRow.Item("RecorderID") = tData.RecorderID
                wRow.Item("BuzzerMode") = tData.BuzzerMode
                wRow.Item("DispMode") = tData.DispMode
                wRow.Item("MeasMode") = tData.MeasMode
                wRow.Item("LastSelected") = tData.LastSelected
                wRow.Item("UpdateUserName") = tData.UpdateUserName
                ' Every row written gets a fresh time stamp, as in UpdateRecord.
                wRow.Item("UpdateDateTime") = Now
                wRow.Item("Comment") = tData.Comment
                wRow.EndEdit()
            Next wRow
            ' Only rows changed in the loop are sent; if the criteria matched no row, nothing is
            ' sent and the method still returns True.
            da.Update(wDs, TBL_NAME)
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:UpdateRecord2:" & ex.Message)
            Return False
        Finally
            wDs.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Copies every row selected by sCondition, appended verbatim as in CreateRecordSet, into tData
    ''' and reports the count in lnCnt. The whole result is loaded into a DataSet, so the shared
    ''' reader is not involved.
    ''' </summary>
    Public Function GetData(ByVal sCondition As String, _
                            ByRef tData() As tMeasMain, _
                            ByRef lnCnt As Long, _
                            Optional ByRef sErr As String = "") As Boolean
        Dim wRow As DataRow
        Dim da As OleDbDataAdapter
        Dim cb As OleDbCommandBuilder
        Dim wDs As DataSet = New DataSet
        Dim ii As Integer
        Try
            da = New OleDbDataAdapter("SELECT * FROM MeasMain " & sCondition, sqlConn)
            da.Fill(wDs, TBL_NAME)
            cb = New OleDbCommandBuilder(da)
            For Each wRow In wDs.Tables(TBL_NAME).Rows
                ' The array grows by one element per row, so after a full run it holds exactly
                ' lnCnt elements, and a larger array passed in is cut down on the first row. When
                ' no rows are found, tData stays as the caller passed it and only lnCnt (0) says
                ' so.
                ReDim Preserve tData(ii)
                With tData(ii)
                    .ID = Nothing & wRow.Item("ID")
                    .PatientID = Nothing & wRow.Item("PatientID")
                    .MeasDateTime = Nothing & wRow.Item("MeasDateTime")
                    .MeasMach = Nothing & wRow.Item("MeasMach")
                    .ModeCSV = Nothing & wRow.Item("ModeCSV")
                    .AnalyzeMode = Nothing & wRow.Item("AnalyzeMode")
                    ' Only the start dates are checked for DBNull; a null becomes the default
                    ' Date.
                    .StartAll = IIf(IsDBNull(wRow.Item("StartAll")) = True, Nothing, wRow.Item("StartAll"))
                    .PeriodAll = Nothing & wRow.Item("PeriodAll")
                    .StartPart = IIf(IsDBNull(wRow.Item("StartPart")) = True, Nothing, wRow.Item("StartPart"))
                    .PeriodPart = Nothing & wRow.Item("PeriodPart")
                    .H1Amin = Nothing & wRow.Item("H1Amin")
                    .H1Amax = Nothing & wRow.Item("H1Amax")
                    .H2Amin = Nothing & wRow.Item("H2Amin")
                    .H2Amax = Nothing & wRow.Item("H2Amax")
                    .H1Pmin = Nothing & wRow.Item("H1Pmin")
                    .H1Pmax = Nothing & wRow.Item("H1Pmax")
                    .H2Pmin = Nothing & wRow.Item("H2Pmin")
                    .H2Pmax = Nothing & wRow.Item("H2Pmax")
                    .Val1A = Nothing & wRow.Item("Val1A")
                    .Val2A = Nothing & wRow.Item("Val2A")
                    .Val1P = Nothing & wRow.Item("Val1P")
                    .Val2P = Nothing & wRow.Item("Val2P")
                    .DataSelected = Nothing & wRow.Item("DataSelected")
                    .RiseTime = Nothing & wRow.Item("RiseTime")
                    .BedTime = Nothing & wRow.Item("BedTime")
                    .FirstPrs = Nothing & wRow.Item("FirstPrs")
                    .CuffSize = Nothing & wRow.Item("CuffSize")
                    .RecorderID = Nothing & wRow.Item("RecorderID")
                    .BuzzerMode = Nothing & wRow.Item("BuzzerMode")
                    .DispMode = Nothing & wRow.Item("DispMode")
                    .MeasMode = Nothing & wRow.Item("MeasMode")
                    .LastSelected = Nothing & wRow.Item("LastSelected")
                    .CreateUserName = Nothing & wRow.Item("CreateUserName")
                    .UpdateUserName = Nothing & wRow.Item("UpdateUserName")
                    .CreateDateTime = Nothing & wRow.Item("CreateDateTime")
                    .UpdateDateTime = Nothing & wRow.Item("UpdateDateTime")
                    .Comment = Nothing & wRow.Item("Comment")
                End With
                ii = ii + 1
            Next wRow
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:GetData:" & ex.Message)
            Return False
        Finally
            wDs.Dispose()
            ' Set in Finally, so even after an error lnCnt tells how many rows were fully copied
            ' before it.
            lnCnt = ii
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Adds one new row per element of tData and sends them all in a single Update through an
    ''' INSERT derived by the command builder. Unlike InsertRecord it writes every column except ID
    ''' and keeps the caller's LastSelected.
    ''' </summary>
    Public Function PutData(ByRef tData() As tMeasMain, _
                            Optional ByRef sErr As String = "") As Boolean
        Dim wRow As DataRow
        Dim da As OleDbDataAdapter
        Dim cb As OleDbCommandBuilder
        Dim wDs As DataSet = New DataSet
        Dim dt As DataTable = New DataTable
        Dim ii As Long
        ' One time stamp is taken before the loop, so every row in the batch gets the same
        ' CreateDateTime and UpdateDateTime.
        Dim tim As Date = Now
        Try
            ' The whole table is filled with no condition. Those rows are never changed, so Update
            ' sends only the rows added below; the filled table supplies the columns for NewRow
            ' and the SELECT from which the INSERT is derived.
            da = New OleDbDataAdapter(SelectSQL, sqlConn)
            da.Fill(wDs, TBL_NAME)
            dt = wDs.Tables(TBL_NAME)
            ' A tData that was never dimensioned makes LBound throw, and the Catch turns that into
            ' False.
            For ii = LBound(tData) To UBound(tData)
                With tData(ii)
                    ' ID is never assigned, so the new row keeps whatever NewRow gives that
                    ' column.
                    wRow = dt.NewRow
                    wRow.Item("PatientID") = .PatientID
                    wRow.Item("MeasDateTime") = .MeasDateTime
                    wRow.Item("MeasMach") = .MeasMach
                    wRow.Item("ModeCSV") = .ModeCSV
                    wRow.Item("AnalyzeMode") = .AnalyzeMode
                    wRow.Item("StartAll") = .StartAll
                    wRow.Item("PeriodAll") = .PeriodAll
                    wRow.Item("StartPart") = .StartPart
                    wRow.Item("PeriodPart") = .PeriodPart
                    wRow.Item("H1Amin") = .H1Amin
                    wRow.Item("H1Amax") = .H1Amax
                    wRow.Item("H2Amin") = .H2Amin
                    wRow.Item("H2Amax") = .H2Amax
                    wRow.Item("H1Pmin") = .H1Pmin
                    wRow.Item("H1Pmax") = .H1Pmax
                    wRow.Item("H2Pmin") = .H2Pmin
                    wRow.Item("H2Pmax") = .H2Pmax
                    wRow.Item("Val1A") = .Val1A
                    wRow.Item("Val2A") = .Val2A
                    wRow.Item("Val1P") = .Val1P
                    wRow.Item("Val2P") = .Val2P
                    wRow.Item("DataSelected") = .DataSelected
                    wRow.Item("RiseTime") = .RiseTime
                    wRow.Item("BedTime") = .BedTime
                    wRow.Item("FirstPrs") = .FirstPrs
                    wRow.Item("CuffSize") = .CuffSize
                    wRow.Item("RecorderID") = .RecorderID
                    wRow.Item("BuzzerMode") = .BuzzerMode
                    wRow.Item("DispMode") = .DispMode
                    wRow.Item("MeasMode") = .MeasMode
                    wRow.Item("LastSelected") = .LastSelected
                    wRow.Item("CreateUserName") = .CreateUserName
                    wRow.Item("UpdateUserName") = .UpdateUserName
                    wRow.Item("CreateDateTime") = tim
                    wRow.Item("UpdateDateTime") = tim
                    wRow.Item("Comment") = .Comment
                    dt.Rows.Add(wRow)
                End With
            Next ii
            ' Created after the loop but before Update, which is the point where the builder must
            ' already be attached to the adapter.
            cb = New OleDbCommandBuilder(da)
            da.Update(wDs, TBL_NAME)
        Catch ex As Exception
            sErr = ex.Message
            WriteLogFile("Err:MeasMain:PutData:" & ex.Message)
            Return False
        Finally
            wDs.Dispose()
        End Try
        Return True
    End Function
End Class
