#Region "Option define/imports"
Option Explicit On
Imports System.Data.OleDb
#End Region 'Option define/imports

Public Class clsPatient
#Region "Code define of Patient table"
    ''' <summary>
    ''' Holds one Patient row in memory: InsertRecord and both update methods read their values from
    ''' it, and GetData fills an array of it, each field matching the table column of the same name.
    ''' Not every method uses every field: InsertRecord skips ID, Reserve, CreateDateTime and
    ''' UpdateDateTime, and UpdateRecord uses ID only to pick the row.
    ''' </summary>
    Public Structure tPatient
        Public ID As Long
        Public KarteNO As String
        Public FolderID As Long
        Public LastName As String
        Public FirstName As String
        Public Address As String
        Public Phone As String
        Public Email As String
        Public Sex As Integer
        Public Birthday As DateTime
        Public Height As String
        Public Weight As String
        Public Ssn As String
        Public Medicare As String
        Public Insurance As String
        Public Doctor As String
        Public Medications As String
        Public Pastillnesses1 As Integer
        Public Pastillnesses2 As Integer
        Public Pastillnesses3 As Integer
        Public Pastillnesses4 As Integer
        Public Pastillnesses5 As Integer
        Public Pastillnesses6 As Integer
        Public MeasMode As Long
        Public Comments1 As String
        Public Comments2 As String
        Public BpLo As Integer
        Public BpHi As Integer
        Public PulLo As Integer
        Public PulHi As Integer
        Public DpLo As Integer
        Public DpHi As Integer
        Public TmHi As Integer
        Public TmHiHome As Integer
        Public Exclude As Boolean
        Public Reserve As String
        Public CreateDateTime As DateTime
        Public UpdateDateTime As DateTime
    End Structure
#End Region 'Code define of Patient table

#Region "Constants defined of Patient table"
    ''' <summary>
    ''' Shared by CreateRecordSet and UpdateRecord2, which each append their own WHERE text after
    ''' it.
    ''' </summary>
    Private Const SelectSQL As String = "SELECT * FROM Patient"
    ''' <summary>
    ''' With nothing appended this statement removes every row, and that is what DeleteRecord sends
    ''' when all its filters are blank.
    ''' </summary>
    Private Const DeleteSQL As String = "DELETE FROM Patient"
    ''' <summary>
    ''' The column list ends with "VALUES (" so that InsertRecord can append the 34 value strings
    ''' directly. Those values must come in exactly this column order, so adding or moving a column
    ''' means changing both this list and the value chain together.
    ''' </summary>
    Private Const InsertSQL As String = "INSERT INTO Patient " & _
        "(KarteNO, " & _
        "FolderID, " & _
        "LastName, " & _
        "FirstName, " & _
        "Address, " & _
        "Phone, " & _
        "Email, " & _
        "Sex, " & _
        "Birthday, " & _
        "Height, " & _
        "Weight, " & _
        "Ssn, " & _
        "Medicare, " & _
        "Insurance, " & _
        "Doctor, " & _
        "Medications, " & _
        "Pastillnesses1, " & _
        "Pastillnesses2, " & _
        "Pastillnesses3, " & _
        "Pastillnesses4, " & _
        "Pastillnesses5, " & _
        "Pastillnesses6, " & _
        "MeasMode, " & _
        "Comments1, " & _
        "Comments2, " & _
        "BpLo, " & _
        "BpHi, " & _
        "PulLo, " & _
        "PulHi, " & _
        "DpLo, " & _
        "DpHi, " & _
        "TmHi, " & _
        "TmHiHome, " & _
        "Exclude) VALUES ("
    Private Const UpdateSQL As String = "UPDATE Patient SET "
    ''' <summary>
    ''' Name given to the DataTable inside each DataSet, so that Fill and Update in UpdateRecord2
    ''' and GetData address the same table.
    ''' </summary>
    Private Const TBL_NAME As String = "Patient"
#End Region 'Constants defined of Patient table

#Region "Connection defined of Patient table"
    ''' <summary>
    ''' Starts as an empty connection and is replaced through sqlCn. No method here opens or closes
    ''' it, so the caller must assign an open connection before any query runs.
    ''' </summary>
    Private sqlConn As New OleDb.OleDbConnection
    ''' <summary>
    ''' Holds the reader from the latest CreateRecordSet. Read, CloseReader, HasRows, FieldCount and
    ''' all the column properties act on it, so the calls must go CreateRecordSet, then Read for
    ''' each row, then CloseReader.
    ''' </summary>
    Private sqlDr As OleDb.OleDbDataReader
#End Region 'Connection defined of Patient table

#Region "Properties of Patient table"
    ''' <summary>
    ''' Each column property reads the reader's current row, so it is only valid after Read has
    ''' returned True. Concatenating with "" turns a database null into an empty string, and VB then
    ''' converts that text implicitly to the property's type.
    ''' </summary>
    Public ReadOnly Property ID() As Long
        Get
            ID = "" & sqlDr.Item("ID")
        End Get
    End Property
    Public ReadOnly Property KarteNO() As String
        Get
            KarteNO = "" & sqlDr.Item("KarteNO")
        End Get
    End Property
    Public ReadOnly Property FolderID() As Long
        Get
            FolderID = "" & sqlDr.Item("FolderID")
        End Get
    End Property
    Public ReadOnly Property LastName() As String
        Get
            LastName = "" & sqlDr.Item("LastName")
        End Get
    End Property
    Public ReadOnly Property FirstName() As String
        Get
            FirstName = "" & sqlDr.Item("FirstName")
        End Get
    End Property
    Public ReadOnly Property Address() As String
        Get
            Address = "" & sqlDr.Item("Address")
        End Get
    End Property
    Public ReadOnly Property Phone() As String
        Get
            Phone = "" & sqlDr.Item("Phone")
        End Get
    End Property
    Public ReadOnly Property Email() As String
        Get
            Email = "" & sqlDr.Item("Email")
        End Get
    End Property
    Public ReadOnly Property Sex() As Boolean
        Get
            Sex = "" & sqlDr.Item("Sex")
        End Get
    End Property
    Public ReadOnly Property Birthday() As Date
        Get
            Birthday = "" & sqlDr.Item("Birthday")
        End Get
    End Property
    Public ReadOnly Property Height() As String
        Get
            Height = "" & sqlDr.Item("Height")
        End Get
    End Property
    Public ReadOnly Property Weight() As String
        Get
            Weight = "" & sqlDr.Item("Weight")
        End Get
    End Property
    Public ReadOnly Property Ssn() As String
        Get
            Ssn = "" & sqlDr.Item("Ssn")
        End Get
    End Property
    Public ReadOnly Property Medicare() As String
        Get
            Medicare = "" & sqlDr.Item("Medicare")
        End Get
    End Property
    Public ReadOnly Property Insurance() As String
        Get
            Insurance = "" & sqlDr.Item("Insurance")
        End Get
    End Property
    Public ReadOnly Property Doctor() As String
        Get
            Doctor = "" & sqlDr.Item("Doctor")
        End Get
    End Property
    Public ReadOnly Property Medications() As String
        Get
            Medications = "" & sqlDr.Item("Medications")
        End Get
    End Property
    Public ReadOnly Property Pastillnesses1() As Integer
        Get
            Pastillnesses1 = "" & sqlDr.Item("Pastillnesses1")
        End Get
    End Property
    Public ReadOnly Property Pastillnesses2() As Integer
        Get
            Pastillnesses2 = "" & sqlDr.Item("Pastillnesses2")
        End Get
    End Property
    Public ReadOnly Property Pastillnesses3() As Integer
        Get
            Pastillnesses3 = "" & sqlDr.Item("Pastillnesses3")
        End Get
    End Property
    Public ReadOnly Property Pastillnesses4() As Integer
        Get
            Pastillnesses4 = "" & sqlDr.Item("Pastillnesses4")
        End Get
    End Property
    Public ReadOnly Property Pastillnesses5() As Integer
        Get
            Pastillnesses5 = "" & sqlDr.Item("Pastillnesses5")
        End Get
    End Property
    Public ReadOnly Property Pastillnesses6() As Integer
        Get
            Pastillnesses6 = "" & sqlDr.Item("Pastillnesses6")
        End Get
    End Property
    Public ReadOnly Property MeasMode() As Long
        Get
            MeasMode = "" & sqlDr.Item("MeasMode")
        End Get
    End Property
    ''' <summary>
    ''' Reads the column named Comments1; the property name differs from both the column and the
    ''' tPatient field.
    ''' </summary>
    Public ReadOnly Property Comment1() As String
        Get
            Comment1 = "" & sqlDr.Item("Comments1")
        End Get
    End Property
    Public ReadOnly Property Comment2() As String
        Get
            Comment2 = "" & sqlDr.Item("Comments2")
        End Get
    End Property
    Public ReadOnly Property BpLo() As Integer
        Get
            BpLo = "" & sqlDr.Item("BpLo")
        End Get
    End Property
    Public ReadOnly Property BpHi() As Integer
        Get
            BpHi = "" & sqlDr.Item("BpHi")
        End Get
    End Property
    Public ReadOnly Property PulLo() As Integer
        Get
            PulLo = "" & sqlDr.Item("PulLo")
        End Get
    End Property
    Public ReadOnly Property PulHi() As Integer
        Get
            PulHi = "" & sqlDr.Item("PulHi")
        End Get
    End Property
    Public ReadOnly Property DpLo() As Integer
        Get
            DpLo = "" & sqlDr.Item("DpLo")
        End Get
    End Property
    Public ReadOnly Property DpHi() As Integer
        Get
            DpHi = "" & sqlDr.Item("DpHi")
        End Get
    End Property
    Public ReadOnly Property TmHi() As Integer
        Get
            TmHi = "" & sqlDr.Item("TmHi")
        End Get
    End Property
    Public ReadOnly Property TmHiHome() As Integer
        Get
            TmHiHome = "" & sqlDr.Item("TmHiHome")
        End Get
    End Property
    Public ReadOnly Property Exclude() As Boolean
        Get
            Exclude = "" & sqlDr.Item("Exclude")
        End Get
    End Property
    Public ReadOnly Property Reserve() As String
        Get
            Reserve = "" & sqlDr.Item("Reserve")
        End Get
    End Property
    Public ReadOnly Property CreateDateTime() As DateTime
        Get
            CreateDateTime = "" & sqlDr.Item("CreateDateTime")
        End Get
    End Property
    Public ReadOnly Property UpdateDateTime() As DateTime
        Get
            UpdateDateTime = "" & sqlDr.Item("UpdateDateTime")
        End Get
    End Property
    ''' <summary>
    ''' The only way to give the class its connection; Friend scope limits callers to the same
    ''' assembly.
    ''' </summary>
    Friend WriteOnly Property sqlCn() As OleDb.OleDbConnection
        Set(ByVal Value As OleDb.OleDbConnection)
            sqlConn = Value
        End Set
    End Property
    ''' <summary>
    ''' Column count of the current reader; with SELECT * that is the full column count of Patient.
    ''' </summary>
    ReadOnly Property FieldCount() As Integer
        Get
            FieldCount = sqlDr.FieldCount
        End Get
    End Property
    ReadOnly Property HasRows() As Boolean
        Get
            HasRows = False
            ' Checking IsClosed first avoids asking a closed reader for HasRows, which ADO.NET
            ' rejects, so after CloseReader this reports False instead of failing.
            If sqlDr.IsClosed = True Then
                Exit Property
            End If
            HasRows = sqlDr.HasRows
        End Get
    End Property
#End Region 'Properties of Patient table

#Region "CreateRecordSet in Patient table"
    ''' <summary>
    ''' Opens a reader over "SELECT * FROM Patient" plus sCondition; for example, sCondition "WHERE
    ''' FolderID = 3" gives "SELECT * FROM Patient WHERE FolderID = 3", and an empty condition reads
    ''' every row. On failure it sets sErr and returns False without writing to the log, unlike the
    ''' other methods.
    ''' </summary>
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim SqlCmd As OleDb.OleDbCommand = Nothing
        Try
            SqlCmd = New OleDb.OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            sqlDr = SqlCmd.ExecuteReader
            Return True
        Catch exp As Exception
            sErr = exp.Message
            Exit Function
        Finally
            ' Only the command is disposed here; the reader it produced stays in sqlDr for Read
            ' and the properties.
            If IsNothing(SqlCmd) = False Then
                SqlCmd.Dispose()
            End If
        End Try
    End Function
#End Region 'CreateRecordSet in Patient table

#Region "CloseRecord in Patient table"
    ''' <summary>
    ''' Closes the reader left by CreateRecordSet and returns True on success, or False with sErr
    ''' set and the message logged.
    ''' </summary>
    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            sqlDr.Close()
        Catch exp As Exception
            sErr = exp.Message
            WriteLogFile("Err:Patient:CloseReader:" & exp.Message)
            Exit Function
        End Try

        Return True
    End Function
#End Region 'CloseRecord in Patient table

#Region "Read record set in Patient table"
    ''' <summary>
    ''' Advances the shared reader one row and returns whether a row was there. If the reader
    ''' throws, the error is logged, sErr is set and the function falls through with its default
    ''' False, which a caller can tell apart from end of data only through sErr.
    ''' </summary>
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            Read = sqlDr.Read
        Catch exp As Exception
            sErr = exp.Message
            WriteLogFile("Err:Patient:Read:" & exp.Message)
        End Try
    End Function
#End Region 'Read record set in Patient table

#Region "Insert in Patient table"
    Public Function InsertRecord(ByVal tData As tPatient, Optional ByRef sErr As String = "") As Boolean
        Dim SqlCmd As OleDb.OleDbCommand = Nothing
        Dim strSQL As String = ""
        Try
            ' Each ChgObjToSqlStr result is appended with no separator added here, in the same
            ' order as the columns in InsertSQL.
            strSQL = InsertSQL & _
            ChgObjToSqlStr(tData.KarteNO) & _
            ChgObjToSqlStr(tData.FolderID) & _
            ChgObjToSqlStr(tData.LastName) & _
            ChgObjToSqlStr(tData.FirstName) & _
            ChgObjToSqlStr(tData.Address) & _
            ChgObjToSqlStr(tData.Phone) & _
            ChgObjToSqlStr(tData.Email) & _
            ChgObjToSqlStr(tData.Sex) & _
            ChgObjToSqlStr(tData.Birthday) & _
            ChgObjToSqlStr(tData.Height) & _
            ChgObjToSqlStr(tData.Weight) & _
            ChgObjToSqlStr(tData.Ssn) & _
            ChgObjToSqlStr(tData.Medicare) & _
            ChgObjToSqlStr(tData.Insurance) & _
            ChgObjToSqlStr(tData.Doctor) & _
            ChgObjToSqlStr(tData.Medications) & _
            ChgObjToSqlStr(tData.Pastillnesses1) & _
            ChgObjToSqlStr(tData.Pastillnesses2) & _
            ChgObjToSqlStr(tData.Pastillnesses3) & _
            ChgObjToSqlStr(tData.Pastillnesses4) & _
            ChgObjToSqlStr(tData.Pastillnesses5) & _
            ChgObjToSqlStr(tData.Pastillnesses6) & _
            ChgObjToSqlStr(tData.MeasMode) & _
            ChgObjToSqlStr(tData.Comments1) & _
            ChgObjToSqlStr(tData.Comments2) & _
            ChgObjToSqlStr(tData.BpLo) & _
            ChgObjToSqlStr(tData.BpHi) & _
            ChgObjToSqlStr(tData.PulLo) & _
            ChgObjToSqlStr(tData.PulHi) & _
            ChgObjToSqlStr(tData.DpLo) & _
            ChgObjToSqlStr(tData.DpHi) & _
            ChgObjToSqlStr(tData.TmHi) & _
            ChgObjToSqlStr(tData.TmHiHome) & _
            ChgObjToSqlStr(tData.Exclude)
            ' If the joined text ends with a comma, the Mid statement overwrites that last
            ' character in place with a space, so "...VALUES ('A',1," becomes "...VALUES ('A',1 "
            ' before ");" closes the list.
            If Mid(strSQL, strSQL.Length, 1) = "," Then
                Mid(strSQL, strSQL.Length, 1) = " "
            End If
            strSQL = strSQL & ");"
            SqlCmd = New OleDb.OleDbCommand(strSQL, sqlConn)
            SqlCmd.ExecuteNonQuery()
            Return True
        Catch exp As Exception
            sErr = exp.Message
            WriteLogFile("Err:Patient:InsertRecord:" & exp.Message)
            ' Exit Function leaves the result at its default False, which callers read as failure
            ' together with sErr.
            Exit Function
        Finally
            If IsNothing(SqlCmd) = False Then SqlCmd.Dispose()
        End Try
    End Function
#End Region 'Insert in Patient table

#Region "Delete from Patient table"
    ''' <summary>
    ''' Deletes rows that match every non-blank filter, joined by AND; a filter that is empty or
    ''' only spaces is left out. When all four are blank, no WHERE is added and the statement
    ''' removes every row in Patient.
    ''' </summary>
    Public Function DeleteRecord( _
    Optional ByVal sID As String = "", _
    Optional ByVal sKarteNO As String = "", _
    Optional ByVal sLastName As String = "", _
    Optional ByVal sFirstName As String = "", _
    Optional ByRef sErr As String = "") As Boolean
        Dim SqlCmd As OleDb.OleDbCommand = Nothing
        Dim strSQL As String = ""
        Dim strCon As String = ""
        Try
            ' Comparing a String with Nothing in VB treats Nothing as "", so each test means "not
            ' empty and not just spaces". The ID test comes first, while strCon is still empty, so
            ' it needs no " AND " prefix.
            If sID <> Nothing AndAlso sID.Trim <> Nothing Then _
                strCon = strCon & "ID = ?"
            ' KarteNO and the name values are embedded as quoted literals after ChgQuotaChar,
            ' while ID alone goes through a parameter.
            If sKarteNO <> Nothing AndAlso sKarteNO.Trim <> Nothing Then _
                strCon = strCon & IIf(strCon = "", "", " AND ") & _
                "KarteNO = '" & ChgQuotaChar(sKarteNO.Trim) & "'"
            If sLastName <> Nothing AndAlso sLastName.Trim <> Nothing Then _
                strCon = strCon & IIf(strCon = "", "", " AND ") & _
                "LastName = '" & ChgQuotaChar(sLastName.Trim) & "'"
            If sFirstName <> Nothing AndAlso sFirstName.Trim <> Nothing Then _
                strCon = strCon & IIf(strCon = "", "", " AND ") & _
                "FirstName = '" & ChgQuotaChar(sFirstName.Trim) & "'"

            strSQL = DeleteSQL & IIf(strCon = "", "", " WHERE " & strCon)
            SqlCmd = New OleDb.OleDbCommand(strSQL, sqlConn)
            ' OleDb matches parameters by position, not by name. The ID placeholder is always the
            ' first "?" in the text and the only one, so this single parameter lines up with it.
            ' Example: sID " 12 " with the rest blank gives "DELETE FROM Patient WHERE ID = ?"
            ' with the parameter "12".
            If sID <> Nothing AndAlso sID.Trim <> Nothing Then _
                SqlCmd.Parameters.AddWithValue("@ID", sID.Trim)
            ' The number of rows removed is not checked, so zero matches still returns True.
            SqlCmd.ExecuteNonQuery()
            Return True
        Catch exp As Exception
            sErr = exp.Message
            WriteLogFile("Err:Patient:DeleteRecord:" & exp.Message)
            Exit Function
        Finally
            If IsNothing(SqlCmd) = False Then SqlCmd.Dispose()
        End Try
    End Function
#End Region 'Delete from Patient table

#Region "Update in Patient table"
    ''' <summary>
    ''' Overwrites the row whose ID equals tData.ID with every tPatient field except ID, Reserve and
    ''' CreateDateTime, and stamps UpdateDateTime with the current time. The SET text is built
    ''' before the Try, so an exception while building it reaches the caller instead of coming back
    ''' in sErr. The affected row count is ignored, so an ID that matches nothing still returns
    ''' True.
    ''' </summary>
    Public Function UpdateRecord(ByVal tData As tPatient, Optional ByRef sErr As String = "") As Boolean
        Dim SqlCmd As OleDb.OleDbCommand = Nothing
        Dim strSQL As String = ""
        ' Each column name is written next to its own value, so the order here can differ from
        ' InsertSQL; MeasMode and the comments follow Exclude without effect on the result.
        strSQL = "UPDATE Patient SET " & _
        "KarteNO = " & ChgObjToSqlStr(tData.KarteNO) & _
        "FolderID = " & ChgObjToSqlStr(tData.FolderID) & _
        "LastName = " & ChgObjToSqlStr(tData.LastName) & _
        "FirstName = " & ChgObjToSqlStr(tData.FirstName) & _
        "Address = " & ChgObjToSqlStr(tData.Address) & _
        "Phone = " & ChgObjToSqlStr(tData.Phone) & _
        "Email = " & ChgObjToSqlStr(tData.Email) & _
        "Sex= " & ChgObjToSqlStr(tData.Sex) & _
        "Birthday= " & ChgObjToSqlStr(tData.Birthday) & _
        "Height = " & ChgObjToSqlStr(tData.Height) & _
        "Weight = " & ChgObjToSqlStr(tData.Weight) & _
        "Ssn = " & ChgObjToSqlStr(tData.Ssn) & _
        "Medicare = " & ChgObjToSqlStr(tData.Medicare) & _
        "Insurance = " & ChgObjToSqlStr(tData.Insurance) & _
        "Doctor = " & ChgObjToSqlStr(tData.Doctor) & _
        "Medications = " & ChgObjToSqlStr(tData.Medications) & _
        "Pastillnesses1 = " & ChgObjToSqlStr(tData.Pastillnesses1) & _
        "Pastillnesses2 = " & ChgObjToSqlStr(tData.Pastillnesses2) & _
        "Pastillnesses3 = " & ChgObjToSqlStr(tData.Pastillnesses3) & _
        "Pastillnesses4 = " & ChgObjToSqlStr(tData.Pastillnesses4) & _
        "Pastillnesses5 = " & ChgObjToSqlStr(tData.Pastillnesses5) & _
        "Pastillnesses6 = " & ChgObjToSqlStr(tData.Pastillnesses6) & _
        "BpLo = " & ChgObjToSqlStr(tData.BpLo) & _
        "BpHi = " & ChgObjToSqlStr(tData.BpHi) & _
        "PulLo = " & ChgObjToSqlStr(tData.PulLo) & _
        "PulHi = " & ChgObjToSqlStr(tData.PulHi) & _
        "DpLo = " & ChgObjToSqlStr(tData.DpLo) & _
        "DpHi = " & ChgObjToSqlStr(tData.DpHi) & _
        "TmHi = " & ChgObjToSqlStr(tData.TmHi) & _
        "TmHiHome = " & ChgObjToSqlStr(tData.TmHiHome) & _
        "Exclude  = " & ChgObjToSqlStr(tData.Exclude) & _
        "MeasMode = " & ChgObjToSqlStr(tData.MeasMode) & _
        "Comments1 = " & ChgObjToSqlStr(tData.Comments1) & _
        "Comments2 = " & ChgObjToSqlStr(tData.Comments2) & _
        "UpdateDateTime = " & ChgObjToSqlStr(Now())
        ' Same trailing-comma blanking as in InsertRecord, needed here because the WHERE clause
        ' follows the last assignment directly.
        If Mid(strSQL, strSQL.Length, 1) = "," Then
            Mid(strSQL, strSQL.Length, 1) = " "
        End If
        ' Example: tData.ID 42 appends " WHERE ID = 42".
        strSQL = strSQL & _
        " WHERE ID = " & tData.ID.ToString

        Try
            SqlCmd = New OleDb.OleDbCommand(strSQL, sqlConn)
            SqlCmd.ExecuteNonQuery()
            Return True
        Catch exp As Exception
            sErr = exp.Message
            WriteLogFile("Err:Patient:UpdateRecord:" & exp.Message)
            Exit Function
        Finally
            If IsNothing(SqlCmd) = False Then SqlCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates through a DataSet instead of SQL text: rows are selected by ID, KarteNo or both,
    ''' each one is overwritten with all of tData's fields, and the adapter writes the changes back.
    ''' Unlike UpdateRecord, it also writes ID, Reserve and CreateDateTime, and it trims some text
    ''' fields.
    ''' </summary>
    Public Function UpdateRecord2(ByVal tData As tPatient, Optional ByVal sID As String = "", Optional ByVal sKarteNo As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim strWhere As String = ""
        Dim drRow As DataRow
        Dim dsSet As New DataSet

        ' A non-numeric ID is rejected before any query because it is pasted unquoted into the
        ' WHERE text; an empty sID passes this test.
        If sID <> "" AndAlso IsNumeric(sID) = False Then
            sErr = "ID is not numeric"
            WriteLogFile("Err:Patient:UpdateRecord2:" & sErr)
            Return False
        End If

        Try
            ' With only ID given the filter uses ID, with only KarteNo given it uses KarteNo, and
            ' any other combination, including both given, requires both to match.
            If sID.Trim <> "" And sKarteNo.Trim = "" Then
                strWhere = " WHERE ID = " & sID
            ElseIf sID.Trim = "" And sKarteNo.Trim <> "" Then
                strWhere = " WHERE KarteNo = '" & ChgQuotaChar(sKarteNo) & "'"
            Else
                strWhere = " WHERE ID = " & sID & " AND KarteNo = '" & ChgQuotaChar(sKarteNo) & "'"
            End If
            ' The same WHERE text serves as the adapter's SELECT, so only the matched rows are
            ' loaded into dsSet.
            Dim daIn As New System.Data.OleDb.OleDbDataAdapter(SelectSQL & strWhere, sqlConn)
            daIn.Fill(dsSet, TBL_NAME)
            ' cb is never read, but constructing the builder attaches it to daIn so that
            ' daIn.Update can generate the UPDATE statements. That generation needs the table's
            ' key among the selected columns, which SELECT * supplies.
            Dim cb As New System.Data.OleDb.OleDbCommandBuilder(daIn)
            ' If nothing matches, the loop does not run, Update sends nothing and the method still
            ' returns True.
            For Each drRow In dsSet.Tables(TBL_NAME).Rows
                With drRow
                    .BeginEdit()
                    .Item("ID") = tData.ID
                    ' KarteNO and Doctor are fully trimmed, the fields using TrimEnd keep their
                    ' leading spaces, and Height, Weight, Medications and Reserve are stored as
                    ' given. A Nothing string field makes its Trim or TrimEnd throw, which ends in
                    ' the Catch with False and sErr set.
                    .Item("KarteNO") = tData.KarteNO.Trim
                    .Item("FolderID") = tData.FolderID
                    .Item("LastName") = tData.LastName.TrimEnd
                    .Item("FirstName") = tData.FirstName.TrimEnd
                    .Item("Address") = tData.Address.TrimEnd
                    .Item("Phone") = tData.Phone.TrimEnd
                    .Item("Email") = tData.Email.TrimEnd
                    .Item("Sex") = tData.Sex
                    .Item("Birthday") = tData.Birthday
                    .Item("Height") = tData.Height
                    .Item("Weight") = tData.Weight
                    .Item("Ssn") = tData.Ssn.TrimEnd
                    .Item("Medicare") = tData.Medicare.TrimEnd
                    .Item("Insurance") = tData.Insurance.TrimEnd
                    .Item("Doctor") = tData.Doctor.Trim
                    .Item("Medications") = tData.Medications
                    .Item("Pastillnesses1") = tData.Pastillnesses1
                    .Item("Pastillnesses2") = tData.Pastillnesses2
                    .Item("Pastillnesses3") = tData.Pastillnesses3
                    .Item("Pastillnesses4") = tData.Pastillnesses4
                    .Item("Pastillnesses5") = tData.Pastillnesses5
                    .Item("Pastillnesses6") = tData.Pastillnesses6
                    .Item("BpLo") = tData.BpLo
                    .Item("BpHi") = tData.BpHi
                    .Item("PulLo") = tData.PulLo
                    .Item("PulHi") = tData.PulHi
                    .Item("DpLo") = tData.DpLo
                    .Item("DpHi") = tData.DpHi
                    .Item("TmHi") = tData.TmHi
                    .Item("TmHiHome") = tData.TmHiHome
                    .Item("Exclude") = tData.Exclude
                    .Item("MeasMode") = tData.MeasMode
                    .Item("Comments1") = tData.Comments1.TrimEnd
                    .Item("Comments2") = tData.Comments2.TrimEnd
                    .Item("Reserve") = tData.Reserve
                    .Item("CreateDateTime") = tData.CreateDateTime
                    .Item("UpdateDateTime") = Now()
                    .EndEdit()
                End With
            Next
            ' Sends one UPDATE per changed row, using the commands the builder generated.
            daIn.Update(dsSet, TBL_NAME)
            Return True
        Catch exp As Exception
            ' There is no Return here, so the result stays at its default False.
            sErr = exp.Message
            WriteLogFile("Err:Patient:UpdateRecord2:" & exp.Message)
        Finally
            ' The DataSet is disposed on every path, whether the update succeeded or failed.
            dsSet.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sets only FolderID and the update time for one ID. Both caller values go in as string
    ''' parameters, and the provider converts them to the column types.
    ''' </summary>
    Public Function UpdateFolderID(ByVal sID As String, ByVal sFolderID As String, Optional ByRef sErr As String = "") As Boolean
        Dim SqlCmd As OleDb.OleDbCommand = Nothing
        Dim strSQL As String = ""

        ' UpdateDateTime is embedded as literal text from ChgObjToSqlStr(Now()), while FolderID
        ' and ID are left as "?" placeholders.
        strSQL = "UPDATE Patient SET FolderID = ?,UpdateDateTime = " & ChgObjToSqlStr(Now())
        If Mid(strSQL, strSQL.Length, 1) = "," Then
            Mid(strSQL, strSQL.Length, 1) = " "
        End If
        strSQL = strSQL & " WHERE ID = ?"

        Try
            SqlCmd = New OleDb.OleDbCommand(strSQL, sqlConn)
            ' OleDb matches "?" placeholders by position, so FolderID must be added before ID to
            ' follow their order in the text; the names "@FolderID" and "@ID" play no part in
            ' binding.
            SqlCmd.Parameters.AddWithValue("@FolderID", sFolderID)
            SqlCmd.Parameters.AddWithValue("@ID", sID)
            SqlCmd.ExecuteNonQuery()
            Return True
        Catch exp As Exception
            sErr = exp.Message
            WriteLogFile("Err:Patient:UpdateFolderID:" & exp.Message)
            Exit Function
        Finally
            If IsNothing(SqlCmd) = False Then SqlCmd.Dispose()
        End Try
    End Function
#End Region 'Update in Patient table

#Region "Get Data in Patient table"
    ''' <summary>
    ''' Runs "SELECT * FROM Patient " plus sCondition, such as "WHERE FolderID = 3 ORDER BY
    ''' LastName", copies each row into tData and counts the rows in lnCnt. Text fields hold ""
    ''' where the database has null, because every value is concatenated with "".
    ''' </summary>
    Public Function GetData(ByVal sCondition As String, ByRef tData() As tPatient, ByRef lnCnt As Long, Optional ByRef sErr As String = "") As Boolean
        Dim dsSet As New DataSet
        Dim i As Integer
        Dim drRow As DataRow
        Dim daIn As System.Data.OleDb.OleDbDataAdapter
        Dim cb As System.Data.OleDb.OleDbCommandBuilder

        Try
            daIn = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM Patient " & sCondition, sqlConn)
            daIn.Fill(dsSet, TBL_NAME)
            cb = New System.Data.OleDb.OleDbCommandBuilder(daIn)
            For Each drRow In dsSet.Tables(TBL_NAME).Rows
                ' Grows the array by one element per row while keeping the earlier entries. The
                ' first pass sizes it to one element, so any longer array the caller passed ends
                ' up cut to exactly the rows found. With no rows, the array is left as passed in
                ' and lnCnt is 0.
                ReDim Preserve tData(i)
                With tData(i)
                    ' Each value passes through a string, so the numeric, Boolean and date fields
                    ' rely on VB's implicit conversion of that text to the field type.
                    .ID = "" & drRow.Item("ID")
                    .KarteNO = "" & drRow.Item("KarteNO")
                    .FolderID = "" & drRow.Item("FolderID")
                    .LastName = "" & drRow.Item("LastName")
                    .FirstName = "" & drRow.Item("FirstName")
                    .Address = "" & drRow.Item("Address")
                    .Phone = "" & drRow.Item("Phone")
                    .Email = "" & drRow.Item("Email")
                    .Sex = "" & drRow.Item("Sex")
                    .Birthday = "" & drRow.Item("Birthday")
                    .Height = "" & drRow.Item("Height")
                    .Weight = "" & drRow.Item("Weight")
                    .Ssn = "" & drRow.Item("Ssn")
                    .Medicare = "" & drRow.Item("Medicare")
                    .Insurance = "" & drRow.Item("Insurance")
                    .Doctor = "" & drRow.Item("Doctor")
                    .Medications = "" & drRow.Item("Medications")
                    .Pastillnesses1 = "" & drRow.Item("Pastillnesses1")
                    .Pastillnesses2 = "" & drRow.Item("Pastillnesses2")
                    .Pastillnesses3 = "" & drRow.Item("Pastillnesses3")
                    .Pastillnesses4 = "" & drRow.Item("Pastillnesses4")
                    .Pastillnesses5 = "" & drRow.Item("Pastillnesses5")
                    .Pastillnesses6 = "" & drRow.Item("Pastillnesses6")
                    .BpLo = "" & drRow.Item("BpLo")
                    .BpHi = "" & drRow.Item("BpHi")
                    .PulLo = "" & drRow.Item("PulLo")
                    .PulHi = "" & drRow.Item("PulHi")
                    .DpLo = "" & drRow.Item("DpLo")
                    .DpHi = "" & drRow.Item("DpHi")
                    .TmHi = "" & drRow.Item("TmHi")
                    .TmHiHome = "" & drRow.Item("TmHiHome")
                    .Exclude = "" & drRow.Item("Exclude")
                    .MeasMode = "" & drRow.Item("MeasMode")
                    .Comments1 = "" & drRow.Item("Comments1")
                    .Comments2 = "" & drRow.Item("Comments2")
                    .Reserve = "" & drRow.Item("Reserve")
                    .CreateDateTime = "" & drRow.Item("CreateDateTime")
                    .UpdateDateTime = "" & drRow.Item("UpdateDateTime")
                    i = i + 1
                End With
            Next
            Return True
        Catch exp As Exception
            sErr = exp.Message
            WriteLogFile("Err:Patient:GetData:" & exp.Message)
            Exit Function
        Finally
            dsSet.Dispose()
            ' Set in Finally so that it also runs on failure. If row 3 throws, i is still 2 and
            ' lnCnt becomes 2, although tData already has three elements and the third is only
            ' partly filled.
            lnCnt = i
        End Try
    End Function
#End Region 'Get Data in Patient table
End Class
